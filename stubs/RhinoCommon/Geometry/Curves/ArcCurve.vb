' Stand-in for RhinoCommon (host of Surface Components): ArcCurve, kept as centre + cos(a)·U + sin(a)·V over an angle interval, so any affine transform (a projection too) stays exact.
Namespace Rhino.Geometry
  Public Class ArcCurve
    Inherits Curve
    Private m_center As Point3d
    Private m_u As Vector3d
    Private m_v As Vector3d
    Private m_angles As Interval
    Private m_domain As Interval

    Public Sub New(circle As Circle)
      Me.New(circle, New Interval(0, 2 * Math.PI))
    End Sub

    ''' <summary>The part of the circle over the angle interval (radians from the plane's X axis).</summary>
    Public Sub New(circle As Circle, angleIntervalRadians As Interval)
      Dim x As Vector3d = circle.Plane.XAxis, y As Vector3d = circle.Plane.YAxis
      x.Unitize() : y.Unitize()
      m_center = circle.Center
      m_u = circle.Radius * x
      m_v = circle.Radius * y
      m_angles = angleIntervalRadians
      m_domain = angleIntervalRadians
    End Sub

    Private Sub New()
    End Sub

    Public Overrides Property Domain As Interval
      Get
        Return m_domain
      End Get
      Set(value As Interval)
        m_domain = value
      End Set
    End Property

    Public ReadOnly Property Radius As Double
      Get
        Return m_u.Length
      End Get
    End Property

    Public ReadOnly Property IsCompleteCircle As Boolean
      Get
        Return Math.Abs(Math.Abs(m_angles.Length) - 2 * Math.PI) < 1.0E-12
      End Get
    End Property

    Private Function Angle(t As Double) As Double
      Return m_angles.ParameterAt(m_domain.NormalizedParameterAt(t))
    End Function

    Public Overrides Function PointAt(t As Double) As Point3d
      Dim a As Double = Angle(t)
      Return m_center + Math.Cos(a) * m_u + Math.Sin(a) * m_v
    End Function

    Public Overrides Function TangentAt(t As Double) As Vector3d
      Dim a As Double = Angle(t)
      Dim d As Vector3d = -Math.Sin(a) * m_u + Math.Cos(a) * m_v
      If m_angles.Length * m_domain.Length < 0 Then d = -d
      d.Unitize()
      Return d
    End Function

    ''' <summary>Breaks about every degree of angle.</summary>
    Friend Overrides Function SampleParameters() As List(Of Double)
      Return UniformParameters(m_domain, Math.Max(4, CInt(Math.Ceiling(Math.Abs(m_angles.Length) * 180 / Math.PI))))
    End Function

    Public Overrides ReadOnly Property IsClosed As Boolean
      Get
        Return IsCompleteCircle
      End Get
    End Property

    Public Overrides ReadOnly Property Degree As Integer
      Get
        Return 2
      End Get
    End Property

    Public Overrides ReadOnly Property SpanCount As Integer
      Get
        Return Math.Max(1, CInt(Math.Ceiling(Math.Abs(m_angles.Length) / (0.5 * Math.PI) - 1.0E-09)))
      End Get
    End Property

    ''' <summary>Exact for a circle; an ellipse left by a non-uniform transform is measured on the samples.</summary>
    Public Overrides Function GetLength() As Double
      If Math.Abs(m_u.Length - m_v.Length) < 1.0E-12 * m_u.Length AndAlso Math.Abs(m_u * m_v) < 1.0E-12 * (m_u * m_u) Then Return Math.Abs(m_angles.Length) * m_u.Length
      Return MyBase.GetLength()
    End Function

    ''' <summary>Rational quadratic segments of at most 90 degrees each.</summary>
    Public Overrides Function ToNurbsCurve() As NurbsCurve
      Dim n As Integer = SpanCount
      Dim da As Double = m_angles.Length / n
      Dim w As Double = Math.Cos(da / 2)
      Dim pts As New List(Of ControlPoint)
      Dim knots As New List(Of Double)
      For i As Integer = 0 To n - 1
        Dim a0 As Double = m_angles.T0 + i * da
        If i = 0 Then pts.Add(New ControlPoint With {.Location = m_center + Math.Cos(a0) * m_u + Math.Sin(a0) * m_v, .Weight = 1})
        Dim am As Double = a0 + da / 2
        pts.Add(New ControlPoint With {.Location = m_center + (Math.Cos(am) * m_u + Math.Sin(am) * m_v) / w, .Weight = w})
        Dim a1 As Double = a0 + da
        pts.Add(New ControlPoint With {.Location = m_center + Math.Cos(a1) * m_u + Math.Sin(a1) * m_v, .Weight = 1})
        Dim k0 As Double = m_domain.ParameterAt(i / n), k1 As Double = m_domain.ParameterAt((i + 1) / n)
        If i = 0 Then knots.Add(k0) : knots.Add(k0)
        knots.Add(k1) : knots.Add(k1)
      Next
      Return New NurbsCurve(2, pts, knots)
    End Function

    Public Overrides Function Reverse() As Boolean
      m_angles = New Interval(m_angles.T1, m_angles.T0)
      m_domain = New Interval(-m_domain.T1, -m_domain.T0)
      Return True
    End Function

    ''' <summary>The start moves to t; the domain becomes [t, t + length].</summary>
    Public Overrides Function ChangeClosedCurveSeam(t As Double) As Boolean
      If Not IsClosed Then Return False
      Dim a As Double = Angle(t)
      m_angles = New Interval(a, a + m_angles.Length)
      m_domain = New Interval(t, t + m_domain.Length)
      Return True
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      Dim c As Point3d = m_center, pu As Point3d = m_center + m_u, pv As Point3d = m_center + m_v
      c.Transform(xform) : pu.Transform(xform) : pv.Transform(xform)
      m_center = c : m_u = pu - c : m_v = pv - c
      Return True
    End Function

    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return Vector3d.CrossProduct(m_u, m_v).Length > RhinoMath.SqrtEpsilon * (m_u * m_u + m_v * m_v) AndAlso m_domain.Length <> 0
      End Get
    End Property

    Public Overrides Function Duplicate() As GeometryBase
      Return New ArcCurve() With {.m_center = m_center, .m_u = m_u, .m_v = m_v, .m_angles = m_angles, .m_domain = m_domain}
    End Function
  End Class
End Namespace
