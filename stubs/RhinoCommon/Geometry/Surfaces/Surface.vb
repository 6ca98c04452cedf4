' Stand-in for RhinoCommon (host of Surface Components): the surface base class. Every surface evaluates itself through Domain and PointAt;
' closure, bounding box and the NURBS form are worked out from samples of PointAt.
Namespace Rhino.Geometry
  Partial Public MustInherit Class Surface
    Inherits GeometryBase

    Public MustOverride Function Domain(direction As Integer) As Interval
    Public MustOverride Function PointAt(u As Double, v As Double) As Point3d

    Public Function DuplicateSurface() As Surface
      Return DirectCast(Duplicate(), Surface)
    End Function

    ''' <summary>Polynomial degree in a direction; 3 for a generic smooth surface.</summary>
    Public Overridable Function Degree(direction As Integer) As Integer
      Return 3
    End Function

    ''' <summary>Closed when the two opposite edges in this direction meet, checked at 9 points to 1e-8 of the size.</summary>
    Public Overridable Function IsClosed(direction As Integer) As Boolean
      Dim d0 As Interval = Domain(direction), d1 As Interval = Domain(1 - direction)
      Dim tol As Double = Math.Max(1.0E-10, 1.0E-8 * GetBoundingBox(False).Diagonal.Length)
      For i As Integer = 0 To 8
        Dim s As Double = d1.ParameterAt(i / 8.0)
        Dim a As Point3d = If(direction = 0, PointAt(d0.T0, s), PointAt(s, d0.T0))
        Dim b As Point3d = If(direction = 0, PointAt(d0.T1, s), PointAt(s, d0.T1))
        If a.DistanceTo(b) > tol Then Return False
      Next
      Return True
    End Function

    ''' <summary>Box of a 41 x 41 grid of surface points.</summary>
    Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
      Dim pts As New List(Of Point3d)
      Dim du As Interval = Domain(0), dv As Interval = Domain(1)
      For i As Integer = 0 To 40
        For j As Integer = 0 To 40
          pts.Add(PointAt(du.ParameterAt(i / 40.0), dv.ParameterAt(j / 40.0)))
        Next
      Next
      Return New BoundingBox(pts)
    End Function

    ''' <summary>NURBS form: the cubic (linear where Degree is 1) spline through a grid of surface points, over the same domain.</summary>
    Public Overridable Function ToNurbsSurface() As NurbsSurface
      Dim n(1) As Integer, prm(1)() As Double
      For d As Integer = 0 To 1
        n(d) = If(Degree(d) = 1, 2, 33)
        prm(d) = SplineFit.Uniform(Domain(d), n(d))
      Next
      Dim grid(n(0) - 1, n(1) - 1) As Point3d
      For i As Integer = 0 To n(0) - 1
        For j As Integer = 0 To n(1) - 1
          grid(i, j) = PointAt(prm(0)(i), prm(1)(j))
        Next
      Next
      Return NurbsSurface.Interpolate(grid, prm(0), prm(1), 3, 3)
    End Function
  End Class

  Public Enum LoftType
    Normal = 0
    Loose = 1
    Tight = 2
    Straight = 3
    Developable = 4
    Uniform = 5
  End Enum
End Namespace
