' Computes volume, centroid and volume moments of one brep using RhinoCommon's
' VolumeMassProperties. SolveInstance reads the brep and turns away anything that is not solid
' with a warning and no outputs. It then runs the solver once and writes seven outputs by index,
' or raises an error if the solver gives nothing. All work runs synchronously while the component
' solves.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
#Region "Description"

#End Region
Namespace AnalysisComponents
  Public Class Component_BRepVolumeMoments_OBSOLETE
    Inherits GH_Component
#Region "Constructor"
    Public Sub New()
      MyBase.New("Brep Volume Moments", "VMoments", "Solve Brep volume moments.", "Surface", "Analysis")
    End Sub
#End Region
#Region "Component methods"
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Base Brep", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddNumberParameter("Volume", "V", "Volume of Brep", GH_ParamAccess.item)
      pManager.AddPointParameter("Centroid", "C", "Volume centroid of Brep", GH_ParamAccess.item)
      pManager.AddVectorParameter("Inertia", "I", "Moments of inertia around the centroid", GH_ParamAccess.item)
      pManager.AddVectorParameter("Inertia (error)", "I±", "Errors on Moments of inertia", GH_ParamAccess.item)
      pManager.AddVectorParameter("Secondary", "S", "Secondary moments of inertia around the centroid", GH_ParamAccess.item)
      pManager.AddVectorParameter("Secondary (error)", "S±", "Errors on Secondary moments", GH_ParamAccess.item)
      pManager.AddVectorParameter("Gyration", "G", "Radii of gyration", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim b As Brep = Nothing
      ' retrieve from the grasshopper environment
      If Not DA.GetData(0, b) Then Return
      ' check to see if we have a solid
      If Not b.IsSolid Then
        ' A non-solid brep is reported as a warning rather than an error, and the solve ends
        ' before any output is set.
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Brep geometry is not solid. It has no volumetric properties.")
        Return
      End If
      ' now get the volume properties of the solid
      Dim vp = Rhino.Geometry.VolumeMassProperties.Compute(b)
      ' The solver returns Nothing when it cannot produce properties; only that case raises an
      ' error.
      If vp Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep volume mass properties could not be solved.")
        Return
      Else
        ' Indices follow the registration order: volume, centroid, inertia, inertia error,
        ' secondary moments, their error, radii of gyration.
        DA.SetData(0, vp.Volume)
        DA.SetData(1, vp.Centroid)
        DA.SetData(2, vp.CentroidCoordinatesMomentsOfInertia)
        DA.SetData(3, vp.CentroidCoordinatesMomentsOfInertiaError)
        DA.SetData(4, vp.CentroidCoordinatesSecondMoments)
        DA.SetData(5, vp.CentroidCoordinatesSecondMomentsError)
        DA.SetData(6, vp.CentroidCoordinatesRadiiOfGyration)
      End If
    End Sub
#End Region
#Region "Component properties"
    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property
    ''' <summary>
    ''' Saved definitions look up the component by this GUID, so it must stay fixed.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{FFDFCFC5-3933-4c38-B680-8BB530E243FF}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.VolumeMoments_24x24
      End Get
    End Property
#End Region
  End Class
End Namespace
