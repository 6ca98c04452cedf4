Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit
Imports Srf = SurfaceComponents.SurfaceComponents
Imports Prim = SurfaceComponents.PrimitiveComponents

''' <summary>Surface makers and primitives: each made from hand-sized input and measured.</summary>
Public Class SurfaceTests
  Private Shared Function Area(b As Brep) As Double
    Return AreaMassProperties.Compute(b).Area
  End Function

  Private Shared Sub Near(expected As Double, actual As Double, Optional relative As Double = 0.002)
    Assert.InRange(actual, expected - relative * Math.Abs(expected), expected + relative * Math.Abs(expected))
  End Sub

  Private Shared Function Errors(c As IGH_Component) As IList(Of String)
    Return c.RuntimeMessages(GH_RuntimeMessageLevel.Error)
  End Function

  Private Shared Function Warnings(c As IGH_Component) As IList(Of String)
    Return c.RuntimeMessages(GH_RuntimeMessageLevel.Warning)
  End Function

  Private Shared Function Pt(x As Double, y As Double, z As Double) As Point3d
    Return New Point3d(x, y, z)
  End Function

  Private Shared Function Ln(a As Point3d, b As Point3d) As Curve
    Return New LineCurve(a, b)
  End Function

  Private Shared Function Square(size As Double, z As Double) As Curve
    Return New PolylineCurve({Pt(0, 0, z), Pt(size, 0, z), Pt(size, size, z), Pt(0, size, z), Pt(0, 0, z)})
  End Function

  ''' <summary>A 2 x 3 rectangle from four corners (area 6, centre (1, 1.5, 0)); without D a right triangle of area 3.</summary>
  <Fact>
  Public Sub FourPointSurfaceMakesQuadOrTriangle()
    Dim host As New Host()
    Dim quad = host.Place(Of Srf.Component_4PointSurface)()
    host.Feed(quad, 0, Pt(0, 0, 0)) : host.Feed(quad, 1, Pt(2, 0, 0)) : host.Feed(quad, 2, Pt(2, 3, 0)) : host.Feed(quad, 3, Pt(0, 3, 0))
    Dim tri = host.Place(Of Srf.Component_4PointSurface)()
    host.Feed(tri, 0, Pt(0, 0, 0)) : host.Feed(tri, 1, Pt(2, 0, 0)) : host.Feed(tri, 2, Pt(2, 3, 0))
    host.Solve()
    Dim q = Host.Output(Of Brep)(quad, 0).Single()
    Near(6.0, Area(q))
    Dim f = q.Faces(0)
    Assert.True(f.PointAt(f.Domain(0).Mid, f.Domain(1).Mid).DistanceTo(Pt(1, 1.5, 0)) < 0.000001)
    Near(3.0, Area(Host.Output(Of Brep)(tri, 0).Single()))
  End Sub

  ''' <summary>Ruled between a unit circle at z 0 and a radius-2 circle at z 3: a frustum of slant sqrt(10), area 3 pi sqrt(10).</summary>
  <Fact>
  Public Sub RuledSurfaceSpansTwoCircles()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_RuledSurface)()
    host.Feed(c, 0, New ArcCurve(New Circle(Plane.WorldXY, 1)))
    host.Feed(c, 1, New ArcCurve(New Circle(New Plane(Pt(0, 0, 3), Vector3d.ZAxis), 2)))
    host.Solve()
    Near(3 * Math.PI * Math.Sqrt(10), Area(Host.Output(Of Brep)(c, 0).Single()))
  End Sub

  ''' <summary>
  ''' U lines along y = 0 and y = 3, V lines along x = 0 and x = 2 and between them a parabola rising to z 1: the surface
  ''' holds all five (its top at z 1, its corners those of the 2 x 3 rectangle); one U curve is an error.
  ''' </summary>
  <Fact>
  Public Sub NetworkSurfaceHoldsBothFamilies()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_NetworkSurface)()
    host.Feed(c, 0, Ln(Pt(0, 0, 0), Pt(2, 0, 0)), Ln(Pt(0, 3, 0), Pt(2, 3, 0)))
    host.Feed(c, 1, Ln(Pt(0, 0, 0), Pt(0, 3, 0)), NurbsCurve.Create(False, 2, {Pt(1, 0, 0), Pt(1, 1.5, 2), Pt(1, 3, 0)}), Ln(Pt(2, 0, 0), Pt(2, 3, 0)))
    Dim bad = host.Place(Of Srf.Component_NetworkSurface)()
    host.Feed(bad, 0, Ln(Pt(0, 0, 0), Pt(2, 0, 0)))
    host.Feed(bad, 1, Ln(Pt(0, 0, 0), Pt(0, 3, 0)), Ln(Pt(2, 0, 0), Pt(2, 3, 0)))
    host.Solve()
    Dim f = Host.Output(Of Brep)(c, 0).Single().Faces(0)
    Assert.Equal(1.0, f.GetBoundingBox(True).Max.Z, 3)
    Assert.True(f.PointAt(f.Domain(0).T1, f.Domain(1).T1).DistanceTo(Pt(2, 3, 0)) < 0.000001)
    Assert.Contains("At least two curves are needed in the U direction", Errors(bad))
  End Sub

  ''' <summary>A closed 2 x 2 square with a point is patched flat (area 4); no input at all is an error.</summary>
  <Fact>
  Public Sub PatchFillsSquareAndNeedsInput()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_Patch)()
    host.Feed(c, 0, Square(2, 1))
    host.Feed(c, 1, Pt(1, 1, 1))
    Dim bad = host.Place(Of Srf.Component_Patch)()
    host.Solve()
    Dim b = Host.Output(Of Brep)(c, 0).Single()
    Near(4.0, Area(b))
    Assert.Equal(1.0, b.GetBoundingBox(True).Max.Z, 6)
    Assert.Contains("At least one point or curve is required for Patch", Errors(bad))
  End Sub

  ''' <summary>
  ''' Nine points of a 2 x 2 grid (spacing 1) with the middle one raised by 1: as control points the middle reaches z 1/4 (the
  ''' quadratic basis weight 1/2 squared); interpolated it passes through z 1. A U count of 1 is an error.
  ''' </summary>
  <Fact>
  Public Sub SurfaceFromPointsControlsOrInterpolates()
    Dim pts As New List(Of Object)
    For i = 0 To 2
      For j = 0 To 2
        pts.Add(Pt(i, j, If(i = 1 AndAlso j = 1, 1, 0)))
      Next
    Next
    Dim host As New Host()
    Dim ctrl = host.Place(Of Srf.Component_PointGridSurface)()
    host.Feed(ctrl, 0, pts.ToArray()) : host.Feed(ctrl, 1, 3)
    Dim interp = host.Place(Of Srf.Component_PointGridSurface)()
    host.Feed(interp, 0, pts.ToArray()) : host.Feed(interp, 1, 3) : host.Feed(interp, 2, True)
    Dim bad = host.Place(Of Srf.Component_PointGridSurface)()
    host.Feed(bad, 0, pts.ToArray()) : host.Feed(bad, 1, 1)
    host.Solve()
    Assert.Equal(0.25, Host.Output(Of Brep)(ctrl, 0).Single().GetBoundingBox(True).Max.Z, 3)
    Assert.Equal(1.0, Host.Output(Of Brep)(interp, 0).Single().GetBoundingBox(True).Max.Z, 2)
    Assert.Contains("Invalid UCount value. Count must be larger than 1.", Errors(bad))
  End Sub

  ''' <summary>A radius-1 pipe along a 4 long line: side 8 pi, with flat caps 10 pi and solid; a negative radius is an error.</summary>
  <Fact>
  Public Sub PipeWrapsLineAndRejectsNegativeRadius()
    Dim host As New Host()
    Dim open = host.Place(Of Srf.Component_PipeSurface)()
    host.Feed(open, 0, Ln(Pt(0, 0, 0), Pt(0, 0, 4)))
    Dim capped = host.Place(Of Srf.Component_PipeSurface)()
    host.Feed(capped, 0, Ln(Pt(0, 0, 0), Pt(0, 0, 4))) : host.Feed(capped, 2, 1)
    Dim bad = host.Place(Of Srf.Component_PipeSurface)()
    host.Feed(bad, 0, Ln(Pt(0, 0, 0), Pt(0, 0, 4))) : host.Feed(bad, 1, -1.0)
    host.Solve()
    Near(8 * Math.PI, Area(Host.Output(Of Brep)(open, 0).Single()))
    Dim c = Host.Output(Of Brep)(capped, 0).Single()
    Near(10 * Math.PI, Area(c))
    Assert.True(c.IsSolid)
    Assert.Contains("Invalid radius value", Errors(bad))
  End Sub

  ''' <summary>Obsolete pipe: radius 2 along a 3 long line gives 12 pi; round caps add a 16 pi sphere; cap 5 warns and builds none.</summary>
  <Fact>
  Public Sub PipeObsoleteRoundCapsAndBadCap()
    Dim host As New Host()
    Dim round = host.Place(Of Srf.Component_PipeSurface_OBSOLETE)()
    host.Feed(round, 0, Ln(Pt(0, 0, 0), Pt(3, 0, 0))) : host.Feed(round, 1, 2.0) : host.Feed(round, 2, 2)
    Dim bad = host.Place(Of Srf.Component_PipeSurface_OBSOLETE)()
    host.Feed(bad, 0, Ln(Pt(0, 0, 0), Pt(3, 0, 0))) : host.Feed(bad, 1, 2.0) : host.Feed(bad, 2, 5)
    host.Solve()
    Dim r = Host.Output(Of Brep)(round, 0).Single()
    Near(28 * Math.PI, Area(r))
    Assert.Equal(-2.0, r.GetBoundingBox(True).Min.X, 3)
    Assert.Contains("Invalid cap type. Only 0, 1 and 2 are allowed", Warnings(bad))
    Near(12 * Math.PI, Area(Host.Output(Of Brep)(bad, 0).Single()))
  End Sub

  ''' <summary>Radii 1 and 2 at the ends of a 4 long line: a frustum of slant sqrt(17), area 3 pi sqrt(17); unequal lists warn.</summary>
  <Fact>
  Public Sub PipeVariableBlendsRadii()
    Dim line = Ln(Pt(0, 0, 0), Pt(0, 0, 4))
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_PipeSurfaceEx)()
    host.Feed(c, 0, line) : host.Feed(c, 1, 0.0, 4.0) : host.Feed(c, 2, 1.0, 2.0)
    Dim bad = host.Place(Of Srf.Component_PipeSurfaceEx)()
    host.Feed(bad, 0, line) : host.Feed(bad, 1, 0.0, 4.0) : host.Feed(bad, 2, 1.0)
    host.Solve()
    Near(3 * Math.PI * Math.Sqrt(17), Area(Host.Output(Of Brep)(c, 0).Single()))
    Assert.Contains("You must supply equal amounts of parameters and radii", Warnings(bad))
  End Sub

  ''' <summary>Obsolete variable pipe with flat caps: radius 1 to 3 along 2 units (slant sqrt 8) plus discs pi and 9 pi.</summary>
  <Fact>
  Public Sub PipeVariableObsoleteCapsEnds()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_PipeSurfaceEx_OBSOLETE)()
    host.Feed(c, 0, Ln(Pt(0, 0, 0), Pt(2, 0, 0))) : host.Feed(c, 1, 0.0, 2.0) : host.Feed(c, 2, 1.0, 3.0) : host.Feed(c, 3, 1)
    Dim bad = host.Place(Of Srf.Component_PipeSurfaceEx_OBSOLETE)()
    host.Feed(bad, 0, Ln(Pt(0, 0, 0), Pt(2, 0, 0))) : host.Feed(bad, 1, 0.0) : host.Feed(bad, 2, 1.0, 3.0)
    host.Solve()
    Dim b = Host.Output(Of Brep)(c, 0).Single()
    Near(4 * Math.PI * Math.Sqrt(8) + 10 * Math.PI, Area(b))
    Assert.True(b.IsSolid)
    Assert.Contains("You must supply equal amounts of parameters and radii", Warnings(bad))
  End Sub

  ''' <summary>Cones of radius 1 and |-2| and height 2 standing on World XY: lateral areas pi sqrt(5) and 2 pi sqrt(8), tip (0,0,2).</summary>
  <Fact>
  Public Sub ConeStandsOnBasePlane()
    Dim host As New Host()
    Dim c = host.Place(Of Prim.Component_Cone)()
    host.Feed(c, 1, 1.0, -2.0) : host.Feed(c, 2, 2.0)
    host.Solve()
    Dim cones = Host.Output(Of Brep)(c, 0)
    Near(Math.PI * Math.Sqrt(5), Area(cones(0)))
    Near(2 * Math.PI * Math.Sqrt(8), Area(cones(1)))
    Assert.Equal(0.0, cones(1).GetBoundingBox(True).Min.Z, 9)
    Assert.All(Host.Output(Of Point3d)(c, 1), Sub(t) Assert.Equal(Pt(0, 0, 2), t))
  End Sub

  ''' <summary>Cylinders of radius 1, lengths 3 and -2: areas 6 pi and 4 pi, the second below the plane.</summary>
  <Fact>
  Public Sub CylinderKeepsSignOfLength()
    Dim host As New Host()
    Dim c = host.Place(Of Prim.Component_Cylinder)()
    host.Feed(c, 1, 1.0) : host.Feed(c, 2, 3.0, -2.0)
    host.Solve()
    Dim cyl = Host.Output(Of Brep)(c, 0)
    Near(6 * Math.PI, Area(cyl(0)))
    Near(4 * Math.PI, Area(cyl(1)))
    Assert.Equal(-2.0, cyl(1).GetBoundingBox(True).Min.Z, 6)
  End Sub

  ''' <summary>A 4 x 2 plane surface (area 8, corner (4,2,0)); a zero-width Y interval warns.</summary>
  <Fact>
  Public Sub PlaneSurfaceSpansIntervalsAndWarnsOnZeroSize()
    Dim host As New Host()
    Dim c = host.Place(Of Prim.Component_PlaneSurface)()
    host.Feed(c, 1, New Interval(4, 0)) : host.Feed(c, 2, New Interval(0, 2), New Interval(5, 5))
    host.Solve()
    Dim b = Host.Output(Of Brep)(c, 0).Single()
    Near(8.0, Area(b))
    Assert.Equal(Pt(4, 2, 0), b.GetBoundingBox(True).Max)
    Assert.Contains("Plane surface cannot be constructed with zero dimensions", Warnings(c))
  End Sub

  ''' <summary>Quad spheres of radius 2 and |-1|: six faces joined into a solid, areas 16 pi and 4 pi.</summary>
  <Fact>
  Public Sub QuadSphereIsSixFaceSolid()
    Dim host As New Host()
    Dim c = host.Place(Of Prim.Component_QuadSphere)()
    host.Feed(c, 1, 2.0, -1.0)
    host.Solve()
    Dim s = Host.Output(Of Brep)(c, 0)
    Assert.Equal(6, s(0).Faces.Count)
    Assert.True(s(0).IsSolid)
    Near(16 * Math.PI, Area(s(0)))
    Near(4 * Math.PI, Area(s(1)))
  End Sub

  ''' <summary>Four points at distance 2 from (1,1,1) give that centre and radius 2; four coplanar points are an error.</summary>
  <Fact>
  Public Sub Sphere4PtFitsCentreAndRejectsCoplanar()
    Dim host As New Host()
    Dim c = host.Place(Of Prim.Component_Sphere4Pt)()
    host.Feed(c, 0, Pt(3, 1, 1), Pt(0, 0, 0)) : host.Feed(c, 1, Pt(1, 3, 1), Pt(1, 0, 0))
    host.Feed(c, 2, Pt(1, 1, 3), Pt(0, 1, 0)) : host.Feed(c, 3, Pt(-1, 1, 1), Pt(1, 1, 0))
    host.Solve()
    Assert.True(Host.Output(Of Point3d)(c, 0).Single().DistanceTo(Pt(1, 1, 1)) < 0.000000001)
    Assert.Equal(2.0, Host.Output(Of Double)(c, 1).Single(), 9)
    Near(16 * Math.PI, Area(Host.Output(Of Brep)(c, 2).Single()))
    Assert.Contains("Sphere could not be fitted to points", Errors(c))
  End Sub

  ''' <summary>Cones of radius 1, height 2 and radius 2, height 1 on the world XY plane: sides of area π√5 and 2π√5, the tip at the plane.</summary>
  <Fact>
  Public Sub ConeObsoleteStandsOnItsBaseWithTheTipAtTheHeight()
    Dim host As New Host()
    Dim c = host.Place(Of Prim.Component_Cone_OBSOLETE)()
    host.Feed(c, 0, Plane.WorldXY)
    host.Feed(c, 1, 1.0, 2.0)
    host.Feed(c, 2, 2.0, 1.0)
    host.Solve()
    Dim cones = Host.Output(Of Brep)(c, 0)
    Near(Math.PI * Math.Sqrt(5), Area(cones(0)))
    Near(2 * Math.PI * Math.Sqrt(5), Area(cones(1)))
    Dim box As BoundingBox = cones(0).GetBoundingBox(True)
    Assert.Equal(0.0, box.Min.Z, 6)
    Assert.Equal(2.0, box.Max.Z, 6)
  End Sub

  ''' <summary>The world box round a line from (0,0,0) to (2,3,4) and a point at (-1,0,0): volumes 24 and 0.</summary>
  <Fact>
  Public Sub BoundingBoxObsoleteBoxesEachItem()
    Dim host As New Host()
    Dim c = host.Place(Of Prim.Component_BoundingBox_OBSOLETE)()
    host.Feed(c, 0, Ln(Pt(0, 0, 0), Pt(2, 3, 4)), Pt(-1, 0, 0))
    host.Solve()
    Dim boxes = Host.Output(Of Box)(c, 0)
    Assert.Equal(24.0, boxes(0).Volume, 9)
    Assert.Equal(Pt(-1, 0, 0), boxes(1).Center)
  End Sub

  Private Shared Function Circ(r As Double, z As Double) As Curve
    Return New ArcCurve(New Circle(New Plane(Pt(0, 0, z), Vector3d.ZAxis), r))
  End Function

  ''' <summary>A 2 long line summed with a 3 long upright line is a 2 x 3 rectangle (area 6); a unit circle with it a tube of 6 pi.</summary>
  <Fact>
  Public Sub SumSurfaceCarriesCurveAlongOther()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_SumSurface)()
    host.Feed(c, 0, Ln(Pt(0, 0, 0), Pt(2, 0, 0)), Circ(1, 0)) : host.Feed(c, 1, Ln(Pt(0, 0, 0), Pt(0, 0, 3)))
    host.Solve()
    Dim s = Host.Output(Of Brep)(c, 0)
    Near(6.0, Area(s(0)))
    Near(6 * Math.PI, Area(s(1)))
  End Sub

  ''' <summary>A 2 high line at radius 1 turned about Z: a full turn is 4 pi, the domain 0 to pi half of it.</summary>
  <Fact>
  Public Sub RevolutionTurnsProfileThroughDomain()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_RevSurface)()
    host.Feed(c, 0, Ln(Pt(1, 0, 0), Pt(1, 0, 2))) : host.Feed(c, 1, New Line(Pt(0, 0, 0), Pt(0, 0, 1)))
    host.Feed(c, 2, New Interval(0, 2 * Math.PI), New Interval(0, Math.PI))
    host.Solve()
    Dim s = Host.Output(Of Brep)(c, 0)
    Near(4 * Math.PI, Area(s(0)))
    Near(2 * Math.PI, Area(s(1)))
    Assert.Equal(-1.0, s(1).GetBoundingBox(True).Min.X, 3)
  End Sub

  ''' <summary>A 2 high line on a radius-2 circular rail about Z sweeps a cylinder of area 8 pi; on a radius-2 by 2 square rail the profile follows it.</summary>
  <Fact>
  Public Sub RailRevolutionFollowsRail()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_RevRailSurface)()
    host.Feed(c, 0, Ln(Pt(2, 0, 0), Pt(2, 0, 2))) : host.Feed(c, 1, Circ(2, 0)) : host.Feed(c, 2, New Line(Pt(0, 0, 0), Pt(0, 0, 1)))
    host.Solve()
    Dim s = Host.Output(Of Brep)(c, 0).Single()
    Near(8 * Math.PI, Area(s))
    Assert.Equal(2.0, s.GetBoundingBox(True).Max.Z, 6)
  End Sub

  ''' <summary>Unit circles at z 0 and 2 loft to a tube of 4 pi; a zero-length curve alone is an error, and open with closed curves another.</summary>
  <Fact>
  Public Sub LoftJoinsSectionsAndChecksThem()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_LoftSurface)()
    host.Feed(c, 0, Circ(1, 0), Circ(1, 2))
    Dim dot = host.Place(Of Srf.Component_LoftSurface)()
    host.Feed(dot, 0, Ln(Pt(1, 1, 1), Pt(1, 1, 1)))
    Dim mixed = host.Place(Of Srf.Component_LoftSurface)()
    host.Feed(mixed, 0, Circ(1, 0), Ln(Pt(0, 0, 2), Pt(1, 0, 2)))
    host.Solve()
    Near(4 * Math.PI, Area(Host.Output(Of Brep)(c, 0).Single()))
    Assert.Contains("You need at least one non-zero-length curve for a loft.", Errors(dot))
    Assert.Contains("Loft only works if all curves are open, or all curves are closed.", Errors(mixed))
  End Sub

  ''' <summary>A unit circle swept up a 5 long rail: a tube of 10 pi ending at z 5; a miter of 5 is remarked and clamped.</summary>
  <Fact>
  Public Sub Sweep1CarriesSectionAlongRail()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_Sweep1)()
    host.Feed(c, 0, Ln(Pt(0, 0, 0), Pt(0, 0, 5))) : host.Feed(c, 1, Circ(1, 0)) : host.Feed(c, 2, 5)
    host.Solve()
    Dim s = Host.Output(Of Brep)(c, 0).Single()
    Near(10 * Math.PI, Area(s))
    Assert.Equal(5.0, s.GetBoundingBox(True).Max.Z, 6)
    Assert.Contains("Invalid miter type", c.RuntimeMessages(GH_RuntimeMessageLevel.Remark))
  End Sub

  ''' <summary>
  ''' A half circle of radius 1 between two parallel 5 long rails 2 apart sweeps a half tube of 5 pi; where the rails
  ''' spread to 4 apart the section grows to radius 2. Mixed open and closed rails warn.
  ''' </summary>
  <Fact>
  Public Sub Sweep2FollowsBothRails()
    Dim arc As Curve = New ArcCurve(New Circle(New Plane(Pt(1, 0, 0), Vector3d.XAxis, Vector3d.ZAxis), 1), New Interval(0, Math.PI))
    arc.Reverse()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_Sweep2)()
    host.Feed(c, 0, Ln(Pt(0, 0, 0), Pt(0, 5, 0))) : host.Feed(c, 1, Ln(Pt(2, 0, 0), Pt(2, 5, 0))) : host.Feed(c, 2, arc)
    Dim spread = host.Place(Of Srf.Component_Sweep2)()
    host.Feed(spread, 0, Ln(Pt(0, 0, 0), Pt(0, 5, 0))) : host.Feed(spread, 1, Ln(Pt(2, 0, 0), Pt(4, 5, 0))) : host.Feed(spread, 2, arc)
    Dim bad = host.Place(Of Srf.Component_Sweep2)()
    host.Feed(bad, 0, Ln(Pt(0, 0, 0), Pt(0, 5, 0))) : host.Feed(bad, 1, Circ(1, 0)) : host.Feed(bad, 2, arc)
    host.Solve()
    Near(5 * Math.PI, Area(Host.Output(Of Brep)(c, 0).Single()))
    Assert.Equal(2.0, Host.Output(Of Brep)(spread, 0).Single().GetBoundingBox(True).Max.Z, 2)
    Assert.Contains("Rails must both be open or both be closed", Warnings(bad))
  End Sub

  ''' <summary>A 2 x 2 square pushed 3 up gives four walls of 24; a point gives a 3 long line; a zero vector is an error.</summary>
  <Fact>
  Public Sub ExtrudeMakesWallsAndLines()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_Extrude)()
    host.Feed(c, 0, Square(2, 0), Pt(1, 1, 1)) : host.Feed(c, 1, New Vector3d(0, 0, 3))
    Dim bad = host.Place(Of Srf.Component_Extrude)()
    host.Feed(bad, 0, Square(2, 0)) : host.Feed(bad, 1, New Vector3d(0, 0, 0))
    host.Solve()
    Dim res = Host.Output(c, 0)
    Near(24.0, Area(DirectCast(res(0), Brep)))
    Assert.Equal(3.0, DirectCast(res(1), Line).Length, 9)
    Assert.Contains("Cannot extrude Curve geometry.", Errors(bad))
  End Sub

  ''' <summary>A 2 x 2 square drawn to a tip 3 above its centre: four triangles of base 2 and slant height sqrt(10); a point cannot be extruded.</summary>
  <Fact>
  Public Sub ExtrudeToPointMakesPyramid()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_ExtrudeToPoint)()
    host.Feed(c, 0, Square(2, 0)) : host.Feed(c, 1, Pt(1, 1, 3))
    Dim bad = host.Place(Of Srf.Component_ExtrudeToPoint)()
    host.Feed(bad, 0, Pt(0, 0, 0)) : host.Feed(bad, 1, Pt(1, 1, 3))
    host.Solve()
    Near(4 * Math.Sqrt(10), Area(Host.Output(Of Brep)(c, 0).Single()))
    Assert.Contains("Cannot extrude Point geometry.", Warnings(bad))
  End Sub

  ''' <summary>A 2 x 2 square along upright axes of length 4 and 1: walls of 32 and 8; a point cannot be extruded.</summary>
  <Fact>
  Public Sub ExtrudeLinearFollowsAxis()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_ExtrudeLinear)()
    host.Feed(c, 0, Square(2, 0)) : host.Feed(c, 2, New Line(Pt(0, 0, 0), Pt(0, 0, 4)), New Line(Pt(5, 0, 0), Pt(5, 0, 1)))
    Dim bad = host.Place(Of Srf.Component_ExtrudeLinear)()
    host.Feed(bad, 0, Pt(0, 0, 0)) : host.Feed(bad, 2, New Line(Pt(0, 0, 0), Pt(0, 0, 4)))
    host.Solve()
    Dim s = Host.Output(Of Brep)(c, 0)
    Near(32.0, Area(s(0)))
    Near(8.0, Area(s(1)))
    Assert.Equal(4.0, s(0).GetBoundingBox(True).Max.Z, 6)
    Assert.Contains("Cannot extrude Point geometry.", Warnings(bad))
  End Sub

  ''' <summary>A 2 x 2 square along a 3 long rail: walls of 24; the square as a corner surface along it: a closed box of 32; a point is an error.</summary>
  <Fact>
  Public Sub ExtrudeAlongTranslatesProfile()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_ExtrudeAlongCurve)()
    host.Feed(c, 0, Square(2, 0), Brep.CreateFromCornerPoints(Pt(0, 0, 0), Pt(2, 0, 0), Pt(2, 2, 0), Pt(0, 2, 0), 0.001)) : host.Feed(c, 1, Ln(Pt(5, 5, 0), Pt(5, 5, 3)))
    Dim bad = host.Place(Of Srf.Component_ExtrudeAlongCurve)()
    host.Feed(bad, 0, Pt(0, 0, 0)) : host.Feed(bad, 1, Ln(Pt(5, 5, 0), Pt(5, 5, 3)))
    host.Solve()
    Dim s = Host.Output(Of Brep)(c, 0)
    Near(24.0, Area(s(0)))
    Assert.True(s(1).IsSolid)
    Near(32.0, Area(s(1)))
    Assert.Equal(Pt(2, 2, 3), s(1).GetBoundingBox(True).Max)
    Assert.Contains("Only curves and breps can be extruded", Errors(bad))
  End Sub

  ''' <summary>Four sides of a 2 x 3 rectangle, given every which way, fill it (area 6); three sides of a right triangle fill it (area 3).</summary>
  <Fact>
  Public Sub EdgeSurfaceFillsThreeOrFourSides()
    Dim host As New Host()
    Dim quad = host.Place(Of Srf.Component_EdgeSurface)()
    host.Feed(quad, 0, Ln(Pt(0, 0, 0), Pt(2, 0, 0))) : host.Feed(quad, 1, Ln(Pt(0, 3, 0), Pt(2, 3, 0)))
    host.Feed(quad, 2, Ln(Pt(2, 3, 0), Pt(2, 0, 0))) : host.Feed(quad, 3, Ln(Pt(0, 0, 0), Pt(0, 3, 0)))
    Dim tri = host.Place(Of Srf.Component_EdgeSurface)()
    host.Feed(tri, 0, Ln(Pt(0, 0, 0), Pt(2, 0, 0))) : host.Feed(tri, 1, Ln(Pt(0, 3, 0), Pt(2, 0, 0))) : host.Feed(tri, 2, Ln(Pt(0, 0, 0), Pt(0, 3, 0)))
    host.Solve()
    Near(6.0, Area(Host.Output(Of Brep)(quad, 0).Single()))
    Near(3.0, Area(Host.Output(Of Brep)(tri, 0).Single()))
  End Sub

  ''' <summary>A 2 x 2 square becomes a corner surface (area 4), a unit circle a trimmed plane (pi); a bent outline gives nothing and warns.</summary>
  <Fact>
  Public Sub BoundarySurfacesFillPlanarOutlines()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_BoundarySurfaces)()
    Dim p1 = host.Feed(c, 0, Square(2, 0))
    Dim c2 = host.Place(Of Srf.Component_BoundarySurfaces)()
    host.Feed(c2, 0, Circ(1, 0))
    Dim bad = host.Place(Of Srf.Component_BoundarySurfaces)()
    host.Feed(bad, 0, New PolylineCurve({Pt(0, 0, 0), Pt(2, 0, 0), Pt(2, 2, 1), Pt(0, 2, 0), Pt(0, 0, 0)}))
    host.Solve()
    Near(4.0, Area(Host.Output(Of Brep)(c, 0).Single()))
    Dim disc = Host.Output(Of Brep)(c2, 0).Single()
    Assert.Equal(2.0, disc.GetBoundingBox(True).Diagonal.X, 6)
    Assert.Contains("Planar surface routine returned no results", Warnings(bad))
  End Sub

  ''' <summary>A flat L of six corners is patched (area 3); an open outline is closed with a warning; a circle is an error.</summary>
  <Fact>
  Public Sub FragmentPatchFillsPolyline()
    Dim l As Point3d() = {Pt(0, 0, 0), Pt(2, 0, 0), Pt(2, 1, 0), Pt(1, 1, 0), Pt(1, 2, 0), Pt(0, 2, 0)}
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_FragmentPatch)()
    host.Feed(c, 0, New PolylineCurve(l.Concat({l(0)})), New PolylineCurve(l))
    Dim bad = host.Place(Of Srf.Component_FragmentPatch)()
    host.Feed(bad, 0, Circ(1, 0))
    host.Solve()
    Dim res = Host.Output(Of Brep)(c, 0)
    Near(3.0, Area(res(0)))
    Near(3.0, Area(res(1)))
    Assert.Contains("Boundary should be closed", Warnings(c))
    Assert.Contains("Boundary must be a polyline", Errors(bad))
  End Sub

  ''' <summary>The plane z = 0.5 through a 4 x 2 x 2 box inflated by 1: a 6 x 4 section (area 24); a plane missing it falls back to 2 x 2.</summary>
  <Fact>
  Public Sub PlaneThroughBoxCoversSection()
    Dim host As New Host()
    Dim c = host.Place(Of Prim.Component_PlaneThroughBox_OBSOLETE)()
    host.Feed(c, 0, New Plane(Pt(0, 0, 0.5), Vector3d.ZAxis), New Plane(Pt(0, 0, 10), Vector3d.ZAxis))
    host.Feed(c, 1, New Box(Plane.WorldXY, New Interval(0, 4), New Interval(0, 2), New Interval(0, 2)))
    host.Solve()
    Dim s = Host.Output(Of Brep)(c, 0)
    Near(24.0, Area(s(0)))
    Assert.Equal(-1.0, s(0).GetBoundingBox(True).Min.X, 9)
    Near(4.0, Area(s(1)))
  End Sub

  ''' <summary>World XY past a line from (0,0,-1) to (2,4,1), inflated by 1: (-1..3) x (-1..5), area 24; with section logic a missed line warns.</summary>
  <Fact>
  Public Sub PlaneThroughShapeCoversShape()
    Dim host As New Host()
    Dim c = host.Place(Of Prim.Component_PlaneThroughShape)()
    host.Feed(c, 0, Plane.WorldXY) : host.Feed(c, 1, Ln(Pt(0, 0, -1), Pt(2, 4, 1)))
    Dim sec = host.Place(Of Prim.Component_PlaneThroughShape)()
    sec.SectionLogic = True
    host.Feed(sec, 0, Plane.WorldXY) : host.Feed(sec, 1, Ln(Pt(0, 0, 1), Pt(2, 4, 1)))
    ' in the plane: a circle of radius 2 about (5,5,0) started at 0.3 rad, and an L whose first leg lies in it
    Dim inPlane = host.Place(Of Prim.Component_PlaneThroughShape)()
    inPlane.SectionLogic = True
    Dim circle As New Circle(New Plane(Pt(5, 5, 0), New Vector3d(Math.Cos(0.3), Math.Sin(0.3), 0), New Vector3d(-Math.Sin(0.3), Math.Cos(0.3), 0)), 2)
    host.Feed(inPlane, 0, Plane.WorldXY) : host.Feed(inPlane, 1, New ArcCurve(circle), New PolylineCurve({Pt(0, 0, 0), Pt(4, 0, 0), Pt(4, 0, 3)}))
    host.Solve()
    Dim s = Host.Output(Of Brep)(c, 0).Single()
    Near(24.0, Area(s))
    Assert.Equal(Pt(3, 5, 0), s.GetBoundingBox(True).Max)
    Assert.Contains("Plane does not intersect shape", Warnings(sec))
    Dim covers = Host.Output(Of Brep)(inPlane, 0)
    Near(36.0, Area(covers(0)))
    Near(12.0, Area(covers(1)))
  End Sub
End Class
