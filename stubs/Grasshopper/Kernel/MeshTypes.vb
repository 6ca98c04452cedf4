' Stand-in for Grasshopper (host of Surface Components): the goo and parameter types of mesh faces and meshing settings, and their Add...Parameter calls.
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace Grasshopper.Kernel.Types
  Public Class GH_MeshFace
    Inherits GH_Goo(Of MeshFace)
    Public Sub New()
    End Sub
    Public Sub New(value As MeshFace)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return m_value.IsValid()
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Mesh Face"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "Triangle or quad mesh face"
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_MeshFace(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return If(m_value.IsTriangle, String.Format("T{{{0};{1};{2}}}", m_value.A, m_value.B, m_value.C), String.Format("Q{{{0};{1};{2};{3}}}", m_value.A, m_value.B, m_value.C, m_value.D))
    End Function
  End Class

  Public Class GH_MeshingParameters
    Inherits GH_Goo(Of MeshingParameters)
    Public Sub New()
      MyBase.New(New MeshingParameters())
    End Sub
    Public Sub New(value As MeshingParameters)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Mesh Settings"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "Settings for the meshing of Breps"
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_MeshingParameters(If(m_value Is Nothing, Nothing, m_value.Duplicate()))
    End Function
    Public Overrides Function ToString() As String
      Return "Mesh Settings"
    End Function
  End Class
End Namespace

Namespace Grasshopper.Kernel.Parameters
  Public Class Param_MeshFace
    Inherits GH_PersistentParam(Of GH_MeshFace)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Mesh Face", "Face", "Contains a collection of triangle and quad mesh faces", "Params", "Primitive"))
    End Sub
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{3C1E2A4B-7D55-4E0B-9C8F-0A61F2B7D301}")
      End Get
    End Property
  End Class

  Public Class Param_MeshParameters
    Inherits GH_PersistentParam(Of GH_MeshingParameters)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Mesh Settings", "MSettings", "Represents a collection of mesh settings", "Params", "Primitive"))
    End Sub
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{3C1E2A4B-7D55-4E0B-9C8F-0A61F2B7D302}")
      End Get
    End Property
  End Class
End Namespace

Namespace Grasshopper.Kernel
  Partial Public MustInherit Class GH_ParamManager
    Public Function AddMeshFaceParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return Add(New Param_MeshFace(), name, nickname, description, access)
    End Function
    Public Function Register_MeshFaceParam(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return AddMeshFaceParameter(name, nickname, description, access)
    End Function
  End Class
End Namespace
