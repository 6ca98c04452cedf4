Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit
Imports AC = SurfaceComponents.AnalysisComponents
Imports PC = SurfaceComponents.PrimitiveComponents
Imports SC = SurfaceComponents.SurfaceComponents
Imports SO = SurfaceComponents.SolidComponents

''' <summary>Breps with planar caps on curved faces stay closed through booleans, Boundary Volume and Cap Holes.</summary>
Public Class ClosedTessellationTests
  ''' <summary>The Cylinder (or Cone) component on the plane, through Cap Holes.</summary>
  Private Shared Function Capped(host As Host, pl As Plane, r As Double, l As Double, Optional cone As Boolean = False) As IGH_Component
    Dim c As IGH_Component = If(cone, CType(host.Place(Of PC.Component_Cone)(), IGH_Component), host.Place(Of PC.Component_Cylinder)())
    host.Feed(c, 0, pl) : host.Feed(c, 1, r) : host.Feed(c, 2, l)
    Dim cap = host.Place(Of SC.Component_CapPlanarHoles)()
    cap.Params.Input(0).AddSource(c.Params.Output(0))
    Return cap
  End Function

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
    Assert.Equal(volumes.Length, breps.Count)
    For i As Integer = 0 To breps.Count - 1
      Assert.True(breps(i).IsSolid, c.Name & " result " & i & " is open")
      Assert.InRange(VolumeMassProperties.Compute(breps(i)).Volume, volumes(i) * 0.999, volumes(i) * 1.001)
    Next
  End Sub

  <Fact>
  Public Sub BooleansWithCappedCylindersAndConesAreClosed()
    Dim host As New Host()
    Dim box = host.Feed(host.Place(Of SO.Component_BooleanUnion)(), 0, Brep.CreateFromBox(New BoundingBox(New Point3d(0, 0, 0), New Point3d(4, 4, 2))))
    Dim cyl = Capped(host, New Plane(New Point3d(2, 2, -1), Vector3d.ZAxis), 1, 4).Params.Output(0)
    Dim union = Wire(Of SO.Component_BooleanUnion)(host, {box, cyl})
    Dim stubs = Wire(Of SO.Component_BooleanDifference)(host, {cyl}, {box})
    Dim top = host.Feed(host.Place(Of SO.Component_BooleanUnion)(), 0, Brep.CreateFromBox(New BoundingBox(New Point3d(-3, -3, 2), New Point3d(3, 3, 4))))
    Dim frustum = Wire(Of SO.Component_BooleanDifference)(host, {Capped(host, Plane.WorldXY, 2, 3, True).Params.Output(0)}, {top})
    ' a tilted capped cylinder (r 1.5, length 2.5) and the unit ball about its base's centre, half of it inside
    Dim ball = host.Place(Of PC.Component_Sphere4Pt)()
    host.Feed(ball, 0, New Point3d(2, 2, 3)) : host.Feed(ball, 1, New Point3d(0, 2, 3))
    host.Feed(ball, 2, New Point3d(1, 3, 3)) : host.Feed(ball, 3, New Point3d(1, 2, 4))
    Dim drum = Capped(host, New Plane(New Point3d(1, 2, 3), New Vector3d(1, 1, 0.3)), 1.5, 2.5).Params.Output(0)
    Dim bulge = Wire(Of SO.Component_BooleanUnion)(host, {drum, ball.Params.Output(2)})
    host.Solve()
    Solids(bulge, Math.PI * 1.5 * 1.5 * 2.5 + 2 * Math.PI / 3)
    Solids(union, 32 + 2 * Math.PI)
    Solids(stubs, Math.PI, Math.PI)
    Solids(frustum, 4 * Math.PI - 4 * Math.PI / 27)
  End Sub

  <Fact>
  Public Sub BoundaryVolumeOfCappedCylinderFaces()
    Dim host As New Host()
    Dim parts = Wire(Of AC.Component_DeconstructBrep)(host, {Capped(host, New Plane(New Point3d(1, 2, 3), New Vector3d(0, 1, 1)), 1.5, 2.5).Params.Output(0)})
    Dim solid = Wire(Of SO.Component_CreateSolid)(host, {parts.Params.Output(0)})
    ' a Cylinder's wall and two discs from Boundary Surfaces whose circles start elsewhere on its rims
    Dim wall = host.Place(Of PC.Component_Cylinder)()
    host.Feed(wall, 1, 1.0) : host.Feed(wall, 2, 2.0)
    Dim discs = host.Place(Of SC.Component_BoundarySurfaces)()
    host.Feed(discs, 0, New Circle(New Plane(Point3d.Origin, New Vector3d(Math.Cos(0.37), Math.Sin(0.37), 0), New Vector3d(-Math.Sin(0.37), Math.Cos(0.37), 0)), 1),
                        New Circle(New Plane(New Point3d(0, 0, 2), New Vector3d(Math.Cos(1.9), Math.Sin(1.9), 0), New Vector3d(-Math.Sin(1.9), Math.Cos(1.9), 0)), 1))
    Dim drum = Wire(Of SO.Component_CreateSolid)(host, {wall.Params.Output(0), discs.Params.Output(0)})
    host.Solve()
    Solids(solid, Math.PI * 1.5 * 1.5 * 2.5)
    Solids(drum, 2 * Math.PI)
  End Sub

  <Fact>
  Public Sub CapHolesClosesBothHalvesOfASplitCylinder()
    Dim host As New Host()
    Dim c = host.Place(Of PC.Component_Cylinder)()
    host.Feed(c, 1, 1.0) : host.Feed(c, 2, 4.0)
    Dim cutter = host.Place(Of PC.Component_PlaneSurface)()
    host.Feed(cutter, 0, New Plane(New Point3d(0, 0, 2), New Vector3d(-0.5, 0, 1)))
    Dim split = Wire(Of SO.Component_SplitBrep)(host, {c.Params.Output(0)}, {cutter.Params.Output(0)})
    Dim cap = Wire(Of SC.Component_CapPlanarHoles)(host, {split.Params.Output(0)})
    Dim capEx = Wire(Of SC.Component_CapHoles)(host, {split.Params.Output(0)})
    host.Solve()
    Solids(cap, 2 * Math.PI, 2 * Math.PI)
    Solids(capEx, 2 * Math.PI, 2 * Math.PI)
    Assert.Equal({True, True}, Host.Output(Of Boolean)(capEx, 2))
  End Sub
End Class
