Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit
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
    Dim rail As New PolylineCurve({Pt(0, 0, 0), Pt(4, 0, 0), Pt(4, 3, 0)})
    Dim host As New Host()
    Dim pipe = host.Place(Of Srf.Component_PipeSurface)()
    host.Feed(pipe, 0, rail) : host.Feed(pipe, 1, 0.5) : host.Feed(pipe, 2, 1)
    Dim sweep = host.Place(Of Srf.Component_Sweep1)()
    host.Feed(sweep, 0, rail)
    host.Feed(sweep, 1, New PolylineCurve({Pt(0, -0.5, -0.5), Pt(0, 0.5, -0.5), Pt(0, 0.5, 0.5), Pt(0, -0.5, 0.5), Pt(0, -0.5, -0.5)}))
    host.Solve()
    Dim p = Host.Output(Of Brep)(pipe, 0).Single()
    Near(7.5 * Math.PI, Area(p), 0.0005)
    Dim s = Host.Output(Of Brep)(sweep, 0).Single()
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
End Class
