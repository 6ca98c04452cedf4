Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit
Imports AC = SurfaceComponents.AnalysisComponents
Imports PC = SurfaceComponents.PrimitiveComponents
Imports SO = SurfaceComponents.SolidComponents

''' <summary>Solid booleans with curved Breps, as a user wires them, measured by the Volume component.</summary>
Public Class SolidBooleanTests
  ''' <summary>A Sphere 4Pt of radius 1 about the centre, fitted through four of its points.</summary>
  Private Shared Function Ball(host As Host, c As Point3d) As IGH_Component
    Dim s = host.Place(Of PC.Component_Sphere4Pt)()
    host.Feed(s, 0, c + New Vector3d(1, 0, 0))
    host.Feed(s, 1, c - New Vector3d(1, 0, 0))
    host.Feed(s, 2, c + New Vector3d(0, 1, 0))
    host.Feed(s, 3, c + New Vector3d(0, 0, 1))
    Return s
  End Function

  <Fact>
  Public Sub BoxMinusSphereInsideItIsOneSolidOfTheRightVolume()
    ' The box [0,4] x [0,2] x [0,3] less the unit ball at (2, 1, 1.5): 24 - 4 pi / 3.
    Dim host As New Host()
    Dim diff = host.Place(Of SO.Component_BooleanDifference)()
    host.Feed(diff, 0, Brep.CreateFromBox(New BoundingBox(New Point3d(0, 0, 0), New Point3d(4, 2, 3))))
    diff.Params.Input(1).AddSource(Ball(host, New Point3d(2, 1, 1.5)).Params.Output(2))
    Dim volume = host.Place(Of AC.Component_VolumeProperties)()
    volume.Params.Input(0).AddSource(diff.Params.Output(0))
    host.Solve()
    Dim result = Host.Output(Of Brep)(diff, 0)
    Assert.Equal(1, result.Count)
    Assert.True(result(0).IsSolid)
    Dim expected As Double = 24 - 4 * Math.PI / 3
    Assert.InRange(Host.Output(Of Double)(volume, 0)(0), expected * 0.999, expected * 1.001)
  End Sub
End Class
