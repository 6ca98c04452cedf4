' Stand-in for Grasshopper (host of Surface Components): what the Brep goo types add: the face of a surface goo, a box's mesh, and the extrusion goo.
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

Namespace Grasshopper.Kernel.Types
  ''' <summary>An extrusion, kept as one; it converts to a Brep through its own ToBrep.</summary>
  <Runtime.InteropServices.Guid("5f6d2c1e-8a47-5b0e-9c3d-2e71b8a4f915")>
  Public Class GH_Extrusion
    Inherits GH_GeometryGoo(Of Extrusion)
    Public Sub New()
    End Sub
    Public Sub New(value As Extrusion)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Extrusion"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "Contains a collection of extrusions"
      End Get
    End Property
    Public Overrides ReadOnly Property ObjectType As GH_ObjectType
      Get
        Return GH_ObjectType.Brep
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Extrusion(DuplicateValue())
    End Function
    Public Overrides Function ToString() As String
      Return If(m_value Is Nothing, "Null Extrusion", "Extrusion")
    End Function
  End Class
End Namespace
