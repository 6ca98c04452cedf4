' Stand-in for RhinoCommon (host of Surface Components): LineCurve and PolylineCurve, evaluated exactly (parameter = length along a line, vertex index along a polyline).
Namespace Rhino.Geometry
  Public Class LineCurve
    Inherits Curve
    Private m_line As Line
    Private m_domain As Interval

    Public Sub New(line As Line)
      m_line = line
      m_domain = New Interval(0, line.Length)
    End Sub

    Public Sub New(from As Point3d, [to] As Point3d)
      Me.New(New Line(from, [to]))
    End Sub

    Public Property Line As Line
      Get
        Return m_line
      End Get
      Set(value As Line)
        m_line = value
      End Set
    End Property

    Public Overrides Property Domain As Interval
      Get
        Return m_domain
      End Get
      Set(value As Interval)
        m_domain = value
      End Set
    End Property

    Public Overrides Function PointAt(t As Double) As Point3d
      Return If(m_domain.Length = 0, m_line.From, m_line.PointAt(m_domain.NormalizedParameterAt(t)))
    End Function

    Friend Overrides Function SampleParameters() As List(Of Double)
      Return New List(Of Double) From {m_domain.T0, m_domain.T1}
    End Function

    Public Overrides Function GetLength() As Double
      Return m_line.Length
    End Function

    Public Overrides Function TryGetPolyline(ByRef polyline As Polyline) As Boolean
      polyline = New Polyline() From {m_line.From, m_line.To}
      Return True
    End Function

    Public Overrides Function ToNurbsCurve() As NurbsCurve
      Return NurbsCurve.CreatePolyline(New Point3d() {m_line.From, m_line.To}, New Double() {m_domain.T0, m_domain.T1})
    End Function

    Public Overrides Function Reverse() As Boolean
      m_line.Flip()
      m_domain = New Interval(-m_domain.T1, -m_domain.T0)
      Return True
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      Dim a As Point3d = m_line.From, b As Point3d = m_line.To
      a.Transform(xform) : b.Transform(xform)
      m_line = New Line(a, b)
      Return True
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Return New LineCurve(m_line) With {.Domain = m_domain}
    End Function
  End Class

  Public Class PolylineCurve
    Inherits Curve
    Private m_points As List(Of Point3d)
    Private m_domain As Interval

    Public Sub New(points As IEnumerable(Of Point3d))
      m_points = New List(Of Point3d)(points)
      m_domain = New Interval(0, Math.Max(m_points.Count - 1, 0))
    End Sub

    Public Overrides Property Domain As Interval
      Get
        Return m_domain
      End Get
      Set(value As Interval)
        m_domain = value
      End Set
    End Property

    Public ReadOnly Property PointCount As Integer
      Get
        Return m_points.Count
      End Get
    End Property

    Public Function Point(index As Integer) As Point3d
      Return m_points(index)
    End Function

    Public Sub SetPoint(index As Integer, p As Point3d)
      m_points(index) = p
    End Sub

    ''' <summary>Vertex index of parameter t, as a real number.</summary>
    Private Function Local(t As Double) As Double
      Return m_domain.NormalizedParameterAt(t) * (m_points.Count - 1)
    End Function

    Public Overrides Function PointAt(t As Double) As Point3d
      If m_points.Count = 1 Then Return m_points(0)
      Dim s As Double = Math.Max(0, Math.Min(Local(t), m_points.Count - 1))
      Dim i As Integer = Math.Min(CInt(Math.Floor(s)), m_points.Count - 2)
      Return New Line(m_points(i), m_points(i + 1)).PointAt(s - i)
    End Function

    Friend Overrides Function SampleParameters() As List(Of Double)
      Return UniformParameters(m_domain, Math.Max(m_points.Count - 1, 1))
    End Function

    Public Overrides ReadOnly Property IsClosed As Boolean
      Get
        Return m_points.Count >= 4 AndAlso m_points(0).DistanceTo(m_points(m_points.Count - 1)) <= RhinoMath.ZeroTolerance
      End Get
    End Property

    Public Overrides Function TryGetPolyline(ByRef polyline As Polyline) As Boolean
      polyline = ToPolyline()
      Return True
    End Function

    Public Overloads Function ToPolyline() As Polyline
      Dim pl As New Polyline(m_points.Count)
      pl.AddRange(m_points)
      Return pl
    End Function

    Public Overrides Function ToNurbsCurve() As NurbsCurve
      Return NurbsCurve.CreatePolyline(m_points, SampleParameters())
    End Function

    Public Overrides Function Reverse() As Boolean
      m_points.Reverse()
      m_domain = New Interval(-m_domain.T1, -m_domain.T0)
      Return True
    End Function

    ''' <summary>Closed polylines only: the vertex order starts at t (a new vertex there when t falls inside a segment).</summary>
    Public Overrides Function ChangeClosedCurveSeam(t As Double) As Boolean
      If Not IsClosed Then Return False
      Dim s As Double = Local(t)
      Dim m As Integer = m_points.Count - 1
      Dim i As Integer = CInt(Math.Floor(s)), frac As Double = s - i
      Dim pts As New List(Of Point3d)
      If frac > 1.0E-12 Then pts.Add(PointAt(t))
      For k As Integer = If(frac > 1.0E-12, 1, 0) To m
        pts.Add(m_points((i + k) Mod m))
      Next
      If frac > 1.0E-12 Then pts.Add(pts(0))
      m_points = pts
      ' The new domain grows with the vertex count, and each piece of the split segment gets one
      ' whole vertex step. A closed 5-point polyline on [0, 4] cut at t = 0.5 gets 6 points on
      ' [0.5, 5.5]. RhinoCommon instead keeps the old domain length and the old vertices' spacing.
      m_domain = New Interval(t, t + m_domain.Length * (pts.Count - 1) / m)
      Return True
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      For i As Integer = 0 To m_points.Count - 1
        Dim p As Point3d = m_points(i)
        p.Transform(xform)
        m_points(i) = p
      Next
      Return True
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Return New PolylineCurve(m_points) With {.Domain = m_domain}
    End Function
  End Class
End Namespace
