Imports Rhino.Geometry
Imports Xunit

Public Class StartTests
  ''' <summary>The start's definition: boxes wired into Volume give their volumes and centroids.</summary>
  <Fact>
  Public Sub VolumeOfBoxes()
    Dim host As New Host()
    Dim component = host.Place(Of AnalysisComponents.Component_VolumeProperties)()
    ' The second box has X in −1..1, Y in 0..1 and Z in 0..5 about origin (1, 1, 1). Its volume is
    ' 2 · 1 · 5 = 10, and its centroid is (1 + 0, 1 + 0.5, 1 + 2.5) = (1, 1.5, 3.5).
    host.Feed(component, 0, New Box(Plane.WorldXY, New Interval(0, 2), New Interval(0, 3), New Interval(0, 4)), New Box(New Plane(New Point3d(1, 1, 1), Vector3d.ZAxis), New Interval(-1, 1), New Interval(0, 1), New Interval(0, 5)))
    host.Solve()
    Dim volumes = Host.Output(Of Double)(component, 0)
    ' The first box is 2 · 3 · 4 = 24; the third argument compares to 6 decimal places.
    Assert.Equal(24.0, volumes(0), 6)
    Assert.Equal(10.0, volumes(1), 6)
    Dim centroid = Host.Output(Of Point3d)(component, 1)(1)
    Assert.True(centroid.DistanceTo(New Point3d(1, 1.5, 3.5)) < 0.000001, centroid.ToString())
  End Sub

  ''' <summary>Deconstruct Box gives the box's plane and its three intervals.</summary>
  <Fact>
  Public Sub DeconstructBoxGivesPlaneAndIntervals()
    Dim host As New Host()
    Dim component = host.Place(Of AnalysisComponents.Component_DeconstructBox)()
    host.Feed(component, 0, New Box(Plane.WorldXY, New Interval(0, 2), New Interval(0, 3), New Interval(0, 4)), New Box(New Plane(New Point3d(1, 1, 1), Vector3d.ZAxis), New Interval(-1, 1), New Interval(0, 1), New Interval(0, 5)))
    host.Solve()
    Dim planes = Host.Output(Of Plane)(component, 0)
    Assert.Equal(2, planes.Count)
    Assert.Equal(New Point3d(1, 1, 1), planes(1).Origin)
    ' Output 2 returns the first box's Y interval, 0..3, and output 3 returns the second box's Z
    ' interval, 0..5.
    Assert.Equal(New Interval(0, 3), Host.Output(Of Interval)(component, 2)(0))
    Assert.Equal(New Interval(0, 5), Host.Output(Of Interval)(component, 3)(1))
  End Sub
End Class
