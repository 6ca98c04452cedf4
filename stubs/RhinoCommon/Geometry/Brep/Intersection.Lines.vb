' Stand-in for RhinoCommon (host of Surface Components): the closest points of two lines (exact), for the collision tests.
Namespace Rhino.Geometry.Intersect
  Partial Public Class Intersection
    ''' <summary>
    ''' Parameters (0 at From, 1 at To) of the closest points of the two lines, or of the two segments when
    ''' finiteSegments. False for parallel lines, or when tolerance is above 0 and the points are further apart.
    ''' </summary>
    Public Shared Function LineLine(lineA As Line, lineB As Line, ByRef a As Double, ByRef b As Double, tolerance As Double, finiteSegments As Boolean) As Boolean
      Dim d1 As Vector3d = lineA.Direction, d2 As Vector3d = lineB.Direction, r As Vector3d = lineA.From - lineB.From
      Dim aa As Double = d1 * d1, e As Double = d2 * d2, f As Double = d2 * r, c As Double = d1 * r, bb As Double = d1 * d2
      Dim denom As Double = aa * e - bb * bb
      If aa = 0 OrElse e = 0 OrElse denom <= 1.0E-12 * aa * e Then Return False
      a = (bb * f - c * e) / denom
      If finiteSegments Then
        a = Math.Max(0, Math.Min(1, a))
        b = (bb * a + f) / e
        If b < 0 OrElse b > 1 Then
          b = Math.Max(0, Math.Min(1, b))
          a = Math.Max(0, Math.Min(1, (bb * b - c) / aa))
        End If
      Else
        b = (bb * a + f) / e
      End If
      Return tolerance <= 0 OrElse lineA.PointAt(a).DistanceTo(lineB.PointAt(b)) <= tolerance
    End Function
  End Class
End Namespace
