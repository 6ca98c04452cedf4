Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Rhino.Geometry
Imports SurfaceComponents.MeshComponents
Imports SurfaceComponents.SolidComponents
Imports Xunit
Imports Grasshopper.Kernel.Types
Imports SurfaceComponents.AnalysisComponents
Imports Srf = SurfaceComponents.SurfaceComponents

''' <summary>Components that must read their input without changing it, and five plain slips.</summary>
Public Class ComponentSlipTests
  ''' <summary>Wires one output into input 0 of each reader, as a user drags one wire to several components.</summary>
  Private Shared Sub Wire(source As IGH_Param, ParamArray readers As IGH_Component())
    For Each r In readers
      r.Params.Input(0).AddSource(source)
    Next
  End Sub

  Private Shared Function Only(Of T)(c As IGH_Component, Optional index As Integer = 0) As T
    Return Host.Output(Of T)(c, index).Single()
  End Function

  Private Shared Function Pt(x As Double, y As Double, z As Double) As Point3d
    Return New Point3d(x, y, z)
  End Function

  Private Shared Sub Near(expected As Double, actual As Double)
    Assert.InRange(actual, expected * 0.998, expected * 1.002)
  End Sub

  Private Shared Function Colours(m As Mesh) As Integer()
    Return Enumerable.Range(0, m.VertexColors.Count).Select(Function(i) m.VertexColors(i).ToArgb()).ToArray()
  End Function

  ''' <summary>
  ''' One Mesh Surface of 25 quads into every mesh reader, each pair solved in order: the one after sees the mesh as made.
  ''' Triangulate then Cull Faces {True, False}: 12 quads; two one-pass Blurs of one sprayed mesh blur alike; Quadrangulate
  ''' then Cull Faces on the triangulated mesh: 25 of its 50 triangles. Every source keeps its faces, vertices and colours.
  ''' </summary>
  <Fact>
  Public Sub MeshReadersLeaveTheSharedMeshAlone()
    Dim host As New Host()
    Dim ms = host.Place(Of Component_MeshSurfaceUV)()
    host.Feed(ms, 0, New PlaneSurface(Plane.WorldXY, New Interval(0, 5), New Interval(0, 5)))
    Dim tri = host.Place(Of Component_MeshTriangulate)()
    Dim cull = host.Place(Of Component_MeshCullFaces)()
    Dim del = host.Place(Of Component_MeshDeleteFaces)()
    Dim delV = host.Place(Of Component_MeshDeleteVertices)()
    Dim cullV = host.Place(Of Component_MeshCullVertices)()
    Dim spray = host.Place(Of Component_MeshColourSpray)()
    Dim depth = host.Place(Of Component_MeshDepth)()
    Wire(ms.Params.Output(0), tri, cull, del, delV, cullV, spray, depth)
    host.Feed(cull, 1, True, False)
    host.Feed(del, 1, 0)
    host.Feed(delV, 1, 0)
    host.Feed(cullV, 1, True, False)
    host.Feed(spray, 1, New Point3d(0, 0, 0), New Point3d(5, 5, 0))
    host.Feed(spray, 2, Color.Red, Color.Blue)
    Dim blur1 = host.Place(Of Component_MeshBlur)()
    Dim blur2 = host.Place(Of Component_MeshBlur)()
    Wire(spray.Params.Output(0), blur1, blur2)
    Dim quad = host.Place(Of Component_MeshQuadrangulate)()
    Dim cullT = host.Place(Of Component_MeshCullFaces)()
    Wire(tri.Params.Output(0), quad, cullT)
    host.Feed(cullT, 1, True, False)
    host.Solve()

    Assert.Equal(12, Only(Of Mesh)(cull).Faces.Count)
    Assert.All(Enumerable.Range(0, 12), Sub(i) Assert.True(Only(Of Mesh)(cull).Faces(i).IsQuad))
    Assert.Equal(24, Only(Of Mesh)(del).Faces.Count)
    Assert.Equal(35, Only(Of Mesh)(delV).Vertices.Count)
    Assert.Equal(18, Only(Of Mesh)(cullV).Vertices.Count)
    Assert.NotEqual(Colours(Only(Of Mesh)(spray)), Colours(Only(Of Mesh)(blur1)))
    Assert.Equal(Colours(Only(Of Mesh)(blur1)), Colours(Only(Of Mesh)(blur2)))
    Assert.Equal(25, Only(Of Mesh)(cullT).Faces.Count)
    Assert.True(Only(Of Integer)(quad, 1) > 0)

    Dim source = Only(Of Mesh)(ms)
    Assert.Equal(25, source.Faces.Count)
    Assert.Equal(36, source.Vertices.Count)
    Assert.Equal(0, source.VertexColors.Count)
    Assert.Equal(50, Only(Of Mesh)(tri).Faces.Count)
  End Sub

  ''' <summary>
  ''' Merge Faces then Merge Faces on two coplanar squares: the second counts 2 faces before; Cap Holes Ex on a creased
  ''' open extrusion whose outline is neither planar nor a polyline splits its copy in two, and the Merge Faces after it counts 1.
  ''' </summary>
  <Fact>
  Public Sub BrepReadersLeaveTheSharedBrepAlone()
    Dim host As New Host()
    Dim squares = Brep.JoinBreps({New PlaneSurface(Plane.WorldXY, New Interval(0, 1), New Interval(0, 1)).ToBrep(), New PlaneSurface(Plane.WorldXY, New Interval(1, 2), New Interval(0, 1)).ToBrep()}, 0.01)(0)
    Dim merge = host.Place(Of Srf.Component_MergeCoPlanarFaces)()
    Dim mergeAfter = host.Place(Of Srf.Component_MergeCoPlanarFaces)()
    Wire(host.Feed(merge, 0, squares), mergeAfter)
    Dim bend As New PolyCurve()
    bend.Append(New ArcCurve(New Circle(New Plane(Pt(3, 0, 0), Vector3d.ZAxis), 1), New Interval(0, Math.PI)))
    bend.Append(New Line(Pt(2, 0, 0), Pt(0, 0, 0)))
    Dim cap = host.Place(Of Srf.Component_CapHoles)()
    Dim capAfter = host.Place(Of Srf.Component_MergeCoPlanarFaces)()
    Wire(host.Feed(cap, 0, Surface.CreateExtrusion(bend, New Vector3d(0, 0, 2)).ToBrep()), capAfter)
    host.Solve()
    Assert.Equal(1, Only(Of Integer)(merge, 2))
    Assert.Equal(2, Only(Of Integer)(mergeAfter, 1))
    Assert.Equal(2, Only(Of Brep)(cap).Faces.Count)
    Assert.Equal(1, Only(Of Integer)(capAfter, 1))
  End Sub

  ''' <summary>A profile at the origin extruded along the rail (5,5,0)-(5,5,3); a Pipe on the same rail stays around (5,5,1.5).</summary>
  <Fact>
  Public Sub ExtrudeAlongLeavesItsRailWhereItWas()
    Dim host As New Host()
    Dim extrude = host.Place(Of Srf.Component_ExtrudeAlongCurve)()
    Dim pipe = host.Place(Of Srf.Component_PipeSurface)()
    host.Feed(extrude, 0, New LineCurve(Pt(0, 0, 0), Pt(1, 0, 0)))
    Wire(host.Feed(extrude, 1, New LineCurve(Pt(5, 5, 0), Pt(5, 5, 3))), pipe)
    host.Solve()
    Assert.Equal(3.0, Only(Of Brep)(extrude).GetBoundingBox(True).Max.Z, 3)
    Assert.InRange(Only(Of Brep)(pipe).GetBoundingBox(True).Center.DistanceTo(Pt(5, 5, 1.5)), 0, 0.001)
  End Sub

  ''' <summary>Rails of domain [5,10] into Sweep2 and each into a Pipe Variable with t 5 and 10, radii 1 and 2: a frustum of area 3 pi sqrt(26).</summary>
  <Fact>
  Public Sub Sweep2LeavesItsRailsDomains()
    Dim rail1 As Curve = New LineCurve(Pt(0, 0, 0), Pt(0, 0, 5))
    Dim rail2 As Curve = New LineCurve(Pt(4, 0, 0), Pt(4, 0, 5))
    rail1.Domain = New Interval(5, 10) : rail2.Domain = New Interval(5, 10)
    Dim host As New Host()
    Dim sweep = host.Place(Of Srf.Component_Sweep2)()
    Dim pipes = {host.Place(Of Srf.Component_PipeSurfaceEx)(), host.Place(Of Srf.Component_PipeSurfaceEx)()}
    Wire(host.Feed(sweep, 0, rail1), pipes(0))
    Wire(host.Feed(sweep, 1, rail2), pipes(1))
    host.Feed(sweep, 2, New LineCurve(Pt(0, 0, 0), Pt(4, 0, 0)))
    For Each p In pipes
      host.Feed(p, 1, 5.0, 10.0) : host.Feed(p, 2, 1.0, 2.0)
    Next
    host.Solve()
    Near(20.0, AreaMassProperties.Compute(Only(Of Brep)(sweep)).Area)
    For Each p In pipes
      Near(3 * Math.PI * Math.Sqrt(26), AreaMassProperties.Compute(Only(Of Brep)(p)).Area)
    Next
  End Sub

  ''' <summary>The plane z = 5 through the Brep [0,10]^3 intersects it (1); a point within is inside (0).</summary>
  <Fact>
  Public Sub ShapeInBrepPlaneIntersects()
    Dim host As New Host()
    Dim c = host.Place(Of Component_IsShapeInBrep)()
    host.Feed(c, 0, Brep.CreateFromBox(New BoundingBox(Pt(0, 0, 0), Pt(10, 10, 10))))
    host.Feed(c, 1, New Plane(Pt(0, 0, 5), Vector3d.ZAxis), Pt(5, 5, 5))
    host.Solve()
    Assert.Equal({1, 0}, Host.Output(Of Integer)(c, 0))
  End Sub

  ''' <summary>
  ''' Surface | Line with "Limit To First" clicked on, and one read from its saved state: for two lines through a sphere
  ''' both put the two first points in one branch.
  ''' </summary>
  <Fact>
  Public Sub SurfaceLineReadSetsOutputAccess()
    Dim host As New Host()
    Dim clicked = host.Place(Of Component_SurfaceLineIntersect)()
    host.Feed(clicked, 0, New Sphere(Plane.WorldXY, 5).ToNurbsSurface())
    host.Feed(clicked, 1, New Line(Pt(-1, 0, 0), Pt(1, 0, 0)), New Line(Pt(0, -1, 0), Pt(0, 1, 0)))
    HostTests.Menu(clicked, "Limit To First", True)
    Dim restored = HostTests.RoundTrip(host, clicked)
    host.Solve()
    For Each c In {clicked, restored}
      Assert.Equal(1, c.Params.Output(1).VolatileData.PathCount)
      Assert.Equal({Pt(-5, 0, 0), Pt(0, -5, 0)}, Host.Output(Of Point3d)(c, 1).Select(Function(p) New Point3d(Math.Round(p.X, 2), Math.Round(p.Y, 2), Math.Round(p.Z, 2))))
    Next
  End Sub

  ''' <summary>A 2.8 x 6.4 x 4.6 box mesh: valid for depths 1 to 10, not for 1 to 5 (the depth 6.4 exceeds it).</summary>
  <Fact>
  Public Sub MeshDepthSetsValid()
    Dim box = Mesh.CreateFromBox(New Box(Plane.WorldXY, New Interval(0, 2.8), New Interval(0, 6.4), New Interval(0, 4.6)), 1, 1, 1)
    Dim host As New Host()
    Dim depths As New List(Of Component_MeshDepth)
    For Each max As Double In {10.0, 5.0}
      depths.Add(host.Place(Of Component_MeshDepth)())
      host.Feed(depths.Last(), 0, box) : host.Feed(depths.Last(), 2, max)
    Next
    host.Solve()
    Assert.Equal({True, False}, depths.Select(Function(d) Only(Of Boolean)(d, 1)))
  End Sub

  ''' <summary>Two crossing slabs and a cube: each slab's topology branch holds the other's index, the cube's is empty.</summary>
  <Fact>
  Public Sub BoxSlitsTopologyListsCutters()
    Dim host As New Host()
    Dim c = host.Place(Of Component_BoxSlits)()
    host.Feed(c, 0, New Box(New BoundingBox(Pt(0, -0.5, 0), Pt(10, 0.5, 4))), New Box(New BoundingBox(Pt(4.5, -5, 0), Pt(5.5, 5, 4))), New Box(New BoundingBox(Pt(20, 20, 20), Pt(21, 21, 21))))
    host.Solve()
    Dim tree As IGH_Structure = c.Params.Output(1).VolatileData
    Assert.Equal({"1", "0", ""}, Enumerable.Range(0, tree.PathCount).Select(Function(i) String.Join(",", tree.get_Branch(i).Cast(Of GH_Integer)().Select(Function(g) g.Value))))
  End Sub
End Class
