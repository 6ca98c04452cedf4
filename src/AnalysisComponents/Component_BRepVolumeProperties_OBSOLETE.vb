' Computes only the volume and volume centroid of one solid brep. It reads the brep, warns and
' stops when the brep is not solid, and otherwise asks VolumeMassProperties for the values. If the
' solver returns nothing, it raises an error and sets no outputs.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
#Region "Description"
#End Region
Namespace AnalysisComponents
  Public Class Component_BRepVolumeProperties_OBSOLETE
    Inherits GH_Component
#Region "Constructor"
    Public Sub New()
      MyBase.New("Brep Volume", "Volume", "Solve Brep volume properties.", "Surface", "Analysis")
    End Sub
#End Region
#Region "Component methods"
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Base Brep", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddNumberParameter("Volume", "V", "Volume of Brep", GH_ParamAccess.item)
      pManager.AddPointParameter("Centroid", "C", "Volume centroid of Brep", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(iData As IGH_DataAccess)
      Dim b As Brep = Nothing
      ' retrieve from the grasshopper environment
      If Not iData.GetData(0, b) Then Return
      ' check to see if we have a solid
      If Not b.IsSolid Then
        ' Non-solid input ends the solve with a warning alone, leaving both outputs empty.
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Brep geometry is not solid. It has no volumetric properties.")
        Return
      End If
      ' now get the volume properties of the solid
      Dim vp = Rhino.Geometry.VolumeMassProperties.Compute(b) 'VolumeMassProperties.Compute(Brep)
      ' A Nothing result from the solver is the only failure checked after a solid brep has been
      ' accepted.
      If vp Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep volumetric mass properties could not be solved.")
        Return
      Else
        ' Index 0 is the volume and index 1 the centroid, matching the order the outputs were
        ' registered.
        iData.SetData(0, vp.Volume)
        iData.SetData(1, vp.Centroid)
      End If
    End Sub
#End Region
#Region "Component properties"
    ''' <summary>
    ''' Hidden from the toolbar, yet still loadable from existing definitions.
    ''' </summary>
    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{C72D0184-BB99-4af4-A629-4662E1C3D428}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VolumeProperties_24x24
      End Get
    End Property
#End Region
  End Class
End Namespace
