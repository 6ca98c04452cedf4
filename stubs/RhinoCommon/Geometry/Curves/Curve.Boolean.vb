' Stand-in for RhinoCommon (host of Surface Components): planar region booleans of closed curves, done by Clipper2 on the curves' sample polylines in the plane of the first curve. Results are closed PolylineCurves; the tolerance only decides planarity.
Imports Clipper2Lib

Namespace Rhino.Geometry
  Partial Public MustInherit Class Curve
    Private Const ClipperDigits As Integer = 8

    ''' <summary>The region booleans' common work: all curves closed and in one plane, else Nothing.</summary>
    Private Shared Function RegionBoolean(op As ClipType, a As IEnumerable(Of Curve), b As IEnumerable(Of Curve), tolerance As Double) As Curve()
      Dim all As List(Of Curve) = a.Concat(b).ToList()
      If all.Count = 0 OrElse all.Any(Function(c) c Is Nothing OrElse Not c.IsClosed) Then Return Nothing
      Dim plane As Plane
      If Not all(0).TryGetPlane(plane, tolerance) Then Return Nothing
      If all.Any(Function(c) Not c.IsInPlane(plane, tolerance)) Then Return Nothing
      Dim subject As PathsD = ToPaths(a, plane), clip As PathsD = ToPaths(b, plane)
      Dim res As PathsD = Clipper.BooleanOp(op, subject, clip, FillRule.NonZero, ClipperDigits)
      Dim curves As New List(Of Curve)
      For Each path As PathD In res
        If path.Count < 3 Then Continue For
        Dim pl As New Polyline(path.Count + 1)
        For Each p As PointD In path
          pl.Add(plane.PointAt(p.x, p.y))
        Next
        pl.Add(pl(0))
        curves.Add(New PolylineCurve(pl))
      Next
      Return curves.ToArray()
    End Function

    ''' <summary>Each curve's samples in plane coordinates, turned anticlockwise so overlaps add up.</summary>
    Private Shared Function ToPaths(curves As IEnumerable(Of Curve), plane As Plane) As PathsD
      Dim paths As New PathsD()
      For Each c As Curve In curves
        Dim path As New PathD()
        Dim pl As Polyline = c.Sampled()
        For i As Integer = 0 To pl.Count - 2
          Dim u As Double, v As Double
          plane.ClosestParameter(pl(i), u, v)
          path.Add(New PointD(u, v))
        Next
        If Clipper.Area(path) < 0 Then path.Reverse()
        paths.Add(path)
      Next
      Return paths
    End Function

    Public Shared Function CreateBooleanUnion(curves As IEnumerable(Of Curve), tolerance As Double) As Curve()
      Return RegionBoolean(ClipType.Union, curves, New Curve() {}, tolerance)
    End Function

    Public Shared Function CreateBooleanIntersection(curveA As Curve, curveB As Curve, tolerance As Double) As Curve()
      Return RegionBoolean(ClipType.Intersection, {curveA}, {curveB}, tolerance)
    End Function

    Public Shared Function CreateBooleanDifference(curveA As Curve, curveB As Curve, tolerance As Double) As Curve()
      Return RegionBoolean(ClipType.Difference, {curveA}, {curveB}, tolerance)
    End Function
  End Class
End Namespace
