' Outputs a fixed meshing-settings value built from RhinoCommon's quality render mesh preset, for
' components that accept mesh settings. With no inputs, each solution simply wraps the preset and
' places it on the single output.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry


Namespace MeshComponents
Public Class Component_MeshSettingsSmoothAndSlower
  Inherits GH_Component

#Region "Component Construction"
  Public Sub New()
    MyBase.New("Settings (Quality)", "Smooth", "Represents 'Smooth & slower' mesh settings.",
               "Mesh", "Util")
  End Sub

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    ' no inputs required
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    Dim mp As Param_MeshParameters = New Param_MeshParameters()
    ' A Param_MeshParameters instance is registered so the output carries meshing settings rather
    ' than geometry.
    pManager.AddParameter(mp, "Settings", "S", "Smooth mesh settings", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
    ' Precondition: none required
    Dim mSettings As GH_MeshingParameters = New GH_MeshingParameters(MeshingParameters.QualityRenderMesh)

    iData.SetData(0, mSettings)
  End Sub

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{1B0EE096-CC76-4847-8941-04A9E256DE76}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.MeshSettingsSmooth_24x24
    End Get
  End Property
#End Region
End Class
End Namespace
