Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports SurfaceComponents.MeshComponents
Imports SurfaceComponents.PrimitiveComponents
Imports SurfaceComponents.SurfaceComponents
Imports Xunit

Public Class MeshingTests
  ''' <summary>
  ''' Area of the mesh as computed by Rhino's area mass properties; the sphere test compares it
  ''' against 4π.
  ''' </summary>
  Private Shared Function Area(m As Mesh) As Double
    Return AreaMassProperties.Compute(m).Area
  End Function

  ''' <summary>Mesh Brep of a unit Quad Sphere with the given settings component's output; checks the mesh is a closed, outward, manifold mesh on the sphere.</summary>
  Private Shared Function SphereMesh(Of T As {IGH_Component, New})(Optional maxEdge As Double = 0) As Mesh
    Dim host As New Host()
    Dim sphere = host.Place(Of Component_QuadSphere)()
    Dim settings = host.Place(Of T)()
    ' Input 9 is fed only for a positive edge limit, so the default of 0 leaves that input of the
    ' settings component untouched.
    If maxEdge > 0 Then host.Feed(settings, 9, maxEdge)
    Dim mesher = host.Place(Of Component_MeshBRep)()
    mesher.Params.Input(0).AddSource(sphere.Params.Output(0))
    mesher.Params.Input(1).AddSource(settings.Params.Output(0))
    host.Solve()
    Dim m = Host.Output(Of Mesh)(mesher, 0).Single()
    Assert.True(m.IsClosed)
    Dim edges = m.TopologyEdges
    ' Every topology edge must border exactly two faces, so the mesh has no naked and no
    ' non-manifold edges.
    Assert.All(Enumerable.Range(0, edges.Count), Sub(e) Assert.Equal(2, edges.GetConnectedFaces(e).Length))
    ' Every vertex must lie within 1e-9 of the unit radius around the origin.
    Assert.All(m.Vertices.ToPoint3dArray(), Sub(p) Assert.InRange(p.DistanceTo(Point3d.Origin), 1 - 0.000000001, 1 + 0.000000001))
    For i As Integer = 0 To m.Faces.Count - 1
      Dim f = m.Faces(i)
      ' The cross product (B − A) × (C − A) gives the face normal implied by the A→B→C winding.
      Dim n = Vector3d.CrossProduct(m.Vertices.Point3dAt(f.B) - m.Vertices.Point3dAt(f.A), m.Vertices.Point3dAt(f.C) - m.Vertices.Point3dAt(f.A))
      ' On a sphere centred at the origin, A's position vector points outward, so a positive dot
      ' product means the face winds outward.
      Assert.True(n * New Vector3d(m.Vertices.Point3dAt(f.A)) > 0, "face " & i & " winds inward")
    Next
    Return m
  End Function

  <Fact>
  Public Sub MeshBrepOfQuadSphereIsClosedOnTheSphere()
    Dim speed = SphereMesh(Of Component_MeshSettingsJaggedAndFaster)()
    Dim quality = SphereMesh(Of Component_MeshSettingsSmoothAndSlower)()
    ' The smooth settings must land closer to the sphere's true area, 4π ≈ 12.566, than the jagged
    ' ones.
    Assert.True(Math.Abs(Area(quality) - 4 * Math.PI) < Math.Abs(Area(speed) - 4 * Math.PI))
    ' Flat faces with their vertices on the sphere give a smaller area, so 4π is the upper bound;
    ' 0.99 · 4π ≈ 12.441 is the lower bound.
    Assert.InRange(Area(quality), 0.99 * 4 * Math.PI, 4 * Math.PI)
    Dim custom = SphereMesh(Of Component_MeshSettingsCustom)(0.2)
    Assert.All(Enumerable.Range(0, custom.TopologyEdges.Count), Sub(e) Assert.True(custom.TopologyEdges.EdgeLine(e).Length <= 0.2))
  End Sub

  <Fact>
  Public Sub MeshBrepHealsGapOntoVertices()
    ' A 2 x 2 x 2 box of six faces whose top lies 0.005 high, joined within 0.01.
    Dim c As Point3d() = {New Point3d(0, 0, 0), New Point3d(2, 0, 0), New Point3d(2, 2, 0), New Point3d(0, 2, 0)}
    Dim up = Function(p As Point3d, z As Double) New Point3d(p.X, p.Y, z)
    ' The bottom corners run 0, 3, 2, 1, the reverse of the top's order. The top sits at 2.005
    ' while the sides stop at 2, a 0.005 gap inside the 0.01 join tolerance.
    Dim faces As New List(Of Brep) From {Brep.CreateFromCornerPoints(c(0), c(3), c(2), c(1), 0.01),
      Brep.CreateFromCornerPoints(up(c(0), 2.005), up(c(1), 2.005), up(c(2), 2.005), up(c(3), 2.005), 0.01)}
    For i As Integer = 0 To 3
      ' (i + 1) Mod 4 wraps side 3 back to corner 0, closing the ring of four sides.
      Dim a = c(i), b = c((i + 1) Mod 4)
      faces.Add(Brep.CreateFromCornerPoints(a, b, up(b, 2), up(a, 2), 0.01))
    Next
    Dim host As New Host()
    Dim mesher = host.Place(Of Component_MeshBRep)()
    host.Feed(mesher, 0, Brep.JoinBreps(faces, 0.01).Single())
    host.Solve()
    Dim m = Host.Output(Of Mesh)(mesher, 0).Single()
    Assert.True(m.IsClosed)
    ' Vertex heights are compared exactly, so any Z outside 0, 2 and 2.005 fails.
    Assert.All(m.Vertices.ToPoint3dArray(), Sub(p) Assert.Contains(p.Z, {0, 2, 2.005}))
  End Sub

  <Fact>
  Public Sub SimpleMeshOfDiscIsRefused()
    Dim host As New Host()
    Dim boundary = host.Place(Of Component_BoundarySurfaces)()
    host.Feed(boundary, 0, New Circle(Plane.WorldXY, 1))
    Dim simple = host.Place(Of Component_MeshBrepSimple)()
    simple.Params.Input(0).AddSource(boundary.Params.Output(0))
    host.Solve()
    Assert.Single(Host.Output(boundary, 0))
    ' Null items are filtered out first, so the test passes whether the refused output holds nulls
    ' or holds nothing.
    Assert.Empty(Host.Output(simple, 0).Where(Function(m) m IsNot Nothing))
    Assert.Contains(simple.RuntimeMessages(GH_RuntimeMessageLevel.Error), Function(s) s.Contains("cannot be represented by a triangle or a quad"))
  End Sub

  <Fact>
  Public Sub UnweldSplitsAtItsAngle()
    Dim host As New Host()
    Dim weld = host.Place(Of Component_MeshWeld)()
    host.Feed(weld, 0, Mesh.CreateFromBox(New Box(Plane.WorldXY, New Interval(0, 2), New Interval(0, 2), New Interval(0, 2)), 1, 1, 1))
    Dim unweld = host.Place(Of Component_MeshUnweld)()
    unweld.Params.Input(0).AddSource(weld.Params.Output(0))
    host.Solve()
    ' With one face per side, welding shares each of the box's 8 corners.
    Assert.Equal(8, Host.Output(Of Mesh)(weld, 0).Single().Vertices.Count)
    ' Unwelding at the box's right angles gives each of the 6 faces its own 4 vertices: 6 × 4 =
    ' 24.
    Assert.Equal(24, Host.Output(Of Mesh)(unweld, 0).Single().Vertices.Count)
  End Sub
End Class
