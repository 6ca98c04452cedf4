' Stand-in for RhinoCommon (host of Surface Components): Point2d, Point3f and Vector3f.
Namespace Rhino.Geometry
  Public Structure Point2d
    Public Property X As Double
    Public Property Y As Double

    Public Sub New(x As Double, y As Double)
      Me.X = x : Me.Y = y
    End Sub

    Public Shared ReadOnly Property Origin As Point2d
      Get
        Return New Point2d(0, 0)
      End Get
    End Property

    Public ReadOnly Property IsValid As Boolean
      Get
        Return RhinoMath.IsValidDouble(X) AndAlso RhinoMath.IsValidDouble(Y)
      End Get
    End Property
  End Structure

  ''' <summary>Single precision point, as mesh vertices are stored.</summary>
  Public Structure Point3f
    Public Property X As Single
    Public Property Y As Single
    Public Property Z As Single

    Public Sub New(x As Single, y As Single, z As Single)
      Me.X = x : Me.Y = y : Me.Z = z
    End Sub

    Public Shared Widening Operator CType(p As Point3f) As Point3d
      Return New Point3d(p.X, p.Y, p.Z)
    End Operator
  End Structure

  ''' <summary>Single precision vector, as mesh normals are stored.</summary>
  Public Structure Vector3f
    Public Property X As Single
    Public Property Y As Single
    Public Property Z As Single

    Public Sub New(x As Single, y As Single, z As Single)
      Me.X = x : Me.Y = y : Me.Z = z
    End Sub

    Public Shared Operator *(v As Vector3f, t As Single) As Vector3f
      Return New Vector3f(v.X * t, v.Y * t, v.Z * t)
    End Operator

    Public Shared Widening Operator CType(v As Vector3f) As Vector3d
      Return New Vector3d(v.X, v.Y, v.Z)
    End Operator
  End Structure
End Namespace
