' Stand-in for Grasshopper (host of Surface Components): the two-dimensional domain goo and parameter that surface utilities use.
Imports Rhino.Geometry

Namespace Grasshopper.Kernel.Types
  Public Class GH_Interval2D
    Inherits GH_Goo(Of UVInterval)
    Public Sub New()
    End Sub
    Public Sub New(value As UVInterval)
      MyBase.New(value)
    End Sub
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return m_value.IsValid
      End Get
    End Property
    Public Overrides ReadOnly Property TypeName As String
      Get
        Return "Domain²"
      End Get
    End Property
    Public Overrides ReadOnly Property TypeDescription As String
      Get
        Return "A two-dimensional numeric domain"
      End Get
    End Property
    Public Overrides Function Duplicate() As IGH_Goo
      Return New GH_Interval2D(m_value)
    End Function
    Public Overrides Function ToString() As String
      Return String.Format(Globalization.CultureInfo.InvariantCulture, "u:{0} To {1} v:{2} To {3}", m_value.U.T0, m_value.U.T1, m_value.V.T0, m_value.V.T1)
    End Function
  End Class
End Namespace

Namespace Grasshopper.Kernel.Parameters
  Public Class Param_Interval2D
    Inherits GH_PersistentParam(Of Types.GH_Interval2D)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Domain²", "Dom²", "Contains a collection of two-dimensional domains", "Params", "Primitive"))
    End Sub
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{E12DCF52-9832-44DA-A569-9E7B4CA23B2E}")
      End Get
    End Property
  End Class
End Namespace

Namespace Grasshopper.Kernel
  Partial Public MustInherit Class GH_ParamManager
    Public Function AddInterval2DParameter(name As String, nickname As String, description As String, access As GH_ParamAccess) As Integer
      Return AddParameter(New Parameters.Param_Interval2D(), name, nickname, description, access)
    End Function
  End Class
End Namespace
