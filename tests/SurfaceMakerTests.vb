Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit
Imports AC = SurfaceComponents.AnalysisComponents
Imports Srf = SurfaceComponents.SurfaceComponents

''' <summary>Surface makers whose inputs have corners or a zero length: the result keeps to the shape the inputs set.</summary>
Public Class SurfaceMakerTests
  Private Shared Function Pt(x As Double, y As Double, z As Double) As Point3d
    Return New Point3d(x, y, z)
  End Function

  Private Shared Sub Near(expected As Double, actual As Double, relative As Double)
    Assert.InRange(actual, expected - relative * Math.Abs(expected), expected + relative * Math.Abs(expected))
  End Sub

  Private Shared Function Area(b As Brep) As Double
    Return AreaMassProperties.Compute(b).Area
  End Function

  ''' <summary>Points of every face on a 41 x 41 grid over its domain.</summary>
  Private Shared Function Samples(b As Brep) As List(Of Point3d)
    Dim res As New List(Of Point3d)
    For Each f As BrepFace In b.Faces
      For i = 0 To 40
        For j = 0 To 40
          res.Add(f.PointAt(f.Domain(0).ParameterAt(i / 40), f.Domain(1).ParameterAt(j / 40)))
        Next
      Next
    Next
    Return res
  End Function

  ''' <summary>A Pipe of radius 0.5 with flat caps and a Sweep1 of the unit square about the X axis, both along the rail.</summary>
  Private Shared Function PipeAndSweep(host As Host, rail As Curve) As IGH_Component()
    Dim pipe = host.Place(Of Srf.Component_PipeSurface)()
    host.Feed(pipe, 0, rail) : host.Feed(pipe, 1, 0.5) : host.Feed(pipe, 2, 1)
    Dim sweep = host.Place(Of Srf.Component_Sweep1)()
    host.Feed(sweep, 0, rail)
    host.Feed(sweep, 1, New PolylineCurve({Pt(0, -0.5, -0.5), Pt(0, 0.5, -0.5), Pt(0, 0.5, 0.5), Pt(0, -0.5, 0.5), Pt(0, -0.5, -0.5)}))
    Return {pipe, sweep}
  End Function

  ''' <summary>A component of type T wired to output 0 of the source.</summary>
  Private Shared Function Wired(Of T As {IGH_Component, New})(host As Host, source As IGH_Component) As T
    Dim c = host.Place(Of T)()
    c.Params.Input(0).AddSource(source.Params.Output(0))
    Return c
  End Function

  ''' <summary>The largest distance of the Brep's samples from the cylinders of radius r about the legs of the rail, each point measured from its nearest.</summary>
  Private Shared Function Stray(b As Brep, legs As Point3d(), r As Double) As Double
    Return Samples(b).Max(Function(p) Enumerable.Range(0, legs.Length - 1).Min(Function(k) Math.Abs(New Line(legs(k), legs(k + 1)).DistanceTo(p, False) - r)))
  End Function

  ''' <summary>
  ''' A vertical line of height 2 revolved about Z along a closed diamond rail |x| + |y| = 3: the prism on the diamond, 4 flat
  ''' faces after the kink split, area 4 * 3 sqrt(2) * 2 = 24 sqrt(2), every point on the diamond's sides.
  ''' </summary>
  <Fact>
  Public Sub RailRevolutionFollowsKinkedRail()
    Dim host As New Host()
    Dim c = host.Place(Of Srf.Component_RevRailSurface)()
    host.Feed(c, 0, New LineCurve(Pt(3, 0, 0), Pt(3, 0, 2)))
    host.Feed(c, 1, New PolylineCurve({Pt(3, 0, 0), Pt(0, 3, 0), Pt(-3, 0, 0), Pt(0, -3, 0), Pt(3, 0, 0)}))
    host.Feed(c, 2, New Line(Pt(0, 0, 0), Pt(0, 0, 1)))
    host.Solve()
    Dim b = Host.Output(Of Brep)(c, 0).Single()
    Assert.Equal(4, b.Faces.Count)
    Near(24 * Math.Sqrt(2), Area(b), 0.001)
    Assert.All(Samples(b), Sub(p) Assert.InRange(Math.Abs(p.X) + Math.Abs(p.Y), 3 - 0.000001, 3 + 0.000001))
  End Sub

  ''' <summary>
  ''' Along an L rail (4 along X, then 3 along Y) the corner is mitered without a bulge: a flat-capped pipe of radius 0.5 has
  ''' area 2 pi r * 7 + 2 pi r^2 = 7.5 pi, a unit square swept has area 4 * 7 = 28, and neither passes the legs' outer sides
  ''' (y = -0.5, x = 4.5) nor z = +-0.5.
  ''' </summary>
  <Fact>
  Public Sub PipeAndSweepKeepToRailAtCorner()
    Dim host As New Host()
    Dim made = PipeAndSweep(host, New PolylineCurve({Pt(0, 0, 0), Pt(4, 0, 0), Pt(4, 3, 0)}))
    host.Solve()
    Dim p = Host.Output(Of Brep)(made(0), 0).Single()
    Near(7.5 * Math.PI, Area(p), 0.0005)
    Dim s = Host.Output(Of Brep)(made(1), 0).Single()
    Near(28.0, Area(s), 0.0005)
    Assert.All(Samples(p).Concat(Samples(s)), Sub(q) Assert.True(q.Y >= -0.5001 AndAlso q.X <= 4.5001 AndAlso Math.Abs(q.Z) <= 0.5001, q.ToString()))
  End Sub

  ''' <summary>A loft from a zero-length line (a point 2 above the centre) to a unit circle is the cone of slant sqrt(5), as from a zero-length polyline.</summary>
  <Fact>
  Public Sub LoftFromZeroLengthLineMakesCone()
    Dim host As New Host()
    Dim circle As New ArcCurve(New Circle(Plane.WorldXY, 1))
    Dim fromLine = host.Place(Of Srf.Component_LoftSurface)()
    host.Feed(fromLine, 0, New LineCurve(Pt(0, 0, 2), Pt(0, 0, 2)), circle)
    Dim fromPolyline = host.Place(Of Srf.Component_LoftSurface)()
    host.Feed(fromPolyline, 0, New PolylineCurve({Pt(0, 0, 2), Pt(0, 0, 2)}), circle)
    host.Solve()
    Assert.Empty(fromLine.RuntimeMessages(GH_RuntimeMessageLevel.Error))
    Near(Math.PI * Math.Sqrt(5), Area(Host.Output(Of Brep)(fromLine, 0).Single()), 0.002)
    Near(Math.PI * Math.Sqrt(5), Area(Host.Output(Of Brep)(fromPolyline, 0).Single()), 0.002)
  End Sub

  ''' <summary>
  ''' Closed rails that start at a corner: a square from (0,0,0) (Pipe, Pipe Variable, and Sweep1 of a circle drawn there
  ''' square to the first side, all of radius 0.5) and a skew quadrilateral (Pipe) close into solid rings mitered at the
  ''' start as at the other corners, of volume pi r^2 times the rail's length, with no warning from Volume.
  ''' </summary>
  <Fact>
  Public Sub PipesAndSweepAlongClosedRailsStartedAtCorner()
    Dim square As New PolylineCurve({Pt(0, 0, 0), Pt(4, 0, 0), Pt(4, 4, 0), Pt(0, 4, 0), Pt(0, 0, 0)})
    Dim skew As New PolylineCurve({Pt(0, 0, 0), Pt(4, 0, 0), Pt(4, 4, 2), Pt(0, 4, 0), Pt(0, 0, 0)})
    Dim host As New Host()
    Dim pipe = host.Place(Of Srf.Component_PipeSurface)()
    host.Feed(pipe, 0, square) : host.Feed(pipe, 1, 0.5)
    Dim varPipe = host.Place(Of Srf.Component_PipeSurfaceEx)()
    host.Feed(varPipe, 0, square) : host.Feed(varPipe, 1, 0.0) : host.Feed(varPipe, 2, 0.5)
    Dim sweep = host.Place(Of Srf.Component_Sweep1)()
    host.Feed(sweep, 0, square) : host.Feed(sweep, 1, New ArcCurve(New Circle(New Plane(Pt(0, 0, 0), Vector3d.XAxis), 0.5)))
    Dim skewPipe = host.Place(Of Srf.Component_PipeSurface)()
    host.Feed(skewPipe, 0, skew) : host.Feed(skewPipe, 1, 0.5)
    Dim makers As IGH_Component() = {pipe, varPipe, sweep, skewPipe}
    Dim volumes = makers.Select(Function(m) Wired(Of AC.Component_VolumeProperties)(host, m)).ToList()
    host.Solve()
    For k = 0 To 3
      Assert.True(Host.Output(Of Brep)(makers(k), 0).Single().IsSolid)
      Assert.Empty(volumes(k).RuntimeMessages(GH_RuntimeMessageLevel.Warning))
      Near(Math.PI * 0.25 * If(k < 3, 16, 8 + 2 * Math.Sqrt(20)), Host.Output(Of Double)(volumes(k), 0).Single(), 0.0001)
    Next
  End Sub

  ''' <summary>
  ''' A pipe of radius 0.5 along rails that bend by 20 degrees at vertices between the corner finder's old samples (three legs
  ''' of 4 in a plane; legs of 3, 5 and 5 rising out of it) keeps to the mitered cylinders about its legs as closely as a
  ''' pipe along one straight leg keeps to its own.
  ''' </summary>
  <Fact>
  Public Sub PipeMiteredAtShallowBends()
    Dim a As Double = 20 * Math.PI / 180
    Dim flat = {Pt(0, 0, 0), Pt(4, 0, 0), Pt(4 + 4 * Math.Cos(a), 4 * Math.Sin(a), 0), Pt(4 + 4 * Math.Cos(a) + 4 * Math.Cos(2 * a), 4 * Math.Sin(a) + 4 * Math.Sin(2 * a), 0)}
    Dim rising = {Pt(0, 0, 0), Pt(3, 0, 0), Pt(3 + 5 * Math.Cos(a), 5 * Math.Sin(a), 0), Pt(3 + 5 * Math.Cos(a) * (1 + Math.Cos(a)), 5 * Math.Sin(a) * (1 + Math.Cos(a)), 5 * Math.Sin(a))}
    Dim straight = {Pt(0, 0, 0), Pt(4, 0, 0)}
    Dim host As New Host()
    Dim pipes = {flat, rising, straight}.Select(Function(legs)
                                                  Dim p = host.Place(Of Srf.Component_PipeSurface)()
                                                  host.Feed(p, 0, New PolylineCurve(legs)) : host.Feed(p, 1, 0.5)
                                                  Return p
                                                End Function).ToList()
    host.Solve()
    Dim reach As Double = Stray(Host.Output(Of Brep)(pipes(2), 0).Single(), straight, 0.5)
    Assert.InRange(Stray(Host.Output(Of Brep)(pipes(0), 0).Single(), flat, 0.5), 0, reach + 0.000001)
    Assert.InRange(Stray(Host.Output(Of Brep)(pipes(1), 0).Single(), rising, 0.5), 0, reach + 0.000001)
  End Sub

  ''' <summary>
  ''' Along the rail (0,0,0) (3,0,0) (3,4,0) (3,4,5), whose corners fall at a third and two thirds of its domain, a pipe of
  ''' radius 0.5 with flat caps has area 2 pi r * 12 + 2 pi r^2 = 12.5 pi and a unit square swept has area 4 * 12 = 48.
  ''' </summary>
  <Fact>
  Public Sub AreaOfTubesCreasedOffTheMeasuringGrid()
    Dim host As New Host()
    Dim made = PipeAndSweep(host, New PolylineCurve({Pt(0, 0, 0), Pt(3, 0, 0), Pt(3, 4, 0), Pt(3, 4, 5)}))
    Dim areas = made.Select(Function(m) Wired(Of AC.Component_AreaProperties)(host, m)).ToList()
    host.Solve()
    Near(12.5 * Math.PI, Host.Output(Of Double)(areas(0), 0).Single(), 0.00001)
    Near(48.0, Host.Output(Of Double)(areas(1), 0).Single(), 0.00001)
  End Sub
End Class
