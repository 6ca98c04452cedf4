' Stand-in for Grasshopper (host of Surface Components): what the Brep goo types add: the face of a surface goo, a box's mesh.
Imports Rhino.Geometry

Namespace Grasshopper.Kernel.Types
  Partial Public Class GH_Surface
    ''' <summary>The one face of the held Brep.</summary>
    Public ReadOnly Property Face As BrepFace
      Get
        Return If(m_value Is Nothing OrElse m_value.Faces.Count = 0, Nothing, m_value.Faces(0))
      End Get
    End Property
  End Class
End Namespace

Namespace Grasshopper.Kernel.Types
  Partial Public Class GH_Box
    ''' <summary>The box as a mesh of six quads.</summary>
    Public Function Mesh() As Mesh
      Return If(m_value.IsValid, Rhino.Geometry.Mesh.CreateFromBox(m_value, 1, 1, 1), Nothing)
    End Function
  End Class
End Namespace
