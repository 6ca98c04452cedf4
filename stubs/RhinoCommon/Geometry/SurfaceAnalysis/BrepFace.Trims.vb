' Stand-in for RhinoCommon (host of Surface Components): trim-aware members of BrepFace and Brep (point on face, in-place reverse and transpose, trim-aware isocurves, trimming a surface by another face's trims) and Surface.IsoCurve, over the faces' UV trim polygons. The tolerance arguments of CreateTrimmedSurface and CopyTrimCurves are not needed: trims are mapped point by point.
Namespace Rhino.Geometry
  Public Enum PointFaceRelation
    Exterior = 0
    Interior = 1
    Boundary = 2
  End Enum

  Partial Public MustInherit Class Surface
    ''' <summary>The exact isocurve: direction 0 runs along u at v = constantParameter, direction 1 along v at u = constantParameter.</summary>
    Public Function IsoCurve(direction As Integer, constantParameter As Double) As Curve
      Dim d As Interval = Domain(direction)
      Return IsoPiece(direction, constantParameter, d.T0, d.T1)
    End Function

    Friend Function IsoPiece(direction As Integer, constant As Double, t0 As Double, t1 As Double) As Curve
      Dim a As Point2d = If(direction = 0, New Point2d(t0, constant), New Point2d(constant, t0))
      Dim b As Point2d = If(direction = 0, New Point2d(t1, constant), New Point2d(constant, t1))
      Dim srf As Surface = DuplicateSurface()
      Return New BrepTraceCurve(srf, New List(Of Point2d) From {a, b}) With {.Domain = New Interval(t0, t1)}
    End Function
  End Class

  Partial Public Class BrepFace
    ''' <summary>Boundary within 1e-8 of the domain size from a trim polygon, else Interior inside the outer loop and outside every inner one.</summary>
    Public Function IsPointOnFace(u As Double, v As Double) As PointFaceRelation
      Dim p As New Point2d(u, v)
      Dim tol As Double = 0.00000001 * (Math.Abs(Domain(0).Length) + Math.Abs(Domain(1).Length))
      Dim inside As Boolean = False
      For Each lp As BrepLoop In m_loops
        Dim poly As List(Of Point2d) = lp.Polygon()
        For i As Integer = 0 To poly.Count - 1
          If SegmentDistance(p, poly(i), poly((i + 1) Mod poly.Count)) <= tol Then Return PointFaceRelation.Boundary
        Next
        If BrepTessellation.Inside(poly, p) Then inside = Not inside
      Next
      Return If(inside, PointFaceRelation.Interior, PointFaceRelation.Exterior)
    End Function

    Private Shared Function SegmentDistance(p As Point2d, a As Point2d, b As Point2d) As Double
      Dim dx As Double = b.X - a.X, dy As Double = b.Y - a.Y
      Dim ll As Double = dx * dx + dy * dy
      Dim t As Double = If(ll > 0, Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / ll)), 0)
      Return Math.Sqrt((p.X - a.X - t * dx) ^ 2 + (p.Y - a.Y - t * dy) ^ 2)
    End Function

    ''' <summary>In place: the face's surface is reversed in that direction and its trims follow; the face keeps its normal.</summary>
    Public Overloads Function Reverse(direction As Integer, inPlace As Boolean) As Surface
      If Not inPlace Then Return Reverse(direction)
      Dim d As Interval = Domain(direction)
      Dim reversed As Surface = m_surface.Reverse(direction)
      If reversed Is Nothing Then Return Nothing
      m_surface = reversed
      MirrorTrims(Function(p) If(direction = 0, New Point2d(d.T0 + d.T1 - p.X, p.Y), New Point2d(p.X, d.T0 + d.T1 - p.Y)))
      Return Me
    End Function

    ''' <summary>In place: u and v of the face's surface and trims are swapped; the face keeps its normal.</summary>
    Public Overloads Function Transpose(inPlace As Boolean) As Surface
      If Not inPlace Then Return Transpose()
      m_surface = m_surface.Transpose()
      MirrorTrims(Function(p) New Point2d(p.Y, p.X))
      Return Me
    End Function

    ''' <summary>A mirror of the UV trims turns their winding, so each loop is run backwards to keep its sense, and the face orientation is turned to keep the normal.</summary>
    Private Sub MirrorTrims(map As Func(Of Point2d, Point2d))
      For Each lp As BrepLoop In m_loops
        For Each t As BrepTrim In lp.m_trims
          For i As Integer = 0 To t.m_uv.Count - 1
            t.m_uv(i) = map(t.m_uv(i))
          Next
          t.m_uv.Reverse()
          t.IsReversed = Not t.IsReversed
        Next
        lp.m_trims.Reverse()
      Next
      OrientationIsReversed = Not OrientationIsReversed
    End Sub

    ''' <summary>The pieces of the isocurve that lie inside the trims (split where it crosses a trim polygon).</summary>
    Public Function TrimAwareIsoCurve(direction As Integer, constantParameter As Double) As Curve()
      Dim d As Interval = Domain(direction)
      Dim cuts As New List(Of Double) From {d.Min, d.Max}
      For Each lp As BrepLoop In m_loops
        Dim poly As List(Of Point2d) = lp.Polygon()
        For i As Integer = 0 To poly.Count - 1
          Dim a As Point2d = poly(i), b As Point2d = poly((i + 1) Mod poly.Count)
          ' along = the varying coordinate, across = the fixed one
          Dim a0 As Double = If(direction = 0, a.X, a.Y), a1 As Double = If(direction = 0, a.Y, a.X)
          Dim b0 As Double = If(direction = 0, b.X, b.Y), b1 As Double = If(direction = 0, b.Y, b.X)
          If (a1 - constantParameter) * (b1 - constantParameter) > 0 OrElse a1 = b1 Then Continue For
          Dim t As Double = a0 + (constantParameter - a1) / (b1 - a1) * (b0 - a0)
          If t > d.Min AndAlso t < d.Max Then cuts.Add(t)
        Next
      Next
      cuts.Sort()
      Dim pieces As New List(Of Curve)
      For i As Integer = 0 To cuts.Count - 2
        If cuts(i + 1) - cuts(i) <= 0.000000001 * Math.Abs(d.Length) Then Continue For
        Dim m As Double = 0.5 * (cuts(i) + cuts(i + 1))
        Dim rel As PointFaceRelation = If(direction = 0, IsPointOnFace(m, constantParameter), IsPointOnFace(constantParameter, m))
        If rel = PointFaceRelation.Exterior Then Continue For
        ' Join with the previous piece when they touch.
        If pieces.Count > 0 AndAlso pieces(pieces.Count - 1).Domain.T1 = cuts(i) Then
          pieces(pieces.Count - 1) = m_surface.IsoPiece(direction, constantParameter, pieces(pieces.Count - 1).Domain.T0, cuts(i + 1))
        Else
          pieces.Add(m_surface.IsoPiece(direction, constantParameter, cuts(i), cuts(i + 1)))
        End If
      Next
      Return pieces.ToArray()
    End Function

    ''' <summary>The face's loops as polygons, each trim's UV points densified to n steps per segment.</summary>
    Friend Function DenseLoops(n As Integer) As List(Of List(Of Point2d))
      Dim result As New List(Of List(Of Point2d))
      For Each lp As BrepLoop In m_loops
        Dim poly As List(Of Point2d) = lp.Polygon()
        Dim dense As New List(Of Point2d)
        For i As Integer = 0 To poly.Count - 1
          Dim a As Point2d = poly(i), b As Point2d = poly((i + 1) Mod poly.Count)
          For k As Integer = 0 To n - 1
            dense.Add(New Point2d(a.X + (b.X - a.X) * k / n, a.Y + (b.Y - a.Y) * k / n))
          Next
        Next
        result.Add(dense)
      Next
      Return result
    End Function
  End Class

  Partial Public Class Brep
    ''' <summary>
    ''' A face on (a copy of) surfaceSource, trimmed by trimSource's trims: each trim point, densified 8 times per
    ''' polygon segment, is taken to 3D on trimSource and pulled back to the closest point of surfaceSource.
    ''' </summary>
    Public Shared Function CreateTrimmedSurface(trimSource As BrepFace, surfaceSource As Surface, tolerance As Double) As Brep
      If trimSource Is Nothing OrElse surfaceSource Is Nothing Then Return Nothing
      Return TrimmedBy(trimSource, surfaceSource, 8,
        Function(p)
          Dim u As Double, v As Double
          If Not surfaceSource.ClosestPoint(trimSource.PointAt(p.X, p.Y), u, v) Then Return New Point2d(Double.NaN, Double.NaN)
          Return New Point2d(u, v)
        End Function)
    End Function

    ''' <summary>A face on (a copy of) surfaceSource with trimSource's UV trims, scaled from its domain onto surfaceSource's domain.</summary>
    Public Shared Function CopyTrimCurves(trimSource As BrepFace, surfaceSource As Surface, tolerance As Double) As Brep
      If trimSource Is Nothing OrElse surfaceSource Is Nothing Then Return Nothing
      Dim su As Interval = trimSource.Domain(0), sv As Interval = trimSource.Domain(1)
      Dim tu As Interval = surfaceSource.Domain(0), tv As Interval = surfaceSource.Domain(1)
      Return TrimmedBy(trimSource, surfaceSource, 1, Function(p) New Point2d(tu.ParameterAt(su.NormalizedParameterAt(p.X)), tv.ParameterAt(sv.NormalizedParameterAt(p.Y))))
    End Function

    ''' <summary>Maps trimSource's loops into surface's UV; Nothing when a loop fails to map or collapses.</summary>
    Private Shared Function TrimmedBy(trimSource As BrepFace, surface As Surface, density As Integer, map As Func(Of Point2d, Point2d)) As Brep
      Dim target As Surface = surface
      Dim face As BrepFace = TryCast(surface, BrepFace)
      If face IsNot Nothing Then target = face.UnderlyingSurface()
      Dim loops As New List(Of List(Of TrimSpec))
      For Each poly As List(Of Point2d) In trimSource.DenseLoops(density)
        Dim uv As List(Of Point2d) = poly.ConvertAll(Function(p) map(p))
        If uv.Exists(Function(p) Not (RhinoMath.IsValidDouble(p.X) AndAlso RhinoMath.IsValidDouble(p.Y))) Then Return Nothing
        uv = BrepTessellation.CleanPolygon(uv)
        If uv.Count < 3 Then Return Nothing
        If Math.Abs(BrepTessellation.SignedArea(uv)) <= 0.000000000001 * Math.Abs(target.Domain(0).Length * target.Domain(1).Length) Then Return Nothing
        uv.Add(uv(0))
        loops.Add(New List(Of TrimSpec) From {New TrimSpec(uv)})
      Next
      If loops.Count = 0 Then Return Nothing
      Dim b As New Brep()
      b.AddFace(target.DuplicateSurface(), loops, trimSource.OrientationIsReversed)
      b.MatchEdges(DefaultTolerance)
      Return b
    End Function
  End Class
End Namespace
