' Stand-in for RhinoCommon (host of Surface Components): curves on Brep faces: Curve.PullToBrepFace and BrepFace.Split by curves.
' Curves go to the face's UV space by closest points at their samples (at least 128), or, traced on the face's own surface (as pulled curves are), by their UV points; they are cut where they cross the seam of a closed surface. Split cuts the face's trim region with Clipper2 along each curve widened to a sliver of 1e-7 of the UV box's size, the slivers united first so that where two meet or cross they cut as one, so piece edges sit within that of the curve. The tolerances are accepted and ignored.
Imports Clipper2Lib

Namespace Rhino.Geometry
  Partial Public MustInherit Class Curve
    ''' <summary>At least 128 parameters along the curve, its own samples included.</summary>
    Private Function PullParameters() As List(Of Double)
      Dim ts As List(Of Double) = SampleParameters()
      Dim k As Integer = Math.Max(1, CInt(Math.Ceiling(128 / Math.Max(1, ts.Count - 1))))
      Dim res As New List(Of Double) From {ts(0)}
      For i As Integer = 1 To ts.Count - 1
        For j As Integer = 1 To k
          res.Add(ts(i - 1) + (ts(i) - ts(i - 1)) * j / k)
        Next
      Next
      Return res
    End Function

    Private Function UVAt(face As Surface, t As Double) As Point2d
      Dim u As Double, v As Double
      face.ClosestPoint(PointAt(t), u, v)
      Return New Point2d(u, v)
    End Function

    ''' <summary>Closest UV points on the face of at least 128 samples along the curve.</summary>
    Friend Function PullToUV(face As Surface) As List(Of Point2d)
      Return PullParameters().Select(Function(t) UVAt(face, t)).ToList()
    End Function

    ''' <summary>The last parameter found, going from inside (where test holds) towards outside (where it fails), at which test holds: 51 halvings.</summary>
    Friend Shared Function Bisect(test As Func(Of Double, Boolean), inside As Double, outside As Double) As Double
      For k As Integer = 0 To 50
        Dim m As Double = 0.5 * (inside + outside)
        If test(m) Then inside = m Else outside = m
      Next
      Return inside
    End Function

    ''' <summary>The curve pulled onto the face: the parts whose closest points fall inside the face's trims (ends found by bisection), traced on its surface.</summary>
    Public Function PullToBrepFace(face As BrepFace, tolerance As Double) As Curve()
      ' On the face: the closest point lies inside the trims, or on them with the curve there too.
      Dim onFace As Func(Of Double, Boolean) =
        Function(t)
          Dim q As Point2d = UVAt(face, t)
          Dim rel As PointFaceRelation = face.IsPointOnFace(q.X, q.Y)
          Return rel = PointFaceRelation.Interior OrElse (rel = PointFaceRelation.Boundary AndAlso PointAt(t).DistanceTo(face.PointAt(q.X, q.Y)) <= Math.Max(tolerance, 0.01))
        End Function
      Dim ts As List(Of Double) = PullParameters()
      Dim ins As List(Of Boolean) = ts.Select(onFace).ToList()
      Dim result As New List(Of Curve)
      Dim i As Integer = 0
      While i < ts.Count
        If Not ins(i) Then i += 1 : Continue While
        Dim j As Integer = i
        While j + 1 < ts.Count AndAlso ins(j + 1)
          j += 1
        End While
        Dim run As New List(Of Point2d)
        If i > 0 Then run.Add(UVAt(face, Bisect(onFace, ts(i), ts(i - 1))))
        For k As Integer = i To j
          run.Add(UVAt(face, ts(k)))
        Next
        If j < ts.Count - 1 Then run.Add(UVAt(face, Bisect(onFace, ts(j), ts(j + 1))))
        For Each piece As List(Of Point2d) In face.SeamPieces(run)
          result.Add(New BrepTraceCurve(face.UnderlyingSurface().DuplicateSurface(), piece))
        Next
        i = j + 1
      End While
      Return result.ToArray()
    End Function
  End Class

  Partial Public Class BrepFace
    ''' <summary>A Brep of the pieces the curves cut the face into, each on the face's surface with its own trims; Nothing when no curve reaches the face.</summary>
    Public Function Split(curves As IEnumerable(Of Curve), tolerance As Double) As Brep
      Dim u As Interval = Domain(0), v As Interval = Domain(1)
      Dim size As Double = Math.Max(Math.Abs(u.Length), Math.Abs(v.Length))
      ' Clipper works on the UV box scaled to unit size.
      Dim toUnit As Func(Of Point2d, PointD) = Function(p) New PointD((p.X - u.Min) / size, (p.Y - v.Min) / size)
      Dim region As New PathsD()
      For Each lp As BrepLoop In Loops
        region.Add(New PathD(lp.Polygon().Select(toUnit)))
      Next
      Dim cuts As New PathsD()
      For Each c As Curve In curves
        If c Is Nothing Then Continue For
        ' A curve across the seam of a closed direction cuts as open pieces.
        Dim traced As BrepTraceCurve = TryCast(c, BrepTraceCurve)
        Dim uv As List(Of Point2d) = If(traced Is Nothing, Nothing, traced.UVOn(UnderlyingSurface()))
        Dim parts As List(Of List(Of Point2d)) = SeamPieces(If(uv, c.PullToUV(Me)))
        Dim closed As Boolean = c.IsClosed AndAlso parts.Count = 1 AndAlso Math.Abs(parts(0)(0).X - parts(0).Last().X) + Math.Abs(parts(0)(0).Y - parts(0).Last().Y) <= 0.000000001 * size
        For Each piece As List(Of Point2d) In parts
          Dim path As New PathD(piece.Select(toUnit))
          If closed Then
            path.RemoveAt(path.Count - 1)
          ElseIf path.Count > 1 Then
            ' Open ends are carried 1e-4 further, so a curve ending on the trim still cuts through it.
            path.Insert(0, Extend(path(1), path(0)))
            path.Add(Extend(path(path.Count - 2), path(path.Count - 1)))
          End If
          cuts.AddRange(Clipper.InflatePaths(New PathsD From {path}, 5.0E-08, JoinType.Miter, If(closed, EndType.Joined, EndType.Butt), 2.0, 8))
        Next
      Next
      If cuts.Count = 0 Then Return Nothing
      ' Slivers that overlap where two pieces of a cut meet stay one cut.
      Dim pieces As PathsD = Clipper.Difference(region, Clipper.Union(cuts, New PathsD(), FillRule.NonZero, 8), FillRule.EvenOdd, 8)
      Dim outers As List(Of PathD) = pieces.Where(Function(p) Clipper.Area(p) > 1.0E-09).ToList()
      If outers.Count = 0 Then Return Nothing
      Dim groups As List(Of List(Of PathD)) = outers.Select(Function(o) New List(Of PathD) From {o}).ToList()
      For Each hole As PathD In pieces.Where(Function(p) Clipper.Area(p) < -1.0E-09)
        Dim h As PathD = hole
        Dim owner As List(Of PathD) = groups.Where(Function(l) Clipper.PointInPolygon(h(0), l(0), 8) <> PointInPolygonResult.IsOutside).OrderBy(Function(l) Clipper.Area(l(0))).FirstOrDefault()
        If owner IsNot Nothing Then owner.Add(h)
      Next
      Dim result As New Brep()
      For Each piece As List(Of PathD) In groups
        Dim specs As New List(Of List(Of Brep.TrimSpec))
        For Each path As PathD In piece
          Dim pts As List(Of Point2d) = path.Select(Function(p) New Point2d(u.Min + p.x * size, v.Min + p.y * size)).ToList()
          pts.Add(pts(0))
          specs.Add(New List(Of Brep.TrimSpec) From {New Brep.TrimSpec(pts)})
        Next
        result.AddFace(UnderlyingSurface().DuplicateSurface(), specs, OrientationIsReversed)
      Next
      Return result
    End Function

    ''' <summary>A UV polyline cut where it jumps across the seam of a closed direction: each piece ends on the seam's one side and the next starts on the other; pieces shorter than 1e-9 of the domain are dropped.</summary>
    Friend Function SeamPieces(uv As List(Of Point2d)) As List(Of List(Of Point2d))
      Dim pu As Double = Period(0), pv As Double = Period(1)
      Dim pieces As New List(Of List(Of Point2d)) From {New List(Of Point2d) From {uv(0)}}
      For i As Integer = 1 To uv.Count - 1
        Dim a As Point2d = uv(i - 1), b As Point2d = uv(i)
        Dim su As Double = If(pu > 0 AndAlso Math.Abs(b.X - a.X) > 0.5 * pu, Math.Sign(a.X - b.X) * pu, 0.0)
        Dim sv As Double = If(pv > 0 AndAlso Math.Abs(b.Y - a.Y) > 0.5 * pv, Math.Sign(a.Y - b.Y) * pv, 0.0)
        If su <> 0 OrElse sv <> 0 Then
          ' Where the segment from a to b's copy on a's side meets the domain's edge.
          Dim e As New Point2d(b.X + su, b.Y + sv)
          Dim f As Double = If(su <> 0, (If(su > 0, Domain(0).Max, Domain(0).Min) - a.X) / (e.X - a.X), (If(sv > 0, Domain(1).Max, Domain(1).Min) - a.Y) / (e.Y - a.Y))
          Dim c As New Point2d(a.X + f * (e.X - a.X), a.Y + f * (e.Y - a.Y))
          pieces.Last().Add(c)
          pieces.Add(New List(Of Point2d) From {New Point2d(c.X - su, c.Y - sv)})
        End If
        pieces.Last().Add(b)
      Next
      Dim tiny As Double = 0.000000001 * (Math.Abs(Domain(0).Length) + Math.Abs(Domain(1).Length))
      Return pieces.Where(Function(piece) piece.Exists(Function(q) Math.Abs(q.X - piece(0).X) + Math.Abs(q.Y - piece(0).Y) > tiny)).ToList()
    End Function

    Private Shared Function Extend(a As PointD, b As PointD) As PointD
      Dim dx As Double = b.x - a.x, dy As Double = b.y - a.y, l As Double = Math.Sqrt(dx * dx + dy * dy)
      If l = 0 Then Return b
      Return New PointD(b.x + 0.0001 * dx / l, b.y + 0.0001 * dy / l)
    End Function
  End Class
End Namespace
