Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit

''' <summary>Brep intersections, sections, contours, splits and solid booleans.</summary>
Public Class BrepOpsTests
  Private Shared Function Cube(x0 As Double, y0 As Double, z0 As Double, size As Double) As Brep
    Return Brep.CreateFromBox(New BoundingBox(New Point3d(x0, y0, z0), New Point3d(x0 + size, y0 + size, z0 + size)))
  End Function

  Private Shared Function Volume(b As Brep) As Double
    Return VolumeMassProperties.Compute(b).Volume
  End Function

  ''' <summary>Solves the task-capable component with tasks on and off; both must give the same output values.</summary>
  Private Shared Function SolveBothWays(Of T As {IGH_Component, New})(feed As Action(Of Host, T), output As Integer) As List(Of Object)
    Dim results As New List(Of List(Of Object))
    For Each useTasks As Boolean In {True, False}
      Dim host As New Host()
      Dim c As T = host.Place(Of T)()
      CType(CObj(c), Object).UseTasks = useTasks
      feed(host, c)
      host.Solve()
      results.Add(Host.Output(c, output))
    Next
    Assert.Equal(results(0).Count, results(1).Count)
    For i As Integer = 0 To results(0).Count - 1
      Assert.Equal(Describe(results(0)(i)), Describe(results(1)(i)))
    Next
    Return results(0)
  End Function

  Private Shared Function Describe(o As Object) As String
    Dim c As Curve = TryCast(o, Curve)
    If c Is Nothing Then Return o.ToString()
    Return c.GetLength().ToString("R") & " " & c.PointAtStart.ToString()
  End Function

  <Fact>
  Public Sub BrepPlaneSectionsABoxAcrossAndAlong()
    ' A 2 x 1 x 1 box cut at z = 0.5 gives a 2 x 1 rectangle (length 6), cut at x = 1 a unit square (length 4).
    Dim box As Brep = Brep.CreateFromBox(New BoundingBox(New Point3d(0, 0, 0), New Point3d(2, 1, 1)))
    Dim curves = SolveBothWays(Of SolidComponents.Component_BRepSection)(
      Sub(h, c)
        h.Feed(c, 0, box)
        h.Feed(c, 1, New Plane(New Point3d(0, 0, 0.5), Vector3d.ZAxis), New Plane(New Point3d(1, 0, 0), Vector3d.XAxis))
      End Sub, 0).Cast(Of Curve)().ToList()
    Assert.Equal(2, curves.Count)
    Assert.True(curves(0).IsClosed)
    Assert.Equal(6.0, curves(0).GetLength(), 6)
    Assert.Equal(4.0, curves(1).GetLength(), 6)
  End Sub

  <Fact>
  Public Sub BrepBrepOfOverlappingCubesIsOneClosedLoop()
    ' Cubes [0,1] and [0.5,1.5] meet along six segments of length 0.5; a far cube gives nothing.
    Dim out = SolveBothWays(Of SolidComponents.Component_BRepIntersection)(
      Sub(h, c)
        h.Feed(c, 0, Cube(0, 0, 0, 1))
        h.Feed(c, 1, Cube(0.5, 0.5, 0.5, 1), Cube(3, 0, 0, 1))
      End Sub, 0).Cast(Of Curve)().ToList()
    Assert.Equal(1, out.Count)
    Assert.True(out(0).IsClosed)
    Assert.Equal(3.0, out(0).GetLength(), 6)
  End Sub

  <Fact>
  Public Sub BrepCurveGivesPointsThroughAndOverlapAlongAFace()
    ' Through the middle: two points. Along the face y = 0: one overlap of length 1, no points.
    Dim feed As Action(Of Host, SolidComponents.Component_BRepCurveIntersect) =
      Sub(h, c)
        h.Feed(c, 0, Cube(0, 0, 0, 1))
        h.Feed(c, 1, New LineCurve(New Point3d(-1, 0.5, 0.5), New Point3d(2, 0.5, 0.5)), New LineCurve(New Point3d(-1, 0, 0.5), New Point3d(2, 0, 0.5)))
      End Sub
    Dim pts = SolveBothWays(feed, 1).Cast(Of Point3d)().ToList()
    Assert.Equal(2, pts.Count)
    Assert.Equal(0.0, pts(0).DistanceTo(New Point3d(0, 0.5, 0.5)), 9)
    Assert.Equal(0.0, pts(1).DistanceTo(New Point3d(1, 0.5, 0.5)), 9)
    Dim overlaps = SolveBothWays(feed, 0).Cast(Of Curve)().ToList()
    Assert.Equal(1, overlaps.Count)
    Assert.Equal(1.0, overlaps(0).GetLength(), 6)
  End Sub

  <Fact>
  Public Sub SolidBooleansOfOverlappingCubes()
    ' Unit cubes at 0 and at 0.5 share a cube of side 0.5 (volume 0.125).
    Dim host As New Host()
    Dim union = host.Place(Of SolidComponents.Component_BooleanUnion)()
    host.Feed(union, 0, Cube(0, 0, 0, 1), Cube(0.5, 0.5, 0.5, 1))
    Dim inter = host.Place(Of SolidComponents.Component_BooleanIntersection)()
    host.Feed(inter, 0, Cube(0, 0, 0, 1))
    host.Feed(inter, 1, Cube(0.5, 0.5, 0.5, 1), Cube(3, 0, 0, 1))
    Dim diff = host.Place(Of SolidComponents.Component_BooleanDifference)()
    host.Feed(diff, 0, Cube(0, 0, 0, 1))
    host.Feed(diff, 1, Cube(0.5, 0.5, 0.5, 1), Cube(3, 0, 0, 1))
    host.Solve()
    Dim u = Host.Output(Of Brep)(union, 0)
    Assert.Equal(1, u.Count)
    Assert.True(u(0).IsSolid)
    Assert.Equal(12, u(0).Faces.Count)
    Assert.Equal(1.875, Volume(u(0)), 9)
    Dim i = Host.Output(Of Brep)(inter, 0)
    Assert.Equal(1, i.Count)
    Assert.Equal(6, i(0).Faces.Count)
    Assert.Equal(0.125, Volume(i(0)), 9)
    Dim d = Host.Output(Of Brep)(diff, 0)
    Assert.Equal(1, d.Count)
    Assert.Equal(9, d(0).Faces.Count)
    Assert.Equal(0.875, Volume(d(0)), 9)
  End Sub

  <Fact>
  Public Sub SplitsAndTrimOfACubeByCubes()
    Dim host As New Host()
    ' Split by the cube at 0.5: the cube's skin outside it (six faces) and the corner inside it (three faces).
    Dim split = host.Place(Of SolidComponents.Component_SplitBrep)()
    host.Feed(split, 0, Cube(0, 0, 0, 1))
    host.Feed(split, 1, Cube(0.5, 0.5, 0.5, 1))
    ' A second cutter at -0.5 splits the outer skin again; the corner piece it misses stays.
    Dim multi = host.Place(Of SolidComponents.Component_SplitBrepMultiple)()
    host.Feed(multi, 0, Cube(0, 0, 0, 1))
    host.Feed(multi, 1, Cube(0.5, 0.5, 0.5, 1), Cube(-0.5, -0.5, -0.5, 1))
    ' Trim drops the corner inside the cutter.
    Dim trim = host.Place(Of SolidComponents.Component_BooleanTrim)()
    host.Feed(trim, 0, Cube(0, 0, 0, 1))
    host.Feed(trim, 1, Cube(0.5, 0.5, 0.5, 1))
    host.Solve()
    Dim pieces = Host.Output(Of Brep)(split, 0)
    Assert.Equal(2, pieces.Count)
    Assert.Equal(6, pieces(0).Faces.Count)
    Assert.Equal(3, pieces(1).Faces.Count)
    Assert.Equal(3, Host.Output(Of Brep)(multi, 0).Count)
    Dim trimmed = Host.Output(Of Brep)(trim, 0)
    Assert.Equal(1, trimmed.Count)
    Assert.Equal(6, trimmed(0).Faces.Count)
    Assert.False(trimmed(0).IsSolid)
  End Sub

  <Fact>
  Public Sub SplitThatMissesAndTrimByAnOpenShapeAreReported()
    Dim host As New Host()
    Dim split = host.Place(Of SolidComponents.Component_SplitBrep)()
    host.Feed(split, 0, Cube(0, 0, 0, 1))
    host.Feed(split, 1, Cube(3, 0, 0, 1))
    Dim trim = host.Place(Of SolidComponents.Component_BooleanTrim)()
    host.Feed(trim, 0, Cube(0, 0, 0, 1))
    host.Feed(trim, 1, Brep.CreateFromSurface(New PlaneSurface(Plane.WorldXY, New Interval(0, 1), New Interval(0, 1))))
    host.Solve()
    Assert.Contains("Split did not succeed", split.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
    Assert.Equal(1, Host.Output(Of Brep)(split, 0).Count)
    Assert.Contains("It is only possible to trim with closed Breps", trim.RuntimeMessages(GH_RuntimeMessageLevel.Error))
    Assert.Equal(6, Host.Output(Of Brep)(trim, 0)(0).Faces.Count)
  End Sub

  <Fact>
  Public Sub BrepLineTreatsTheLineAsUnboundedAndObsoleteOneLimitsToFirstAndReportsAMiss()
    ' A short line inside the box still finds both walls x = 0 and x = 2.
    Dim box As Brep = Brep.CreateFromBox(New BoundingBox(New Point3d(0, 0, 0), New Point3d(2, 1, 1)))
    Dim pts = SolveBothWays(Of SolidComponents.Component_BRepLineIntersect)(
      Sub(h, c)
        h.Feed(c, 0, box)
        h.Feed(c, 1, New Line(New Point3d(0.5, 0.5, 0.5), New Point3d(1, 0.5, 0.5)), New Line(New Point3d(1, 0.5, 0), New Point3d(1, 0.5, 0.2)))
      End Sub, 1).Cast(Of Point3d)().OrderBy(Function(p) p.X + 10 * p.Z) ' bottom, walls, top.ToList()
    Assert.Equal(4, pts.Count)
    Assert.Equal(0.0, pts(0).DistanceTo(New Point3d(1, 0.5, 0)), 9)
    Assert.Equal(0.0, pts(1).DistanceTo(New Point3d(0, 0.5, 0.5)), 9)
    Assert.Equal(0.0, pts(2).DistanceTo(New Point3d(2, 0.5, 0.5)), 9)
    Assert.Equal(0.0, pts(3).DistanceTo(New Point3d(1, 0.5, 1)), 9)
    Dim host As New Host()
    Dim old = host.Place(Of SolidComponents.Component_BRepLineIntersect_OBSOLETE)()
    host.Feed(old, 0, box)
    ' Limited to the first point; a line passing beside the box is reported.
    host.Feed(old, 1, New Line(New Point3d(-1, 0.5, 0.5), New Point3d(3, 0.5, 0.5)), New Line(New Point3d(0, 5, 0), New Point3d(1, 5, 0)))
    host.Feed(old, 2, True)
    host.Solve()
    Assert.Equal(1, Host.Output(Of Point3d)(old, 1).Count)
    Assert.Contains("Line through box operation could not be resolved", old.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub BoxSlitsCutHalfSlotsIntoCrossingSlabsAndRejectACube()
    ' Slabs 1 x 10 x 4 crossing at right angles: each loses half the 1 x 1 x 4 overlap, 40 - 2 = 38.
    Dim host As New Host()
    Dim c = host.Place(Of SolidComponents.Component_BoxSlits)()
    host.Feed(c, 0, New Box(New BoundingBox(New Point3d(-0.5, -5, 0), New Point3d(0.5, 5, 4))), New Box(New BoundingBox(New Point3d(-5, -0.5, 0), New Point3d(5, 0.5, 4))), New Box(New BoundingBox(New Point3d(20, 0, 0), New Point3d(21, 1, 1))))
    host.Solve()
    ' The cube gets no Brep: only the two slabs come out.
    Dim breps = Host.Output(Of Brep)(c, 0)
    Assert.Equal(2, breps.Count)
    Assert.Equal(38.0, Volume(breps(0)), 9)
    Assert.Equal(38.0, Volume(breps(1)), 9)
    Assert.Contains("Box must be a clear slab, in that one dimension is clearly shorter than the other two", c.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  <Fact>
  Public Sub BoundaryVolumeEnclosesTheCubeSixPlanesBoundAndWarnsForTwo()
    ' Six 3 x 3 squares on the planes of the unit cube's faces, each reaching 1 past it: the cube, volume 1, six faces.
    Dim sheets As New List(Of Object)
    For Each n As Vector3d In {Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis}
      For Each at As Double In {0.0, 1.0}
        Dim pl As New Plane(New Point3d(0.5, 0.5, 0.5) + (at - 0.5) * n, n)
        sheets.Add(Brep.CreateFromSurface(New PlaneSurface(pl, New Interval(-1.5, 1.5), New Interval(-1.5, 1.5))))
      Next
    Next
    Dim host As New Host()
    Dim c = host.Place(Of SolidComponents.Component_CreateSolid)()
    host.Feed(c, 0, sheets.ToArray())
    Dim open = host.Place(Of SolidComponents.Component_CreateSolid)()
    host.Feed(open, 0, sheets(0), sheets(1))
    host.Solve()
    Dim solid = Host.Output(Of Brep)(c, 0)
    Assert.Equal(1, solid.Count)
    Assert.True(solid(0).IsSolid)
    Assert.Equal(6, solid(0).Faces.Count)
    Assert.Equal(1.0, Volume(solid(0)), 9)
    Assert.Contains("Boundaries did not define a valid solid", open.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
  End Sub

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
