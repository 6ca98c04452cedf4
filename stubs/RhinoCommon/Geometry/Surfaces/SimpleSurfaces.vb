' Stand-in for RhinoCommon (host of Surface Components): PlaneSurface, SumSurface, RevSurface and Extrusion, each
' evaluated exactly from its plane, curves, axis or path. Extrusion miter planes are kept but not applied (ends stay square), and
' its cap flag is accepted and ignored (the extrusion is its side only).
Namespace Rhino.Geometry
  ''' <summary>A rectangle of a plane: PointAt(u, v) = Plane.PointAt(u, v) over the two extents.</summary>
  Partial Public Class PlaneSurface
    Inherits Surface
    Friend m_plane As Plane
    Friend m_extents(1) As Interval

    Public Sub New(plane As Plane, xExtents As Interval, yExtents As Interval)
      m_plane = plane : m_extents(0) = xExtents : m_extents(1) = yExtents
    End Sub

    Public Overrides Function Domain(direction As Integer) As Interval
      Return m_extents(direction)
    End Function

    Public Overrides Function PointAt(u As Double, v As Double) As Point3d
      Return m_plane.PointAt(u, v)
    End Function

    Public Overrides Function Degree(direction As Integer) As Integer
      Return 1
    End Function

    Public Overrides Function IsClosed(direction As Integer) As Boolean
      Return False
    End Function

    Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
      Return New BoundingBox({PointAt(m_extents(0).T0, m_extents(1).T0), PointAt(m_extents(0).T1, m_extents(1).T0), PointAt(m_extents(0).T0, m_extents(1).T1), PointAt(m_extents(0).T1, m_extents(1).T1)})
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Return New PlaneSurface(m_plane, m_extents(0), m_extents(1))
    End Function

    ''' <summary>Moves the plane; a scale along an axis scales that extent (a shear is squared off).</summary>
    Public Overrides Function Transform(xform As Transform) As Boolean
      Dim o As Point3d = m_plane.Origin, px As Point3d = o + m_plane.XAxis, py As Point3d = o + m_plane.YAxis
      o.Transform(xform) : px.Transform(xform) : py.Transform(xform)
      Dim sx As Double = o.DistanceTo(px), sy As Double = o.DistanceTo(py)
      If sx = 0.0 OrElse sy = 0.0 Then Return False
      m_plane = New Plane(o, px - o, py - o)
      m_extents(0) = New Interval(m_extents(0).T0 * sx, m_extents(0).T1 * sx)
      m_extents(1) = New Interval(m_extents(1).T0 * sy, m_extents(1).T1 * sy)
      Return True
    End Function
  End Class

  ''' <summary>PointAt(u, v) = A(u) + B(v) - B(start of B): curve A carried along curve B.</summary>
  Partial Public Class SumSurface
    Inherits Surface
    Friend m_a As Curve, m_b As Curve
    Friend m_base As Vector3d

    Public Shared Function Create(curveA As Curve, curveB As Curve) As SumSurface
      If curveA Is Nothing OrElse curveB Is Nothing OrElse Not curveA.IsValid OrElse Not curveB.IsValid Then Return Nothing
      Return New SumSurface With {.m_a = curveA.DuplicateCurve(), .m_b = curveB.DuplicateCurve(), .m_base = Point3d.Origin - curveB.PointAt(curveB.Domain.T0)}
    End Function

    Public Overrides Function Domain(direction As Integer) As Interval
      Return If(direction = 0, m_a.Domain, m_b.Domain)
    End Function

    Public Overrides Function PointAt(u As Double, v As Double) As Point3d
      Return m_a.PointAt(u) + (m_b.PointAt(v) - Point3d.Origin) + m_base
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Return New SumSurface With {.m_a = m_a.DuplicateCurve(), .m_b = m_b.DuplicateCurve(), .m_base = m_base}
    End Function

    ''' <summary>Exact for affine transforms: A is transformed, B's offsets are turned by the linear part.</summary>
    Public Overrides Function Transform(xform As Transform) As Boolean
      Dim b0 As Point3d = m_b.PointAt(m_b.Domain.T0)
      Dim lin As Transform = xform
      lin.M03 = 0 : lin.M13 = 0 : lin.M23 = 0
      m_a.Transform(xform)
      m_b.Transform(lin)
      b0.Transform(lin)
      m_base = Point3d.Origin - b0
      Return True
    End Function
  End Class

  ''' <summary>
  ''' The profile turned about the axis (right hand about From to To): u is the angle, v the profile parameter.
  ''' </summary>
  Partial Public Class RevSurface
    Inherits Surface
    Friend m_curve As Curve
    Friend m_axis As Line
    Friend m_angle As Interval

    Public Shared Function Create(revoluteCurve As Curve, axisOfRevolution As Line, startAngleRadians As Double, endAngleRadians As Double) As RevSurface
      If revoluteCurve Is Nothing OrElse Not axisOfRevolution.IsValid OrElse axisOfRevolution.Length = 0.0 Then Return Nothing
      If Not (endAngleRadians > startAngleRadians) OrElse endAngleRadians - startAngleRadians > 2 * Math.PI + 1.0E-12 Then Return Nothing
      Return New RevSurface With {.m_curve = revoluteCurve.DuplicateCurve(), .m_axis = axisOfRevolution, .m_angle = New Interval(startAngleRadians, endAngleRadians)}
    End Function

    Public Shared Function Create(revoluteCurve As Curve, axisOfRevolution As Line) As RevSurface
      Return Create(revoluteCurve, axisOfRevolution, 0.0, 2 * Math.PI)
    End Function

    Public Overrides Function Domain(direction As Integer) As Interval
      Return If(direction = 0, m_angle, m_curve.Domain)
    End Function

    Public Overrides Function Degree(direction As Integer) As Integer
      Return If(direction = 0, 2, 3)
    End Function

    Public Overrides Function PointAt(u As Double, v As Double) As Point3d
      Return Rotate(m_curve.PointAt(v), u)
    End Function

    ''' <summary>Rodrigues' rotation of p about the axis.</summary>
    Friend Function Rotate(p As Point3d, angle As Double) As Point3d
      Dim k As Vector3d = m_axis.Direction
      k.Unitize()
      Dim r As Vector3d = p - m_axis.From
      Dim c As Double = Math.Cos(angle), s As Double = Math.Sin(angle)
      Return m_axis.From + c * r + s * Vector3d.CrossProduct(k, r) + ((1 - c) * (k * r)) * k
    End Function

    Public Overrides Function IsClosed(direction As Integer) As Boolean
      If direction = 0 Then Return Math.Abs(m_angle.Length - 2 * Math.PI) < 1.0E-9
      Return MyBase.IsClosed(direction)
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Return New RevSurface With {.m_curve = m_curve.DuplicateCurve(), .m_axis = m_axis, .m_angle = m_angle}
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      Dim a As Point3d = m_axis.From, b As Point3d = m_axis.To
      a.Transform(xform) : b.Transform(xform)
      m_axis = New Line(a, b)
      Return m_curve.Transform(xform)
    End Function
  End Class

  ''' <summary>
  ''' A profile (kept in world space) moved along the straight path from its start to its end: u is the
  ''' profile parameter, v runs from 0 to the path length (swapped after Transpose).
  ''' </summary>
  Partial Public Class Extrusion
    Inherits Surface
    Friend m_profiles As New List(Of Curve)
    Friend m_start As Point3d, m_end As Point3d
    Friend m_up As Vector3d
    Friend m_transposed As Boolean

    Public Sub New()
    End Sub

    Public Property MiterPlaneNormalAtStart As Vector3d
    Public Property MiterPlaneNormalAtEnd As Vector3d

    Public Function SetPathAndUp(a As Point3d, b As Point3d, up As Vector3d) As Boolean
      Dim z As Vector3d = b - a
      If z.IsZero OrElse Not Vector3d.CrossProduct(z, up).Unitize() Then Return False
      m_start = a : m_end = b : m_up = up
      Return True
    End Function

    ''' <summary>The plane at normalized path parameter s: Z along the path, Y the up vector squared to it.</summary>
    Public Function GetPathPlane(s As Double) As Plane
      Dim z As Vector3d = m_end - m_start
      Dim y As Vector3d = m_up - ((m_up * z) / (z * z)) * z
      Return New Plane(m_start + s * z, Vector3d.CrossProduct(y, z), y)
    End Function

    ''' <summary>Maps the world XY plane (where profiles are given) onto the path plane at s.</summary>
    Public Function GetProfileTransformation(s As Double) As Transform
      Return Rhino.Geometry.Transform.PlaneToPlane(Plane.WorldXY, GetPathPlane(s))
    End Function

    Public Function SetOuterProfile(outerProfile As Curve, cap As Boolean) As Boolean
      If outerProfile Is Nothing Then Return False
      Dim c As Curve = outerProfile.DuplicateCurve()
      c.Transform(GetProfileTransformation(0.0))
      m_profiles.Clear()
      m_profiles.Add(c)
      Return True
    End Function

    Public Function AddInnerProfile(innerProfile As Curve) As Boolean
      If innerProfile Is Nothing OrElse m_profiles.Count = 0 Then Return False
      Dim c As Curve = innerProfile.DuplicateCurve()
      c.Transform(GetProfileTransformation(0.0))
      m_profiles.Add(c)
      Return True
    End Function

    Public Function Transpose(transposed As Boolean) As Surface
      Dim e As Extrusion = DirectCast(Duplicate(), Extrusion)
      e.m_transposed = Not m_transposed
      Return e
    End Function

    Public Overrides Function Domain(direction As Integer) As Interval
      If (direction = 0) <> m_transposed Then Return m_profiles(0).Domain
      Return New Interval(0.0, m_start.DistanceTo(m_end))
    End Function

    Public Overrides Function Degree(direction As Integer) As Integer
      Return If((direction = 0) <> m_transposed, 3, 1)
    End Function

    Public Overrides Function PointAt(u As Double, v As Double) As Point3d
      If m_transposed Then
        Dim t As Double = u : u = v : v = t
      End If
      Dim len As Double = m_start.DistanceTo(m_end)
      Return m_profiles(0).PointAt(u) + (v / len) * (m_end - m_start)
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Dim e As New Extrusion With {.m_start = m_start, .m_end = m_end, .m_up = m_up, .m_transposed = m_transposed, .MiterPlaneNormalAtStart = MiterPlaneNormalAtStart, .MiterPlaneNormalAtEnd = MiterPlaneNormalAtEnd}
      For Each c As Curve In m_profiles
        e.m_profiles.Add(c.DuplicateCurve())
      Next
      Return e
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      Dim top As Point3d = m_start + m_up
      m_start.Transform(xform) : m_end.Transform(xform) : top.Transform(xform)
      m_up = top - m_start
      For Each c As Curve In m_profiles
        c.Transform(xform)
      Next
      Return True
    End Function
  End Class
End Namespace
