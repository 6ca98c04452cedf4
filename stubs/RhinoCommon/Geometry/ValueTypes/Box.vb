' Stand-in for RhinoCommon (host of Surface Components): Box, a plane and three intervals along its axes.
Namespace Rhino.Geometry
  Public Structure Box
    Public Property Plane As Plane
    Public Property X As Interval
    Public Property Y As Interval
    Public Property Z As Interval

    Public Sub New(basePlane As Plane, xSize As Interval, ySize As Interval, zSize As Interval)
      Plane = basePlane : X = xSize : Y = ySize : Z = zSize
    End Sub

    ''' <summary>World-aligned box spanning the bounding box.</summary>
    Public Sub New(bbox As BoundingBox)
      Me.New(Plane.WorldXY, New Interval(bbox.Min.X, bbox.Max.X), New Interval(bbox.Min.Y, bbox.Max.Y), New Interval(bbox.Min.Z, bbox.Max.Z))
    End Sub

    Public Shared ReadOnly Property Unset As Box
      Get
        Return New Box(Plane.Unset, Interval.Unset, Interval.Unset, Interval.Unset)
      End Get
    End Property

    ''' <summary>A valid plane and three valid intervals (flat or decreasing ones included).</summary>
    Public ReadOnly Property IsValid As Boolean
      Get
        Return Plane.IsValid AndAlso X.IsValid AndAlso Y.IsValid AndAlso Z.IsValid
      End Get
    End Property

    Public ReadOnly Property Center As Point3d
      Get
        Return Plane.PointAt(X.Mid, Y.Mid, Z.Mid)
      End Get
    End Property

    Public ReadOnly Property Volume As Double
      Get
        Return Math.Abs(X.Length * Y.Length * Z.Length)
      End Get
    End Property

    Public ReadOnly Property Area As Double
      Get
        Dim a As Double = Math.Abs(X.Length), b As Double = Math.Abs(Y.Length), c As Double = Math.Abs(Z.Length)
        Return 2.0 * (a * b + b * c + c * a)
      End Get
    End Property

    ''' <summary>World-aligned box around the eight corners.</summary>
    Public ReadOnly Property BoundingBox As BoundingBox
      Get
        Return New BoundingBox(GetCorners())
      End Get
    End Property

    ''' <summary>The point at normalised parameters: 0 is each interval's T0, 1 its T1.</summary>
    Public Function PointAt(x As Double, y As Double, z As Double) As Point3d
      Return Plane.PointAt(Me.X.ParameterAt(x), Me.Y.ParameterAt(y), Me.Z.ParameterAt(z))
    End Function

    ''' <summary>Corners at (T0,T0,T0), (T1,T0,T0), (T1,T1,T0), (T0,T1,T0), then the same at Z.T1.</summary>
    Public Function GetCorners() As Point3d()
      If Not IsValid Then Return Nothing
      Return {PointAt(0, 0, 0), PointAt(1, 0, 0), PointAt(1, 1, 0), PointAt(0, 1, 0),
              PointAt(0, 0, 1), PointAt(1, 0, 1), PointAt(1, 1, 1), PointAt(0, 1, 1)}
    End Function

    ''' <summary>Moves the plane origin to the given point; the intervals shift so the box stays put.</summary>
    Public Sub RepositionBasePlane(origin As Point3d)
      Dim d As Vector3d = origin - Plane.Origin
      Dim p As Plane = Plane
      Dim u As Double = d * p.XAxis, v As Double = d * p.YAxis, w As Double = d * p.ZAxis
      p.Origin = origin
      Plane = p
      X = New Interval(X.T0 - u, X.T1 - u)
      Y = New Interval(Y.T0 - v, Y.T1 - v)
      Z = New Interval(Z.T0 - w, Z.T1 - w)
    End Sub

    ''' <summary>
    ''' Transforms the plane, then spans the intervals over the transformed corners measured in
    ''' the new plane (exact for rigid motions and scalings along the box axes).
    ''' </summary>
    Public Function Transform(xform As Transform) As Boolean
      If Not IsValid Then Return False
      Dim p As Plane = Plane
      If Not p.Transform(xform) Then Return False
      Dim lo(2) As Double, hi(2) As Double
      For i As Integer = 0 To 2
        lo(i) = Double.MaxValue : hi(i) = Double.MinValue
      Next
      For Each c As Point3d In GetCorners()
        c.Transform(xform)
        Dim d As Vector3d = c - p.Origin
        Dim t As Double() = {d * p.XAxis, d * p.YAxis, d * p.ZAxis}
        For i As Integer = 0 To 2
          lo(i) = Math.Min(lo(i), t(i)) : hi(i) = Math.Max(hi(i), t(i))
        Next
      Next
      Plane = p : X = New Interval(lo(0), hi(0)) : Y = New Interval(lo(1), hi(1)) : Z = New Interval(lo(2), hi(2))
      Return True
    End Function
  End Structure
End Namespace
