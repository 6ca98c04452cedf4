Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit

''' <summary>Curve components: region booleans, contours, surface | curve and surface | line intersections, surface split.</summary>
Public Class CurveTests
  Private Shared Function Square(x0 As Double, y0 As Double, size As Double, Optional z As Double = 0) As Curve
    Return New PolylineCurve(New Rectangle3d(New Plane(New Point3d(x0, y0, z), Vector3d.ZAxis), size, size).ToPolyline())
  End Function

  Private Shared Function Rect(x0 As Double, y0 As Double, x1 As Double, y1 As Double) As Curve
    Return New PolylineCurve({New Point3d(x0, y0, 0), New Point3d(x1, y0, 0), New Point3d(x1, y1, 0), New Point3d(x0, y1, 0), New Point3d(x0, y0, 0)})
  End Function

  Private Shared Function Area(c As Curve) As Double
    Return AreaMassProperties.Compute({c}, True, False, False, False).Area
  End Function

  Private Shared ReadOnly OpenCurve As Curve = New LineCurve(New Point3d(0, 0, 0), New Point3d(1, 1, 0))

  ''' <summary>Two 2x2 squares overlapping in a 1x1 corner, the second lifted to z = 1 and brought down by the plane: one outline of area 7.</summary>
  <Fact>
  Public Sub RegionUnionJoinsOverlappingSquares()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_CurveBooleanUnion)()
    host.Feed(component, 0, Square(0, 0, 2), Square(1, 1, 2, 1))
    host.Feed(component, 1, Plane.WorldXY)
    host.Solve()
    Dim result = Host.Output(Of Curve)(component, 0)
    Assert.Single(result)
    Assert.Equal(7.0, Area(result(0)), 6)
    Assert.Equal(0.0, result(0).PointAtStart.Z, 9)
  End Sub

  ''' <summary>An open curve has no region: it is dropped with a warning and the square passes through.</summary>
  <Fact>
  Public Sub RegionUnionIgnoresOpenCurve()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_CurveBooleanUnion)()
    host.Feed(component, 0, Square(0, 0, 2), OpenCurve)
    host.Solve()
    Assert.Equal({"An empty region was ignored."}, component.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
    Assert.Equal(4.0, Area(Host.Output(Of Curve)(component, 0).Single()), 6)
  End Sub

  ''' <summary>[0,4]x[0,2] cut by [1,5]x[-1,3] and then by [0,3]x[0,2] leaves [1,3]x[0,2].</summary>
  <Fact>
  Public Sub RegionIntersectionKeepsCommonPart()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_CurveBooleanIntersection)()
    host.Feed(component, 0, Rect(0, 0, 4, 2))
    host.Feed(component, 1, Rect(1, -1, 5, 3), Rect(0, 0, 3, 2))
    host.Solve()
    Dim result = Host.Output(Of Curve)(component, 0).Single()
    Assert.Equal(4.0, Area(result), 6)
    Dim box As BoundingBox = result.GetBoundingBox(True)
    Assert.True(box.Min.DistanceTo(New Point3d(1, 0, 0)) < 0.000001)
    Assert.True(box.Max.DistanceTo(New Point3d(3, 2, 0)) < 0.000001)
  End Sub

  <Fact>
  Public Sub RegionIntersectionNeedsClosedB()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_CurveBooleanIntersection)()
    host.Feed(component, 0, Rect(0, 0, 4, 2))
    host.Feed(component, 1, OpenCurve)
    host.Solve()
    Assert.Equal({"An empty B region was ignored."}, component.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
    Assert.Equal({"No valid curves remained after projection in Group B"}, component.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  ''' <summary>A 4x4 square less a unit circle inside it and less a square over its corner: an outline of area 15 and a hole of area pi.</summary>
  <Fact>
  Public Sub RegionDifferenceCutsHoleAndCorner()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_CurveBooleanDifference)()
    host.Feed(component, 0, Square(0, 0, 4))
    host.Feed(component, 1, New Circle(New Plane(New Point3d(2, 2, 0), Vector3d.ZAxis), 1), Square(3, 3, 2))
    host.Solve()
    Dim areas = Host.Output(Of Curve)(component, 0).Select(AddressOf Area).OrderBy(Function(a) a).ToList()
    Assert.Equal(2, areas.Count)
    Assert.Equal(Math.PI, areas(0), 0.001)
    Assert.Equal(15.0, areas(1), 6)
  End Sub

  <Fact>
  Public Sub RegionDifferenceNeedsClosedA()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_CurveBooleanDifference)()
    host.Feed(component, 0, OpenCurve)
    host.Feed(component, 1, Square(0, 0, 1))
    host.Solve()
    Assert.Equal({"An empty A region was ignored."}, component.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
    Assert.Equal({"No valid curves remained after projection in Group A"}, component.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  Private Shared Function Square4() As Surface
    Return New PlaneSurface(Plane.WorldXY, New Interval(0, 4), New Interval(0, 4))
  End Function

  ''' <summary>A polyline going down through the 4x4 square at (1,1) and back up at (3,2): two events, uv equal to xy, normals +Z, tangents down then up.</summary>
  <Fact>
  Public Sub SurfaceCurveFindsBothCrossings()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_SurfaceCurveIntersect)()
    host.Feed(component, 0, Square4())
    host.Feed(component, 1, New PolylineCurve({New Point3d(1, 1, 1), New Point3d(1, 1, -1), New Point3d(3, 2, -1), New Point3d(3, 2, 1)}))
    host.Solve()
    Dim pts = Host.Output(Of Point3d)(component, 1)
    Assert.Equal(2, pts.Count)
    Assert.True(pts(0).DistanceTo(New Point3d(1, 1, 0)) < 0.000001 AndAlso pts(1).DistanceTo(New Point3d(3, 2, 0)) < 0.000001)
    Assert.True(Host.Output(Of Point3d)(component, 2)(1).DistanceTo(New Point3d(3, 2, 0)) < 0.0001)
    Assert.Equal(1.0, Host.Output(Of Vector3d)(component, 3)(0).Z, 6)
    Assert.Equal({0.5, 2.5}, Host.Output(Of Double)(component, 4).Select(Function(t) Math.Round(t, 4)))
    Assert.Equal({-1.0, 1.0}, Host.Output(Of Vector3d)(component, 5).Select(Function(v) Math.Round(v.Z, 4)))
  End Sub

  ''' <summary>Two short lines above the square, carried on through it: hits at (1,1,0) and (3,3,0).</summary>
  <Fact>
  Public Sub SurfaceLineExtendsLinesThroughSurface()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_SurfaceLineIntersect)()
    host.Feed(component, 0, Square4())
    host.Feed(component, 1, New Line(New Point3d(1, 1, 2), New Point3d(1, 1, 3)), New Line(New Point3d(2, 3, 1), New Point3d(2.5, 3, 0.5)))
    host.Solve()
    Dim pts = Host.Output(Of Point3d)(component, 1)
    Assert.Equal(2, pts.Count)
    Assert.True(pts(0).DistanceTo(New Point3d(1, 1, 0)) < 0.000001 AndAlso pts(1).DistanceTo(New Point3d(3, 3, 0)) < 0.000001)
    Assert.True(Host.Output(Of Point3d)(component, 2)(1).DistanceTo(New Point3d(3, 3, 0)) < 0.0001)
    Assert.Equal(1.0, Host.Output(Of Vector3d)(component, 3)(1).Z, 6)
  End Sub

  ''' <summary>The obsolete version does not widen the flat square's box, so a line beside it cannot be carried through it.</summary>
  <Fact>
  Public Sub SurfaceLineObsoleteReportsMissedBox()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_SurfaceLineIntersect_OBSOLETE)()
    host.Feed(component, 0, Square4())
    host.Feed(component, 1, New Line(New Point3d(10, 10, 5), New Point3d(11, 10, 5)))
    host.Solve()
    Assert.Equal({"Ray could not be projected."}, component.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  ''' <summary>The square cut by the line x = 2 and by a circle of radius 0.5 at (1,1): the right half (8), the left half with a hole (8 - pi/4) and the disc (pi/4).</summary>
  <Fact>
  Public Sub SurfaceSplitCutsHalvesAndDisc()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_SurfaceCurveSplit)()
    host.Feed(component, 0, Square4())
    host.Feed(component, 1, New LineCurve(New Point3d(2, -1, 0), New Point3d(2, 5, 0)), New Circle(New Plane(New Point3d(1, 1, 0), Vector3d.ZAxis), 0.5))
    host.Solve()
    Dim areas = Host.Output(Of Brep)(component, 0).Select(Function(b) AreaMassProperties.Compute(b).Area).OrderBy(Function(a) a).ToList()
    Assert.Equal(3, areas.Count)
    Assert.Equal(Math.PI / 4, areas(0), 0.001)
    Assert.Equal(8 - Math.PI / 4, areas(1), 0.001)
    Assert.Equal(8.0, areas(2), 0.001)
  End Sub

  ''' <summary>A 4x4 square in the XZ plane cut every 1.5 from z = 0.5: three sections (z = 0.5, 2, 3.5), each crossing both upright sides.</summary>
  <Fact>
  Public Sub CurveContourCutsEachSideOnEveryPlane()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_CurveContour1)()
    host.Feed(component, 0, UprightSquare())
    host.Feed(component, 1, New Point3d(0, 0, 0.5))
    host.Feed(component, 3, 1.5)
    host.Solve()
    Dim tree = component.Params.Output(0).VolatileData
    Assert.Equal(3, tree.PathCount)
    Dim pts = Host.Output(Of Point3d)(component, 0)
    Assert.Equal({0.5, 0.5, 2, 2, 3.5, 3.5}, pts.Select(Function(p) Math.Round(p.Z, 6)))
    Assert.Equal({4.0, 0.0}, pts.Take(2).Select(Function(p) Math.Round(p.X, 6)))
    Assert.Equal({1.125, 3.875, 1.5, 3.5, 1.875, 3.125}, Host.Output(Of Double)(component, 1).Select(Function(t) Math.Round(t, 6)))
  End Sub

  <Fact>
  Public Sub CurveContourRejectsZeroDistance()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_CurveContour1)()
    host.Feed(component, 0, UprightSquare())
    host.Feed(component, 3, 0.0)
    host.Solve()
    Assert.Equal({"Contour distance must be larger than the document absolute tolerance"}, component.RuntimeMessages(GH_RuntimeMessageLevel.Error))
  End Sub

  ''' <summary>Offsets 0.5, 5 and 2 above the XY plane: each section lands on the branch of its offset's index; the plane at 5 misses.</summary>
  <Fact>
  Public Sub ContourExKeepsOffsetIndexAsBranch()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_CurveContour2)()
    host.Feed(component, 0, UprightSquare())
    host.Feed(component, 2, 0.5, 5.0, 2.0)
    host.Solve()
    Dim tree = component.Params.Output(0).VolatileData
    Assert.Equal({"{0;0}", "{0;1}", "{0;2}"}, tree.Paths.Select(Function(p) p.ToString()))
    Dim pts = Host.Output(Of Point3d)(component, 0)
    Assert.Equal({0.5, 0.5, 2, 2}, pts.Select(Function(p) Math.Round(p.Z, 6)))
  End Sub

  <Fact>
  Public Sub ContourExNeedsOffsetsOrDistances()
    Dim host As New Host()
    Dim component = host.Place(Of SolidComponents.Component_CurveContour2)()
    host.Feed(component, 0, UprightSquare())
    host.Solve()
    Assert.Equal({"You either have to specify Distances or Offsets"}, component.RuntimeMessages(GH_RuntimeMessageLevel.Warning))
  End Sub

  Private Shared Function UprightSquare() As Curve
    Return New PolylineCurve({New Point3d(0, 0, 0), New Point3d(4, 0, 0), New Point3d(4, 0, 4), New Point3d(0, 0, 4), New Point3d(0, 0, 0)})
  End Function
End Class
