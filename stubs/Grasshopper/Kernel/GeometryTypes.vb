' Stand-in for Grasshopper (host of Surface Components): the goo types that hold curves, surfaces, Breps and meshes.
Imports Rhino.Geometry

Namespace Grasshopper.Kernel.Types
  ''' <summary>Shared by the goo types over a GeometryBase: validity, bounding box, duplication.</summary>
  Public MustInherit Class GH_GeometryGoo(Of T As GeometryBase)
    Inherits GH_GeometricGoo(Of T)

    Protected Sub New()
    End Sub

    Protected Sub New(value As T)
      MyBase.New(value)
    End Sub

    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return m_value IsNot Nothing AndAlso m_value.IsValid
      End Get
    End Property

    Public Overrides ReadOnly Property Boundingbox As BoundingBox
      Get
        Return If(m_value Is Nothing, BoundingBox.Empty, m_value.GetBoundingBox(True))
      End Get
    End Property

    Protected Function DuplicateValue() As T
      Return If(m_value Is Nothing, Nothing, DirectCast(m_value.Duplicate(), T))
    End Function
  End Class

  Partial Public Class GH_Curve
    Inherits GH_GeometryGoo(Of Curve)
    Public Sub New()
    End Sub
    Public Sub New(value As Curve)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Curve"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "Contains a collection of generic curves"
      End Get
    End Property
    Public Overrides ReadOnly Property ObjectType As GH_ObjectType
      Get
        Return GH_ObjectType.Curve
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Curve(DuplicateValue())
    End Function
    Public Overrides Function ToString() As String
      Return If(m_value Is Nothing, "Null Curve", m_value.GetType().Name)
    End Function
    Public Overrides Function CastFrom(source As Object) As Boolean
      Return GH_Convert.ToCurve(source, m_value, GH_Conversion.Both)
    End Function
  End Class

  ''' <summary>A surface is held as a Brep of one face, as the host does.</summary>
  Partial Public Class GH_Surface
    Inherits GH_GeometryGoo(Of Brep)
    Public Sub New()
    End Sub
    Public Sub New(value As Brep)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Surface"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "Contains a collection of generic surfaces"
      End Get
    End Property
    Public Overrides ReadOnly Property ObjectType As GH_ObjectType
      Get
        Return GH_ObjectType.Brep
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Surface(DuplicateValue())
    End Function
    Public Overrides Function ToString() As String
      ' The host's text for a surface tells trimmed from untrimmed; this stub gives one fixed word
      ' for any surface.
      Return If(m_value Is Nothing, "Null Surface", "Surface")
    End Function
    Public Overrides Function CastFrom(source As Object) As Boolean
      Return GH_Convert.ToSurfaceBrep(source, m_value)
    End Function
  End Class

  Partial Public Class GH_Brep
    Inherits GH_GeometryGoo(Of Brep)
    Public Sub New()
    End Sub
    Public Sub New(value As Brep)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Brep"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "Contains a collection of Breps (Boundary REPresentations)"
      End Get
    End Property
    Public Overrides ReadOnly Property ObjectType As GH_ObjectType
      Get
        Return GH_ObjectType.Brep
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Brep(DuplicateValue())
    End Function
    Public Overrides Function ToString() As String
      ' A Brep reads as one fixed word here, where the host says whether it is closed or open.
      Return If(m_value Is Nothing, "Null Brep", "Brep")
    End Function
    Public Overrides Function CastFrom(source As Object) As Boolean
      Return GH_Convert.ToBrep(source, m_value, GH_Conversion.Both)
    End Function
  End Class

  Partial Public Class GH_Mesh
    Inherits GH_GeometryGoo(Of Mesh)
    Public Sub New()
    End Sub
    Public Sub New(value As Mesh)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Mesh"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "Contains a collection of polygon meshes"
      End Get
    End Property
    Public Overrides ReadOnly Property ObjectType As GH_ObjectType
      Get
        Return GH_ObjectType.Mesh
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Mesh(DuplicateValue())
    End Function
    Public Overrides Function ToString() As String
      ' The host's text for a mesh also counts its vertices and faces; this stub gives only the
      ' word.
      Return If(m_value Is Nothing, "Null Mesh", "Mesh")
    End Function
    Public Overrides Function CastFrom(source As Object) As Boolean
      Return GH_Convert.ToMesh(source, m_value, GH_Conversion.Both)
    End Function
  End Class
End Namespace
