' Stand-in for RhinoCommon (host of Surface Components): Vector3d, a vector in 3D with its arithmetic.
Namespace Rhino.Geometry
  Public Structure Vector3d
    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double

    Public Sub New(x As Double, y As Double, z As Double)
      Me.X = x : Me.Y = y : Me.Z = z
    End Sub

    Public Sub New(point As Point3d)
      Me.New(point.X, point.Y, point.Z)
    End Sub

    Public Sub New(vector As Vector3f)
      Me.New(vector.X, vector.Y, vector.Z)
    End Sub

    Public Shared ReadOnly Property Zero As Vector3d
      Get
        Return New Vector3d(0, 0, 0)
      End Get
    End Property

    Public Shared ReadOnly Property XAxis As Vector3d
      Get
        Return New Vector3d(1, 0, 0)
      End Get
    End Property

    Public Shared ReadOnly Property YAxis As Vector3d
      Get
        Return New Vector3d(0, 1, 0)
      End Get
    End Property

    Public Shared ReadOnly Property ZAxis As Vector3d
      Get
        Return New Vector3d(0, 0, 1)
      End Get
    End Property

    Public Shared ReadOnly Property Unset As Vector3d
      Get
        Return New Vector3d(RhinoMath.UnsetValue, RhinoMath.UnsetValue, RhinoMath.UnsetValue)
      End Get
    End Property

    Public ReadOnly Property IsValid As Boolean
      Get
        Return RhinoMath.IsValidDouble(X) AndAlso RhinoMath.IsValidDouble(Y) AndAlso RhinoMath.IsValidDouble(Z)
      End Get
    End Property

    Public ReadOnly Property Length As Double
      Get
        ' RhinoCommon's Length divides by the largest component before squaring, so huge vectors
        ' still get a finite length; this stub squares directly and gives infinity once a
        ' component passes about 1E154.
        Return Math.Sqrt(X * X + Y * Y + Z * Z)
      End Get
    End Property

    ''' <summary>True when every component is exactly zero.</summary>
    Public ReadOnly Property IsZero As Boolean
      Get
        Return X = 0.0 AndAlso Y = 0.0 AndAlso Z = 0.0
      End Get
    End Property

    ''' <summary>True when no component exceeds the tolerance in magnitude.</summary>
    Public Function IsTiny(Optional tolerance As Double = RhinoMath.ZeroTolerance) As Boolean
      Return Math.Abs(X) <= tolerance AndAlso Math.Abs(Y) <= tolerance AndAlso Math.Abs(Z) <= tolerance
    End Function

    ''' <summary>Scales to length 1; a zero or invalid vector is left alone and False returned.</summary>
    Public Function Unitize() As Boolean
      Dim d As Double = Length
      If Not (d > 0.0) OrElse Not IsValid Then Return False
      X /= d : Y /= d : Z /= d
      Return True
    End Function

    Public Function Reverse() As Boolean
      X = -X : Y = -Y : Z = -Z
      Return True
    End Function

    ''' <summary>1 when parallel, -1 when anti-parallel within the angle (radians), else 0.</summary>
    Public Function IsParallelTo(other As Vector3d, angleTolerance As Double) As Integer
      Dim ll As Double = Length * other.Length
      If Not (ll > 0.0) Then Return 0
      Dim cosAngle As Double = (Me * other) / ll
      Dim cosTol As Double = Math.Cos(angleTolerance)
      If cosAngle >= cosTol Then Return 1
      If cosAngle <= -cosTol Then Return -1
      Return 0
    End Function

    ''' <summary>Applies the linear part of the matrix (a vector is not translated).</summary>
    Public Sub Transform(xform As Transform)
      Dim nx As Double = xform.M00 * X + xform.M01 * Y + xform.M02 * Z
      Dim ny As Double = xform.M10 * X + xform.M11 * Y + xform.M12 * Z
      Dim nz As Double = xform.M20 * X + xform.M21 * Y + xform.M22 * Z
      X = nx : Y = ny : Z = nz
    End Sub

    Public Shared Function CrossProduct(a As Vector3d, b As Vector3d) As Vector3d
      Return New Vector3d(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X)
    End Function

    Public Shared Operator +(a As Vector3d, b As Vector3d) As Vector3d
      Return New Vector3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
    End Operator

    Public Shared Operator -(a As Vector3d, b As Vector3d) As Vector3d
      Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
    End Operator

    Public Shared Operator -(a As Vector3d) As Vector3d
      Return New Vector3d(-a.X, -a.Y, -a.Z)
    End Operator

    Public Shared Operator *(v As Vector3d, t As Double) As Vector3d
      Return New Vector3d(t * v.X, t * v.Y, t * v.Z)
    End Operator

    Public Shared Operator *(t As Double, v As Vector3d) As Vector3d
      Return New Vector3d(t * v.X, t * v.Y, t * v.Z)
    End Operator

    ''' <summary>Dot product.</summary>
    Public Shared Operator *(a As Vector3d, b As Vector3d) As Double
      Return a.X * b.X + a.Y * b.Y + a.Z * b.Z
    End Operator

    Public Shared Operator /(v As Vector3d, t As Double) As Vector3d
      Return New Vector3d(v.X / t, v.Y / t, v.Z / t)
    End Operator

    Public Shared Operator =(a As Vector3d, b As Vector3d) As Boolean
      Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
    End Operator

    Public Shared Operator <>(a As Vector3d, b As Vector3d) As Boolean
      Return Not a = b
    End Operator
  End Structure
End Namespace
