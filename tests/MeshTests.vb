Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports SurfaceComponents.MeshComponents
Imports Xunit

''' <summary>
''' Each test places components on a new Host, feeds their inputs by index, solves, and reads
''' outputs by index. A second Host keeps each failing case apart from the working ones.
''' </summary>
Public Class MeshTests
  ''' <summary>A grid of nx by ny unit quads on the world XY plane, from the origin.</summary>
  Private Shared Function Grid(nx As Integer, ny As Integer, Optional z As Double = 0) As Mesh
    Dim p As Plane = Plane.WorldXY : p.OriginZ = z
    ' An nx by ny grid has (nx+1)(ny+1) vertices, numbered row by row along x. Grid(2, 1) has
    ' vertices 0..2 on y = 0 and 3..5 on y = 1, with faces 0, 1, 4, 3 and 1, 2, 5, 4.
    Return Mesh.CreateFromPlane(p, New Interval(0, nx), New Interval(0, ny), nx, ny)
  End Function

  ''' <summary>The cube from the origin to (s, s, s), one quad per side.</summary>
  Private Shared Function Cube(s As Double) As Mesh
    ' Each side gets its own four corners, so the cube has 24 vertices rather than 8.
    Return Mesh.CreateFromBox(New Box(Plane.WorldXY, New Interval(0, s), New Interval(0, s), New Interval(0, s)), 1, 1, 1)
  End Function

  ''' <summary>
  ''' Each face is split into triangles A-B-C and A-C-D. A triangle face repeats C as D, so its
  ''' second term is zero. A unit quad gives 0.5 + 0.5 = 1.
  ''' </summary>
  Private Shared Function Area(m As Mesh) As Double
    Dim sum As Double = 0
    For i As Integer = 0 To m.Faces.Count - 1
      Dim f = m.Faces(i)
      Dim a = m.Vertices.Point3dAt(f.A), b = m.Vertices.Point3dAt(f.B), c = m.Vertices.Point3dAt(f.C), d = m.Vertices.Point3dAt(f.D)
      sum += Vector3d.CrossProduct(b - a, c - a).Length / 2 + Vector3d.CrossProduct(c - a, d - a).Length / 2
    Next
    Return sum
  End Function

  Private Shared Sub Near(expected As Point3d, actual As Point3d)
    ' Points match when they lie within an absolute distance of 1e-6.
    Assert.True(expected.DistanceTo(actual) < 0.000001, String.Format("expected {0},{1},{2} got {3},{4},{5}", expected.X, expected.Y, expected.Z, actual.X, actual.Y, actual.Z))
  End Sub

  <Fact>
  Public Sub DeconstructFaceGivesCorners()
    Dim host As New Host()
    Dim c = host.Place(Of Component_DeconstructFace)()
    ' Output 0 gives the A indices, 0 and 4. Output 3 gives the D indices: 3 for the quad, and 6
    ' for the triangle, whose D repeats its C.
    host.Feed(c, 0, New MeshFace(0, 1, 2, 3), New MeshFace(4, 5, 6))
    host.Solve()
    Assert.Equal({0, 4}, Host.Output(Of Integer)(c, 0))
    Assert.Equal({3, 6}, Host.Output(Of Integer)(c, 3))
  End Sub

  <Fact>
  Public Sub DeconstructMeshGivesVerticesFacesAndNormals()
    Dim host As New Host()
    Dim c = host.Place(Of Component_DeconstructMesh)()
    host.Feed(c, 0, Grid(2, 1))
    host.Solve()
    Dim v = Host.Output(Of Point3d)(c, 0)
    Assert.Equal(6, v.Count)
    ' Vertex 5 is the last of the second row, the corner (2, 1, 0).
    Near(New Point3d(2, 1, 0), v(5))
    Dim f = Host.Output(Of MeshFace)(c, 1)
    Assert.Equal(New MeshFace(1, 2, 5, 4), f(1))
    ' The plain grid has nothing for output 2, so it stays empty. Every vertex normal of the flat
    ' grid is +Z.
    Assert.Empty(Host.Output(c, 2))
    Assert.All(Host.Output(Of Vector3d)(c, 3), Sub(n) Assert.Equal(Vector3d.ZAxis, n))
  End Sub

  <Fact>
  Public Sub AlignVerticesMergesNearbyPair()
    Dim m As New Mesh()
    ' Vertices 1 and 3 lie 0.005 apart and belong to different faces.
    For Each p In {New Point3d(0, 0, 0), New Point3d(1, 0, 0), New Point3d(0, 1, 0), New Point3d(1.005, 0, 0), New Point3d(2, 0, 0), New Point3d(2, 1, 0)}
      m.Vertices.Add(p)
    Next
    m.Faces.AddFace(0, 1, 2) : m.Faces.AddFace(3, 4, 5)
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshAlignVertices)()
    host.Feed(c, 0, m)
    host.Solve()
    Dim r = Host.Output(Of Mesh)(c, 0)(0)
    ' Both vertices of the pair move to their midpoint, (1 + 1.005) / 2 = 1.0025, so the indices
    ' stay the same but the positions coincide.
    Near(New Point3d(1.0025, 0, 0), r.Vertices.Point3dAt(1))
    Near(New Point3d(1.0025, 0, 0), r.Vertices.Point3dAt(3))
    ' The second output reports 2 for this single merged pair.
    Assert.Equal(2, Host.Output(Of Integer)(c, 1)(0))
  End Sub

  <Fact>
  Public Sub BlurAveragesNeighbourColours()
    Dim m As New Mesh()
    m.Vertices.Add(0, 0, 0) : m.Vertices.Add(1, 0, 0) : m.Vertices.Add(0, 1, 0)
    m.Faces.AddFace(0, 1, 2)
    m.VertexColors.Add(Color.FromArgb(255, 0, 0)) : m.VertexColors.Add(Color.Black) : m.VertexColors.Add(Color.FromArgb(0, 0, 30))
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshBlur)()
    host.Feed(c, 0, m)
    host.Solve()
    Dim r = Host.Output(Of Mesh)(c, 0)(0)
    ' Each vertex averages itself with its two neighbours: red 255/3, blue 30/3.
    Assert.Equal(Color.FromArgb(255, 85, 0, 10).ToArgb(), r.VertexColors(1).ToArgb())

    Dim host2 As New Host()
    Dim c2 = host2.Place(Of Component_MeshBlur)()
    host2.Feed(c2, 0, Grid(1, 1))
    host2.Solve()
    ' A mesh without vertex colours produces exactly this one warning.
    Assert.Equal({"Mesh does not have vertex colours"}, c2.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
  End Sub

  <Fact>
  Public Sub ColoursRepeatOverVertices()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshColour)()
    host.Feed(c, 0, Grid(2, 1))
    ' The two colours repeat across the six vertices: even indices get Red and odd indices get
    ' Lime, so vertex 4 is Red and vertex 5 is Lime.
    host.Feed(c, 1, Color.Red, Color.Lime)
    host.Solve()
    Dim r = Host.Output(Of Mesh)(c, 0)(0)
    Assert.Equal(6, r.VertexColors.Count)
    Assert.Equal(Color.Red.ToArgb(), r.VertexColors(4).ToArgb())
    Assert.Equal(Color.Lime.ToArgb(), r.VertexColors(5).ToArgb())
  End Sub

  <Fact>
  Public Sub CullAndDeleteFaces()
    Dim host As New Host()
    Dim cull = host.Place(Of Component_MeshCullFaces)()
    host.Feed(cull, 0, Grid(3, 1))
    ' The pattern True, False repeats over the three faces, so faces 0 and 2 are culled and only
    ' face 1 remains. Face 1 starts at (1, 0, 0).
    host.Feed(cull, 1, True, False)
    Dim del = host.Place(Of Component_MeshDeleteFaces)()
    host.Feed(del, 0, Grid(3, 1))
    host.Feed(del, 1, 0)
    host.Solve()
    Dim r = Host.Output(Of Mesh)(cull, 0)(0)
    Assert.Equal(1, r.Faces.Count)
    ' Vertices no longer used by any face are dropped: 4 of the 8 remain after culling. Deleting
    ' face 0 leaves 6 of the 8.
    Assert.Equal(4, r.Vertices.Count)
    Near(New Point3d(1, 0, 0), r.Vertices.Point3dAt(r.Faces(0).A))
    Dim d = Host.Output(Of Mesh)(del, 0)(0)
    Assert.Equal(2, d.Faces.Count)
    Assert.Equal(6, d.Vertices.Count)
  End Sub

  <Fact>
  Public Sub CullAndDeleteVertices()
    Dim host As New Host()
    Dim cull = host.Place(Of Component_MeshCullVertices)()
    host.Feed(cull, 0, Grid(1, 1))
    ' The three flags repeat over four vertices as F, F, T, F, so only vertex 2 is culled.
    host.Feed(cull, 1, False, False, True)
    Dim del = host.Place(Of Component_MeshDeleteVertices)()
    host.Feed(del, 0, Grid(2, 1))
    host.Feed(del, 1, 0)
    host.Feed(del, 2, False)
    host.Solve()
    ' The quad 0, 1, 3, 2 loses vertex 2 at (0, 1) and shrinks to the triangle 0, 1, 3.
    Dim r = Host.Output(Of Mesh)(cull, 0)(0)
    Assert.Equal(3, r.Vertices.Count)
    Assert.True(r.Faces(0).IsTriangle)
    Near(New Point3d(1, 1, 0), r.Vertices.Point3dAt(r.Faces(0).C))
    ' Without shrinking, the quad that used vertex 0 goes.
    Dim d = Host.Output(Of Mesh)(del, 0)(0)
    Assert.Equal(1, d.Faces.Count)
    ' Removing vertex 0 of Grid(2, 1) leaves 5 vertices and only face 1, 2, 5, 4.
    Assert.Equal(5, d.Vertices.Count)
  End Sub

  <Fact>
  Public Sub DepthColoursByDistanceThroughCube()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshDepth)()
    host.Feed(c, 0, Cube(3), Grid(2, 2))
    host.Solve()
    ' Depth 3 lies between the grips 2.8 (LawnGreen) and 4.6 (YellowGreen), a ninth of the way.
    Dim r = Host.Output(Of Mesh)(c, 0)(0)
    Assert.Equal(24, r.VertexColors.Count)
    ' LawnGreen is (124, 252, 0) and YellowGreen is (154, 205, 50). At (3 - 2.8) / 1.8 = 1/9 of
    ' the way, the channels round to 127, 247 and 6. All 24 cube vertices see the same depth.
    Assert.All(Enumerable.Range(0, 24), Sub(i) Assert.Equal(Color.FromArgb(127, 247, 6).ToArgb(), r.VertexColors(i).ToArgb()))
    ' Every ray from the open grid misses: the far end's colour, and not valid.
    Dim open = Host.Output(Of Mesh)(c, 0)(1)
    Assert.All(Enumerable.Range(0, 9), Sub(i) Assert.Equal(Color.DarkBlue.ToArgb(), open.VertexColors(i).ToArgb()))
    ' One validity flag is given per mesh: True for the cube and False for the open 3 by 3-vertex
    ' grid.
    Assert.Equal({True, False}, Host.Output(Of Boolean)(c, 1))

    Dim host2 As New Host()
    Dim c2 = host2.Place(Of Component_MeshDepth)()
    host2.Feed(c2, 0, Cube(3))
    host2.Feed(c2, 1, 5.0)
    host2.Feed(c2, 2, 4.0)
    host2.Solve()
    ' Input 1 is the minimum valid depth and input 2 the maximum. A minimum of 5 above a maximum
    ' of 4 is an error.
    Assert.Equal({"Maximum valid depth must be greater than the minimum valid depth."}, c2.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub EdgesSortedByValence()
    Dim host As New Host()
    Dim c = host.Place(Of MeshComponents.Component_MeshEdges)()
    host.Feed(c, 0, Grid(2, 1))
    host.Solve()
    ' Grid(2, 1) has seven edges. Six lie on the boundary with one face each, and the shared edge
    ' x = 1 is the single edge with two faces. No edge is shared by more faces, so output 2 is
    ' empty.
    Assert.Equal(6, Host.Output(c, 0).Count)
    Dim inner = Host.Output(Of Line)(c, 1)
    Assert.Single(inner)
    Assert.Equal(1.0, inner(0).Length, 9)
    Assert.Equal({1.0, 1.0}, {inner(0).From.X, inner(0).To.X})
    Assert.Empty(Host.Output(c, 2))
  End Sub

  ''' <summary>A right triangle with legs 2 and a unit square quad beside it.</summary>
  Private Shared Function TriangleAndQuad() As Mesh
    Dim m As New Mesh()
    For Each p In {New Point3d(0, 0, 0), New Point3d(2, 0, 0), New Point3d(0, 2, 0), New Point3d(3, 0, 0), New Point3d(4, 0, 0), New Point3d(4, 2, 0), New Point3d(3, 2, 0)}
      m.Vertices.Add(p)
    Next
    m.Faces.AddFace(0, 1, 2) : m.Faces.AddFace(3, 4, 5, 6)
    Return m
  End Function

  <Fact>
  Public Sub FaceCirclesOfTrianglesOnly()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshFaceCircles)()
    host.Feed(c, 0, TriangleAndQuad())
    host.Solve()
    Dim circles = Host.Output(c, 0)
    Dim circ = DirectCast(circles(0), Circle)
    ' A right triangle's circumcircle is centred on the midpoint of its hypotenuse, (1, 1). Its
    ' radius is half of 2√2.
    Near(New Point3d(1, 1, 0), circ.Center)
    Assert.Equal(Math.Sqrt(2), circ.Radius, 9)
    ' Quads get null items, so the outputs stay aligned with the face list.
    Assert.Null(circles(1))
    ' Altitude sqrt(2) over the hypotenuse 2 sqrt(2).
    Assert.Equal(0.5, CDbl(Host.Output(c, 1)(0)), 9)
    Assert.Null(Host.Output(c, 1)(1))
  End Sub

  <Fact>
  Public Sub FaceNormalsAndCentres()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshFaceNormals)()
    host.Feed(c, 0, TriangleAndQuad())
    host.Solve()
    Dim centres = Host.Output(Of Point3d)(c, 0)
    ' The triangle's centre is its vertex mean, (0 + 2 + 0) / 3 = 2/3 on each axis. The quad's
    ' centre is the mean of its four corners, (3.5, 1).
    Near(New Point3d(2 / 3, 2 / 3, 0), centres(0))
    Near(New Point3d(3.5, 1, 0), centres(1))
    Assert.All(Host.Output(Of Vector3d)(c, 1), Sub(n) Assert.Equal(Vector3d.ZAxis, n))
  End Sub

  <Fact>
  Public Sub InclusionInClosedMesh()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshInclusion)()
    host.Feed(c, 0, Cube(2))
    host.Feed(c, 1, New Point3d(1, 1, 1), New Point3d(3, 1, 1), New Point3d(1, 1, 2))
    host.Solve()
    ' The point (1, 1, 2) lies on the top face and counts as inside. The point (3, 1, 1) is
    ' outside the 0..2 cube.
    Assert.Equal({True, False, True}, Host.Output(Of Boolean)(c, 0))

    Dim host2 As New Host()
    Dim c2 = host2.Place(Of Component_MeshInclusion)()
    host2.Feed(c2, 0, Grid(1, 1))
    host2.Feed(c2, 1, New Point3d(1, 1, 1))
    host2.Solve()
    ' An open grid cannot enclose points, so inclusion is refused with an error.
    Assert.Equal({"A mesh is open."}, c2.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub JoinAppendsMeshes()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshJoin)()
    host.Feed(c, 0, Grid(2, 1), Grid(1, 1, 5))
    host.Solve()
    Dim r = Host.Output(Of Mesh)(c, 0)(0)
    Assert.Equal(10, r.Vertices.Count)
    ' The 6 + 4 vertices are appended in order. The second grid's face 0, 1, 3, 2 is shifted by 6
    ' to 6, 7, 9, 8 and follows the first mesh's two faces.
    Assert.Equal(New MeshFace(6, 7, 9, 8), r.Faces(2))
  End Sub

  <Fact>
  Public Sub QuadrangulateAndTriangulate()
    Dim tri = Grid(2, 1)
    tri.Faces.ConvertQuadsToTriangles()
    Dim host As New Host()
    Dim q = host.Place(Of Component_MeshQuadrangulate)()
    host.Feed(q, 0, tri)
    Dim t = host.Place(Of Component_MeshTriangulate)()
    host.Feed(t, 0, TriangleAndQuad())
    host.Solve()
    ' Four right triangles pair up across their diagonals into two quads.
    Dim rq = Host.Output(Of Mesh)(q, 0)(0)
    Assert.Equal(2, rq.Faces.Count)
    Assert.True(rq.Faces(0).IsQuad)
    ' Output 1 reports 2, matching the two quads formed.
    Assert.Equal(2, Host.Output(Of Integer)(q, 1)(0))
    ' One quad becomes two triangles: 2 faces become 3.
    Dim rt = Host.Output(Of Mesh)(t, 0)(0)
    Assert.Equal(3, rt.Faces.Count)
    Assert.Equal(1, Host.Output(Of Integer)(t, 1)(0))
    ' Splitting faces keeps the area: 2 for the triangle plus 2 for the 1 by 2 quad.
    Assert.Equal(4.0, Area(rt), 9)
  End Sub

  <Fact>
  Public Sub SettingsComponents()
    Dim host As New Host()
    Dim custom = host.Place(Of Component_MeshSettingsCustom)()
    host.Feed(custom, 0, False)
    host.Feed(custom, 7, 90.0)
    Dim fast = host.Place(Of Component_MeshSettingsJaggedAndFaster)()
    Dim smooth = host.Place(Of Component_MeshSettingsSmoothAndSlower)()
    host.Solve()
    Dim p = Host.Output(Of MeshingParameters)(custom, 0)(0)
    ' Feeding False to input 0 turns JaggedSeams on.
    Assert.True(p.JaggedSeams)
    ' The 90 fed to input 7 is read in degrees and stored as π/2 radians.
    Assert.Equal(Math.PI / 2, p.GridAngle, 9)
    ' The grid maximum of 400 comes from the inputs that are left unfed.
    Assert.Equal(400, p.GridMaxCount)
    Assert.True(Host.Output(Of MeshingParameters)(fast, 0)(0).JaggedSeams)
    Assert.False(Host.Output(Of MeshingParameters)(smooth, 0)(0).JaggedSeams)
  End Sub

  <Fact>
  Public Sub DisjointPieces()
    Dim m = Grid(2, 1)
    ' The appended grid at height 5 shares no vertex with the first, giving two pieces in face
    ' order: 2 faces, then 1.
    m.Append(Grid(1, 1, 5))
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshSplitDisjoint)()
    host.Feed(c, 0, m)
    host.Solve()
    Dim pieces = Host.Output(Of Mesh)(c, 0)
    Assert.Equal({2, 1}, pieces.Select(Function(x) x.Faces.Count))
    Assert.Equal(4, pieces(1).Vertices.Count)
  End Sub

  <Fact>
  Public Sub SplitByPlane()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshSplitPlane)()
    host.Feed(c, 0, Grid(2, 1))
    ' The plane at x = 0.5 with normal +X cuts the 2 by 1 grid. The +X side keeps area 1.5 and
    ' starts at x = 0.5; the other side keeps area 0.5.
    host.Feed(c, 1, New Plane(New Point3d(0.5, 0, 0), Vector3d.XAxis))
    host.Solve()
    Dim above = Host.Output(Of Mesh)(c, 0)
    Dim below = Host.Output(Of Mesh)(c, 1)
    Assert.Equal(1.5, Area(above.Single()), 9)
    Assert.Equal(0.5, Area(below.Single()), 9)
    Assert.Equal(0.5, above(0).GetBoundingBox(True).Min.X, 9)
  End Sub

  <Fact>
  Public Sub FlipAndUnify()
    Dim m = Grid(2, 1)
    ' Face 1 is reversed from 1, 2, 5, 4 to 1, 4, 5, 2, so it disagrees with face 0.
    m.Faces(1) = New MeshFace(1, 4, 5, 2)
    Dim host As New Host()
    Dim u = host.Place(Of MeshComponents.GH_MeshUnify)()
    host.Feed(u, 0, m)
    Dim f = host.Place(Of MeshComponents.GH_MeshFlip)()
    host.Feed(f, 0, Grid(2, 1))
    host.Solve()
    Dim ru = Host.Output(Of Mesh)(u, 0)(0)
    Assert.Equal(1, Host.Output(Of Integer)(u, 1)(0))
    ' Unify reports one face turned and restores face 1's original order.
    Assert.Equal(New MeshFace(1, 2, 5, 4), ru.Faces(1))
    Dim rf = Host.Output(Of Mesh)(f, 0)(0)
    ' Flip reverses each face's winding after A, turning 0, 1, 4, 3 into 0, 3, 4, 1, and the
    ' normals now point down.
    Assert.Equal(New MeshFace(0, 3, 4, 1), rf.Faces(0))
    Assert.Equal(-1.0F, rf.Normals(0).Z)
  End Sub

  ''' <summary>A unit square at height 1 over the origin, facing down.</summary>
  Private Shared Function Roof() As Mesh
    ' With normal -Z the unit square sits at height 1 and covers x and y from -0.5 to 0.5.
    Dim p As New Plane(New Point3d(0, 0, 1), -Vector3d.ZAxis)
    Return Mesh.CreateFromPlane(p, New Interval(-0.5, 0.5), New Interval(-0.5, 0.5), 1, 1)
  End Function

  <Fact>
  Public Sub ExposureSumsUnblockedRays()
    Dim host As New Host()
    Dim c = host.Place(Of ShadingComponents.Component_Exposure)()
    host.Feed(c, 0, Grid(1, 1))
    host.Feed(c, 1, Roof())
    ' Ray weights come from input 3: the vertical ray weighs 2 and the slanted ray weighs 1.
    host.Feed(c, 2, New Vector3d(0, 0, -1), New Vector3d(-1, 0, -1))
    host.Feed(c, 3, 2.0, 1.0)
    host.Feed(c, 4, True)
    host.Solve()
    ' The roof shades vertex 0 from the vertical ray only; the slanted ray counts cos 45 degrees.
    Dim e = Host.Output(Of Double)(c, 0)
    Dim h As Double = Math.Sqrt(0.5)
    Assert.Equal(h, e(0), 6)
    ' Vertex 3 at (1, 1) lies outside the roof's footprint for both rays, giving 2·cos 0 + 1·cos
    ' 45° = 2 + h. Output 1 spans the result range.
    Assert.Equal(2 + h, e(3), 6)
    Assert.Equal(New Interval(h, 2 + h).T1, Host.Output(Of Interval)(c, 1)(0).T1, 6)
  End Sub

  <Fact>
  Public Sub OcclusionCountsBlockedRays()
    Dim host As New Host()
    Dim c = host.Place(Of ShadingComponents.Component_Occlusion)()
    host.Feed(c, 0, New Point3d(0, 0, 0), New Point3d(5, 0, 0))
    host.Feed(c, 1, Roof())
    host.Feed(c, 2, New Vector3d(0, 0, -1), New Vector3d(0, 0, 1))
    host.Solve()
    ' The origin is blocked only for direction (0, 0, -1), the ray whose reverse rises into the
    ' roof. The point (5, 0, 0) is blocked for neither ray.
    Assert.Equal({1, 0}, Host.Output(Of Integer)(c, 0))
    ' The flags run point by point, two rays per point.
    Assert.Equal({True, False, False, False}, Host.Output(Of Boolean)(c, 1))
  End Sub

  <Fact>
  Public Sub RayHitsCubeTop()
    Dim host As New Host()
    Dim c = host.Place(Of SolidComponents.Component_MeshRayIntersect)()
    host.Feed(c, 0, Cube(2))
    host.Feed(c, 1, New Point3d(1, 0.5, 5), New Point3d(5, 5, 5))
    host.Feed(c, 2, New Vector3d(0, 0, -3))
    host.Solve()
    ' The second ray misses: both outputs get a null item.
    Dim x = Host.Output(c, 0)
    ' The length of the direction does not limit the ray: (0, 0, -3) still reaches the top at z =
    ' 2 from z = 5.
    Near(New Point3d(1, 0.5, 2), DirectCast(x(0), Point3d))
    Assert.Null(x(1))
    Assert.Equal(New Object() {True, Nothing}, Host.Output(c, 1).ToArray())

    Dim host2 As New Host()
    Dim c2 = host2.Place(Of SolidComponents.Component_MeshRayIntersect)()
    host2.Feed(c2, 0, Cube(2))
    host2.Feed(c2, 1, New Point3d(1, 1, 5))
    host2.Feed(c2, 2, Vector3d.Zero)
    host2.Solve()
    ' A zero direction is rejected with an error.
    Assert.Equal({"Direction cannot be a zero-length vector"}, c2.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  ''' <summary>
  ''' Each face contributes signed tetrahedra from the origin: a·(b×c)/6 for A-B-C and a·(c×d)/6 for
  ''' A-C-D. The sign depends on the face winding, so outward faces give a positive volume. A
  ''' triangle's D equals its C, so its second term is zero.
  ''' </summary>
  Private Shared Function Volume(m As Mesh) As Double
    Dim sum As Double = 0
    For i As Integer = 0 To m.Faces.Count - 1
      Dim f = m.Faces(i)
      Dim a As New Vector3d(m.Vertices.Point3dAt(f.A)), b As New Vector3d(m.Vertices.Point3dAt(f.B)), c As New Vector3d(m.Vertices.Point3dAt(f.C)), d As New Vector3d(m.Vertices.Point3dAt(f.D))
      sum += (a * Vector3d.CrossProduct(b, c) + a * Vector3d.CrossProduct(c, d)) / 6
    Next
    Return sum
  End Function

  ''' <summary>
  ''' This returns the cube of side s whose lowest corner is (x0, y0, z0).
  ''' </summary>
  Private Shared Function Box(x0 As Double, y0 As Double, z0 As Double, s As Double) As Box
    Return New Box(Plane.WorldXY, New Interval(x0, x0 + s), New Interval(y0, y0 + s), New Interval(z0, z0 + s))
  End Function

  Private Shared Function Length(c As Curve) As Double
    Return c.GetLength()
  End Function

  <Fact>
  Public Sub MeshBrepAndSimpleMesh()
    Dim host As New Host()
    Dim m = host.Place(Of Component_MeshBRep)()
    host.Feed(m, 0, Brep.CreateFromBox(Box(0, 0, 0, 2)))
    Dim s = host.Place(Of Component_MeshBrepSimple)()
    host.Feed(s, 0, Brep.CreateFromBox(Box(0, 0, 0, 2)))
    host.Solve()
    Dim rm = Host.Output(Of Mesh)(m, 0)(0)
    Assert.Equal(24.0, Area(rm), 6)
    ' The volume is made absolute because the winding of the meshed box faces is not asserted.
    Assert.Equal(8.0, Math.Abs(Volume(rm)), 6)
    Assert.True(rm.IsClosed)
    ' Each side is one quad of its own four corners.
    Dim rs = Host.Output(Of Mesh)(s, 0)(0)
    Assert.Equal(6, rs.Faces.Count)
    Assert.Equal(24, rs.Vertices.Count)
    Assert.True(Enumerable.Range(0, 6).All(Function(i) rs.Faces(i).IsQuad))
    Assert.Equal(24.0, Area(rs), 6)

    Dim host2 As New Host()
    Dim holed = host2.Place(Of Component_MeshBrepSimple)()
    Dim outer As Curve = New PolylineCurve(New Rectangle3d(Plane.WorldXY, 4, 4).ToPolyline())
    Dim hole As Curve = New PolylineCurve(New Rectangle3d(New Plane(New Point3d(1, 1, 0), Vector3d.ZAxis), 1, 1).ToPolyline())
    host2.Feed(holed, 0, Brep.CreatePlanarBreps({outer, hole})(0))
    host2.Solve()
    ' The planar brep with a hole has one face with two loops, which this component refuses.
    Assert.Equal({"Face[0] in the brep has more than one loop, it cannot be meshed."}, holed.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub FaceBoundariesBothVersions()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshFaceBoundaries)()
    host.Feed(c, 0, TriangleAndQuad())
    Dim o = host.Place(Of Component_MeshFaceBoundaries_OBSOLETE)()
    host.Feed(o, 0, TriangleAndQuad())
    host.Solve()
    For Each comp In {DirectCast(c, IGH_Component), o}
      Dim b = Host.Output(Of Curve)(comp, 0)
      ' The triangle's perimeter is 2 + 2 + 2√2. The quad runs from (3, 0) to (4, 2), so its
      ' perimeter is 2·(1 + 2) = 6. Both the current and the obsolete versions must agree.
      Assert.Equal(4 + 2 * Math.Sqrt(2), Length(b(0)), 9)
      Assert.Equal(6.0, Length(b(1)), 9)
      Assert.True(b(1).IsClosed)
    Next
  End Sub

  <Fact>
  Public Sub MeshMeshCrossingLoop()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshMeshIntersect)()
    host.Feed(c, 0, Cube(2))
    host.Feed(c, 1, Mesh.CreateFromBox(Box(1, 1, 1, 2), 1, 1, 1))
    host.Solve()
    ' The boundaries of the cubes meet in six unit edges of their common cube [1,2]^3.
    Dim x = Host.Output(Of Curve)(c, 0).Single()
    Assert.True(x.IsClosed)
    ' The 2-cube and the cube from (1, 1, 1) overlap in a unit cube. Their boundaries cross in one
    ' closed loop of six unit edges.
    Assert.Equal(6.0, Length(x), 6)
  End Sub

  <Fact>
  Public Sub MeshCurvePoints()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshCurveIntersect)()
    host.Feed(c, 0, Cube(2))
    host.Feed(c, 1, New LineCurve(New Point3d(0.5, 1.2, -1), New Point3d(0.5, 1.2, 3)))
    host.Solve()
    Dim pts = Host.Output(Of Point3d)(c, 0)
    Near(New Point3d(0.5, 1.2, 0), pts(0))
    ' The vertical line at (0.5, 1.2) crosses the bottom at z = 0 and the top at z = 2, in that
    ' order.
    Near(New Point3d(0.5, 1.2, 2), pts(1))
    ' The cube's sides come bottom, top, front, right, back, left.
    Assert.Equal({0, 1}, Host.Output(Of Integer)(c, 1))
  End Sub

  <Fact>
  Public Sub MeshSplitByCube()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshMeshSplit)()
    host.Feed(c, 0, Grid(4, 4))
    host.Feed(c, 1, Mesh.CreateFromBox(New Box(Plane.WorldXY, New Interval(1, 3), New Interval(1, 3), New Interval(-1, 1)), 1, 1, 1))
    host.Solve()
    Dim parts = Host.Output(Of Mesh)(c, 0)
    ' The 2 by 2 footprint of the box cuts a 4 by 4 grid into an outer part of area 16 - 4 = 12
    ' and an inner part of area 4. The outer part comes first.
    Assert.Equal({12.0, 4.0}, parts.Select(Function(m) Math.Round(Area(m), 6)))
  End Sub

  <Fact>
  Public Sub ShadowOfCube()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshShadow)()
    host.Feed(c, 0, Cube(2))
    host.Feed(c, 1, New Vector3d(1, 0, -1))
    host.Solve()
    ' Along (1, 0, -1) the cube falls on the 4 by 2 rectangle x + z, y.
    Dim o = Host.Output(Of Curve)(c, 0).Single()
    ' The outline is 4 by 2, so its length is 2·(4 + 2) = 12. The top edge at x = 2, z = 2 lands
    ' at x = 4 on z = 0.
    Assert.Equal(12.0, Length(o), 6)
    Assert.Equal(4.0, o.GetBoundingBox(True).Max.X, 6)
    Assert.Equal(0.0, o.GetBoundingBox(True).Max.Z, 6)

    Dim host2 As New Host()
    Dim c2 = host2.Place(Of Component_MeshShadow)()
    host2.Feed(c2, 0, Grid(1, 1))
    host2.Feed(c2, 1, Vector3d.XAxis)
    host2.Solve()
    ' A direction parallel to the XY plane never reaches it, so no shadow can form.
    Assert.Equal({"Shadows were not cast onto the plane"}, c2.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub SectionOfCube()
    Dim host As New Host()
    Dim c = host.Place(Of SolidComponents.Component_MeshSection)()
    host.Feed(c, 0, Cube(2))
    host.Feed(c, 1, New Plane(New Point3d(0, 0, 1), Vector3d.ZAxis), New Plane(New Point3d(0, 0, 5), Vector3d.ZAxis))
    host.Solve()
    Dim x = Host.Output(Of Curve)(c, 0).Single()
    Assert.True(x.IsClosed)
    ' The plane z = 1 cuts the 2 by 2 square section, perimeter 8. The plane z = 5 misses the cube
    ' and adds no curve.
    Assert.Equal(8.0, Length(x), 9)
    Assert.Equal(1.0, x.PointAtStart.Z, 9)
  End Sub

  <Fact>
  Public Sub MeshBooleans()
    Dim host As New Host()
    Dim u = host.Place(Of Component_MeshBooleanUnion)()
    host.Feed(u, 0, Cube(2), Mesh.CreateFromBox(Box(1, 1, 1, 2), 1, 1, 1))
    Dim i = host.Place(Of Component_MeshBooleanIntersection)()
    host.Feed(i, 0, Cube(2))
    host.Feed(i, 1, Mesh.CreateFromBox(Box(1, 1, 1, 2), 1, 1, 1))
    Dim d = host.Place(Of Component_MeshBooleanDifference)()
    host.Feed(d, 0, Cube(2))
    host.Feed(d, 1, Mesh.CreateFromBox(Box(1, 1, 1, 2), 1, 1, 1))
    Dim apart = host.Place(Of Component_MeshBooleanIntersection)()
    host.Feed(apart, 0, Cube(2))
    host.Feed(apart, 1, Mesh.CreateFromBox(Box(5, 5, 5, 1), 1, 1, 1))
    Dim gone = host.Place(Of Component_MeshBooleanDifference)()
    host.Feed(gone, 0, Cube(2))
    host.Feed(gone, 1, Mesh.CreateFromBox(Box(-1, -1, -1, 4), 1, 1, 1))
    host.Solve()
    ' The union is 8 + 8 - 1 = 15, the intersection is the shared unit cube, and the difference is
    ' 8 - 1 = 7. Volume is signed here, so these results must also face outward.
    Assert.Equal(15.0, Volume(Host.Output(Of Mesh)(u, 0).Single()), 6)
    Assert.Equal(1.0, Volume(Host.Output(Of Mesh)(i, 0).Single()), 6)
    Assert.Equal(7.0, Volume(Host.Output(Of Mesh)(d, 0).Single()), 6)
    Assert.True(Host.Output(Of Mesh)(d, 0)(0).IsClosed)
    ' Subtracting a cube that encloses the 2-cube leaves nothing, which is an error. Disjoint
    ' cubes have no intersection, which is only a warning.
    Assert.Equal({"Mesh Difference failed"}, gone.RuntimeMessages(GH_RuntimeMessageLevel.Error))
    Assert.Equal({"Mesh Intersection failed"}, apart.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
  End Sub

  ''' <summary>Grid(2, 1) with dark red at vertex 1, green at 5 and blue at 4.</summary>
  Private Shared Function Coloured() As Mesh
    Dim m = Grid(2, 1)
    ' Every vertex is set to white first, so each vertex has a colour before three of them are
    ' changed.
    m.VertexColors.CreateMonotoneMesh(Color.White)
    m.VertexColors(1) = Color.FromArgb(200, 0, 0) : m.VertexColors(5) = Color.FromArgb(0, 100, 0) : m.VertexColors(4) = Color.FromArgb(0, 0, 100)
    Return m
  End Function

  ''' <summary>
  ''' The text is given as a persistent value on a string parameter wired to the input. That makes
  ''' the input's own conversion to a mesh point run, as the later check of its conversion message
  ''' relies on.
  ''' </summary>
  Private Shared Sub FeedText(host As Host, component As IGH_Component, index As Integer, text As String)
    Dim source As New Grasshopper.Kernel.Parameters.Param_String()
    source.SetPersistentValue(text)
    host.Document.AddObject(source, False)
    component.Params.Input(index).AddSource(source)
  End Sub

  <Fact>
  Public Sub ClosestPointAndEval()
    Dim host As New Host()
    Dim cp = host.Place(Of Component_MeshClosestPoint)()
    host.Feed(cp, 0, New Point3d(1.25, 0.5, 2), New Point3d(-1, 0.5, 0))
    host.Feed(cp, 1, Coloured())
    Dim ev = host.Place(Of Component_MeshEvaluate)()
    host.Feed(ev, 0, Coloured())
    ' The evaluator's input 1 is wired to the closest point's output 2, so it receives that mesh
    ' parameter.
    ev.Params.Input(1).AddSource(cp.Params.Output(2))
    host.Solve()
    Near(New Point3d(1.25, 0.5, 0), Host.Output(Of Point3d)(cp, 0)(0))
    ' The point (-1, 0.5, 0) lies off the grid and snaps to the nearest edge x = 0 of face 0.
    Near(New Point3d(0, 0.5, 0), Host.Output(Of Point3d)(cp, 0)(1))
    Assert.Equal({1, 0}, Host.Output(Of Integer)(cp, 1))
    ' (1.25, 0.5) lies in the half A-C-D of face 1, 2, 5, 4: half of vertex 1, a quarter each of 5 and 4.
    Assert.Equal("1[0.500;0.000;0.250;0.250]", Host.Output(cp, 2)(0))
    Near(New Point3d(1.25, 0.5, 0), Host.Output(Of Point3d)(ev, 0)(0))
    Assert.Equal(Vector3d.ZAxis, Host.Output(Of Vector3d)(ev, 1)(0))
    ' The weights blend the colours: 0.5·(200, 0, 0) + 0.25·(0, 100, 0) + 0.25·(0, 0, 100) gives
    ' (100, 25, 25).
    Assert.Equal(Color.FromArgb(100, 25, 25).ToArgb(), Host.Output(Of Color)(ev, 2)(0).ToArgb())

    Dim host2 As New Host()
    Dim bad = host2.Place(Of Component_MeshEvaluate)()
    host2.Feed(bad, 0, Coloured())
    FeedText(host2, bad, 1, "7[0.25;0.25;0.25;0.25]")
    host2.Solve()
    ' Face index 7 does not exist on a two-face mesh.
    Assert.Equal({"Mesh parameter has an invalid face index"}, bad.RuntimeMessages(GH_RuntimeMessageLevel.Error))
    ' a weight that is not a number: the text is no mesh parameter
    Dim notNumber = host2.Place(Of Component_MeshEvaluate)()
    host2.Feed(notNumber, 0, Coloured())
    FeedText(host2, notNumber, 1, "1[0.25;0.25;x;0.25]")
    host2.Solve()
    Assert.Equal({"Data conversion failed from Text to GH_MeshPoint"}, notNumber.Params.Input(1).RuntimeMessages(GH_RuntimeMessageLevel.Error))
    ' A failed conversion is reported on the parameter, not on the component.
    Assert.Empty(notNumber.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub ClosestPointOnEmptyMesh()
    Dim host As New Host()
    Dim cp = host.Place(Of Component_MeshClosestPoint)()
    host.Feed(cp, 0, New Point3d(1, 1, 1))
    host.Feed(cp, 1, New Mesh())
    host.Solve()
    ' A mesh without faces has no closest point, so it gives an error.
    Assert.Equal({"Closest point could not be solved"}, cp.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub SphereExFromSixPatches()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshSphere2)()
    host.Feed(c, 0, New Plane(New Point3d(1, 2, 3), Vector3d.ZAxis))
    host.Solve()
    ' Six patches of 5 x 5 quads on radius 10.
    Dim m = Host.Output(Of Mesh)(c, 0)(0)
    ' The sphere is 6 patches of 5 × 5 = 25 quads, 150 faces in all. Each patch carries its own 6
    ' × 6 = 36 vertices, 216 in all.
    Assert.Equal(150, m.Faces.Count)
    Assert.Equal(216, m.Vertices.Count)
    Assert.All(m.Vertices.ToPoint3dArray(), Sub(p) Assert.Equal(10.0, p.DistanceTo(New Point3d(1, 2, 3)), 4))
    Assert.True(m.IsClosed)

    Dim host2 As New Host()
    Dim c2 = host2.Place(Of Component_MeshSphere2)()
    host2.Feed(c2, 2, 0)
    host2.Solve()
    Assert.Equal(6, Host.Output(Of Mesh)(c2, 0)(0).Faces.Count)
    ' A face count of 0 yields one face per patch, 6 in all, plus a warning.
    Assert.Equal({"At least one face is required."}, c2.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
  End Sub

  <Fact>
  Public Sub WeldAndUnweld()
    Dim welded = Cube(2)
    ' An angle of π joins every coincident vertex, making the 8-corner cube fed to the unweld.
    welded.Weld(Math.PI)
    Dim host As New Host()
    Dim w = host.Place(Of Component_MeshWeld)()
    host.Feed(w, 0, Cube(2))
    Dim u = host.Place(Of Component_MeshUnweld)()
    host.Feed(u, 0, welded)
    DirectCast(u.Params.Input(1), Grasshopper.Kernel.Parameters.Param_Number).UseDegrees = True
    host.Feed(u, 1, 45.0)
    host.Solve()
    ' The 24 corners of the six sides meet at the cube's 8 corners; an unweld at 45 degrees parts them again.
    Assert.Equal(8, Host.Output(Of Mesh)(w, 0)(0).Vertices.Count)
    Dim r = Host.Output(Of Mesh)(u, 0)(0)
    Assert.Equal(24, r.Vertices.Count)
    ' After the unweld, the bottom face's corners carry normals of their own side, exactly -Z,
    ' rather than averages with the walls.
    Assert.Equal(-1.0F, r.Normals(r.Faces(0).A).Z)
  End Sub

  ''' <summary>
  ''' Unweld only parts, Weld only joins: at 2 radians the cube's own 24 side vertices and a cylinder tube's seam stay
  ''' apart; at 0.3 radians a welded pyramid (sides 60 degrees apart) keeps its 5.
  ''' </summary>
  <Fact>
  Public Sub WeldAndUnweldKeepWhatTheyShould()
    Dim pyramid As New Mesh()
    pyramid.Vertices.Add(0, 0, 0) : pyramid.Vertices.Add(2, 0, 0) : pyramid.Vertices.Add(2, 2, 0) : pyramid.Vertices.Add(0, 2, 0) : pyramid.Vertices.Add(1, 1, 1)
    pyramid.Faces.AddFace(0, 3, 2, 1) : pyramid.Faces.AddFace(0, 1, 4) : pyramid.Faces.AddFace(1, 2, 4) : pyramid.Faces.AddFace(2, 3, 4) : pyramid.Faces.AddFace(3, 0, 4)
    Dim tube = Mesh.CreateFromSurface(RevSurface.Create(New LineCurve(New Point3d(2, 0, 0), New Point3d(2, 0, 5)), New Line(New Point3d(0, 0, 0), New Point3d(0, 0, 1))), New MeshingParameters())
    Dim host As New Host()
    Dim w = host.Place(Of Component_MeshWeld)()
    host.Feed(w, 0, pyramid)
    host.Feed(w, 1, 0.3)
    Dim u = host.Place(Of Component_MeshUnweld)()
    host.Feed(u, 0, Cube(2), tube)
    host.Feed(u, 1, 2.0)
    host.Solve()
    Assert.Equal(5, Host.Output(Of Mesh)(w, 0)(0).Vertices.Count)
    ' The unweld leaves the cube's 24 vertices as they were and does not change the tube's vertex
    ' count.
    Assert.Equal({24, tube.Vertices.Count}, Host.Output(Of Mesh)(u, 0).Select(Function(m) m.Vertices.Count))
  End Sub

  <Fact>
  Public Sub SprayBlendsBySquareDistance()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshColourSpray)()
    host.Feed(c, 0, Grid(2, 1))
    host.Feed(c, 1, New Point3d(0, 0, 0), New Point3d(2, 1, 0))
    host.Feed(c, 2, Color.Red, Color.Blue)
    host.Solve()
    ' Vertex 1 lies 1 from red and sqrt(2) from blue: weights 1 and 1/2.
    Dim m = Host.Output(Of Mesh)(c, 0)(0)
    Assert.Equal(Color.Red.ToArgb(), m.VertexColors(0).ToArgb())
    ' The weighted mean is (1·(255, 0, 0) + 0.5·(0, 0, 255)) / 1.5 = (170, 0, 85).
    Assert.Equal(Color.FromArgb(170, 0, 85).ToArgb(), m.VertexColors(1).ToArgb())

    Dim host2 As New Host()
    Dim c2 = host2.Place(Of Component_MeshColourSpray)()
    host2.Feed(c2, 0, Grid(2, 1))
    host2.Feed(c2, 1, New Point3d(0, 0, 0), New Point3d(2, 1, 0))
    host2.Feed(c2, 2, Color.Red)
    host2.Solve()
    ' Two points with only one colour is an error; the lists are not repeated to match.
    Assert.Equal({"You must supply equal numbers of points and colours"}, c2.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub MeshSurfaceGrid()
    Dim host As New Host()
    Dim c = host.Place(Of Component_MeshSurfaceUV)()
    host.Feed(c, 0, New PlaneSurface(Plane.WorldXY, New Interval(0, 4), New Interval(0, 2)))
    host.Feed(c, 1, 4)
    host.Feed(c, 2, 2)
    Dim q = host.Place(Of Component_MeshSurfaceUV)()
    host.Feed(q, 0, New PlaneSurface(Plane.WorldXY, New Interval(0, 4), New Interval(0, 2)))
    host.Feed(q, 4, True)
    host.Solve()
    Dim m = Host.Output(Of Mesh)(c, 0)(0)
    Assert.Equal(8, m.Faces.Count)
    ' The mesh has 4 by 2 faces on 5 by 3 vertices, and the flat surface's area 4·2 = 8 is kept.
    Assert.Equal(15, m.Vertices.Count)
    Assert.Equal(8.0, Area(m), 9)
    ' Equalized, the 5 x 5 grid is spaced by length: its second row lies at u = 0.8.
    Dim e = Host.Output(Of Mesh)(q, 0)(0)
    Assert.Equal(25, e.Faces.Count)
    Assert.Equal(8.0, Area(e), 6)
    ' The grid has six vertices per line, so index 6 opens the second line, at 4 / 5 = 0.8 along
    ' the 4-long side.
    Near(New Point3d(0.8, 0, 0), e.Vertices.Point3dAt(6))
  End Sub
End Class
