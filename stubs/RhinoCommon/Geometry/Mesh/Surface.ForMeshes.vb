' Stand-in for RhinoCommon (host of Surface Components): the surface curve through UV points that Mesh Surface fits; the points are joined by straight UV segments (the tolerance is ignored).
Namespace Rhino.Geometry
  Partial Public MustInherit Class Surface
    Public Function InterpolatedCurveOnSurfaceUV(points As IEnumerable(Of Point2d), tolerance As Double) As Curve
      Dim uv As List(Of Point2d) = points.ToList()
      If uv.Count < 2 Then Return Nothing
      Return New BrepTraceCurve(Me, uv)
    End Function
  End Class
End Namespace
