' Computes volume mass properties of a closed brep or mesh and exposes them through a set of
' outputs described by one shared variable-parameter server. When tasks are used, solving runs in
' two passes: the pre-solve pass reads the geometry and queues a Compute task with the
' cancellation token, and the next pass collects that task's result through GetSolveResults. When
' no result is available, the geometry is read and computed in place instead. Each value is
' written only when its output index is non-negative.
Imports System.Drawing
Imports System.Threading.Tasks
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace AnalysisComponents
  Public Class Component_VolumeProperties
    Inherits Component_VolumeMoments

    ''' <summary>
    ''' Shared, so every instance draws its parameter templates from the same server: one geometry
    ''' input and nine outputs, indexed 0 to 8 in the order declared below.
    ''' </summary>
    Private Shared ReadOnly _VariableParams As GH_ComponentVariableParamServer

    Shared Sub New()
      ' The first array lists the input templates and the second the output templates; the output
      ' order fixes the indices used with VariableParams.Output, such as 0 for Volume and 2 for
      ' Centroid.
      _VariableParams = New GH_ComponentVariableParamServer(
        New IGH_Param() {
          New Param_Geometry With
                                                           {
                                                            .Name = "Geometry",
                                                            .NickName = "G",
                                                            .Description = "Closed brep or mesh for volume computation"
                                                           }
        },
        New IGH_Param() {
          New Param_Number With
                                                            {
                                                             .Name = "Volume",
                                                             .NickName = "V",
                                                             .Description = "Volume of geometry",
                                                             .Optional = True
                                                            },
          New Param_Number With
                                                            {
                                                             .Name = "Volume (error)",
                                                             .NickName = "V±",
                                                             .Description = "Errors on volume",
                                                             .Optional = True
                                                            },
          New Param_Point With
                                                             {
                                                              .Name = "Centroid",
                                                              .NickName = "C",
                                                              .Description = "Volume centroid of geometry",
                                                              .Optional = True
                                                             },
          New Param_Vector With
                                                             {
                                                              .Name = "Centroid (error)",
                                                              .NickName = "C±",
                                                              .Description = "Errors on centroid of geometry",
                                                              .Optional = True
                                                             },
          New Param_Vector With
                                                             {
                                                              .Name = "Inertia",
                                                              .NickName = "I",
                                                              .Description =
                                                               "Moments of inertia on the world coordinates axes",
                                                              .Optional = True
                                                             },
          New Param_Vector With
                                                             {
                                                              .Name = "Inertia (error)",
                                                              .NickName = "I±",
                                                              .Description = "Errors on Moments of inertia",
                                                              .Optional = True
                                                             },
          New Param_Vector With
                                                             {
                                                              .Name = "Secondary",
                                                              .NickName = "S",
                                                              .Description =
                                                               "Secondary moments of inertia on the world coordinates axes",
                                                              .Optional = True
                                                             },
          New Param_Vector With
                                                             {
                                                              .Name = "Secondary (error)",
                                                              .NickName = "S±",
                                                              .Description = "Errors on Secondary moments",
                                                              .Optional = True
                                                             },
          New Param_Vector With
                                                             {
                                                              .Name = "Gyration",
                                                              .NickName = "G",
                                                              .Description =
                                                               "Radii of gyration on the world coordinates axes",
                                                              .Optional = True
                                                             }
        })
    End Sub

    ''' <summary>
    ''' Only name, nickname, description, category and subcategory are set here; the parameters come
    ''' from the shared server instead.
    ''' </summary>
    Public Sub New()
      MyBase.New("Volume",
                 "Volume",
                 "Solve volume properties for closed breps and meshes.",
                 "Surface", "Analysis")
    End Sub

    ''' <summary>
    ''' Overrides the base property, so base members that read VariableParams get this class's
    ''' shared templates.
    ''' </summary>
    Friend Overrides ReadOnly Property VariableParams As GH_ComponentVariableParamServer
      Get
        Return _VariableParams
      End Get
    End Property

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      'REQUIRED: Please keep this line
      pManager.AddParameter(VariableParams.CreateTwinParam(VariableParams.Output(0)))
      ' Only Volume (template 0) and Centroid (template 2) are registered here, and
      ' CreateTwinParam gives each instance its own copy rather than the shared template; the
      ' other seven templates are not registered by this method.
      pManager.AddParameter(VariableParams.CreateTwinParam(VariableParams.Output(2)))
    End Sub

    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object is used to retrieve from inputs and store in outputs.</param>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' In the pre-solve pass nothing is written to outputs; the geometry is handed to a task on
      ' the thread pool, and Return ends this pass.
      If (InPreSolve) Then
        Dim tempInputGeometry As IGH_GeometricGoo = Nothing
        ' The lambda captures this local, which is declared anew on each call, so every queued
        ' task keeps the geometry read for its own item.
        DA.GetData(Of IGH_GeometricGoo)(GeometryIndex, tempInputGeometry)
        ' Passing CancelToken to Task.Run lets a cancelled solution stop tasks that have not
        ' started yet.
        MyBase.TaskList.Add(Task.Run(Function() Compute(tempInputGeometry), MyBase.CancelToken))
        Return

      Else
        Dim solveResult As Rhino.Geometry.VolumeMassProperties = Nothing
        ' When no task result is available, the geometry is read again here; if that read fails,
        ' nothing is output for this item.
        If Not MyBase.GetSolveResults(DA, solveResult) Then
          Dim tempInputGeometry As IGH_GeometricGoo = Nothing
          If (Not DA.GetData(Of IGH_GeometricGoo)(GeometryIndex, tempInputGeometry)) Then
            Return
          End If


          ' Uses the same Compute as the queued tasks, so both paths yield the same properties for
          ' the same geometry.
          solveResult = Compute(tempInputGeometry)
        End If

        ' A Nothing result leaves every output unset for this item.
        If solveResult IsNot Nothing Then
          ' Each write is guarded by its own index, so a negative index skips only that value and
          ' leaves the others unaffected.
          If VolumeIndex >= 0 Then DA.SetData(VolumeIndex, solveResult.Volume)
          If VolumeErrorIndex >= 0 Then DA.SetData(VolumeErrorIndex, solveResult.VolumeError)
          If CentroidIndex >= 0 Then DA.SetData(CentroidIndex, solveResult.Centroid)
          If CentroidErrorIndex >= 0 Then DA.SetData(CentroidErrorIndex, solveResult.CentroidError)
          If InertiaIndex >= 0 Then DA.SetData(InertiaIndex, solveResult.WorldCoordinatesMomentsOfInertia)
          If InertiaErrorIndex >= 0 Then DA.SetData(InertiaErrorIndex, solveResult.WorldCoordinatesMomentsOfInertiaError)
          If SecondaryIndex >= 0 Then DA.SetData(SecondaryIndex, solveResult.WorldCoordinatesSecondMoments)
          If SecondaryErrorIndex >= 0 Then DA.SetData(SecondaryErrorIndex, solveResult.WorldCoordinatesSecondMomentsError)
          If GyrationIndex >= 0 Then DA.SetData(GyrationIndex, solveResult.WorldCoordinatesRadiiOfGyration)
        End If
      End If
    End Sub
    

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        ' Places the component in the tertiary group of its panel.
        Return GH_Exposure.tertiary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        ' Grasshopper matches saved components to their type by this id, so it must stay
        ' unchanged.
        Return New Guid("{7C0523E8-79C9-45A2-8777-CF0D46BC5432}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As Bitmap
      Get
        Return My.Resources.VolumeProperties_24x24
      End Get
    End Property
  End Class
End Namespace
