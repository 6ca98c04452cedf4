Imports Rhino.Geometry
Imports Xunit

Public Class StartTests
  ''' <summary>The start's definition: a box wired into Deconstruct Box gives its plane and its three intervals.</summary>
  <Fact>
  Public Sub DeconstructBoxGivesPlaneAndIntervals()
    Dim host As New Host()
    Dim component = host.Place(Of AnalysisComponents.Component_DeconstructBox)()
    host.Feed(component, 0, New Box(Plane.WorldXY, New Interval(0, 2), New Interval(0, 3), New Interval(0, 4)), New Box(New Plane(New Point3d(1, 1, 1), Vector3d.ZAxis), New Interval(-1, 1), New Interval(0, 1), New Interval(0, 5)))
    host.Solve()
    Dim planes = Host.Output(Of Plane)(component, 0)
    Assert.Equal(2, planes.Count)
    Assert.Equal(New Point3d(1, 1, 1), planes(1).Origin)
    Assert.Equal(New Interval(0, 3), Host.Output(Of Interval)(component, 2)(0))
    Assert.Equal(New Interval(0, 5), Host.Output(Of Interval)(component, 3)(1))
  End Sub
End Class
