Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit

''' <summary>Contour and Contour (ex) on Breps. Out of the build (tests vbproj) with their components until MeshIntersectionCache is IDisposable.</summary>
Public Class BrepOpsContourTests
  Private Shared Function Cube(x0 As Double, y0 As Double, z0 As Double, size As Double) As Brep
    Return Brep.CreateFromBox(New BoundingBox(New Point3d(x0, y0, z0), New Point3d(x0 + size, y0 + size, z0 + size)))
  End Function

  <Fact>
  Public Sub ContourStepsThroughTheBoxAndChecksItsInputs()
    ' A 2 x 1 x 1 box from z = 0: every 0.25 gives z = 0, 0.25, 0.5, 0.75 (the plane at the top is past it), every 0.5 gives z = 0, 0.5.
    Dim host As New Host()
    Dim c = host.Place(Of SolidComponents.Component_Contour1)()
    host.Feed(c, 0, Brep.CreateFromBox(New BoundingBox(New Point3d(0, 0, 0), New Point3d(2, 1, 1))))
    host.Feed(c, 3, 0.25, 0.5)
    Dim bad = host.Place(Of SolidComponents.Component_Contour1)()
    host.Feed(bad, 0, Cube(0, 0, 0, 1))
    host.Feed(bad, 2, Vector3d.Zero, Vector3d.ZAxis)
    host.Feed(bad, 3, 0.5, 0.001)
    host.Solve()
    Dim tree = c.Params.Output(0).VolatileData
    Assert.Equal(6, tree.PathCount)
    Assert.Equal("{0;3}", tree.Paths(3).ToString())
    Assert.Equal("{1;1}", tree.Paths(5).ToString())
    Dim curves = Host.Output(Of Curve)(c, 0)
    Assert.All(curves, Sub(k) Assert.Equal(6.0, k.GetLength(), 6))
    Assert.Equal(0.75, curves(3).PointAtStart.Z, 9)
    Assert.Contains("Normal direction vector cannot be zero-length", bad.RuntimeMessages(GH_RuntimeMessageLevel.Error))
    Assert.Contains("Contour distance must be larger than the document absolute tolerance", bad.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub ContourExTakesOffsetsOrAccumulatedDistances()
    Dim host As New Host()
    ' Offsets 0.5 and 2 from WorldXY: a 1 x 1 square section, then nothing above the cube.
    Dim byOffsets = host.Place(Of SolidComponents.Component_Contour2)()
    host.Feed(byOffsets, 0, Cube(0, 0, 0, 1))
    host.Feed(byOffsets, 2, 0.5, 2.0)
    ' Distances 0.25 and 0.5 give planes at 0.25 and 0.75.
    Dim byDistances = host.Place(Of SolidComponents.Component_Contour2)()
    host.Feed(byDistances, 0, Cube(0, 0, 0, 1))
    host.Feed(byDistances, 3, 0.25, 0.5)
    Dim neither = host.Place(Of SolidComponents.Component_Contour2)()
    host.Feed(neither, 0, Cube(0, 0, 0, 1))
    host.Solve()
    Dim a = Host.Output(Of Curve)(byOffsets, 0)
    Assert.Equal(1, a.Count)
    Assert.Equal(4.0, a(0).GetLength(), 6)
    Dim b = Host.Output(Of Curve)(byDistances, 0)
    Assert.Equal(2, b.Count)
    Assert.Equal(0.75, b(1).PointAtStart.Z, 9)
    Assert.Contains("You either have to specify Distances or Offsets", neither.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
  End Sub
End Class
