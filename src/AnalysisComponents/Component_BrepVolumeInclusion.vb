' Tests whether a point lies inside a brep, within the document tolerance and optionally strictly.
' In the pre-solve pass SolveInstance reads the brep, point and Strict flag and queues one Compute
' task per iteration. The second pass collects the nullable result, or calls Brep.IsPointInside
' directly when no queued result exists.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports System.Threading.Tasks

Namespace AnalysisComponents
  Public Class Component_BrepVolumeInclusion
    Inherits GH_TaskCapableComponent(Of Boolean?)

    '''<summary>Initializes a new instance of the Component_BrepVolumeInclusion class.</summary>
    Public Sub New()
      MyBase.New("Point In Brep", "BrepInc", "Test whether a point is inside a closed brep", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Brep for inclusion test", GH_ParamAccess.item)
      pManager.AddPointParameter("Point", "P", "Point for inclusion test", GH_ParamAccess.item)
      ' Strict defaults to False; when True, a point lying on the brep's surface within tolerance
      ' does not count as inside.
      pManager.AddBooleanParameter("Strict", "S", "If true, then the inclusion is strict", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBooleanParameter("Inside", "I", "True if point is on the inside of the Brep.", GH_ParamAccess.item)
    End Sub

    Public Function Compute(ByVal brp As Brep, ByVal pt As Point3d, ByVal tolerance As Double, ByVal strict As Boolean) As Boolean?
      ' A null brep gives Nothing, so no output is written for that iteration.
      If brp Is Nothing Then Return Nothing

      Return brp.IsPointInside(pt, tolerance, strict)
    End Function

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      If Me.InPreSolve Then
        Dim brep As Brep = Nothing
        Dim pt As Point3d = Point3d.Unset
        Dim strict As Boolean = Nothing
        Dim t As Task(Of Boolean?) = Nothing
        If DA.GetData(0, brep) AndAlso DA.GetData(1, pt) AndAlso DA.GetData(2, strict) Then
          ' The tolerance is read before Task.Run and captured, so the task body does not query
          ' the document itself.
          Dim doc_tol As Double = GH_Component.DocumentTolerance()
          t = Task.Run(Function() Compute(brep, pt, doc_tol, strict))
        End If
        ' Nothing is queued when any input is missing, which keeps one TaskList entry per
        ' iteration.
        Me.TaskList.Add(t)
        Return
      End If

      Dim solve_result As Boolean? = Nothing
      If Not Me.GetSolveResults(DA, solve_result) Then
        Dim brep As Brep = Nothing
        Dim pt As Point3d = Point3d.Unset
        Dim strict As Boolean = Nothing
        If Not DA.GetData(0, brep) OrElse Not DA.GetData(1, pt) OrElse Not DA.GetData(2, strict) Then
          Return
        End If

        solve_result = brep.IsPointInside(pt, DocumentTolerance(), strict)
      End If

      ' A Nothing result leaves the output unset rather than reporting False.
      If solve_result.HasValue Then DA.SetData(0, solve_result.Value)
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.quinary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{E03561F8-0E66-41d3-AFDE-62049F152443}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.BrepInclusion_24x24
      End Get
    End Property
  End Class
End Namespace
