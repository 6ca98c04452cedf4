' Stand-in for RhinoCommon (host of Surface Components): BoundingBox, a world-aligned box from Min to Max.
Namespace Rhino.Geometry
  Public Structure BoundingBox
    Public Property Min As Point3d
    Public Property Max As Point3d

    Public Sub New(min As Point3d, max As Point3d)
      Me.Min = min : Me.Max = max
    End Sub

    ''' <summary>The smallest box holding every point; Empty when there are none.</summary>
    Public Sub New(points As IEnumerable(Of Point3d))
      Min = Empty.Min : Max = Empty.Max
      For Each p As Point3d In points
        If Min.X > Max.X Then
          Min = p : Max = p
        Else
          Min = New Point3d(Math.Min(Min.X, p.X), Math.Min(Min.Y, p.Y), Math.Min(Min.Z, p.Z))
          Max = New Point3d(Math.Max(Max.X, p.X), Math.Max(Max.Y, p.Y), Math.Max(Max.Z, p.Z))
        End If
      Next
    End Sub

    ''' <summary>Min (1,0,0), Max (-1,0,0): not valid, and ignored by Union.</summary>
    Public Shared ReadOnly Property Empty As BoundingBox
      Get
        Return New BoundingBox(New Point3d(1, 0, 0), New Point3d(-1, 0, 0))
      End Get
    End Property

    ''' <summary>Valid corners with Min at or below Max in every coordinate.</summary>
    Public ReadOnly Property IsValid As Boolean
      Get
        Return Min.IsValid AndAlso Max.IsValid AndAlso Min.X <= Max.X AndAlso Min.Y <= Max.Y AndAlso Min.Z <= Max.Z
      End Get
    End Property

    Public ReadOnly Property Center As Point3d
      Get
        Return 0.5 * (Min + Max)
      End Get
    End Property

    Public ReadOnly Property Diagonal As Vector3d
      Get
        Return Max - Min
      End Get
    End Property

    ''' <summary>The corner taking the minimum (True) or maximum (False) of each coordinate.</summary>
    Public Function Corner(minX As Boolean, minY As Boolean, minZ As Boolean) As Point3d
      Return New Point3d(If(minX, Min.X, Max.X), If(minY, Min.Y, Max.Y), If(minZ, Min.Z, Max.Z))
    End Function

    ''' <summary>Bottom corners anticlockwise from Min, then the top ones in the same order.</summary>
    Public Function GetCorners() As Point3d()
      If Not IsValid Then Return Nothing
      Return {New Point3d(Min.X, Min.Y, Min.Z), New Point3d(Max.X, Min.Y, Min.Z), New Point3d(Max.X, Max.Y, Min.Z), New Point3d(Min.X, Max.Y, Min.Z),
              New Point3d(Min.X, Min.Y, Max.Z), New Point3d(Max.X, Min.Y, Max.Z), New Point3d(Max.X, Max.Y, Max.Z), New Point3d(Min.X, Max.Y, Max.Z)}
    End Function

    ''' <summary>The point at normalised coordinates: 0 is Min, 1 is Max.</summary>
    Public Function PointAt(tx As Double, ty As Double, tz As Double) As Point3d
      Return New Point3d(Min.X + tx * (Max.X - Min.X), Min.Y + ty * (Max.Y - Min.Y), Min.Z + tz * (Max.Z - Min.Z))
    End Function

    ''' <summary>True when the point lies inside or on the box.</summary>
    Public Function Contains(point As Point3d) As Boolean
      Return IsValid AndAlso point.X >= Min.X AndAlso point.X <= Max.X AndAlso point.Y >= Min.Y AndAlso point.Y <= Max.Y AndAlso
             point.Z >= Min.Z AndAlso point.Z <= Max.Z
    End Function

    ''' <summary>Grows the box by amount on every side; an invalid box is left alone.</summary>
    Public Sub Inflate(amount As Double)
      If Not IsValid Then Return
      Dim d As New Vector3d(amount, amount, amount)
      Min -= d : Max += d
    End Sub

    ''' <summary>Grows this box to hold other too; an invalid box on either side is ignored.</summary>
    Public Sub Union(other As BoundingBox)
      If Not other.IsValid Then Return
      If Not IsValid Then
        Min = other.Min : Max = other.Max
        Return
      End If
      Min = New Point3d(Math.Min(Min.X, other.Min.X), Math.Min(Min.Y, other.Min.Y), Math.Min(Min.Z, other.Min.Z))
      Max = New Point3d(Math.Max(Max.X, other.Max.X), Math.Max(Max.Y, other.Max.Y), Math.Max(Max.Z, other.Max.Z))
    End Sub
  End Structure
End Namespace
