' Stand-in for RhinoCommon (host of Surface Components): Point3d, a point in 3D with its arithmetic.
Namespace Rhino.Geometry
  Public Structure Point3d
    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double

    Public Sub New(x As Double, y As Double, z As Double)
      Me.X = x : Me.Y = y : Me.Z = z
    End Sub

    Public Sub New(point As Point3d)
      Me.New(point.X, point.Y, point.Z)
    End Sub

    Public Sub New(vector As Vector3d)
      Me.New(vector.X, vector.Y, vector.Z)
    End Sub

    Public Shared ReadOnly Property Origin As Point3d
      Get
        Return New Point3d(0, 0, 0)
      End Get
    End Property

    Public Shared ReadOnly Property Unset As Point3d
      Get
        Return New Point3d(RhinoMath.UnsetValue, RhinoMath.UnsetValue, RhinoMath.UnsetValue)
      End Get
    End Property

    Public ReadOnly Property IsValid As Boolean
      Get
        Return RhinoMath.IsValidDouble(X) AndAlso RhinoMath.IsValidDouble(Y) AndAlso RhinoMath.IsValidDouble(Z)
      End Get
    End Property

    Public Function DistanceTo(other As Point3d) As Double
      Return (other - Me).Length
    End Function

    ''' <summary>Applies the full 4x4 matrix, dividing by the homogeneous w when it is not 1.</summary>
    Public Sub Transform(xform As Transform)
      Dim w As Double = xform.M30 * X + xform.M31 * Y + xform.M32 * Z + xform.M33
      If w <> 0.0 Then w = 1.0 / w
      Dim nx As Double = w * (xform.M00 * X + xform.M01 * Y + xform.M02 * Z + xform.M03)
      Dim ny As Double = w * (xform.M10 * X + xform.M11 * Y + xform.M12 * Z + xform.M13)
      Dim nz As Double = w * (xform.M20 * X + xform.M21 * Y + xform.M22 * Z + xform.M23)
      X = nx : Y = ny : Z = nz
    End Sub

    Public Shared Operator +(a As Point3d, b As Vector3d) As Point3d
      Return New Point3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
    End Operator

    Public Shared Operator +(a As Point3d, b As Point3d) As Point3d
      Return New Point3d(a.X + b.X, a.Y + b.Y, a.Z + b.Z)
    End Operator

    Public Shared Operator -(a As Point3d, b As Vector3d) As Point3d
      Return New Point3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
    End Operator

    Public Shared Operator -(a As Point3d, b As Point3d) As Vector3d
      Return New Vector3d(a.X - b.X, a.Y - b.Y, a.Z - b.Z)
    End Operator

    Public Shared Operator *(t As Double, p As Point3d) As Point3d
      Return New Point3d(t * p.X, t * p.Y, t * p.Z)
    End Operator

    Public Shared Operator =(a As Point3d, b As Point3d) As Boolean
      Return a.X = b.X AndAlso a.Y = b.Y AndAlso a.Z = b.Z
    End Operator

    Public Shared Operator <>(a As Point3d, b As Point3d) As Boolean
      Return Not a = b
    End Operator

    ''' <summary>Lexicographic order: X first, then Y, then Z.</summary>
    Private Shared Function Compare(a As Point3d, b As Point3d) As Integer
      If a.X <> b.X Then Return If(a.X < b.X, -1, 1)
      If a.Y <> b.Y Then Return If(a.Y < b.Y, -1, 1)
      If a.Z <> b.Z Then Return If(a.Z < b.Z, -1, 1)
      Return 0
    End Function

    Public Shared Operator <(a As Point3d, b As Point3d) As Boolean
      Return Compare(a, b) < 0
    End Operator

    Public Shared Operator >(a As Point3d, b As Point3d) As Boolean
      Return Compare(a, b) > 0
    End Operator
  End Structure
End Namespace
