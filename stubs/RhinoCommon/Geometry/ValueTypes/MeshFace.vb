' Stand-in for RhinoCommon (host of Surface Components): MeshFace, ControlPoint and ComponentIndex value types.
Namespace Rhino.Geometry
  ''' <summary>Vertex indices of a triangle (C = D) or a quad.</summary>
  Public Structure MeshFace
    Public Property A As Integer
    Public Property B As Integer
    Public Property C As Integer
    Public Property D As Integer

    Public Sub New(a As Integer, b As Integer, c As Integer)
      Me.New(a, b, c, c)
    End Sub

    Public Sub New(a As Integer, b As Integer, c As Integer, d As Integer)
      Me.A = a : Me.B = b : Me.C = c : Me.D = d
    End Sub

    Public ReadOnly Property IsTriangle As Boolean
      Get
        Return C = D
      End Get
    End Property

    Public ReadOnly Property IsQuad As Boolean
      Get
        Return C <> D
      End Get
    End Property

    ''' <summary>Non-negative indices, the corners of the triangle or quad all different.</summary>
    Public Function IsValid() As Boolean
      If A < 0 OrElse B < 0 OrElse C < 0 OrElse D < 0 Then Return False
      If A = B OrElse B = C OrElse C = A Then Return False
      Return IsTriangle OrElse (D <> A AndAlso D <> B)
    End Function
  End Structure

  ''' <summary>A NURBS control point: its Euclidean location and weight.</summary>
  Public Structure ControlPoint
    Public Property Location As Point3d
    Public Property Weight As Double
  End Structure

  Public Enum ComponentIndexType
    BrepVertex = 1
    BrepEdge = 2
    BrepFace = 3
    BrepTrim = 4
    BrepLoop = 5
  End Enum

  ''' <summary>Which part of a piece of geometry: its kind and index.</summary>
  Public Structure ComponentIndex
    Public Property ComponentIndexType As ComponentIndexType
    Public Property Index As Integer

    Public Sub New(type As ComponentIndexType, index As Integer)
      ComponentIndexType = type : Me.Index = index
    End Sub
  End Structure
End Namespace
