Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit

''' <summary>Brep intersections, sections, contours, splits and solid booleans.</summary>
Public Class BrepOpsTests
  Private Shared Function Cube(x0 As Double, y0 As Double, z0 As Double, size As Double) As Brep
    Return Brep.CreateFromBox(New BoundingBox(New Point3d(x0, y0, z0), New Point3d(x0 + size, y0 + size, z0 + size)))
  End Function

  ''' <summary>Volume enclosed by a Brep of planar faces: each loop's corners (one per trim) fanned from the first.</summary>
  Private Shared Function Volume(b As Brep) As Double
    Dim v As Double = 0
    For Each f As BrepFace In b.Faces
      For Each lp As BrepLoop In f.Loops
        Dim c As Curve = lp.To3dCurve()
        Dim m As Integer = lp.Trims.Count
        Dim p As New List(Of Vector3d)
        For k As Integer = 0 To m - 1
          p.Add(New Vector3d(c.PointAt(c.Domain.ParameterAt(k / m))))
        Next
        For k As Integer = 1 To m - 2
          v += p(0) * Vector3d.CrossProduct(p(k), p(k + 1)) / 6
        Next
      Next
    Next
    Return v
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
    Dim host As New Host()
    Dim c = host.Place(Of SolidComponents.Component_BRepCurveIntersect)()
    host.Feed(c, 0, Cube(0, 0, 0, 1))
    ' Through the middle: two points. Along the face y = 0: one overlap of length 1, no points.
    host.Feed(c, 1, New LineCurve(New Point3d(-1, 0.5, 0.5), New Point3d(2, 0.5, 0.5)), New LineCurve(New Point3d(-1, 0, 0.5), New Point3d(2, 0, 0.5)))
    host.Solve()
    Dim pts = Host.Output(Of Point3d)(c, 1)
    Assert.Equal(2, pts.Count)
    Assert.Equal(0.0, pts(0).DistanceTo(New Point3d(0, 0.5, 0.5)), 9)
    Assert.Equal(0.0, pts(1).DistanceTo(New Point3d(1, 0.5, 0.5)), 9)
    Dim overlaps = Host.Output(Of Curve)(c, 0)
    Assert.Equal(1, overlaps.Count)
    Assert.Equal(1.0, overlaps(0).GetLength(), 6)
  End Sub
End Class
