Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit

Public Class SurfaceAnalysisTests
  ''' <summary>A flat w x h rectangle on the world XY plane; u runs along X from 0 to w, v along Y from 0 to h.</summary>
  Private Shared Function Rect(w As Double, h As Double) As Surface
    Return New PlaneSurface(Plane.WorldXY, New Interval(0, w), New Interval(0, h))
  End Function

  ''' <summary>The quadratic patch z = x² + k·y² over [-1, 1]² (control rows z = {1,-1,1} per direction), domain [0, 1]²; at its centre the curvatures are 2 along X and 2k along Y.</summary>
  Private Shared Function Bowl(k As Double) As Surface
    Dim pts As New List(Of Point3d)
    Dim c As Double() = {1, -1, 1}
    For i As Integer = 0 To 2
      For j As Integer = 0 To 2
        pts.Add(New Point3d(i - 1, j - 1, c(i) + k * c(j)))
      Next
    Next
    Return NurbsSurface.CreateFromPoints(pts, 3, 3, 2, 2)
  End Function

  Private Shared Sub Near(expected As Double, actual As Double, Optional tolerance As Double = 0.001)
    Assert.True(Math.Abs(expected - actual) <= tolerance, String.Format("expected {0}, got {1}", expected, actual))
  End Sub

  Private Shared Sub Near(expected As Point3d, actual As Point3d, Optional tolerance As Double = 0.001)
    Assert.True(expected.DistanceTo(actual) <= tolerance, String.Format("expected {0},{1},{2}, got {3},{4},{5}", expected.X, expected.Y, expected.Z, actual.X, actual.Y, actual.Z))
  End Sub

  Private Shared Sub Near(expected As Vector3d, actual As Vector3d, Optional tolerance As Double = 0.001)
    Near(Point3d.Origin + expected, Point3d.Origin + actual, tolerance)
  End Sub

  Private Shared Function Messages(component As GH_Component, level As GH_RuntimeMessageLevel) As String
    Return String.Join("|", component.RuntimeMessages(level))
  End Function

  ''' <summary>Evaluate Surface on a 10 x 5 rectangle at two {uv} points: the point sits at (u, v, 0), the normal is Z, U and V are X and Y.</summary>
  <Fact>
  Public Sub EvaluateSurfaceGivesPointNormalAndDirections()
    Dim host As New Host()
    Dim c = host.Place(Of AnalysisComponents.Component_EvaluateSurface)()
    host.Feed(c, 0, Rect(10, 5))
    host.Feed(c, 1, New Point3d(2, 3, 0), New Point3d(10, 5, 0))
    host.Solve()
    Dim p = Host.Output(Of Point3d)(c, 0)
    Near(New Point3d(2, 3, 0), p(0))
    Near(New Point3d(10, 5, 0), p(1))
    Near(Vector3d.ZAxis, Host.Output(Of Vector3d)(c, 1)(1))
    Near(Vector3d.XAxis, Host.Output(Of Vector3d)(c, 2)(0))
    Near(Vector3d.YAxis, Host.Output(Of Vector3d)(c, 3)(1))
    Dim f = Host.Output(Of Plane)(c, 4)(0)
    Near(New Point3d(2, 3, 0), f.Origin)
    Near(Vector3d.ZAxis, f.ZAxis)
    Dim bad = host.Place(Of AnalysisComponents.Component_EvaluateSurface)()
    host.Feed(bad, 0, Rect(10, 5))
    host.Feed(bad, 1, New Point3d(Double.NaN, 1, 0))
    host.Solve()
    Assert.Contains("Surface could not be evaluated at (NaN,1)", Messages(bad, GH_RuntimeMessageLevel.Error))
  End Sub

  ''' <summary>A sphere of radius 5 (normal outwards): Gaussian curvature 1/5² = 0.04, mean -1/5 at any point; a {uv} beyond the domain warns.</summary>
  <Fact>
  Public Sub SurfaceCurvatureOfSphere()
    Dim host As New Host()
    Dim c = host.Place(Of AnalysisComponents.Component_SurfaceCurvature)()
    host.Feed(c, 0, New Sphere(Plane.WorldXY, 5).ToNurbsSurface())
    host.Feed(c, 1, New Point3d(1, 0.5, 0), New Point3d(1, 2, 0))
    host.Solve()
    Near(5, Host.Output(Of Plane)(c, 0)(0).Origin.DistanceTo(Point3d.Origin))
    Near(0.04, Host.Output(Of Double)(c, 1)(0), 0.0001)
    Near(-0.2, Host.Output(Of Double)(c, 2)(0), 0.0001)
    Assert.Contains("Domain excludes {uv} parameter", Messages(c, GH_RuntimeMessageLevel.Warning))
  End Sub

  ''' <summary>z = x² + 0.5·y²: the principal curvatures at the centre are 2 along X and 1 along Y.</summary>
  <Fact>
  Public Sub PrincipalCurvatureOfBowl()
    Dim host As New Host()
    Dim c = host.Place(Of AnalysisComponents.Component_SurfacePrincipalCurvature)()
    host.Feed(c, 0, Bowl(0.5), Bowl(2))
    host.Feed(c, 1, New Point3d(0.5, 0.5, 0))
    host.Solve()
    Near(2, Host.Output(Of Double)(c, 1)(0), 0.01)
    Near(1, Host.Output(Of Double)(c, 2)(0), 0.01)
    Near(1, Math.Abs(Host.Output(Of Vector3d)(c, 3)(0).X))
    Near(1, Math.Abs(Host.Output(Of Vector3d)(c, 4)(0).Y))
    ' z = x² + 2y²: now Y bends most.
    Near(4, Host.Output(Of Double)(c, 1)(1), 0.01)
    Near(1, Math.Abs(Host.Output(Of Vector3d)(c, 3)(1).Y))
  End Sub

  ''' <summary>Dimensions of 10 x 5 and 3 x 4 rectangles.</summary>
  <Fact>
  Public Sub DimensionsOfRectangles()
    Dim host As New Host()
    Dim c = host.Place(Of AnalysisComponents.Component_SurfaceDimensions)()
    host.Feed(c, 0, Rect(10, 5), Rect(3, 4))
    host.Solve()
    Assert.Equal({10.0, 3.0}, Host.Output(Of Double)(c, 0).Select(Function(x) Math.Round(x, 6)))
    Assert.Equal({5.0, 4.0}, Host.Output(Of Double)(c, 1).Select(Function(x) Math.Round(x, 6)))
  End Sub

  ''' <summary>The quadratic patch has 3 x 3 control points of weight 1; point (1, 2) is index 5 at (0, 1, -1 + 1), Greville (0.5, 1).</summary>
  <Fact>
  Public Sub SurfacePointsOfBowl()
    Dim host As New Host()
    Dim c = host.Place(Of AnalysisComponents.Component_SurfacePoints)()
    host.Feed(c, 0, Bowl(1))
    host.Solve()
    Dim pts = Host.Output(Of Point3d)(c, 0)
    Assert.Equal(9, pts.Count)
    Near(New Point3d(0, 1, 0), pts(5))
    Assert.All(Host.Output(Of Double)(c, 1), Sub(w) Assert.Equal(1.0, w))
    Near(New Point3d(0.5, 1, 0), Host.Output(Of Point3d)(c, 2)(5))
    Assert.Equal(3, Host.Output(Of Integer)(c, 3)(0))
    Assert.Equal(3, Host.Output(Of Integer)(c, 4)(0))
  End Sub

  ''' <summary>Point In Trim on a 10 x 5 rectangle: {2, 3} is inside, {12, 3} is not.</summary>
  <Fact>
  Public Sub PointInTrimOfRectangle()
    Dim host As New Host()
    Dim c = host.Place(Of AnalysisComponents.Component_SurfaceTrimInclusion)()
    host.Feed(c, 0, Rect(10, 5))
    host.Feed(c, 1, New Point3d(2, 3, 0), New Point3d(12, 3, 0))
    host.Solve()
    Assert.Equal({True, False}, Host.Output(Of Boolean)(c, 0))
  End Sub

  ''' <summary>Isotrim of a 10 x 5 rectangle to u -2..4, v 1..2 clamps to u 0..4; a u range wholly past the domain warns.</summary>
  <Fact>
  Public Sub IsotrimClampsToDomain()
    Dim host As New Host()
    Dim c = host.Place(Of SurfaceComponents.Component_IsoTrim)()
    host.Feed(c, 0, Rect(10, 5))
    host.Feed(c, 1, New UVInterval(New Interval(-2, 4), New Interval(1, 2)), New UVInterval(New Interval(12, 15), New Interval(1, 2)))
    host.Solve()
    Dim face = Host.Output(Of Brep)(c, 0)(0).Faces(0)
    Assert.Equal(New Interval(0, 4), face.Domain(0))
    Near(New Point3d(4, 2, 0), face.PointAt(4, 2))
    Assert.Contains("trimming U-domain is singular", Messages(c, GH_RuntimeMessageLevel.Warning))
  End Sub

  ''' <summary>Transposing a 10 x 5 rectangle swaps its domains; the face keeps its normal.</summary>
  <Fact>
  Public Sub TransposeSwapsDomains()
    Dim host As New Host()
    Dim c = host.Place(Of SurfaceComponents.Component_TransposeSurface)()
    host.Feed(c, 0, Rect(10, 5), Rect(2, 3))
    host.Solve()
    Assert.Equal(New Interval(0, 5), Host.Output(Of Interval)(c, 1)(0))
    Assert.Equal(New Interval(0, 10), Host.Output(Of Interval)(c, 2)(0))
    Dim face = Host.Output(Of Brep)(c, 0)(1).Faces(0)
    Near(New Point3d(2, 3, 0), face.PointAt(3, 2))
    Near(Vector3d.ZAxis, face.NormalAt(1, 1))
  End Sub
  ''' <summary>z = x² + 0.5·y²: osculating circles of radius 1/2 (centre z = 1/2) and 1 (centre z = 1); a flat rectangle gets 10-long lines instead.</summary>
  <Fact>
  Public Sub OsculatingCirclesOfBowlAndPlane()
    Dim host As New Host()
    Dim c = host.Place(Of AnalysisComponents.Component_SurfaceOsculatingCircles)()
    host.Feed(c, 0, Bowl(0.5), Rect(2, 2))
    host.Feed(c, 1, New Point3d(0.5, 0.5, 0), New Point3d(1, 1, 0))
    host.Solve()
    Dim c1 = Host.Output(Of Curve)(c, 1), c2 = Host.Output(Of Curve)(c, 2)
    Near(0.5, DirectCast(c1(0), ArcCurve).Radius)
    Near(New Point3d(0, 0, 0.5), c1(0).GetBoundingBox(True).Center)
    Near(1, DirectCast(c2(0), ArcCurve).Radius)
    Near(10, c1(1).PointAtStart.DistanceTo(c1(1).PointAtEnd))
    Near(New Point3d(1, 1, 0), Host.Output(Of Point3d)(c, 0)(1))
  End Sub

  ''' <summary>Flip without a guide always flips; with a guide it flips only when the guide's normal is opposed.</summary>
  <Fact>
  Public Sub FlipFollowsGuide()
    Dim host As New Host()
    Dim c = host.Place(Of SurfaceComponents.Component_FlipSurface)()
    host.Feed(c, 0, Rect(10, 5), Rect(10, 5))
    host.Feed(c, 1, New PlaneSurface(New Plane(New Point3d(0, 0, 1), Vector3d.XAxis, -Vector3d.YAxis), New Interval(0, 3), New Interval(0, 3)), Rect(3, 3))
    host.Solve()
    Assert.Equal({True, False}, Host.Output(Of Boolean)(c, 1))
    Near(-Vector3d.ZAxis, Host.Output(Of Brep)(c, 0)(0).Faces(0).NormalAt(1, 1))
    Near(Vector3d.ZAxis, Host.Output(Of Brep)(c, 0)(1).Faces(0).NormalAt(1, 1))
    Dim lone = host.Place(Of SurfaceComponents.Component_FlipSurface)()
    host.Feed(lone, 0, Rect(10, 5))
    host.Solve()
    Assert.True(Host.Output(Of Boolean)(lone, 1)(0))
  End Sub

  ''' <summary>A rectangle is planar with its plane's origin under the box centre (5, 2.5, 0); the bowl is not, nor is a trimmed piece of it (tested on samples inside its trims).</summary>
  <Fact>
  Public Sub IsPlanarOfRectangleAndBowl()
    Dim host As New Host()
    Dim c = host.Place(Of AnalysisComponents.Component_SurfaceIsPlanar)()
    Dim corner = Brep.CreatePlanarBreps(New PolylineCurve(New Point3d() {New Point3d(0, 0, 0), New Point3d(0.5, 0, 0), New Point3d(0, 0.5, 0), New Point3d(0, 0, 0)}))(0)
    host.Feed(c, 0, Rect(10, 5), Bowl(1), Brep.CreateTrimmedSurface(corner.Faces(0), Bowl(1), 0.01))
    host.Solve()
    Assert.Equal({True, False, False}, Host.Output(Of Boolean)(c, 0))
    Assert.Equal("", Messages(c, GH_RuntimeMessageLevel.Warning))
    Dim p = Host.Output(Of Plane)(c, 1)(0)
    Near(New Point3d(5, 2.5, 0), p.Origin)
    Near(1, Math.Abs(p.ZAxis.Z))
  End Sub

  ''' <summary>The triangle (0,0) (4,0) (0,3) as a trimmed planar face.</summary>
  Private Shared Function Triangle() As Brep
    Return Brep.CreatePlanarBreps(New PolylineCurve(New Point3d() {New Point3d(0, 0, 0), New Point3d(4, 0, 0), New Point3d(0, 3, 0), New Point3d(0, 0, 0)}))(0)
  End Function

  ''' <summary>Untrimming the triangle gives back its whole plane surface, its box still (0,0)-(4,3) at least; an untrimmed rectangle passes through.</summary>
  <Fact>
  Public Sub UntrimRemovesTrims()
    Dim host As New Host()
    Dim c = host.Place(Of SurfaceComponents.Component_Untrim)()
    host.Feed(c, 0, Triangle(), Rect(2, 2))
    host.Solve()
    Dim out = Host.Output(Of Brep)(c, 0)
    Assert.True(out(0).IsSurface)
    Dim face = out(0).Faces(0)
    Assert.Equal(PointFaceRelation.Interior, face.IsPointOnFace(face.Domain(0).ParameterAt(0.9), face.Domain(1).ParameterAt(0.9)))
    Assert.True(out(1).IsSurface)
  End Sub

  ''' <summary>Retrim puts the triangle on a 10 x 10 plane 2 units up: {1, 1} is in, {3, 2.5} out; beside the source the trims collapse and it fails.</summary>
  <Fact>
  Public Sub RetrimProjectsTrims()
    Dim host As New Host()
    Dim c = host.Place(Of SurfaceComponents.Component_ReTrim)()
    host.Feed(c, 0, Triangle())
    host.Feed(c, 1, New PlaneSurface(New Plane(New Point3d(0, 0, 2), Vector3d.ZAxis), New Interval(0, 10), New Interval(0, 10)), New PlaneSurface(Plane.WorldXY, New Interval(10, 20), New Interval(0, 10)))
    host.Solve()
    Dim face = Host.Output(Of Brep)(c, 0)(0).Faces(0)
    Assert.Equal(PointFaceRelation.Interior, face.IsPointOnFace(1, 1))
    Assert.Equal(PointFaceRelation.Exterior, face.IsPointOnFace(3, 2.5))
    Assert.Contains("Retrim operation failed", Messages(c, GH_RuntimeMessageLevel.Error))
  End Sub

  ''' <summary>Copy Trim scales the triangle's trims, on a 10 x 10 rectangle, onto a 20 x 20 one: the triangle (0,0) (8,0) (0,6).</summary>
  <Fact>
  Public Sub CopyTrimsScalesToTargetDomain()
    Dim host As New Host()
    Dim c = host.Place(Of SurfaceComponents.Component_CopyTrims)()
    host.Feed(c, 0, Brep.CreateTrimmedSurface(Triangle().Faces(0), Rect(10, 10), 0.01))
    host.Feed(c, 1, Rect(20, 20), Rect(10, 10))
    host.Solve()
    Dim out = Host.Output(Of Brep)(c, 0)
    Near(New Point3d(8, 6, 0), out(0).GetBoundingBox(True).Max, 0.01)
    Assert.Equal(PointFaceRelation.Interior, out(0).Faces(0).IsPointOnFace(7, 0.5))
    Assert.Equal(PointFaceRelation.Exterior, out(0).Faces(0).IsPointOnFace(5, 3))
    Assert.Equal(PointFaceRelation.Interior, out(1).Faces(0).IsPointOnFace(3.5, 0.25))
  End Sub

  ''' <summary>Map to Surface: a line on a 4 x 2 source, and one a unit above it, land on an 8 x 4 target at z = 5 at the same relative {uv} and height.</summary>
  <Fact>
  Public Sub MapCurveBetweenRectangles()
    Dim host As New Host()
    Dim c = host.Place(Of SurfaceComponents.Component_MapOntoSurface)()
    host.Feed(c, 0, New LineCurve(New Point3d(1, 1, 0), New Point3d(3, 1, 0)), New LineCurve(New Point3d(1, 1, 1), New Point3d(3, 1, 1)))
    host.Feed(c, 1, Rect(4, 2))
    host.Feed(c, 2, New PlaneSurface(New Plane(New Point3d(0, 0, 5), Vector3d.ZAxis), New Interval(0, 8), New Interval(0, 4)))
    host.Solve()
    Dim out = Host.Output(Of Curve)(c, 0)
    Near(New Point3d(2, 2, 5), out(0).PointAtStart)
    Near(New Point3d(6, 2, 5), out(0).PointAtEnd)
    Near(New Point3d(6, 2, 6), out(1).PointAtEnd)
  End Sub
  ''' <summary>A 10 x 5 rectangle with its face flipped, as a Brep.</summary>
  Private Shared Function FlippedRect() As Brep
    Dim b = Brep.CreateFromSurface(Rect(10, 5))
    b.Flip()
    Return b
  End Function

  ''' <summary>Legacy Evaluate Surface on a flipped rectangle: the normal follows the flip (-Z), the legacy frame does not (+Z) and says so.</summary>
  <Fact>
  Public Sub EvaluateSurfaceObsoleteLegacyFrame()
    Dim host As New Host()
    Dim c = host.Place(Of AnalysisComponents.Component_EvaluateSurface_OBSOLETE)()
    c.CorrectFrame = False
    host.Feed(c, 0, FlippedRect())
    host.Feed(c, 1, New Point3d(2, 3, 0), New Point3d(4, 1, 0))
    host.Solve()
    Near(New Point3d(4, 1, 0), Host.Output(Of Point3d)(c, 0)(1))
    Near(-Vector3d.ZAxis, Host.Output(Of Vector3d)(c, 1)(0))
    Near(Vector3d.ZAxis, Host.Output(Of Plane)(c, 2)(0).ZAxis)
    Assert.Contains("The current frame has not been flipped.", Messages(c, GH_RuntimeMessageLevel.Warning))
  End Sub

  ''' <summary>Surface Closest Point on a 10 x 5 rectangle: (2,3,4) drops to (2,3,0) at distance 4; (12,3,1) lands on the edge at (10,3,0), distance √5.</summary>
  <Fact>
  Public Sub SurfaceClosestPointOnRectangle()
    Dim host As New Host()
    Dim c = host.Place(Of AnalysisComponents.Component_SurfaceClosestPoint)()
    host.Feed(c, 0, New Point3d(2, 3, 4), New Point3d(12, 3, 1))
    host.Feed(c, 1, Rect(10, 5))
    host.Solve()
    Near(New Point3d(2, 3, 0), Host.Output(Of Point3d)(c, 0)(0))
    Near(New Point3d(10, 3, 0), Host.Output(Of Point3d)(c, 0)(1))
    Near(New Point3d(10, 3, 0), Host.Output(Of Point3d)(c, 1)(1))
    Near(4, Host.Output(Of Double)(c, 2)(0))
    Near(Math.Sqrt(5), Host.Output(Of Double)(c, 2)(1))
    Dim bad = host.Place(Of AnalysisComponents.Component_SurfaceClosestPoint)()
    host.Feed(bad, 0, New Point3d(Double.NaN, 0, 0))
    host.Feed(bad, 1, Rect(10, 5))
    host.Solve()
    Assert.Contains("Brep.GetClosestPoint failed", Messages(bad, GH_RuntimeMessageLevel.Error))
  End Sub

  ''' <summary>Reverse Surface: reversing U moves {0,0} to (10,0,0) and keeps the normal; adding W turns the normal down.</summary>
  <Fact>
  Public Sub ReverseSurfaceDirections()
    Dim host As New Host()
    Dim c = host.Place(Of SurfaceComponents.Component_ReverseSurface)()
    host.Feed(c, 0, Rect(10, 5))
    host.Feed(c, 1, True)
    host.Feed(c, 2, False)
    host.Feed(c, 3, False, True)
    host.Solve()
    Dim out = Host.Output(Of Brep)(c, 0)
    Near(New Point3d(10, 0, 0), out(0).Faces(0).PointAt(0, 0))
    Near(Vector3d.ZAxis, out(0).Faces(0).NormalAt(1, 1))
    Near(-Vector3d.ZAxis, out(1).Faces(0).NormalAt(1, 1))
  End Sub

  ''' <summary>Offset Surface by 2: the rectangle rises to z = 2, the flipped one sinks to z = -2 (along its face normal), the trimmed triangle stays trimmed.</summary>
  <Fact>
  Public Sub OffsetSurfaceAlongFaceNormal()
    Dim host As New Host()
    Dim c = host.Place(Of SurfaceComponents.Component_OffsetSurface)()
    host.Feed(c, 0, Rect(10, 5), FlippedRect(), Triangle())
    host.Feed(c, 1, 2.0)
    host.Solve()
    Dim out = Host.Output(Of Brep)(c, 0)
    Near(New Point3d(3, 4, 2), out(0).Faces(0).PointAt(3, 4))
    Near(New Point3d(3, 4, -2), out(1).Faces(0).PointAt(3, 4))
    Assert.False(out(2).IsSurface)
    Near(2, Math.Abs(out(2).GetBoundingBox(True).Center.Z))
  End Sub

  ''' <summary>Offset Surface Loose by 1 moves each control point along the normal at its Greville point: the bowl's middle point (0,0,-2) to (0,0,-1), the rectangle's corner (10,5,0) to (10,5,1).</summary>
  <Fact>
  Public Sub OffsetSurfaceLooseMovesControlPoints()
    Dim host As New Host()
    Dim c = host.Place(Of SurfaceComponents.Component_OffsetSurfaceLoose)()
    host.Feed(c, 0, Bowl(1), Rect(10, 5))
    host.Feed(c, 1, 1.0)
    host.Solve()
    Dim out = Host.Output(Of Brep)(c, 0)
    Near(New Point3d(0, 0, -1), out(0).Faces(0).ToNurbsSurface().Points.GetControlPoint(1, 1).Location)
    Near(New Point3d(10, 5, 1), out(1).Faces(0).ToNurbsSurface().Points.GetControlPoint(1, 1).Location)
  End Sub
End Class
