' Reports the area and area centroid of one brep per iteration using RhinoCommon's
' AreaMassProperties, and flags an error on the component when the computation returns nothing. It
' is hidden from the toolbar and kept only for saved definitions that reference its GUID.
Imports System.Drawing

Imports Grasshopper.Kernel

Imports Rhino.Geometry

Namespace AnalysisComponents

  ''' <summary>
  ''' Solves Area Properties for 2D geometry
  ''' </summary>
  Public Class Component_BRepAreaProperties_OBSOLETE
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Brep Area", "Area", "Solve Brep area properties.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Base Brep", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddNumberParameter("Area", "A", "Area of Brep", GH_ParamAccess.item)
      pManager.AddPointParameter("Centroid", "C", "Area centroid of Brep", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim brp_ As Brep = Nothing
      If Not iData.GetData(0, brp_) Then Return

      ' This overload also computes moments that are never output; only area and centroid are
      ' written below.
      Dim amp_ As AreaMassProperties = AreaMassProperties.Compute(brp_)
      If amp_ Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep area mass properties could not be solved.") : Return
      End If

      ' Area is written as its absolute value; after a failure above, both outputs stay empty.
      iData.SetData(0, Math.Abs(amp_.Area))
      iData.SetData(1, amp_.Centroid)
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{AB766B01-A3F5-4257-831A-FC84D7B288B4}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.AreaProperties_24x24
      End Get
    End Property
  End Class

End Namespace
