' Computes volume, centroid and volume moments for one brep, surface or mesh, and the work can run
' on background tasks. Compute unwraps the goo into a brep or mesh and warns when the shape is
' open, but still solves it. It returns RhinoCommon's VolumeMassProperties, or Nothing.
' SolveInstance queues one Compute call per item in the pre-solve pass; in the output pass it
' takes the finished result or computes it on the spot, then writes seven outputs by index.
Imports System.Threading.Tasks
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Namespace AnalysisComponents
#Region "Description"
#End Region
  Public Class Component_VolumeMoments_OBSOLETE
    Inherits GH_TaskCapableComponent(Of VolumeMassProperties)
#Region "Constructor"
    Public Sub New()
      MyBase.New("Volume Moments", "VMoments", "Solve volume properties for closed breps and meshes.", "Surface", "Analysis")
    End Sub
#End Region
#Region "Component methods"
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddGeometryParameter("Geometry", "G", "Closed brep or mesh for volume computation", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddNumberParameter("Volume", "V", "Volume of geometry", GH_ParamAccess.item)
      pManager.AddPointParameter("Centroid", "C", "Volume centroid of geometry", GH_ParamAccess.item)
      pManager.AddVectorParameter("Inertia", "I", "Moments of inertia around the centroid", GH_ParamAccess.item)
      pManager.AddVectorParameter("Inertia (error)", "I±", "Errors on Moments of inertia", GH_ParamAccess.item)
      pManager.AddVectorParameter("Secondary", "S", "Secondary moments of inertia around the centroid", GH_ParamAccess.item)
      pManager.AddVectorParameter("Secondary (error)", "S±", "Errors on Secondary moments", GH_ParamAccess.item)
      pManager.AddVectorParameter("Gyration", "G", "Radii of gyration", GH_ParamAccess.item)
    End Sub
    ''' <summary>
    ''' Open input only adds a warning: the solver still runs and its result is returned, so outputs
    ''' can appear next to the warning. Nothing comes back for null goo, for input that converts to
    ''' neither type, and for a solver failure, which alone adds an error.
    ''' </summary>
    Public Function Compute(ByVal geometry As IGH_GeometricGoo) As VolumeMassProperties
      If geometry Is Nothing Then Return Nothing
      ' decode input data
      Dim brep As Brep = Nothing
      Dim mesh As Mesh = Nothing
      ' Brep wrappers are tested first, then surfaces, then meshes, and the first non-null match
      ' wins. Anything else goes through the secondary conversions, brep before mesh.
      Dim isbrep As GH_Brep = TryCast(geometry, GH_Brep)
      If Not isbrep Is Nothing AndAlso Not isbrep.Value Is Nothing Then
        brep = isbrep.Value
      Else
        Dim isbrep2 As GH_Surface = TryCast(geometry, GH_Surface)
        If Not isbrep2 Is Nothing AndAlso Not isbrep2.Value Is Nothing Then
          brep = isbrep2.Value
        Else
          Dim ismesh As GH_Mesh = TryCast(geometry, GH_Mesh)
          If Not ismesh Is Nothing AndAlso Not ismesh.Value Is Nothing Then
            mesh = ismesh.Value
          Else
            ' last ditch effort
            If GH_Convert.ToBrep(geometry, brep, GH_Conversion.Secondary) Then
            ElseIf GH_Convert.ToMesh(geometry, mesh, GH_Conversion.Secondary) Then
            End If
          End If
        End If
      End If
      ' now compute
      Dim vp As VolumeMassProperties = Nothing
      ' The mesh and brep blocks are separate Ifs, so if both variables held geometry the brep
      ' result would overwrite the mesh result.
      If Not mesh Is Nothing Then
        If Not mesh.IsClosed Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Volume cannot be reliably computed for open meshes.")
        End If
        vp = VolumeMassProperties.Compute(mesh)
      End If
      If Not brep Is Nothing Then
        ' Breps are checked with IsSolid and meshes with IsClosed; both checks only decide whether
        ' the warning is shown.
        If Not brep.IsSolid Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Volume cannot be reliably computed for open breps.")
        End If
        vp = VolumeMassProperties.Compute(brep)
      End If
      ' Compute still returns vp here, so the caller receives Nothing and writes no outputs.
      If vp Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Volume properties could not be solved.")
      End If
      Return vp
    End Function
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      ' Pre-solve: the read is not checked, because a missing item leaves geometry as Nothing and
      ' the task simply yields Nothing.
      If InPreSolve Then
        Dim geometry As IGH_GeometricGoo = Nothing
        DA.GetData(0, geometry)
        TaskList.Add(Task(Of VolumeMassProperties).Run(Function() Compute(geometry), CancelToken))
      Else
        Dim solveResults As VolumeMassProperties = Nothing
        ' When no task result exists for this iteration, the input is read again and solved on the
        ' current thread; a missing input then ends the iteration with no outputs.
        If GetSolveResults(DA, solveResults) Then
        Else
          Dim geometry As IGH_GeometricGoo = Nothing
          If Not DA.GetData(0, geometry) Then Return
          solveResults = Compute(geometry)
        End If
        If Not solveResults Is Nothing Then
          Dim vp As VolumeMassProperties = solveResults
          DA.SetData(0, vp.Volume)
          DA.SetData(1, vp.Centroid)
          DA.SetData(2, vp.CentroidCoordinatesMomentsOfInertia)
          DA.SetData(3, vp.CentroidCoordinatesMomentsOfInertiaError)
          DA.SetData(4, vp.CentroidCoordinatesSecondMoments)
          DA.SetData(5, vp.CentroidCoordinatesSecondMomentsError)
          DA.SetData(6, vp.CentroidCoordinatesRadiiOfGyration)
        End If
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
    ''' Saved definitions find the component by this GUID; altering it would break their loading.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{4B5F79E1-C2B3-4b9c-B97D-470145A3CA74}")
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
