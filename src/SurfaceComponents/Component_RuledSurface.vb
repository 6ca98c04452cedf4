' Creates a ruled surface between two input curves with NurbsSurface.CreateRuledSurface, once per
' pair of curve items.
Imports System
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace SurfaceComponents
  Public Class Component_RuledSurface
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Ruled Surface", "RuleSrf", "Create a surface between two curves.", "Surface", "Freeform")
    End Sub


    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddCurveParameter("Curve A", "A", "First curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Curve B", "B", "Second curve", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Ruled surface between A and B", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim c0 As Curve = Nothing
      Dim c1 As Curve = Nothing
      ' With AndAlso, curve B is read only when curve A was read; if either read fails, the output
      ' stays empty.
      If DA.GetData(0, c0) AndAlso DA.GetData(1, c1) Then
        ' CreateRuledSurface returns Nothing when no surface can be made, and then nothing is
        ' output and no message is shown.
        Dim srf As Rhino.Geometry.Surface = NurbsSurface.CreateRuledSurface(c0, c1)
        If srf IsNot Nothing Then DA.SetData(0, srf)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        ' Saved definitions locate the component by this GUID, so changing it breaks them.
        Return New Guid("{6E5DE495-BA76-42D0-9985-A5C265E9AECA}")
      End Get
    End Property


    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.RuledSurface_24x24
      End Get
    End Property
  End Class
End Namespace
