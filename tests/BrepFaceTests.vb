Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit
Imports AC = SurfaceComponents.AnalysisComponents
Imports SC = SurfaceComponents.SurfaceComponents

''' <summary>Brep faces split at creases only, coplanar faces merged, straight edges on curved faces, edges shared by three faces.</summary>
Public Class BrepFaceTests
  Private Shared Function Line(x0 As Double, y0 As Double, z0 As Double, x1 As Double, y1 As Double, z1 As Double) As LineCurve
    Return New LineCurve(New Point3d(x0, y0, z0), New Point3d(x1, y1, z1))
  End Function

  ''' <summary>
  ''' The values are x, y pairs at z = 0, so an odd count runs past the array at xy(i + 1); the
  ''' first point is appended again to close the polyline.
  ''' </summary>
  Private Shared Function Poly(ParamArray xy As Double()) As PolylineCurve
    Dim pts As New List(Of Point3d)
    For i As Integer = 0 To xy.Length - 1 Step 2
      pts.Add(New Point3d(xy(i), xy(i + 1), 0))
    Next
    pts.Add(pts(0))
    Return New PolylineCurve(pts)
  End Function

  ''' <summary>A Volume and an Area component wired to the output.</summary>
  Private Shared Function Measure(host As Host, source As IGH_Component, index As Integer) As IGH_Component()
    Dim volume = host.Place(Of AC.Component_VolumeProperties)()
    Dim area = host.Place(Of AC.Component_AreaProperties)()
    ' Both components read the same output, and callers rely on the order returned: m(0) is the
    ' volume, m(1) the area.
    volume.Params.Input(0).AddSource(source.Params.Output(index))
    area.Params.Input(0).AddSource(source.Params.Output(index))
    Return {volume, area}
  End Function

  <Fact>
  Public Sub SmoothFacesAlongPolesAndCollapsedEdgesStayWhole()
    Dim host As New Host()
    ' Three lines closing the right triangle (0,0), (1,0), (0,1) give an edge surface with only
    ' three sides, so one side of a four-sided domain has to collapse.
    Dim edge = host.Place(Of SC.Component_EdgeSurface)()
    host.Feed(edge, 0, Line(0, 0, 0, 1, 0, 0))
    host.Feed(edge, 1, Line(1, 0, 0, 0, 1, 0))
    host.Feed(edge, 2, Line(0, 1, 0, 0, 0, 0))
    Dim cone = host.Place(Of SC.Component_ExtrudeToPoint)()
    ' Extruding the unit circle to the apex (0,0,2) gives a cone whose apex is a single pole
    ' point.
    host.Feed(cone, 0, New ArcCurve(New Circle(Plane.WorldXY, 1)))
    host.Feed(cone, 1, New Point3d(0, 0, 2))
    Dim loft = host.Place(Of SC.Component_LoftSurface)()
    ' The first section is a zero-length line at (0,0,2), so the loft runs from a point out to the
    ' unit circle.
    host.Feed(loft, 0, Line(0, 0, 2, 0, 0, 2), New ArcCurve(New Circle(Plane.WorldXY, 1)))
    Dim ball = host.Place(Of SC.Component_RevSurface)()
    ' The plane's X axis is -Z and its Y axis is X, so the half circle from 0 to pi runs from
    ' (0,0,-1) through (1,0,0) to (0,0,1); revolved about the Z axis it is a unit sphere with a
    ' pole at each end.
    host.Feed(ball, 0, New ArcCurve(New Circle(New Plane(Point3d.Origin, -Vector3d.ZAxis, Vector3d.XAxis), 1), New Interval(0, Math.PI)))
    host.Feed(ball, 1, New Line(New Point3d(0, 0, -1), New Point3d(0, 0, 1)))
    Dim pyramid = host.Place(Of SC.Component_ExtrudeToPoint)()
    ' A 2 x 2 square face taken to the apex (1,1,3) is a pyramid of height 3: volume 4 x 3 / 3 =
    ' 4; each side triangle has base 2 and slant height sqrt(3² + 1²) = sqrt(10), so the area is 4
    ' + 4 sqrt(10).
    host.Feed(pyramid, 0, Brep.CreatePlanarBreps(Poly(0, 0, 2, 0, 2, 2, 0, 2))(0))
    host.Feed(pyramid, 1, New Point3d(1, 1, 3))
    Dim m = Measure(host, pyramid, 0)
    host.Solve()
    ' Each smooth shape must come out as one face, with no split at its poles or its collapsed
    ' side.
    For Each c In {edge, cone, loft, ball}
      Assert.Equal(1, Host.Output(Of Brep)(c, 0).Single().Faces.Count)
    Next
    Assert.True(Host.Output(Of Brep)(pyramid, 0).Single().IsSolid)
    Assert.Equal(4.0, Host.Output(Of Double)(m(0), 0).Single(), 6)
    Assert.Equal(4 + 4 * Math.Sqrt(10), Host.Output(Of Double)(m(1), 0).Single(), 6)
  End Sub

  <Fact>
  Public Sub KinkBetweenSampleStationsSplitsTheLoft()
    Dim host As New Host()
    Dim options = host.Place(Of SC.Component_LoftOptions)()
    host.Feed(options, 0, True)
    host.Feed(options, 4, 3)
    Dim loft = host.Place(Of SC.Component_LoftSurface)()
    ' The three unit lines stand over (0,0), (2,0) and (0,2), so the loft turns sharply at each of
    ' them.
    host.Feed(loft, 0, Line(0, 0, 0, 0, 0, 1), Line(2, 0, 0, 2, 0, 1), Line(0, 2, 0, 0, 2, 1))
    loft.Params.Input(1).AddSource(options.Params.Output(0))
    Dim m = Measure(host, loft, 0)
    host.Solve()
    Dim b As Brep = Host.Output(Of Brep)(loft, 0).Single()
    ' Three faces and an area of 4 + 2 sqrt(2) match the triangle's perimeter 2 + 2 sqrt(2) + 2
    ' times height 1, so the loft must also close from the third line back to the first; a maximum
    ' X of 2 shows no face bulges past the line at x = 2.
    Assert.Equal(3, b.Faces.Count)
    Assert.Equal(2.0, b.GetBoundingBox(True).Max.X, 4)
    Assert.Equal(4 + 2 * Math.Sqrt(2), Host.Output(Of Double)(m(1), 0).Single(), 4)
  End Sub

  <Fact>
  Public Sub SplitWallOfSolidStaysJoinedToItsCaps()
    Dim host As New Host()
    Dim cap = host.Place(Of SC.Component_CapPlanarHoles)()
    ' A 1 x 2 rectangle extruded by 3: four walls plus two caps make six faces and a volume of 1 x
    ' 2 x 3 = 6.
    host.Feed(cap, 0, Surface.CreateExtrusion(Poly(0, 0, 1, 0, 1, 2, 0, 2), New Vector3d(0, 0, 3)).ToBrep())
    Dim m = Measure(host, cap, 0)
    host.Solve()
    Dim b As Brep = Host.Output(Of Brep)(cap, 0).Single()
    Assert.True(b.IsSolid)
    Assert.Equal(6, b.Faces.Count)
    Assert.Equal(6.0, Host.Output(Of Double)(m(0), 0).Single(), 6)
  End Sub

  <Fact>
  Public Sub CoplanarTrianglesMerge()
    Dim host As New Host()
    Dim patch = host.Place(Of SC.Component_FragmentPatch)()
    ' The L shape is the 2 x 2 square less its 1 x 1 corner, area 3, and its triangles must end up
    ' as one face.
    host.Feed(patch, 0, Poly(0, 0, 2, 0, 2, 1, 1, 1, 1, 2, 0, 2))
    Dim m = Measure(host, patch, 0)
    host.Solve()
    Assert.Equal(1, Host.Output(Of Brep)(patch, 0).Single().Faces.Count)
    Assert.Equal(3.0, Host.Output(Of Double)(m(1), 0).Single(), 6)
  End Sub

  <Fact>
  Public Sub StraightEdgesOfCurvedFacesAreCapped()
    Dim host As New Host()
    Dim corners As Point3d() = {New Point3d(0, 0, 0), New Point3d(1, 0, 0), New Point3d(1, 1, 0), New Point3d(0, 1, 0)}
    ' Heights alternate around the square, so each wall is a flat vertical quad while the top
    ' corners (0,0,1), (1,0,1.5), (1,1,1), (0,1,1.5) do not lie in one plane.
    Dim heights As Double() = {1, 1.5, 1, 1.5}
    Dim join = host.Place(Of SC.Component_BrepJoin)()
    Dim walls As New List(Of Object)
    For i As Integer = 0 To 3
      Dim a As Point3d = corners(i), b As Point3d = corners((i + 1) Mod 4)
      Dim wall = host.Place(Of SC.Component_4PointSurface)()
      host.Feed(wall, 0, a)
      host.Feed(wall, 1, b)
      host.Feed(wall, 2, New Point3d(b.X, b.Y, heights((i + 1) Mod 4)))
      host.Feed(wall, 3, New Point3d(a.X, a.Y, heights(i)))
      join.Params.Input(0).AddSource(wall.Params.Output(0))
    Next
    Dim capWalls = host.Place(Of SC.Component_CapHoles)()
    capWalls.Params.Input(0).AddSource(join.Params.Output(0))
    Dim saddle = host.Place(Of SC.Component_4PointSurface)()
    host.Feed(saddle, 0, corners(0))
    host.Feed(saddle, 1, corners(1))
    ' The bilinear patch through these four corners is z = x·y, whose four boundary edges are all
    ' straight lines.
    host.Feed(saddle, 2, New Point3d(1, 1, 1))
    host.Feed(saddle, 3, corners(3))
    Dim capSaddle = host.Place(Of SC.Component_CapHoles)()
    capSaddle.Params.Input(0).AddSource(saddle.Params.Output(0))
    Dim m1 = Measure(host, capWalls, 0), m2 = Measure(host, capSaddle, 0)
    host.Solve()
    ' Two holes are capped: the flat bottom square and the skew top.
    Assert.Equal(2, Host.Output(Of Integer)(capWalls, 1).Single())
    Assert.True(Host.Output(Of Boolean)(capWalls, 2).Single())
    Dim v As Double = Host.Output(Of Double)(m1(0), 0).Single()
    ' Either split of the skew top into two flat triangles is accepted: along the diagonal at
    ' height 1 each triangle averages 3.5/3 over area 0.5, giving 7/6; along the diagonal at
    ' height 1.5 they average 4/3, giving 4/3.
    Assert.True(Math.Abs(v - 7 / 6.0) < 0.0001 OrElse Math.Abs(v - 4 / 3.0) < 0.0001, $"volume {v}")
    Assert.Equal(1, Host.Output(Of Integer)(capSaddle, 1).Single())
    Assert.True(Host.Output(Of Boolean)(capSaddle, 2).Single())
    ' Capping z = x·y with two flat triangles leaves 1/24 under each triangle on either diagonal,
    ' 1/12 in all.
    Assert.Equal(1 / 12.0, Host.Output(Of Double)(m2(0), 0).Single(), 4)
  End Sub

  <Fact>
  Public Sub ThreeFinsJoinAtOneNonManifoldEdge()
    Dim host As New Host()
    Dim join = host.Place(Of SC.Component_BrepJoin)()
    Dim fins As New List(Of Object)
    ' The third direction is (-1,-1,0) scaled to unit length, so all three fins are unit squares
    ' standing on the origin and meeting along the vertical segment to (0,0,1).
    For Each d As Vector3d In {Vector3d.XAxis, Vector3d.YAxis, New Vector3d(-1, -1, 0) / Math.Sqrt(2)}
      fins.Add(Brep.CreateFromCornerPoints(Point3d.Origin, New Point3d(d), New Point3d(d.X, d.Y, 1), New Point3d(0, 0, 1), 0.01))
    Next
    host.Feed(join, 0, fins.ToArray())
    Dim edges = host.Place(Of AC.Component_BRepEdges)()
    edges.Params.Input(0).AddSource(join.Params.Output(0))
    host.Solve()
    Assert.Single(Host.Output(join, 0))
    ' Nine edges are the three outer edges of each fin; output 1 stays empty and the hinge, shared
    ' by all three fins, is the only curve in output 2.
    Assert.Equal(9, Host.Output(edges, 0).Count)
    Assert.Empty(Host.Output(edges, 1))
    Dim hinge As Curve = Host.Output(Of Curve)(edges, 2).Single()
    Dim ends As Point3d() = {hinge.PointAtStart, hinge.PointAtEnd}
    Assert.Contains(Point3d.Origin, ends)
    Assert.Contains(New Point3d(0, 0, 1), ends)
  End Sub
End Class
