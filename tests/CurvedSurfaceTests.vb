Imports Rhino.Geometry
Imports Xunit
Imports AC = SurfaceComponents.AnalysisComponents
Imports SC = SurfaceComponents.SolidComponents
Imports Prim = SurfaceComponents.PrimitiveComponents
Imports Srf = SurfaceComponents.SurfaceComponents

''' <summary>Closest points, edge derivatives, seams and overlaps on spheres and cylinders, to the 1e-6 that exact evaluation allows.</summary>
Public Class CurvedSurfaceTests
  Private Shared Sub Near(expected As Point3d, actual As Point3d, Optional tolerance As Double = 0.000001)
    Assert.True(expected.DistanceTo(actual) <= tolerance, String.Format("expected {0},{1},{2}, got {3},{4},{5}", expected.X, expected.Y, expected.Z, actual.X, actual.Y, actual.Z))
  End Sub

  Private Shared Sub Near(expected As Vector3d, actual As Vector3d)
    Near(Point3d.Origin + expected, Point3d.Origin + actual)
  End Sub

  Private Shared Function Ball(r As Double) As Surface
    Return New Sphere(Plane.WorldXY, r).ToNurbsSurface()
  End Function

  ''' <summary>Sphere 4Pt through the points at r along +X, +Y, +Z and -X from centre c.</summary>
  Private Shared Function Sphere4Pt(host As Host, c As Point3d, r As Double) As Prim.Component_Sphere4Pt
    Dim fit = host.Place(Of Prim.Component_Sphere4Pt)()
    host.Feed(fit, 0, c + r * Vector3d.XAxis) : host.Feed(fit, 1, c + r * Vector3d.YAxis)
    host.Feed(fit, 2, c + r * Vector3d.ZAxis) : host.Feed(fit, 3, c - r * Vector3d.XAxis)
    Return fit
  End Function

  ''' <summary>Brep Closest Point (and its obsolete form) on the Sphere 4Pt sphere of radius 2, Surface Closest Point on a sphere of radius 5: the foot is r·p/|p|, the distance ||p| - r|, the normal p/|p|.</summary>
  <Fact>
  Public Sub ClosestPointsOnSpheresAreExact()
    Dim host As New Host()
    Dim fit = Sphere4Pt(host, Point3d.Origin, 2)
    Dim cp = host.Place(Of AC.Component_BRepClosestPoint)()
    Dim old = host.Place(Of AC.Component_BRepClosestPoint_OBSOLETE)()
    Dim srf = host.Place(Of AC.Component_SurfaceClosestPoint)()
    Dim small As Point3d() = {New Point3d(3, 4, 0), New Point3d(3, 1, 2), New Point3d(0.5, 0, 0)}
    Dim large As Point3d() = {New Point3d(3, 4, 12), New Point3d(1, -2, 3), New Point3d(-4, 0.5, -1)}
    For Each c In {DirectCast(cp, Grasshopper.Kernel.IGH_Component), old}
      host.Feed(c, 0, small.Cast(Of Object).ToArray())
      c.Params.Input(1).AddSource(fit.Params.Output(2))
    Next
    host.Feed(srf, 0, large.Cast(Of Object).ToArray())
    host.Feed(srf, 1, Ball(5))
    host.Solve()
    For i As Integer = 0 To 2
      Dim p As Vector3d = New Vector3d(small(i))
      Near(Point3d.Origin + 2 * p / p.Length, Host.Output(Of Point3d)(cp, 0)(i))
      Near(Point3d.Origin + 2 * p / p.Length, Host.Output(Of Point3d)(old, 0)(i))
      Near(p / p.Length, Host.Output(Of Vector3d)(cp, 1)(i))
      Assert.Equal(Math.Abs(p.Length - 2), Host.Output(Of Double)(cp, 2)(i), 6)
      Dim q As Vector3d = New Vector3d(large(i))
      Near(Point3d.Origin + 5 * q / q.Length, Host.Output(Of Point3d)(srf, 0)(i))
      Assert.Equal(Math.Abs(q.Length - 5), Host.Output(Of Double)(srf, 2)(i), 6)
    Next
    Assert.Equal(8.0, Host.Output(Of Double)(srf, 2)(0), 6)
  End Sub

  ''' <summary>Evaluate Surface at the edge u = 0 of a sphere of radius 5 gives the radial normal; Offset Surface of a cylinder of radius 1 by 0.5 lies at radius 1.5 up to its seam, which stays closed.</summary>
  <Fact>
  Public Sub DerivativesAtDomainEdgeAreOneSided()
    Dim host As New Host()
    Dim eval = host.Place(Of AC.Component_EvaluateSurface)()
    host.Feed(eval, 0, Ball(5))
    host.Feed(eval, 1, New Point3d(0, 0.3, 0), New Point3d(2 * Math.PI, -Math.PI / 2 + 0.2, 0))
    Dim offset = host.Place(Of Srf.Component_OffsetSurface)()
    host.Feed(offset, 0, New Cylinder(New Circle(Plane.WorldXY, 1), 2).ToNurbsSurface())
    host.Feed(offset, 1, 0.5)
    host.Solve()
    For i As Integer = 0 To 1
      Dim p As Point3d = Host.Output(Of Point3d)(eval, 0)(i)
      Near((p - Point3d.Origin) / 5, Host.Output(Of Vector3d)(eval, 1)(i))
    Next
    Dim face As BrepFace = Host.Output(Of Brep)(offset, 0).Single().Faces.First()
    For Each v As Double In {0.0, 1.0, 2.0}
      Near(New Point3d(1.5, 0, v), face.PointAt(0, v))
      Near(New Point3d(1.5, 0, v), face.PointAt(2 * Math.PI, v))
    Next
  End Sub

  ''' <summary>Surface Split of a cylinder (radius 2, height 10) by an octagon round it at z = 4, and of a sphere of radius 5 by its equator: pieces of 16 pi and 24 pi, and two halves of 50 pi.</summary>
  <Fact>
  Public Sub SplitAcrossTheSeam()
    Dim host As New Host()
    Dim octagon As New List(Of Point3d)
    For k As Integer = 0 To 8
      octagon.Add(New Point3d(3 * Math.Cos(k * Math.PI / 4), 3 * Math.Sin(k * Math.PI / 4), 4))
    Next
    Dim tube = host.Place(Of SC.Component_SurfaceCurveSplit)()
    host.Feed(tube, 0, New Cylinder(New Circle(Plane.WorldXY, 2), 10).ToNurbsSurface())
    host.Feed(tube, 1, New PolylineCurve(octagon))
    Dim globe = host.Place(Of SC.Component_SurfaceCurveSplit)()
    host.Feed(globe, 0, Ball(5))
    host.Feed(globe, 1, New Circle(Plane.WorldXY, 5))
    host.Solve()
    Dim expected As Double()() = {New Double() {16 * Math.PI, 24 * Math.PI}, New Double() {50 * Math.PI, 50 * Math.PI}}
    For k As Integer = 0 To 1
      Dim areas = Host.Output(Of Brep)({tube, globe}(k), 0).Select(Function(b) AreaMassProperties.Compute(b).Area).OrderBy(Function(a) a).ToList()
      Assert.Equal(2, areas.Count)
      For i As Integer = 0 To 1
        Assert.Equal(expected(k)(i), areas(i), 0.001 * expected(k)(i))
      Next
    Next
  End Sub

  ''' <summary>Surface | Curve of a sphere of radius 5 and the circle z = 3 of radius 4 lying on it: one overlap of length 8 pi; and the line z = 4.99 over its top, close to the tessellation's cap: two hits, no overlap.</summary>
  <Fact>
  Public Sub CurvesOnAndAcrossSphere()
    Dim host As New Host()
    Dim c = host.Place(Of SC.Component_SurfaceCurveIntersect)()
    host.Feed(c, 0, Ball(5))
    host.Feed(c, 1, New Circle(New Plane(New Point3d(0, 0, 3), Vector3d.ZAxis), 4))
    Dim cap = host.Place(Of SC.Component_SurfaceCurveIntersect)()
    host.Feed(cap, 0, Ball(5))
    host.Feed(cap, 1, New LineCurve(New Point3d(-6, 0, 4.99), New Point3d(6, 0, 4.99)))
    host.Solve()
    Dim overlap As Curve = Host.Output(Of Curve)(c, 0).Single()
    Assert.Equal(8 * Math.PI, overlap.GetLength(), 0.001 * 8 * Math.PI)
    Assert.Empty(Host.Output(cap, 0))
    Dim x As Double = Math.Sqrt(25 - 4.99 * 4.99), hits = Host.Output(Of Point3d)(cap, 1)
    Assert.Equal(2, hits.Count)
    Near(New Point3d(-x, 0, 4.99), hits(0))
    Near(New Point3d(x, 0, 4.99), hits(1))
  End Sub

  ''' <summary>
  ''' On the Sphere 4Pt sphere of centre (1,2,3), radius 3, at its poles (v = pi/2 and -pi/2, several u): Evaluate Surface
  ''' (and its obsolete form) gives the normals +Z and -Z, Offset Surface by 1 the points (1,2,7) and (1,2,-1), Surface
  ''' Curvature G = 1/9 and M = -1/3; Surface | Curve and Brep | Curve of the axis hit both poles, normals -Z and +Z.
  ''' </summary>
  <Fact>
  Public Sub SpherePolesHaveNormalsAndCurvature()
    Dim host As New Host()
    Dim fit = Sphere4Pt(host, New Point3d(1, 2, 3), 3)
    Dim uvs As Object() = {New Point3d(1, Math.PI / 2, 0), New Point3d(0, -Math.PI / 2, 0), New Point3d(4, Math.PI / 2, 0), New Point3d(2.5, -Math.PI / 2, 0), New Point3d(2 * Math.PI, Math.PI / 2, 0)}
    Dim up As Vector3d() = {Vector3d.ZAxis, -Vector3d.ZAxis, Vector3d.ZAxis, -Vector3d.ZAxis, Vector3d.ZAxis}
    Dim eval = host.Place(Of AC.Component_EvaluateSurface)()
    Dim old = host.Place(Of AC.Component_EvaluateSurface_OBSOLETE)()
    Dim curv = host.Place(Of AC.Component_SurfaceCurvature)()
    For Each c In {DirectCast(eval, Grasshopper.Kernel.IGH_Component), old, curv}
      c.Params.Input(0).AddSource(fit.Params.Output(2))
      host.Feed(c, 1, uvs)
    Next
    Dim offset = host.Place(Of Srf.Component_OffsetSurface)()
    offset.Params.Input(0).AddSource(fit.Params.Output(2))
    host.Feed(offset, 1, 1.0)
    Dim axis As New LineCurve(New Point3d(1, 2, -2), New Point3d(1, 2, 8))
    Dim srf = host.Place(Of SC.Component_SurfaceCurveIntersect)()
    Dim brp = host.Place(Of SC.Component_BRepCurveIntersect)()
    For Each c In {DirectCast(srf, Grasshopper.Kernel.IGH_Component), brp}
      c.Params.Input(0).AddSource(fit.Params.Output(2))
      host.Feed(c, 1, axis)
    Next
    host.Solve()
    Dim face As BrepFace = Host.Output(Of Brep)(offset, 0).Single().Faces.First()
    For i As Integer = 0 To 4
      Near(up(i), Host.Output(Of Vector3d)(eval, 1)(i))
      Near(up(i), Host.Output(Of Vector3d)(old, 1)(i))
      Near(up(i), Host.Output(Of Plane)(curv, 0)(i).ZAxis)
      Near(New Point3d(1, 2, 3) + 4 * up(i), face.PointAt(uvs(i).X, uvs(i).Y))
      Assert.Equal(1 / 9.0, Host.Output(Of Double)(curv, 1)(i), 6)
      Assert.Equal(-1 / 3.0, Host.Output(Of Double)(curv, 2)(i), 6)
    Next
    For Each c In {DirectCast(srf, Grasshopper.Kernel.IGH_Component), brp}
      Dim hits = Host.Output(Of Point3d)(c, 1)
      Assert.Equal(2, hits.Count)
      Near(New Point3d(1, 2, 0), hits(0))
      Near(New Point3d(1, 2, 6), hits(1))
    Next
    Near(-Vector3d.ZAxis, Host.Output(Of Vector3d)(srf, 3)(0))
    Near(Vector3d.ZAxis, Host.Output(Of Vector3d)(srf, 3)(1))
  End Sub
End Class
