' Stand-in for RhinoCommon (host of Surface Components): the area of the regions bounded by closed planar curves (shoelace on the sample polylines, in each curve's plane). The moment flags are accepted; only area and centroid are computed.
Namespace Rhino.Geometry
  Partial Public Class AreaMassProperties
    Public Property Area As Double
    Public Property AreaError As Double
    Public Property Centroid As Point3d
    Public Property CentroidError As Vector3d

    ''' <summary>Nothing unless every curve is closed and planar. The error is zero for polylines and 1e-5 of the area for sampled curves.</summary>
    Public Shared Function Compute(curves As IEnumerable(Of Curve), area As Boolean, firstMoments As Boolean, secondMoments As Boolean, productMoments As Boolean) As AreaMassProperties
      Dim total As Double = 0, err As Double = 0
      Dim c As New Vector3d(0, 0, 0)
      For Each crv As Curve In curves
        Dim pl As Plane
        If crv Is Nothing OrElse Not crv.IsClosed OrElse Not crv.TryGetPlane(pl, 0.01) Then Return Nothing
        Dim pts As Polyline = Nothing
        Dim exact As Boolean = crv.TryGetPolyline(pts)
        If Not exact Then pts = crv.Sampled()
        Dim a As Double = 0, cu As Double = 0, cv As Double = 0
        Dim u0 As Double, v0 As Double, u1 As Double, v1 As Double
        For i As Integer = 1 To pts.Count - 1
          pl.ClosestParameter(pts(i - 1), u0, v0)
          pl.ClosestParameter(pts(i), u1, v1)
          Dim cross As Double = u0 * v1 - u1 * v0
          a += cross / 2
          cu += (u0 + u1) * cross / 6
          cv += (v0 + v1) * cross / 6
        Next
        If a = 0 Then Continue For
        total += Math.Abs(a)
        err += If(exact, 0, 0.00001 * Math.Abs(a))
        c += Math.Abs(a) * (pl.PointAt(cu / a, cv / a) - Point3d.Origin)
      Next
      Return New AreaMassProperties With {.Area = total, .AreaError = err, .Centroid = If(total > 0, Point3d.Origin + c / total, Point3d.Unset), .CentroidError = Vector3d.Zero}
    End Function
  End Class
End Namespace
