' Outputs a fixed meshing-settings value built from RhinoCommon's fast render mesh preset, for
' components that accept mesh settings. With no inputs, each solution simply wraps the preset and
' places it on the single output.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry


Namespace MeshComponents
Public Class Component_MeshSettingsJaggedAndFaster
  Inherits GH_Component

#Region "Component Construction"
  Public Sub New()
    MyBase.New("Settings (Speed)", "Jagged", "Represents 'Jagged & faster' mesh settings.",
               "Mesh", "Util")
  End Sub

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    ' no inputs required
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    Dim mp As Param_MeshParameters = New Param_MeshParameters()
    ' A Param_MeshParameters instance is registered so the output carries meshing settings rather
    ' than geometry.
    pManager.AddParameter(mp, "Settings", "S", "Coarse mesh settings", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
    ' Precondition: none required
    Dim mSettings As GH_MeshingParameters = New GH_MeshingParameters(MeshingParameters.FastRenderMesh)

    iData.SetData(0, mSettings)
  End Sub

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{255CA3E9-2C1E-443a-A404-E76B5C63F4CB}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.MeshSettingsJagged_24x24
    End Get
  End Property
#End Region
End Class
End Namespace
