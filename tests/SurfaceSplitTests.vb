Imports Rhino.Geometry
Imports Xunit
Imports SC = SurfaceComponents.SolidComponents

''' <summary>Surface Split of closed surfaces by curves that cross the seam, wherever they start, or meet each other there.</summary>
Public Class SurfaceSplitTests
  Private Shared Function Tube() As Surface
    Return New Cylinder(New Circle(Plane.WorldXY, 2), 10).ToNurbsSurface()
  End Function

  ''' <summary>A plane at height z whose X axis points at angle a.</summary>
  Private Shared Function At(z As Double, a As Double) As Plane
    Return New Plane(New Point3d(0, 0, z), New Vector3d(Math.Cos(a), Math.Sin(a), 0), New Vector3d(-Math.Sin(a), Math.Cos(a), 0))
  End Function

  ''' <summary>The corners of a polygon of n sides round the axis at radius r (to the corners), starting at angle a, each rising by rise.</summary>
  Private Shared Function Ring(n As Integer, r As Double, a As Double, z As Double, rise As Double) As PolylineCurve
    Dim pts As New List(Of Point3d)
    For k As Integer = 0 To n
      pts.Add(New Point3d(r * Math.Cos(a + 2 * Math.PI * k / n), r * Math.Sin(a + 2 * Math.PI * k / n), z + rise * k))
    Next
    Return New PolylineCurve(pts)
  End Function

  Private Shared Function Areas(host As Host, c As Grasshopper.Kernel.IGH_Component) As List(Of Double)
    Return Host.Output(Of Brep)(c, 0).Select(Function(b) AreaMassProperties.Compute(b).Area / Math.PI).OrderBy(Function(a) a).ToList()
  End Function

  ''' <summary>
  ''' The cylinder (radius 2, height 10) cut at z = 4 by octagons touching it, first corner at pi/8 (the seam mid-side)
  ''' or 1, by a circle of radius 3 started at pi/3, by two half circles meeting at angle pi; the sphere of radius 5 by its
  ''' equator started at pi/3 or 2: pieces of 16 pi and 24 pi, and two halves of 50 pi.
  ''' </summary>
  <Fact>
  Public Sub ClosedCurvesSplitWhereverTheyStart()
    Dim host As New Host()
    Dim r As Double = 2 / Math.Cos(Math.PI / 8)
    Dim cuts As Object()() = {
      New Object() {Ring(8, r, Math.PI / 8, 4, 0)}, New Object() {Ring(8, r, 1, 4, 0)},
      New Object() {New Circle(At(4, Math.PI / 3), 3)},
      New Object() {New ArcCurve(New Circle(At(4, 0), 3), New Interval(0, Math.PI)), New ArcCurve(New Circle(At(4, Math.PI), 3), New Interval(0, Math.PI))}}
    Dim tubes As New List(Of SC.Component_SurfaceCurveSplit), globes As New List(Of SC.Component_SurfaceCurveSplit)
    For Each cut As Object() In cuts
      tubes.Add(host.Place(Of SC.Component_SurfaceCurveSplit)())
      host.Feed(tubes.Last(), 0, Tube())
      host.Feed(tubes.Last(), 1, cut)
    Next
    For Each a As Double In {Math.PI / 3, 2.0}
      globes.Add(host.Place(Of SC.Component_SurfaceCurveSplit)())
      host.Feed(globes.Last(), 0, New Sphere(Plane.WorldXY, 5).ToNurbsSurface())
      host.Feed(globes.Last(), 1, New Circle(At(0, a), 5))
    Next
    host.Solve()
    For Each c In tubes.Concat(globes)
      Dim pieces As List(Of Double) = Areas(host, c), expected As Double() = If(tubes.Contains(c), {16.0, 24.0}, {50.0, 50.0})
      Assert.Equal(2, pieces.Count)
      For i As Integer = 0 To 1
        Assert.Equal(expected(i), pieces(i), 0.001 * expected(i))
      Next
    Next
  End Sub

  ''' <summary>
  ''' The cylinder cut by a helix-like polyline over one turn from angle pi (z = 2 to 6, corners every pi/4, sides touching
  ''' it, one corner on the seam) and by the line at angle pi: pieces of 6, 10, 10 and 14 pi, split and measured in seconds.
  ''' </summary>
  <Fact>
  Public Sub SplitPiecesAreLight()
    Dim host As New Host()
    Dim c = host.Place(Of SC.Component_SurfaceCurveSplit)()
    host.Feed(c, 0, Tube())
    host.Feed(c, 1, Ring(8, 2 / Math.Cos(Math.PI / 8), Math.PI, 2, 0.5), New LineCurve(New Point3d(-2, 0, 0), New Point3d(-2, 0, 10)))
    Dim clock As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
    host.Solve()
    Dim pieces As List(Of Double) = Areas(host, c)
    Assert.True(clock.Elapsed.TotalSeconds < 15, clock.Elapsed.TotalSeconds.ToString())
    Dim expected As Double() = {6, 10, 10, 14}
    Assert.Equal(4, pieces.Count)
    For i As Integer = 0 To 3
      Assert.Equal(expected(i), pieces(i), 0.001 * expected(i))
    Next
  End Sub
End Class
