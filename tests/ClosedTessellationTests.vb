Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit
Imports AC = SurfaceComponents.AnalysisComponents
Imports MC = SurfaceComponents.MeshComponents
Imports PC = SurfaceComponents.PrimitiveComponents
Imports SC = SurfaceComponents.SurfaceComponents
Imports SO = SurfaceComponents.SolidComponents

''' <summary>Breps with planar caps on curved faces stay closed through booleans, Boundary Volume, Cap Holes and Mesh Brep; meshes keep no face collapsed at a pole.</summary>
Public Class ClosedTessellationTests
  ''' <summary>The Cylinder (or Cone) component on the plane, through Cap Holes.</summary>
  Private Shared Function Capped(host As Host, pl As Plane, r As Double, l As Double, Optional cone As Boolean = False) As IGH_Component
    ' The If needs one result type, so the cone is cast to IGH_Component. Inputs 0, 1 and 2 take
    ' the plane, the radius and the length.
    Dim c As IGH_Component = If(cone, CType(host.Place(Of PC.Component_Cone)(), IGH_Component), host.Place(Of PC.Component_Cylinder)())
    host.Feed(c, 0, pl) : host.Feed(c, 1, r) : host.Feed(c, 2, l)
    Dim cap = host.Place(Of SC.Component_CapPlanarHoles)()
    ' The returned component is Cap Planar Holes, so callers take its output 0 as the closed solid
    ' and never read the Cylinder or Cone itself.
    cap.Params.Input(0).AddSource(c.Params.Output(0))
    Return cap
  End Function

  ''' <summary>
  ''' Each ParamArray element lists the sources for the input of the same index, and several sources
  ''' in one array all go to that input. For example, Wire(host, {cyl}, {box}) puts cyl on input 0
  ''' and box on input 1.
  ''' </summary>
  Private Shared Function Wire(Of T As {IGH_Component, New})(host As Host, ParamArray sources As IGH_Param()()) As T
    Dim c = host.Place(Of T)()
    For i As Integer = 0 To sources.Length - 1
      For Each s In sources(i)
        c.Params.Input(i).AddSource(s)
      Next
    Next
    Return c
  End Function

  ''' <summary>Asserts the component's Breps are closed solids of the given volumes (within 1e-3).</summary>
  Private Shared Sub Solids(c As IGH_Component, ParamArray volumes As Double())
    Dim breps = Host.Output(Of Brep)(c, 0)
    ' Volumes are matched to Breps by position, so the counts must agree before the loop reads
    ' volumes(i).
    Assert.Equal(volumes.Length, breps.Count)
    For i As Integer = 0 To breps.Count - 1
      Assert.True(breps(i).IsSolid, c.Name & " result " & i & " is open")
      ' The band is 0.1 percent either way: for 2π ≈ 6.283 the volume must fall within about
      ' 0.0063 of it.
      Assert.InRange(VolumeMassProperties.Compute(breps(i)).Volume, volumes(i) * 0.999, volumes(i) * 1.001)
    Next
  End Sub

  <Fact>
  Public Sub BooleansWithCappedCylindersAndConesAreClosed()
    Dim host As New Host()
    ' This union is fed only the box, and the parameter Feed returns is wired into the next
    ' components as the box's source.
    Dim box = host.Feed(host.Place(Of SO.Component_BooleanUnion)(), 0, Brep.CreateFromBox(New BoundingBox(New Point3d(0, 0, 0), New Point3d(4, 4, 2))))
    Dim cyl = Capped(host, New Plane(New Point3d(2, 2, -1), Vector3d.ZAxis), 1, 4).Params.Output(0)
    ' The cylinder runs from z -1 to 3 about (2,2), so 2π of it lies inside the 4x4x2 box, π below
    ' it and π above it.
    Dim union = Wire(Of SO.Component_BooleanUnion)(host, {box, cyl})
    ' Cylinder minus box leaves the parts below z 0 and above z 2, each of radius 1 and height 1,
    ' hence two solids of π.
    Dim stubs = Wire(Of SO.Component_BooleanDifference)(host, {cyl}, {box})
    Dim top = host.Feed(host.Place(Of SO.Component_BooleanUnion)(), 0, Brep.CreateFromBox(New BoundingBox(New Point3d(-3, -3, 2), New Point3d(3, 3, 4))))
    ' The cone has radius 2, height 3 and apex at z 3. Above z 2 it loses a tip of radius 2/3 and
    ' height 1, of volume π·(4/9)/3 = 4π/27, from the full 4π.
    Dim frustum = Wire(Of SO.Component_BooleanDifference)(host, {Capped(host, Plane.WorldXY, 2, 3, True).Params.Output(0)}, {top})
    ' a tilted capped cylinder (r 1.5, length 2.5) and the unit ball about its base's centre, half of it inside
    Dim ball = host.Place(Of PC.Component_Sphere4Pt)()
    ' The four points lie on the unit sphere about (1,2,3), and output 2 is wired below as that
    ' ball.
    host.Feed(ball, 0, New Point3d(2, 2, 3)) : host.Feed(ball, 1, New Point3d(0, 2, 3))
    host.Feed(ball, 2, New Point3d(1, 3, 3)) : host.Feed(ball, 3, New Point3d(1, 2, 4))
    Dim drum = Capped(host, New Plane(New Point3d(1, 2, 3), New Vector3d(1, 1, 0.3)), 1.5, 2.5).Params.Output(0)
    Dim bulge = Wire(Of SO.Component_BooleanUnion)(host, {drum, ball.Params.Output(2)})
    host.Solve()
    ' The cylinder gives π·1.5²·2.5, and the hemisphere left outside it adds (4/3)π/2 = 2π/3.
    Solids(bulge, Math.PI * 1.5 * 1.5 * 2.5 + 2 * Math.PI / 3)
    Solids(union, 32 + 2 * Math.PI)
    Solids(stubs, Math.PI, Math.PI)
    Solids(frustum, 4 * Math.PI - 4 * Math.PI / 27)
  End Sub

  <Fact>
  Public Sub BoundaryVolumeOfCappedCylinderFaces()
    Dim host As New Host()
    ' Deconstruct Brep splits the capped tilted cylinder into faces, and Create Solid must rejoin
    ' them into the same volume, π·1.5²·2.5.
    Dim parts = Wire(Of AC.Component_DeconstructBrep)(host, {Capped(host, New Plane(New Point3d(1, 2, 3), New Vector3d(0, 1, 1)), 1.5, 2.5).Params.Output(0)})
    Dim solid = Wire(Of SO.Component_CreateSolid)(host, {parts.Params.Output(0)})
    ' a Cylinder's wall and two discs from Boundary Surfaces whose circles start elsewhere on its rims
    Dim wall = host.Place(Of PC.Component_Cylinder)()
    host.Feed(wall, 1, 1.0) : host.Feed(wall, 2, 2.0)
    Dim discs = host.Place(Of SC.Component_BoundarySurfaces)()
    ' The circles' planes turn their start points by 0.37 and 1.9 radians about Z, so the discs'
    ' edges at z 0 and 2 do not begin where the wall's rims do.
    host.Feed(discs, 0, New Circle(New Plane(Point3d.Origin, New Vector3d(Math.Cos(0.37), Math.Sin(0.37), 0), New Vector3d(-Math.Sin(0.37), Math.Cos(0.37), 0)), 1),
                        New Circle(New Plane(New Point3d(0, 0, 2), New Vector3d(Math.Cos(1.9), Math.Sin(1.9), 0), New Vector3d(-Math.Sin(1.9), Math.Cos(1.9), 0)), 1))
    Dim drum = Wire(Of SO.Component_CreateSolid)(host, {wall.Params.Output(0), discs.Params.Output(0)})
    host.Solve()
    Solids(solid, Math.PI * 1.5 * 1.5 * 2.5)
    ' Radius 1 and length 2 give π·1²·2.
    Solids(drum, 2 * Math.PI)
  End Sub

  <Fact>
  Public Sub CapHolesClosesBothHalvesOfASplitCylinder()
    Dim host As New Host()
    Dim c = host.Place(Of PC.Component_Cylinder)()
    host.Feed(c, 1, 1.0) : host.Feed(c, 2, 4.0)
    Dim cutter = host.Place(Of PC.Component_PlaneSurface)()
    ' The cutter crosses the axis at z 2, so each half's height varies linearly across the disc
    ' and averages 2. That gives π·1²·2 = 2π for both halves.
    host.Feed(cutter, 0, New Plane(New Point3d(0, 0, 2), New Vector3d(-0.5, 0, 1)))
    Dim split = Wire(Of SO.Component_SplitBrep)(host, {c.Params.Output(0)}, {cutter.Params.Output(0)})
    Dim cap = Wire(Of SC.Component_CapPlanarHoles)(host, {split.Params.Output(0)})
    Dim capEx = Wire(Of SC.Component_CapHoles)(host, {split.Params.Output(0)})
    host.Solve()
    Solids(cap, 2 * Math.PI, 2 * Math.PI)
    Solids(capEx, 2 * Math.PI, 2 * Math.PI)
    Assert.Equal({True, True}, Host.Output(Of Boolean)(capEx, 2))
  End Sub

  ''' <summary>Asserts each edge of the mesh borders two faces (a naked one only with both ends at height rimZ), no face has zero area, and every vertex passes onShape.</summary>
  Private Shared Sub Sound(m As Mesh, onShape As Func(Of Point3d, Boolean), Optional rimZ As Double = Double.NaN)
    Dim t = m.TopologyEdges
    For e As Integer = 0 To t.Count - 1
      Dim l = t.EdgeLine(e), n = t.GetConnectedFaces(e).Length
      If n <> 1 OrElse Math.Abs(l.From.Z - rimZ) > 0.000000001 OrElse Math.Abs(l.To.Z - rimZ) > 0.000000001 Then Assert.Equal(2, n)
    Next
    Dim v = m.Vertices.ToPoint3dArray()
    For Each f In Enumerable.Range(0, m.Faces.Count).Select(Function(i) m.Faces(i))
      ' Each cross product length is twice a triangle's area, and a quad is split along A–C. Only
      ' the comparison with 1e-9 matters, so the factor 2 does no harm.
      Dim area = Vector3d.CrossProduct(v(f.B) - v(f.A), v(f.C) - v(f.A)).Length + If(f.IsQuad, Vector3d.CrossProduct(v(f.C) - v(f.A), v(f.D) - v(f.A)).Length, 0)
      Assert.True(area > 0.000000001, "a face of zero area")
    Next
    ' Each onShape test allows 1e-9, so any vertex placed off the exact surface fails here.
    Assert.All(v, Sub(p) Assert.True(onShape(p), "a vertex off the Brep"))
  End Sub

  <Fact>
  Public Sub MeshBrepOfCappedCylinderAndConeIsClosed()
    Dim host As New Host()
    Dim speed = host.Place(Of MC.Component_MeshSettingsJaggedAndFaster)()
    Dim custom = host.Place(Of MC.Component_MeshSettingsCustom)()
    host.Feed(custom, 9, 0.3)
    Dim shapes = {Capped(host, Plane.WorldXY, 2, 5), Capped(host, Plane.WorldXY, 2, 3, True)}
    ' The query nests settings inside shapes. So meshes holds (cylinder, jagged), (cylinder,
    ' custom), (cone, jagged) and (cone, custom), and k \ 2 below picks the shape.
    Dim meshes = (From s In shapes From st In {speed, custom} Select Wire(Of MC.Component_MeshBRep)(host, {s.Params.Output(0)}, {st.Params.Output(0)})).ToList()
    host.Solve()
    ' wall radius at height z, top, and the true area of the cylinder (r 2, length 5) and the cone (r 2, height 3)
    Dim radius As Func(Of Double, Double)() = {Function(z) 2.0, Function(z) 2 * (3 - z) / 3}
    ' For the cylinder, the wall is 2π·2·5 = 20π plus two discs of 4π. For the cone, the slant is
    ' √(2²+3²) = √13, the wall π·2·√13, plus a base of 4π.
    Dim top As Double() = {5, 3}, area As Double() = {20 * Math.PI + 8 * Math.PI, 2 * Math.PI * Math.Sqrt(13) + 4 * Math.PI}
    For k As Integer = 0 To 3
      Dim s As Integer = k \ 2
      Dim m = Host.Output(Of Mesh)(meshes(k), 0).Single()
      Sound(m, Function(p)
                 Dim r = Math.Sqrt(p.X * p.X + p.Y * p.Y)
                 Dim onCap = (Math.Abs(p.Z) < 0.000000001 OrElse Math.Abs(p.Z - top(s)) < 0.000000001) AndAlso r <= 2.000000001
                 Return onCap OrElse (Math.Abs(r - radius(s)(p.Z)) < 0.000000001 AndAlso p.Z > -0.000000001 AndAlso p.Z < top(s) + 0.000000001)
               End Function)
      ' Flat faces on chords of the curved wall keep the mesh area at or below the exact one, and
      ' it may fall short by at most 10 percent.
      Assert.InRange(AreaMassProperties.Compute(m).Area, 0.9 * area(s), area(s))
    Next
  End Sub

  <Fact>
  Public Sub MeshBrepLeavesNoFaceCollapsedAtAPoleOrApex()
    Dim host As New Host()
    Dim sphere = host.Place(Of PC.Component_Sphere4Pt)()
    host.Feed(sphere, 0, New Point3d(3, 0, 0)) : host.Feed(sphere, 1, New Point3d(-3, 0, 0))
    host.Feed(sphere, 2, New Point3d(0, 3, 0)) : host.Feed(sphere, 3, New Point3d(0, 0, 3))
    Dim ball = host.Place(Of SC.Component_RevSurface)()
    ' The arc's plane has X along -Z and Y along +X. From 0 to π the arc runs (0,0,-3) through
    ' (3,0,0) to (0,0,3), and revolving it about Z gives a radius 3 sphere with poles at z ±3.
    host.Feed(ball, 0, New ArcCurve(New Circle(New Plane(Point3d.Origin, -Vector3d.ZAxis, Vector3d.XAxis), 3), New Interval(0, Math.PI)))
    host.Feed(ball, 1, New Line(New Point3d(0, 0, -3), New Point3d(0, 0, 3)))
    Dim cone = host.Place(Of PC.Component_Cone)()
    host.Feed(cone, 1, 2.0) : host.Feed(cone, 2, 3.0)
    Dim custom = host.Place(Of MC.Component_MeshSettingsCustom)()
    host.Feed(custom, 9, 0.3)
    Dim sources = {sphere.Params.Output(2), ball.Params.Output(0), cone.Params.Output(0)}
    ' The first three meshes have no settings wired and the next three take the custom ones. Each
    ' group is in the order sphere, revolved ball, cone, so k Mod 3 picks the shape.
    Dim meshes = sources.Select(Function(src) Wire(Of MC.Component_MeshBRep)(host, {src})).Concat(
                 sources.Select(Function(src) Wire(Of MC.Component_MeshBRep)(host, {src}, {custom.Params.Output(0)}))).ToList()
    host.Solve()
    For k As Integer = 0 To meshes.Count - 1
      Dim m = Host.Output(Of Mesh)(meshes(k), 0).Single()
      If k Mod 3 = 2 Then
        ' The cone is uncapped, so with rimZ 0 its naked edges must lie on the base rim, and its
        ' vertices must lie at radius 2(3 - z)/3.
        Sound(m, Function(p) Math.Abs(Math.Sqrt(p.X * p.X + p.Y * p.Y) - 2 * (3 - p.Z) / 3) < 0.000000001, 0)
      Else
        Sound(m, Function(p) Math.Abs(p.DistanceTo(Point3d.Origin) - 3) < 0.000000001)
      End If
      Dim v = m.Vertices.ToPoint3dArray()
      ' These are the faces with A, B or C at (0,0,3), which is the spheres' top pole or the
      ' cone's apex.
      Dim atPole = Enumerable.Range(0, m.Faces.Count).Where(Function(i) {m.Faces(i).A, m.Faces(i).B, m.Faces(i).C}.Any(Function(j) v(j).DistanceTo(New Point3d(0, 0, 3)) < 0.000000001)).ToList()
      Assert.NotEmpty(atPole)
      ' Each such face must be a triangle, so no quad has two corners merged at that point.
      Assert.All(atPole, Sub(i) Assert.True(m.Faces(i).IsTriangle))
    Next
  End Sub
End Class
