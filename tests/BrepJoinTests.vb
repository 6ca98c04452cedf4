Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit
Imports AC = SurfaceComponents.AnalysisComponents
Imports PC = SurfaceComponents.PrimitiveComponents
Imports SC = SurfaceComponents.SurfaceComponents
Imports SO = SurfaceComponents.SolidComponents

''' <summary>Breps of polygons whose corners fall anywhere in their domains: creases, joins along long edges, Boundary Volume's cells.</summary>
Public Class BrepJoinTests
  ''' <summary>A closed polyline through the points (x, y pairs) at height z.</summary>
  Private Shared Function Poly(z As Double, ParamArray xy As Double()) As PolylineCurve
    ' An odd count of values runs past the array at xy(i + 1); the first point is appended to
    ' close the loop.
    Dim pts As New List(Of Point3d)
    For i As Integer = 0 To xy.Length - 1 Step 2
      pts.Add(New Point3d(xy(i), xy(i + 1), z))
    Next
    pts.Add(pts(0))
    Return New PolylineCurve(pts)
  End Function

  ''' <summary>The pentagon P, area 11.75, at height z.</summary>
  Private Shared Function Penta(Optional z As Double = 0) As PolylineCurve
    ' By the shoelace sum, 0 + 6 + 11 + 6.5 + 0 = 23.5, halved to 11.75; extruded by 2 it gives
    ' the 23.5 volumes asserted below.
    Return Poly(z, 0, 0, 3, 0, 4, 2, 1.5, 3.5, -1, 2)
  End Function

  ''' <summary>
  ''' Each source's first output feeds the new component's first input, in the order given; with no
  ''' sources the component is only placed, to be fed by hand.
  ''' </summary>
  Private Shared Function Wire(Of T As {IGH_Component, New})(host As Host, ParamArray sources As IGH_Component()) As T
    Dim c As T = host.Place(Of T)()
    For Each s As IGH_Component In sources
      c.Params.Input(0).AddSource(s.Params.Output(0))
    Next
    Return c
  End Function

  Private Shared Function Extrude(host As Host, base As Object, Optional source As IGH_Component = Nothing) As IGH_Component
    Dim c = host.Place(Of SC.Component_Extrude)()
    If source Is Nothing Then host.Feed(c, 0, base) Else c.Params.Input(0).AddSource(source.Params.Output(0))
    ' Every extrusion here is 2 along Z, so each prism's volume is twice its base area.
    host.Feed(c, 1, New Vector3d(0, 0, 2))
    Return c
  End Function

  <Fact>
  Public Sub ExtrusionsOfPolygonsCreaseOnTheirCorners()
    Dim host As New Host()
    Dim walls = Extrude(host, Penta())
    ' A triangle with corners (0,0), (3,0), (1,2.5), expected below as three faces.
    Dim triangle = Extrude(host, Poly(0, 0, 0, 3, 0, 1, 2.5))
    Dim parts = Wire(Of AC.Component_DeconstructBrep)(host, walls), tparts = Wire(Of AC.Component_DeconstructBrep)(host, triangle)
    ' The 3 x 3 square started mid-side, capped, with the box [1,5] x [1,2] x [1,3]: 18 + 8 - 2.
    Dim square As New PolylineCurve({New Point3d(1.5, 0, 0), New Point3d(3, 0, 0), New Point3d(3, 3, 0), New Point3d(0, 3, 0), New Point3d(0, 0, 0), New Point3d(1.5, 0, 0)})
    ' The square is extruded, capped and then unioned with the box fed to the same input.
    Dim union = Wire(Of SO.Component_BooleanUnion)(host, Wire(Of SC.Component_CapPlanarHoles)(host, Extrude(host, square)))
    ' The overlap with the 3 x 3 x 2 prism is [1,3] x [1,2] x [1,2], the 2 taken from 18 + 8.
    host.Feed(union, 0, Brep.CreateFromBox(New BoundingBox(New Point3d(1, 1, 1), New Point3d(5, 2, 3))))
    ' P's prism less the box [2,5] x [1,5] x [-1,1]: 23.5 - 2.95.
    Dim diff = Wire(Of SO.Component_BooleanDifference)(host, Wire(Of SC.Component_CapPlanarHoles)(host, walls))
    ' Within x ≥ 2 and y ≥ 1 the pentagon covers 1.75 for y from 1 to 2 and a triangle of 1.2
    ' above that, 2.95 in all, and the box meets the prism only for z from 0 to 1.
    host.Feed(diff, 1, Brep.CreateFromBox(New BoundingBox(New Point3d(2, 1, -1), New Point3d(5, 5, 1))))
    Dim vu = Wire(Of AC.Component_VolumeProperties)(host, union), vd = Wire(Of AC.Component_VolumeProperties)(host, diff)
    host.Solve()
    For Each c In {New With {.Parts = parts, .Curve = Penta(), .Faces = 5}, New With {.Parts = tparts, .Curve = Poly(0, 0, 0, 3, 0, 1, 2.5), .Faces = 3}}
      Assert.Equal(c.Faces, Host.Output(c.Parts, 0).Count)
      Dim corners As New List(Of Point3d)(c.Curve.ToPolyline())
      ' Allowed vertices are the polygon's corners at z = 0 and raised to z = 2; the closing point
      ' repeats the first and adds nothing.
      corners.AddRange(corners.ConvertAll(Function(p) p + New Vector3d(0, 0, 2)))
      ' Each vertex must lie within 1E-9 of a corner, so a seam vertex mid-side or a drifted
      ' corner fails with its coordinates printed at full precision.
      For Each v As Point3d In Host.Output(Of Point3d)(c.Parts, 2)
        Assert.True(corners.Exists(Function(p) p.DistanceTo(v) <= 0.000000001), $"vertex {v.X:R}, {v.Y:R}, {v.Z:R}")
      Next
    Next
    Assert.True(Host.Output(Of Brep)(union, 0).Single().IsSolid)
    Assert.Equal(24.0, Host.Output(Of Double)(vu, 0).Single(), 6)
    Assert.All(Host.Output(Of Brep)(diff, 0), Sub(b) Assert.True(b.IsSolid))
    ' The difference may return several solids, so their volumes are summed before comparing with
    ' 20.55.
    Assert.Equal(20.55, Host.Output(Of Double)(vd, 0).Sum(), 6)
  End Sub

  <Fact>
  Public Sub JoinsMatchEdgesAlongLongEdges()
    Dim host As New Host()
    ' P's region extruded by Extrude and Extrude Linear: closed prisms of 7 faces and 2 x 11.75.
    Dim region = Wire(Of SC.Component_BoundarySurfaces)(host)
    host.Feed(region, 0, Penta())
    Dim linear = Wire(Of SC.Component_ExtrudeLinear)(host, region)
    ' The line from the origin to (0,0,2) makes the linear extrusion as tall as the other prism.
    host.Feed(linear, 2, New Line(Point3d.Origin, New Point3d(0, 0, 2)))
    Dim prism = Extrude(host, Nothing, region)
    ' Both prisms feed one input, so the volumes come out in order prism, then linear.
    Dim volumes = Wire(Of AC.Component_VolumeProperties)(host, prism, linear)
    ' P's walls with its ends joined: 5 + 2 faces, 5 x 3 edges; with the top started on a side it is closed too.
    Dim top = Wire(Of SC.Component_BoundarySurfaces)(host), sideTop = Wire(Of SC.Component_BoundarySurfaces)(host)
    host.Feed(top, 0, Penta(2))
    ' This outline is P at z = 2 begun at (3.5, 1), the midpoint of side (3,0)-(4,2), and ending
    ' at (3,0), so the top has a vertex where the wall has none.
    host.Feed(sideTop, 0, Poly(2, 3.5, 1, 4, 2, 1.5, 3.5, -1, 2, 0, 0, 3, 0))
    Dim walls = Extrude(host, Penta())
    ' The walls' edges must match the bottom region at z = 0 and either top at z = 2.
    Dim join = Wire(Of SC.Component_BrepJoin)(host, walls, region, top), sideJoin = Wire(Of SC.Component_BrepJoin)(host, walls, region, sideTop)
    Dim parts = Wire(Of AC.Component_DeconstructBrep)(host, join)
    ' The plane [0,6] x [0,4] split along x = 2 joins again, and merges into one face of 24.
    Dim plane = host.Place(Of PC.Component_PlaneSurface)()
    ' Intervals 0 to 6 and 0 to 4 give the 6 x 4 plane of area 24.
    host.Feed(plane, 1, New Interval(0, 6)) : host.Feed(plane, 2, New Interval(0, 4))
    Dim split = Wire(Of SO.Component_SurfaceCurveSplit)(host, plane)
    ' The cutting line runs from y = -1 to 5, past both sides of the plane, so it crosses the
    ' whole surface.
    host.Feed(split, 1, New LineCurve(New Point3d(2, -1, 0), New Point3d(2, 5, 0)))
    Dim halves = Wire(Of SC.Component_BrepJoin)(host, split)
    Dim merge = Wire(Of SC.Component_MergeCoPlanarFaces)(host, halves)
    Dim area = Wire(Of AC.Component_AreaProperties)(host, merge)
    ' The box [0,3] x [0,1] x [0,1] of nine pieces: the front split at x = 1.5, the top at x = 1 and x = 2.
    Dim box As New List(Of Object)
    ' The fourth corner a + (c - b) completes the parallelogram; from (0,0,0), (1.5,0,0),
    ' (1.5,0,1) it is (0,0,1).
    Dim Rect = Sub(a As Point3d, b As Point3d, c As Point3d) box.Add(Brep.CreateFromCornerPoints(a, b, c, a + (c - b), 0.001))
    For Each x As Double() In {New Double() {0, 1.5}, New Double() {1.5, 3}}
      Rect(New Point3d(x(0), 0, 0), New Point3d(x(1), 0, 0), New Point3d(x(1), 0, 1))
    Next
    ' The top is cut at x = 1 and x = 2 while the front below it is cut at x = 1.5, so their
    ' shared edge at y = 0, z = 1 is broken at different places on each side.
    For Each x As Double() In {New Double() {0, 1}, New Double() {1, 2}, New Double() {2, 3}}
      Rect(New Point3d(x(0), 0, 1), New Point3d(x(1), 0, 1), New Point3d(x(1), 1, 1))
    Next
    ' Bottom, back, left and right are whole, making nine pieces with the five above.
    Rect(New Point3d(0, 0, 0), New Point3d(3, 0, 0), New Point3d(3, 1, 0))
    Rect(New Point3d(0, 1, 0), New Point3d(3, 1, 0), New Point3d(3, 1, 1))
    Rect(New Point3d(0, 0, 0), New Point3d(0, 1, 0), New Point3d(0, 1, 1))
    Rect(New Point3d(3, 0, 0), New Point3d(3, 1, 0), New Point3d(3, 1, 1))
    Dim boxJoin = host.Place(Of SC.Component_BrepJoin)()
    host.Feed(boxJoin, 0, box.ToArray())
    host.Solve()
    For Each b As Brep In Host.Output(Of Brep)(prism, 0).Concat(Host.Output(Of Brep)(linear, 0))
      Assert.True(b.IsSolid)
      Assert.Equal(7, b.Faces.Count)
    Next
    ' Rounding to 9 digits lets both computed volumes compare exactly with 23.5.
    Assert.Equal({23.5, 23.5}, Host.Output(Of Double)(volumes, 0).Select(Function(v) Math.Round(v, 9)))
    Assert.Equal({True}, Host.Output(Of Boolean)(join, 1))
    Assert.Equal({True}, Host.Output(Of Boolean)(sideJoin, 1))
    Assert.Equal(7, Host.Output(parts, 0).Count)
    ' 15 edges: five upright, five round the bottom and five round the top.
    Assert.Equal(15, Host.Output(parts, 1).Count)
    Assert.Equal(2, Host.Output(Of Brep)(halves, 0).Single().Faces.Count)
    Assert.Equal(1, Host.Output(Of Integer)(merge, 2).Single())
    Assert.Equal(24.0, Host.Output(Of Double)(area, 0).Single(), 5)
    Assert.Equal({True}, Host.Output(Of Boolean)(boxJoin, 1))
  End Sub

  <Fact>
  Public Sub BoundaryVolumeGivesTheCellsThatFacesDivide()
    ' Plane Surfaces on the faces of the box [0,4] x [0,2] x [0,3], 6 x 6 about their centres, and one at x = 1.
    Dim host As New Host()
    Dim sheets = host.Place(Of PC.Component_PlaneSurface)()
    Dim planes As New List(Of Object)
    For Each n As Vector3d In {Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis}
      For Each side As Double In {-1.0, 1.0}
        ' n · (2,1,1.5) is the box's half size along the axis n, so each centre moves to a face:
        ' for n = X, side -1 gives (0,1,1.5) and side 1 gives (4,1,1.5); both sheets keep normal
        ' n.
        planes.Add(New Plane(New Point3d(2, 1, 1.5) + side * (n * New Vector3d(2, 1, 1.5)) * n, n))
      Next
    Next
    host.Feed(sheets, 0, planes.ToArray())
    ' Each sheet spans 6 x 6, wider than any face of the box (at most 4 x 3), so neighbouring
    ' sheets cross beyond the box's edges.
    host.Feed(sheets, 1, New Interval(-3, 3)) : host.Feed(sheets, 2, New Interval(-3, 3))
    Dim box = Wire(Of SO.Component_CreateSolid)(host, sheets)
    Dim parts = Wire(Of AC.Component_DeconstructBrep)(host, box)
    Dim cells = Wire(Of SO.Component_CreateSolid)(host, sheets)
    ' The extra sheet at x = 1 cuts the box into cells of 1 x 2 x 3 = 6 and 3 x 2 x 3 = 18; either
    ' may come back, as one brep of six faces.
    host.Feed(cells, 0, Brep.CreateFromSurface(New PlaneSurface(New Plane(New Point3d(1, 1, 1.5), Vector3d.XAxis), New Interval(-3, 3), New Interval(-3, 3))))
    ' A Sphere 4Pt unit ball about (1, 1, 1) halved by a plane through its centre: 2 pi / 3.
    Dim ball = host.Place(Of PC.Component_Sphere4Pt)()
    ' All four points lie at distance 1 from (1,1,1), so the ball is the unit sphere about that
    ' point.
    host.Feed(ball, 0, New Point3d(2, 1, 1)) : host.Feed(ball, 1, New Point3d(0, 1, 1))
    host.Feed(ball, 2, New Point3d(1, 2, 1)) : host.Feed(ball, 3, New Point3d(1, 1, 2))
    Dim half = host.Place(Of SO.Component_CreateSolid)()
    half.Params.Input(0).AddSource(ball.Params.Output(2))
    ' The cutting sheet spans 4 x 4 about the centre at z = 1, wider than the ball's unit
    ' cross-section; half of 4 pi / 3 is 2 pi / 3, checked to within 0.1 %.
    host.Feed(half, 0, Brep.CreateFromSurface(New PlaneSurface(New Plane(New Point3d(1, 1, 1), Vector3d.ZAxis), New Interval(-2, 2), New Interval(-2, 2))))
    ' Volumes come in source order, box, cells, half, and are read below as v(0), v(1), v(2).
    Dim volumes = Wire(Of AC.Component_VolumeProperties)(host, box, cells, half)
    host.Solve()
    ' The box must deconstruct to 6 faces, 12 edges and 8 vertices.
    Assert.Equal({6, 12, 8}, {0, 1, 2}.Select(Function(i) Host.Output(parts, i).Count))
    Dim v As List(Of Double) = Host.Output(Of Double)(volumes, 0)
    Assert.Equal(24.0, v(0), 9)
    Assert.Contains(Math.Round(v(1), 9), {6.0, 18.0})
    Assert.Equal(6, Host.Output(Of Brep)(cells, 0).Single().Faces.Count)
    Assert.InRange(v(2), 2 * Math.PI / 3 * 0.999, 2 * Math.PI / 3 * 1.001)
  End Sub
End Class
