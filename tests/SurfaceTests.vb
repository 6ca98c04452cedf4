Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit
Imports Srf = SurfaceComponents.SurfaceComponents
Imports Prim = SurfaceComponents.PrimitiveComponents

''' <summary>Surface makers and primitives: each made from hand-sized input and measured.</summary>
Public Class SurfaceTests
  ''' <summary>Area of the faces' surfaces (untrimmed), by triangles on a 200 x 200 grid of each.</summary>
  Private Shared Function Area(b As Brep) As Double
    Dim total As Double = 0
    For Each f As BrepFace In b.Faces
      Dim du = f.Domain(0), dv = f.Domain(1), n = 200
      For i = 0 To n - 1
        For j = 0 To n - 1
          Dim p00 = f.PointAt(du.ParameterAt(i / n), dv.ParameterAt(j / n)), p11 = f.PointAt(du.ParameterAt((i + 1) / n), dv.ParameterAt((j + 1) / n))
          Dim p10 = f.PointAt(du.ParameterAt((i + 1) / n), dv.ParameterAt(j / n)), p01 = f.PointAt(du.ParameterAt(i / n), dv.ParameterAt((j + 1) / n))
          total += 0.5 * (Vector3d.CrossProduct(p10 - p00, p01 - p00).Length + Vector3d.CrossProduct(p01 - p11, p10 - p11).Length)
        Next
      Next
    Next
    Return total
  End Function

  Private Shared Sub Near(expected As Double, actual As Double, Optional relative As Double = 0.001)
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

  ''' <summary>Two U and two V lines around a 2 x 3 rectangle give it back (area 6); one U curve is an error.</summary>
  <Fact>
  Public Sub NetworkSurfaceFillsGridAndNeedsTwoCurves()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_NetworkSurface)()
    host.Feed(c, 0, Ln(Pt(0, 0, 0), Pt(2, 0, 0)), Ln(Pt(0, 3, 0), Pt(2, 3, 0)))
    host.Feed(c, 1, Ln(Pt(0, 0, 0), Pt(0, 3, 0)), Ln(Pt(2, 0, 0), Pt(2, 3, 0)))
    Dim bad = host.Place(Of Srf.Component_NetworkSurface)()
    host.Feed(bad, 0, Ln(Pt(0, 0, 0), Pt(2, 0, 0)))
    host.Feed(bad, 1, Ln(Pt(0, 0, 0), Pt(0, 3, 0)), Ln(Pt(2, 0, 0), Pt(2, 3, 0)))
    host.Solve()
    Near(6.0, Area(Host.Output(Of Brep)(c, 0).Single()))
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
End Class
