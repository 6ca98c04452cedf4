' Stand-in for RhinoCommon (host of Surface Components): Line (From-To segment) and Ray3d.
Namespace Rhino.Geometry
  Public Structure Line
    Public Property [From] As Point3d
    Public Property [To] As Point3d

    Public Sub New(start As Point3d, [end] As Point3d)
      [From] = start : [To] = [end]
    End Sub

    Public Sub New(start As Point3d, span As Vector3d)
      Me.New(start, start + span)
    End Sub

    Public Shared ReadOnly Property Unset As Line
      Get
        Return New Line(Point3d.Unset, Point3d.Unset)
      End Get
    End Property

    ''' <summary>Both ends valid and distinct.</summary>
    Public ReadOnly Property IsValid As Boolean
      Get
        Return [From].IsValid AndAlso [To].IsValid AndAlso [From] <> [To]
      End Get
    End Property

    Public ReadOnly Property Direction As Vector3d
      Get
        Return [To] - [From]
      End Get
    End Property

    ''' <summary>Direction scaled to length 1 (zero for a zero-length line).</summary>
    Public ReadOnly Property UnitTangent As Vector3d
      Get
        Dim v As Vector3d = Direction
        If Not v.Unitize() Then Return Vector3d.Zero
        Return v
      End Get
    End Property

    Public ReadOnly Property Length As Double
      Get
        Return [From].DistanceTo([To])
      End Get
    End Property

    Public ReadOnly Property BoundingBox As BoundingBox
      Get
        Return New BoundingBox({[From], [To]})
      End Get
    End Property

    ''' <summary>(1 - t) From + t To.</summary>
    Public Function PointAt(t As Double) As Point3d
      Return [From] + t * Direction
    End Function

    Public Sub Flip()
      Dim p As Point3d = [From]
      [From] = [To] : [To] = p
    End Sub

    ''' <summary>Parameter of the closest point on the infinite line (0 for a zero-length line).</summary>
    Public Function ClosestParameter(testPoint As Point3d) As Double
      Dim d As Vector3d = Direction
      Dim dd As Double = d * d
      If dd = 0.0 Then Return 0.0
      Return ((testPoint - [From]) * d) / dd
    End Function

    Public Function ClosestPoint(testPoint As Point3d, limitToFiniteSegment As Boolean) As Point3d
      Dim t As Double = ClosestParameter(testPoint)
      If limitToFiniteSegment Then t = Math.Max(0.0, Math.Min(1.0, t))
      Return PointAt(t)
    End Function

    Public Function DistanceTo(testPoint As Point3d, limitToFiniteSegment As Boolean) As Double
      Return testPoint.DistanceTo(ClosestPoint(testPoint, limitToFiniteSegment))
    End Function
  End Structure

  Public Structure Ray3d
    ''' <summary>
    ''' Position and Direction can be set after construction in this stub; in RhinoCommon a Ray3d's
    ''' Position and Direction are read-only and come only from its constructor.
    ''' </summary>
    Public Property Position As Point3d
    Public Property Direction As Vector3d

    Public Sub New(position As Point3d, direction As Vector3d)
      Me.Position = position : Me.Direction = direction
    End Sub

    ''' <summary>Position + t Direction.</summary>
    Public Function PointAt(t As Double) As Point3d
      Return Position + t * Direction
    End Function
  End Structure
End Namespace
