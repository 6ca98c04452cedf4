Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit
Imports AC = SurfaceComponents.AnalysisComponents
Imports SC = SurfaceComponents.SurfaceComponents
Imports SO = SurfaceComponents.SolidComponents

''' <summary>Boxes, Brep anatomy, mass properties and queries, each checked against values worked out by hand.</summary>
Public Class BrepTests
  ''' <summary>
  ''' Builds an axis-aligned box on the world XY plane with the intervals as given, so a zero-length
  ''' interval such as 5 to 5 yields the flat box used in the box property test.
  ''' </summary>
  Private Shared Function Block(x As Interval, y As Interval, z As Interval) As Box
    Return New Box(Plane.WorldXY, x, y, z)
  End Function

  ''' <summary>
  ''' Returns a unit cube spanning x0 to x0 + 1 in x and 0 to 1 in y and z. Cube(5) lies well apart
  ''' from Cube(), while Cube(0.25) and Cube(0.5) overlap it by 0.75 and 0.5 in x.
  ''' </summary>
  Private Shared Function Cube(Optional x0 As Double = 0) As Brep
    Return Brep.CreateFromBox(Block(New Interval(x0, x0 + 1), New Interval(0, 1), New Interval(0, 1)))
  End Function

  ''' <summary>
  ''' Passes when the two points are at most tol apart (default 0.000001). The message prints both
  ''' coordinate triples, so a failure shows how far off the result was.
  ''' </summary>
  Private Shared Sub Near(expected As Point3d, actual As Point3d, Optional tol As Double = 0.000001)
    Assert.True(expected.DistanceTo(actual) <= tol, $"expected {expected.X},{expected.Y},{expected.Z} got {actual.X},{actual.Y},{actual.Z}")
  End Sub

  ''' <summary>
  ''' Converts both vectors to points and reuses the point check, so the tolerance bounds the length
  ''' of their difference.
  ''' </summary>
  Private Shared Sub Near(expected As Vector3d, actual As Vector3d, Optional tol As Double = 0.000001)
    Near(New Point3d(expected), New Point3d(actual), tol)
  End Sub

  ''' <summary>
  ''' Copies each face of b into its own single-face Brep and leaves out the listed face indices.
  ''' Callers that skip indices depend on the face order Brep.CreateFromBox produces, so the skipped
  ''' face is always the same side of the cube.
  ''' </summary>
  Private Shared Function Faces(b As Brep, ParamArray skip As Integer()) As List(Of Brep)
    Dim list As New List(Of Brep)
    For i As Integer = 0 To b.Faces.Count - 1
      If Not skip.Contains(i) Then list.Add(b.Faces(i).DuplicateFace(False))
    Next
    Return list
  End Function

  ''' <summary>
  ''' Returns every runtime message at the given level; callers use it for warnings as well as
  ''' errors.
  ''' </summary>
  Private Shared Function Errors(c As IGH_ActiveObject, level As GH_RuntimeMessageLevel) As IList(Of String)
    Return c.RuntimeMessages(level)
  End Function

  ''' <summary>
  ''' Worked values for box a (2 x 3 x 4): area 2·(6 + 8 + 12) = 52 and volume 24. The flat 1 x 1
  ''' box counts both of its sides, giving area 2 and volume 0, and one zero dimension gives it
  ''' degeneracy 1. Corner output 6 of a is its far corner (2, 3, 4), and corner output 3 of the
  ''' flat box is (1, 2, 5).
  ''' </summary>
  <Fact>
  Public Sub BoxCornersAndProperties()
    Dim host As New Host()
    Dim corners = host.Place(Of AC.Component_BoxCorners)()
    Dim props = host.Place(Of AC.Component_BoxProperties)()
    Dim a As Box = Block(New Interval(0, 2), New Interval(0, 3), New Interval(0, 4))
    Dim flat As Box = Block(New Interval(1, 2), New Interval(1, 2), New Interval(5, 5))
    host.Feed(corners, 0, a, flat)
    host.Feed(props, 0, a, flat, Box.Unset)
    host.Solve()
    Assert.Equal(New Point3d(2, 3, 4), Host.Output(Of Point3d)(corners, 6)(0))
    Assert.Equal(New Point3d(1, 2, 5), Host.Output(Of Point3d)(corners, 3)(1))
    Assert.Equal(New Point3d(1, 1.5, 2), Host.Output(Of Point3d)(props, 0)(0))
    Assert.Equal(New Vector3d(2, 3, 4), Host.Output(Of Vector3d)(props, 1)(0))
    Assert.Equal({52.0, 2.0, Double.NaN}, Host.Output(Of Double)(props, 2))
    Assert.Equal({24.0, 0.0, Double.NaN}, Host.Output(Of Double)(props, 3))
    ' an invalid box fills the outputs with unset values and degeneracy -1
    Assert.Equal({0, 1, -1}, Host.Output(Of Integer)(props, 4))
  End Sub

  ''' <summary>
  ''' Only the first parameter is fed. On x from 2 to 6, 0.25 maps to 2 + 0.25·4 = 3 and 1.5 maps to
  ''' 8, which lies past the box, so the inclusion flag is False. The y and z results, 1 and 0.5,
  ''' match the middle of their ranges.
  ''' </summary>
  <Fact>
  Public Sub EvaluateBoxMapsNormalisedParameters()
    Dim host As New Host()
    Dim c = host.Place(Of AC.Component_EvaluateBox)()
    host.Feed(c, 0, Block(New Interval(2, 6), New Interval(0, 2), New Interval(0, 1)))
    host.Feed(c, 1, 0.25, 1.5)
    host.Solve()
    Assert.Equal({New Point3d(3, 1, 0.5), New Point3d(8, 1, 0.5)}, Host.Output(Of Point3d)(c, 1))
    Assert.Equal(New Point3d(8, 1, 0.5), Host.Output(Of Plane)(c, 0)(1).Origin)
    Assert.Equal({True, False}, Host.Output(Of Boolean)(c, 2))
  End Sub

  ''' <summary>
  ''' Counts are summed over the box and the square: faces 6 + 1 = 7, edges 12 + 4 = 16, vertices 8
  ''' + 4 = 12. The edge outputs separate the square's 4 open edges from the box's 12 shared ones,
  ''' and no edge is non-manifold.
  ''' </summary>
  <Fact>
  Public Sub DeconstructBrepAndEdges()
    Dim host As New Host()
    Dim parts = host.Place(Of AC.Component_DeconstructBrep)()
    Dim edges = host.Place(Of AC.Component_BRepEdges)()
    Dim wire = host.Place(Of AC.Component_BRepWireframe)()
    Dim box As Brep = Brep.CreateFromBox(Block(New Interval(0, 1), New Interval(0, 2), New Interval(0, 3)))
    Dim square As Brep = box.Faces(0).DuplicateFace(False)
    host.Feed(parts, 0, box, square)
    host.Feed(edges, 0, box, square)
    host.Feed(wire, 0, box)
    host.Feed(wire, 1, 1)
    host.Solve()
    Assert.Equal(7, Host.Output(parts, 0).Count)
    Assert.Equal(16, Host.Output(parts, 1).Count)
    Dim corners = Host.Output(Of Point3d)(parts, 2)
    Assert.Equal(12, corners.Count)
    Assert.Contains(New Point3d(1, 2, 3), corners)
    Assert.Equal(4, Host.Output(edges, 0).Count)
    Assert.Equal(12, Host.Output(edges, 1).Count)
    Assert.Empty(Host.Output(edges, 2))
    ' twelve edges, and on each of six faces one iso curve each way
    Dim wires = Host.Output(Of Curve)(wire, 0)
    Assert.Equal(24, wires.Count)
    ' The first curve after the twelve edges is an iso curve; its endpoints are 1 apart, matching
    ' the box's 1-unit side.
    Dim iso As Curve = wires(12)
    Assert.Equal(1.0, iso.PointAt(iso.Domain.T0).DistanceTo(iso.PointAt(iso.Domain.T1)), 9)
  End Sub

  ''' <summary>
  ''' Joining six loose cube faces with one face of Cube(5) should give the closed cube and the lone
  ''' face, which is too far away to join. Merging should drop from 10 faces to 6, since each of the
  ''' four long sides is two coplanar faces.
  ''' </summary>
  <Fact>
  Public Sub JoinAndMergeFaces()
    Dim host As New Host()
    Dim join = host.Place(Of SC.Component_BrepJoin)()
    Dim pieces As New List(Of Object)(Faces(Cube()))
    ' The face is taken from a cube at x = 5, so it shares no edge with the others and stays a
    ' separate open Brep.
    pieces.Add(Cube(5).Faces(0).DuplicateFace(False))
    host.Feed(join, 0, pieces.ToArray())
    ' two unit cubes side by side, without the faces between them: ten faces of a 2 x 1 x 1 block
    Dim twin As Brep = Brep.JoinBreps(Faces(Cube(), 3).Concat(Faces(Cube(1), 5)), 0.01)(0)
    Dim merge = host.Place(Of SC.Component_MergeCoPlanarFaces)()
    host.Feed(merge, 0, twin)
    host.Solve()
    Dim joined = Host.Output(Of Brep)(join, 0)
    Assert.Equal(2, joined.Count)
    Assert.Equal({True, False}, Host.Output(Of Boolean)(join, 1))
    Assert.Equal(1.0, VolumeMassProperties.Compute(joined(0)).Volume, 9)
    Assert.Equal(10, Host.Output(Of Integer)(merge, 1)(0))
    Assert.Equal(6, Host.Output(Of Integer)(merge, 2)(0))
    Dim merged As Brep = Host.Output(Of Brep)(merge, 0)(0)
    Assert.True(merged.IsSolid)
    Assert.Equal(2.0, VolumeMassProperties.Compute(merged).Volume, 9)
  End Sub

  ''' <summary>
  ''' Areas: 1 x 2 x 3 block 2·(2 + 3 + 6) = 22, unit cube 6. Centroid of the block is (0.5, 1,
  ''' 1.5). The open face fed to the volume component only raises a warning, so the volume output
  ''' holds a single value.
  ''' </summary>
  <Fact>
  Public Sub ObsoleteBrepAreaAndVolume()
    Dim host As New Host()
    Dim area = host.Place(Of AC.Component_BRepAreaProperties_OBSOLETE)()
    Dim areaMoments = host.Place(Of AC.Component_BRepAreaMoments_OBSOLETE)()
    Dim volume = host.Place(Of AC.Component_BRepVolumeProperties_OBSOLETE)()
    Dim volumeMoments = host.Place(Of AC.Component_BRepVolumeMoments_OBSOLETE)()
    Dim block123 As Brep = Brep.CreateFromBox(Block(New Interval(0, 1), New Interval(0, 2), New Interval(0, 3)))
    host.Feed(area, 0, block123, Cube())
    host.Feed(areaMoments, 0, Cube())
    host.Feed(volume, 0, block123, Cube().Faces(0).DuplicateFace(False))
    host.Feed(volumeMoments, 0, Cube())
    host.Solve()
    ' Rounds to 9 places so the exact array comparison ignores floating-point noise in the area
    ' sums.
    Assert.Equal({22.0, 6.0}, Host.Output(Of Double)(area, 0).Select(Function(v) Math.Round(v, 9)))
    Near(New Point3d(0.5, 1, 1.5), Host.Output(Of Point3d)(area, 1)(0))
    ' the cube's shell about its centroid: Ixx = 2·(1/6) + 4·(1/4 + 1/12) = 5/3, Sxx = 2·1/4 + 4·1/12 = 5/6
    Near(New Vector3d(5 / 3.0, 5 / 3.0, 5 / 3.0), Host.Output(Of Vector3d)(areaMoments, 2)(0))
    Near(New Vector3d(5 / 6.0, 5 / 6.0, 5 / 6.0), Host.Output(Of Vector3d)(areaMoments, 4)(0))
    Near(Vector3d.Zero, Host.Output(Of Vector3d)(areaMoments, 3)(0))
    Assert.Equal(6.0, Host.Output(Of Double)(volume, 0)(0), 9)
    Near(New Point3d(0.5, 1, 1.5), Host.Output(Of Point3d)(volume, 1)(0))
    Assert.Single(Host.Output(volume, 0))
    Assert.Contains("Brep geometry is not solid. It has no volumetric properties.", Errors(volume, GH_RuntimeMessageLevel.Warning))
    ' the solid unit cube: Ixx = (1 + 1)/12, Sxx = 1/12, gyration √(1/6)
    Assert.Equal(1.0, Host.Output(Of Double)(volumeMoments, 0)(0), 9)
    Near(New Point3d(0.5, 0.5, 0.5), Host.Output(Of Point3d)(volumeMoments, 1)(0))
    Near(New Vector3d(1 / 6.0, 1 / 6.0, 1 / 6.0), Host.Output(Of Vector3d)(volumeMoments, 2)(0))
    Near(New Vector3d(1 / 12.0, 1 / 12.0, 1 / 12.0), Host.Output(Of Vector3d)(volumeMoments, 4)(0))
    ' The radius of gyration is √(Ixx / V); with Ixx = 1/6 and V = 1 this is √(1/6).
    Dim g As Double = Math.Sqrt(1 / 6.0)
    Near(New Vector3d(g, g, g), Host.Output(Of Vector3d)(volumeMoments, 6)(0))
  End Sub

  ''' <summary>
  ''' The same point query runs once with tasks on and once with them off, and the two outputs must
  ''' match element by element.
  ''' </summary>
  <Fact>
  Public Sub PointInBrepsWithAndWithoutTasks()
    Dim results As New List(Of List(Of Boolean))
    For Each useTasks As Boolean In {True, False}
      Dim host As New Host()
      Dim one = host.Place(Of AC.Component_BrepVolumeInclusion)()
      one.UseTasks = useTasks
      host.Feed(one, 0, Cube())
      host.Feed(one, 1, New Point3d(0.5, 0.5, 0.5), New Point3d(2, 0.5, 0.5), New Point3d(1, 0.5, 0.5))
      host.Solve()
      results.Add(Host.Output(Of Boolean)(one, 0))
    Next
    ' inside, outside, and on the surface (inside, as Strict is off)
    Assert.Equal({True, False, True}, results(0))
    ' Checks that the threaded and unthreaded runs agree, on top of matching the expected values.
    Assert.Equal(results(0), results(1))
    Dim h As New Host()
    Dim many = h.Place(Of AC.Component_BrepVolumeInclusionMultiple)()
    ' (3.5, 0.2, 0.9) lies inside Cube(3), the collider at index 1. (2, 0.5, 0.5) lies in neither
    ' cube and gets -1. The open face is rejected with a warning rather than a failure.
    h.Feed(many, 0, Cube(), Cube(3), Cube().Faces(0).DuplicateFace(False))
    h.Feed(many, 1, New Point3d(3.5, 0.2, 0.9), New Point3d(2, 0.5, 0.5))
    h.Solve()
    Assert.Equal({True, False}, Host.Output(Of Boolean)(many, 0))
    Assert.Equal({1, -1}, Host.Output(Of Integer)(many, 1))
    Assert.Contains("Only closed Breps are supported", Errors(many, GH_RuntimeMessageLevel.Warning))
  End Sub

  ''' <summary>
  ''' (0.25, 0.5, 3) drops straight onto the top face at z = 1, a distance of 2. (2, 2, 2) is
  ''' nearest the corner (1, 1, 1), at distance √3.
  ''' </summary>
  <Fact>
  Public Sub ObsoleteClosestPoint()
    Dim host As New Host()
    Dim c = host.Place(Of AC.Component_BRepClosestPoint_OBSOLETE)()
    host.Feed(c, 0, New Point3d(0.25, 0.5, 3), New Point3d(2, 2, 2))
    host.Feed(c, 1, Cube())
    host.Solve()
    Dim pts = Host.Output(Of Point3d)(c, 0)
    Near(New Point3d(0.25, 0.5, 1), pts(0))
    Near(New Point3d(1, 1, 1), pts(1))
    Assert.Equal(2.0, Host.Output(Of Double)(c, 1)(0), 9)
    Assert.Equal(Math.Sqrt(3), Host.Output(Of Double)(c, 1)(1), 9)
  End Sub

  ''' <summary>
  ''' Expected values: the 3 x 2 rectangle has area 6 with centroid (1.5, 1, 0). The line is open,
  ''' so it only produces an error. The 2 x 2 square polyline has area 4 about centroid (1, 1, 0).
  ''' </summary>
  <Fact>
  Public Sub ObsoleteAreaAndVolumeOfGeometry()
    Dim host As New Host()
    Dim area = host.Place(Of AC.Component_AreaProperties_OBSOLETE)()
    Dim moments = host.Place(Of AC.Component_AreaMoments_OBSOLETE)()
    Dim volume = host.Place(Of AC.Component_VolumeProperties_OBSOLETE)()
    Dim vmoments = host.Place(Of AC.Component_VolumeMoments_OBSOLETE)()
    Dim block123 As Box = Block(New Interval(0, 1), New Interval(0, 2), New Interval(0, 3))
    Dim square As New PolylineCurve({New Point3d(0, 0, 0), New Point3d(2, 0, 0), New Point3d(2, 2, 0), New Point3d(0, 2, 0), New Point3d(0, 0, 0)})
    host.Feed(area, 0, block123, New Rectangle3d(Plane.WorldXY, 3, 2), New LineCurve(New Point3d(0, 0, 0), New Point3d(1, 0, 0)))
    host.Feed(moments, 0, square, Brep.CreateFromBox(block123), Mesh.CreateFromBox(block123, 1, 1, 1))
    host.Feed(volume, 0, block123, Cube().Faces(0).DuplicateFace(False))
    host.Feed(vmoments, 0, Mesh.CreateFromBox(Block(New Interval(0, 1), New Interval(0, 1), New Interval(0, 1)), 1, 1, 1))
    host.Solve()
    Assert.Equal({22.0, 6.0}, Host.Output(Of Double)(area, 0).Select(Function(v) Math.Round(v, 9)))
    Near(New Point3d(0.5, 1, 1.5), Host.Output(Of Point3d)(area, 1)(0))
    Near(New Point3d(1.5, 1, 0), Host.Output(Of Point3d)(area, 1)(1))
    Assert.Contains("Curve must be closed for Area calculation", Errors(area, GH_RuntimeMessageLevel.Error))
    ' a 2 x 2 square about its centroid: Ixx = Iyy = 2⁴/12 = 4/3, Izz = 8/3
    Assert.Equal(4.0, Host.Output(Of Double)(moments, 0)(0), 9)
    Near(New Point3d(1, 1, 0), Host.Output(Of Point3d)(moments, 1)(0))
    Near(New Vector3d(4 / 3.0, 4 / 3.0, 8 / 3.0), Host.Output(Of Vector3d)(moments, 2)(0))
    ' the 1 x 2 x 3 box's faces as a Brep and as a mesh: second moments about the centroid (23/6, 34/3, 45/2)
    For i As Integer = 1 To 2
      Near(New Point3d(0.5, 1, 1.5), Host.Output(Of Point3d)(moments, 1)(i))
      ' For the block's surface, ∫x² dA = 2·6·0.25 + 2·3/12 + 2·2/12 = 23/6, and likewise ∫y² dA =
      ' 34/3 and ∫z² dA = 45/2. Each moment about an axis sums the other two, for example Ixx =
      ' 34/3 + 45/2.
      Near(New Vector3d(34 / 3.0 + 45 / 2.0, 23 / 6.0 + 45 / 2.0, 23 / 6.0 + 34 / 3.0), Host.Output(Of Vector3d)(moments, 2)(i), 0.00001)
      Near(New Vector3d(23 / 6.0, 34 / 3.0, 45 / 2.0), Host.Output(Of Vector3d)(moments, 4)(i), 0.00001)
    Next
    Assert.Equal(6.0, Host.Output(Of Double)(volume, 0)(0), 9)
    Near(New Point3d(0.5, 1, 1.5), Host.Output(Of Point3d)(volume, 1)(0))
    Assert.Contains("Volume cannot be reliably computed for an open brep.", Errors(volume, GH_RuntimeMessageLevel.Warning))
    ' The unit-cube mesh is closed, so its volume is 1 and its moments about the centroid are (1 +
    ' 1)/12 = 1/6 on each axis.
    Assert.Equal(1.0, Host.Output(Of Double)(vmoments, 0)(0), 9)
    Near(New Vector3d(1 / 6.0, 1 / 6.0, 1 / 6.0), Host.Output(Of Vector3d)(vmoments, 2)(0))
  End Sub

  ''' <summary>
  ''' The three probes hit a face, a side and a corner. Face hits carry that face's outward normal,
  ''' while the corner hit carries a zero vector. Distances are rounded to 12 places before the
  ''' exact comparison.
  ''' </summary>
  <Fact>
  Public Sub ClosestPointOnFaceEdgeAndCorner()
    Dim host As New Host()
    Dim c = host.Place(Of AC.Component_BRepClosestPoint)()
    host.Feed(c, 0, New Point3d(0.25, 0.5, 3), New Point3d(3, 0.5, 0.5), New Point3d(2, 2, 2))
    host.Feed(c, 1, Cube())
    host.Solve()
    Dim pts = Host.Output(Of Point3d)(c, 0)
    Near(New Point3d(0.25, 0.5, 1), pts(0))
    Near(New Point3d(1, 0.5, 0.5), pts(1))
    Near(New Point3d(1, 1, 1), pts(2))
    Assert.Equal({New Vector3d(0, 0, 1), New Vector3d(1, 0, 0), Vector3d.Zero}, Host.Output(Of Vector3d)(c, 1))
    Assert.Equal({2.0, 2.0, Math.Round(Math.Sqrt(3), 12)}, Host.Output(Of Double)(c, 2).Select(Function(d) Math.Round(d, 12)))
  End Sub

  ''' <summary>
  ''' Collider lists are indexed in feed order. In the first case the unit cube contains the small
  ''' box (collider 1), and the point (10, 10, 10) touches nothing (-1). In the many-to-many case
  ''' Cube() and Cube(0.5) hit each other (indices 1 and 0), while Cube(5) stands alone. A Plane
  ''' shape is not handled, so it gives False with a warning.
  ''' </summary>
  <Fact>
  Public Sub Collisions()
    Dim host As New Host()
    Dim one = host.Place(Of AC.Component_CollisionOneToMany)()
    Dim many = host.Place(Of AC.Component_CollisionManyToMany)()
    Dim odd = host.Place(Of AC.Component_CollisionOneToMany)()
    Dim small As Brep = Brep.CreateFromBox(Block(New Interval(0.2, 0.4), New Interval(0.2, 0.4), New Interval(0.2, 0.4)))
    host.Feed(one, 0, Cube(), New Point3d(10, 10, 10))
    host.Feed(one, 1, New Point3d(3, 3, 3), small)
    host.Feed(many, 0, Cube(), Cube(0.5), Cube(5))
    host.Feed(odd, 0, Plane.WorldXY)
    host.Feed(odd, 1, Cube())
    ' a line wholly inside the unit cube, as a Brep and as a mesh, collides with it; one beside it does not
    Dim inBrep = host.Place(Of AC.Component_CollisionOneToMany)()
    Dim inMesh = host.Place(Of AC.Component_CollisionOneToMany)()
    For Each c In {inBrep, inMesh}
      host.Feed(c, 0, New LineCurve(New Point3d(0.3, 0.5, 0.5), New Point3d(0.7, 0.5, 0.5)), New LineCurve(New Point3d(2.3, 0.5, 0.5), New Point3d(2.7, 0.5, 0.5)))
    Next
    host.Feed(inBrep, 1, New Point3d(3, 3, 3), Cube())
    host.Feed(inMesh, 1, New Point3d(3, 3, 3), Mesh.CreateFromBox(Block(New Interval(0, 1), New Interval(0, 1), New Interval(0, 1)), 1, 1, 1))
    host.Solve()
    ' the cube holds the small box; the far point touches nothing
    Assert.Equal({True, False}, Host.Output(Of Boolean)(one, 0))
    Assert.Equal({1, -1}, Host.Output(Of Integer)(one, 1))
    Assert.Equal({True, True, False}, Host.Output(Of Boolean)(many, 0))
    Assert.Equal({1, 0, -1}, Host.Output(Of Integer)(many, 1))
    Assert.Contains("Collider is of an unhandled type [Plane]", Errors(odd, GH_RuntimeMessageLevel.Warning))
    Assert.Equal({False}, Host.Output(Of Boolean)(odd, 0))
    ' The inner line hits collider 1 (the cube, after the point) whether the cube is a Brep or a
    ' mesh; the shifted line lies beside the cube and gets -1.
    For Each c In {inBrep, inMesh}
      Assert.Equal({True, False}, Host.Output(Of Boolean)(c, 0))
      Assert.Equal({1, -1}, Host.Output(Of Integer)(c, 1))
    Next
  End Sub

  ''' <summary>
  ''' A point has no volume, so it only adds an error. The 1 x 2 x 3 box gives volume 6 with
  ''' centroid (0.5, 1, 1.5). The sphere's values are checked to about three decimals because its
  ''' NURBS surface only approximates the exact sphere.
  ''' </summary>
  <Fact>
  Public Sub VolumeMomentsAndProperties()
    Dim host As New Host()
    Dim moments = host.Place(Of AC.Component_VolumeMoments)()
    Dim volume = host.Place(Of AC.Component_VolumeProperties)()
    Dim ball As Brep = Brep.CreateFromSurface(New Sphere(New Plane(New Point3d(1, 2, 3), Vector3d.ZAxis), 1).ToNurbsSurface())
    host.Feed(moments, 0, Cube(), ball, New Point3d(1, 1, 1))
    host.Feed(volume, 0, Block(New Interval(0, 1), New Interval(0, 2), New Interval(0, 3)))
    host.Solve()
    ' a unit sphere: V = 4π/3, I = 2/5 V r²
    Dim v = Host.Output(Of Double)(moments, 0)
    Assert.Equal(1.0, v(0), 9)
    Assert.Equal(4 * Math.PI / 3, v(1), 3)
    Near(New Point3d(1, 2, 3), Host.Output(Of Point3d)(moments, 1)(1), 0.001)
    Dim i As Double = 0.4 * 4 * Math.PI / 3
    Near(New Vector3d(i, i, i), Host.Output(Of Vector3d)(moments, 2)(1), 0.002)
    Assert.Contains("Volume properties could not be solved on Point.", Errors(moments, GH_RuntimeMessageLevel.Error))
    Assert.Equal(6.0, Host.Output(Of Double)(volume, 0)(0), 9)
    Near(New Point3d(0.5, 1, 1.5), Host.Output(Of Point3d)(volume, 1)(0))
  End Sub

  ''' <summary>
  ''' The cylinder's side plus two caps makes 3 faces and encloses π·1²·2 = 2π. The extruded 2 x 1
  ''' rectangle capped at both ends encloses 2·1·3 = 6. The cube missing one face is closed by a
  ''' single cap, reported as one hole and a solid result.
  ''' </summary>
  <Fact>
  Public Sub CapHoles()
    Dim host As New Host()
    Dim cap = host.Place(Of SC.Component_CapPlanarHoles)()
    Dim capEx = host.Place(Of SC.Component_CapHoles)()
    Dim bent = host.Place(Of SC.Component_CapPlanarHoles)()
    Dim tube As Brep = Brep.CreateFromSurface(New Cylinder(New Circle(Plane.WorldXY, 1), 2).ToNurbsSurface())
    Dim rectangle As New PolylineCurve({New Point3d(0, 0, 0), New Point3d(2, 0, 0), New Point3d(2, 1, 0), New Point3d(0, 1, 0), New Point3d(0, 0, 0)})
    host.Feed(cap, 0, tube, Surface.CreateExtrusion(rectangle, New Vector3d(0, 0, 3)).ToBrep())
    host.Feed(capEx, 0, Brep.JoinBreps(Faces(Cube(), 1), 0.01)(0))
    ' the bottom and one side of the cube: their open outline is not planar
    host.Feed(bent, 0, Brep.JoinBreps(Faces(Cube(), 1, 3, 4, 5), 0.01)(0))
    host.Solve()
    Dim can As Brep = Host.Output(Of Brep)(cap, 0)(0)
    Assert.True(can.IsSolid)
    Assert.Equal(3, can.Faces.Count)
    Assert.Equal(2 * Math.PI, VolumeMassProperties.Compute(can).Volume, 3)
    ' the extruded rectangle is split at its corners: four sides and two caps around 2 x 1 x 3
    Dim block As Brep = Host.Output(Of Brep)(cap, 0)(1)
    Assert.Equal(6, block.Faces.Count)
    Assert.Equal(6.0, VolumeMassProperties.Compute(block).Volume, 9)
    Assert.Equal(6, Host.Output(Of Brep)(capEx, 0)(0).Faces.Count)
    Assert.Equal(1, Host.Output(Of Integer)(capEx, 1)(0))
    Assert.True(Host.Output(Of Boolean)(capEx, 2)(0))
    Assert.Contains("Capping algorithm failed to return a result.", Errors(bent, GH_RuntimeMessageLevel.Error))
  End Sub
  ''' <summary>
  ''' Face-face output: six branches, one per face. Face-edge output: 6 faces × 4 edges = 24 items.
  ''' Edge-face output: one branch per edge. The adjacent face indices are sorted before comparing,
  ''' so only the set of neighbours is tested.
  ''' </summary>
  <Fact>
  Public Sub BrepTopologyAdjacency()
    Dim host As New Host()
    Dim c = host.Place(Of AC.Component_BRepTopology)()
    host.Feed(c, 0, Cube())
    host.Solve()
    ' the cube's bottom meets the four sides (never the top) along four edges; each edge borders two faces
    Dim ff = c.Params.Output(0).VolatileData
    Assert.Equal(6, ff.PathCount)
    Dim bottom = ff.get_Branch(0).Cast(Of Grasshopper.Kernel.Types.GH_Integer)().Select(Function(g) g.Value).OrderBy(Function(i) i)
    Assert.Equal({2, 3, 4, 5}, bottom)
    Assert.Equal(24, Host.Output(Of Integer)(c, 1).Count)
    Dim ef = c.Params.Output(2).VolatileData
    Assert.Equal(12, ef.PathCount)
    Assert.All(Enumerable.Range(0, 12), Sub(i) Assert.Equal(2, ef.get_Branch(i).Count))
    ' a face that gives no mesh leaves a blank in the shown preview, which the next solution disposes
    Dim flat = host.Place(Of AC.Component_BRepTopology)()
    flat.Hidden = False
    ' A zero-width v interval makes a degenerate face. The component is set visible first so its
    ' preview is built for it.
    host.Feed(flat, 0, Brep.CreateFromSurface(New PlaneSurface(Plane.WorldXY, New Interval(0, 1), New Interval(0, 0))))
    host.Solve()
    Assert.True(flat.ClippingBox.IsValid)
    ' Forces a fresh solution; afterwards the face output of the degenerate Brep must still hold
    ' exactly one path.
    host.Document.NewSolution(True)
    Assert.Equal(1, flat.Params.Output(1).VolatileData.PathCount)
  End Sub
  ''' <summary>
  ''' The circle, cube and line go to the moments component in that order, so index 0 is the disc
  ''' (π) and index 1 is the cube shell (6); the open line only adds an error. Area output order
  ''' follows the feed: rectangle 6 then block 22.
  ''' </summary>
  <Fact>
  Public Sub AreaMomentsAndProperties()
    Dim host As New Host()
    Dim moments = host.Place(Of AC.Component_AreaMoments)()
    Dim area = host.Place(Of AC.Component_AreaProperties)()
    host.Feed(moments, 0, New Circle(Plane.WorldXY, 1), Cube(), New LineCurve(New Point3d(0, 0, 0), New Point3d(1, 0, 0)))
    host.Feed(area, 0, New Rectangle3d(Plane.WorldXY, 3, 2), Block(New Interval(0, 1), New Interval(0, 2), New Interval(0, 3)))
    host.Solve()
    ' a unit disc: A = π, Ixx = Iyy = π/4, Izz = π/2; the cube's shell as in the obsolete test
    Dim a = Host.Output(Of Double)(moments, 0)
    Assert.Equal(Math.PI, a(0), 3)
    Assert.Equal(6.0, a(1), 9)
    Near(New Vector3d(Math.PI / 4, Math.PI / 4, Math.PI / 2), Host.Output(Of Vector3d)(moments, 2)(0), 0.001)
    Near(New Point3d(0.5, 0.5, 0.5), Host.Output(Of Point3d)(moments, 1)(1))
    Assert.Contains("Curve must be closed for Area calculation", Errors(moments, GH_RuntimeMessageLevel.Error))
    Assert.Equal({6.0, 22.0}, Host.Output(Of Double)(area, 0).Select(Function(v) Math.Round(v, 9)))
    Near(New Point3d(1.5, 1, 0), Host.Output(Of Point3d)(area, 1)(0))
  End Sub

  ''' <summary>
  ''' Read from the expected list: 0 marks a shape inside the cube, 1 a shape crossing its boundary,
  ''' and 2 a shape wholly outside. The small box from 0.2 to 0.4 lies inside.
  ''' </summary>
  <Fact>
  Public Sub ShapeInBrep()
    Dim host As New Host()
    Dim c = host.Place(Of AC.Component_IsShapeInBrep)()
    host.Feed(c, 0, Cube())
    host.Feed(c, 1, New Point3d(0.5, 0.5, 0.5), New Point3d(3, 3, 3), New LineCurve(New Point3d(0.5, 0.5, 0.5), New Point3d(0.5, 0.5, 4)), Cube(0.25).Faces(1).DuplicateFace(False), Brep.CreateFromBox(Block(New Interval(0.2, 0.4), New Interval(0.2, 0.4), New Interval(0.2, 0.4))))
    host.Solve()
    ' inside, outside, a line leaving through the top, a face crossing the side, a small box within
    Assert.Equal({0, 2, 1, 1, 0}, Host.Output(Of Integer)(c, 0))
  End Sub
End Class
