' Tests one point against a list of breps and reports whether any closed brep contains it, plus
' the index of the first that does. SolveInstance follows the two-pass task pattern: the pre-solve
' pass queues a Compute task per iteration, and the second pass collects it or runs Compute
' inline. Compute scans the list in order and stops at the first hit.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports System.Threading.Tasks
Imports System
Imports System.Linq
Imports System.Collections.Generic

Namespace AnalysisComponents
  Public Class Component_BrepVolumeInclusionMultiple
    Inherits GH_TaskCapableComponent(Of Component_BrepVolumeInclusionMultiple.SolveResults)

    '''<summary>Initializes a new instance of the Component_BrepVolumeInclusionMultiple class.</summary>
    Public Sub New()
      MyBase.New("Point In Breps", "BrepsInc", "Test whether a point is inside a collection of closed breps", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Breps for inclusion test", GH_ParamAccess.list)
      pManager.AddPointParameter("Point", "P", "Point for inclusion test", GH_ParamAccess.item)
      pManager.AddBooleanParameter("Strict", "S", "If true, then the inclusion is strict", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBooleanParameter("Inside", "I", "True if point is on the inside at least one of the Breps.", GH_ParamAccess.item)
      pManager.AddIntegerParameter("Index", "i", "Index of first brep that contains the point, or -1", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' Null entries are skipped silently and open breps are skipped with a warning, so neither
    ''' stops the scan. For example, [open, closed A containing pt, closed B containing pt] gives
    ''' Inside True and Index 1. An empty list or no hit gives False and -1.
    ''' </summary>
    Public Function Compute(ByVal breps As List(Of Brep), ByVal pt As Point3d, ByVal tolerance As Double, ByVal strict As Boolean) As SolveResults
      Dim rc As New SolveResults()
      For brp_index As Integer = 0 To breps.Count - 1
        Dim brp As Brep = breps(brp_index)
        If brp IsNot Nothing Then
          If brp.IsSolid = False Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Only closed Breps are supported")
          Else
            If brp.IsPointInside(pt, tolerance, strict) Then
              rc.Inside = True
              rc.Index = brp_index
              ' Returning here makes Index the first containing brep in list order, not the
              ' nearest or smallest one.
              Return rc
            End If
          End If
        End If
      Next
      rc.Index = -1
      rc.Inside = False
      Return rc
    End Function

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      If Me.InPreSolve Then
        Dim brep_list As New List(Of Brep)
        Dim pt As Point3d = Point3d.Unset
        Dim strict As Boolean = Nothing
        Dim t As Task(Of SolveResults) = Nothing
        ' If any input cannot be read, Nothing is queued so the TaskList stays at one entry per
        ' iteration.
        If DA.GetDataList(0, brep_list) AndAlso DA.GetData(1, pt) AndAlso DA.GetData(2, strict) Then
          t = Task.Run(Function() Compute(brep_list, pt, GH_Component.DocumentTolerance(), strict))
        End If
        Me.TaskList.Add(t)
        Return
      End If

      Dim solve_results As SolveResults = Nothing
      If Not Me.GetSolveResults(DA, solve_results) Then
        Dim brep_list As New List(Of Brep)
        Dim pt As Point3d = Point3d.Unset
        Dim strict As Boolean = Nothing
        If Not DA.GetDataList(0, brep_list) OrElse Not DA.GetData(1, pt) OrElse Not DA.GetData(2, strict) Then
          Return
        End If

        solve_results = Compute(brep_list, pt, DocumentTolerance(), strict)
      End If

      ' Both outputs come from the same Compute call, so Index is -1 exactly when Inside is False.
      If solve_results IsNot Nothing Then
        DA.SetData(0, solve_results.Inside)
        DA.SetData(1, solve_results.Index)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        ' The hidden flag keeps the component off the toolbar while leaving it usable by
        ' definitions that already contain it.
        Return GH_Exposure.quinary Or GH_Exposure.hidden
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{859DAA86-3AB7-49cb-9EDA-F2811C984070}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.BrepInclusionMultiple_24x24
      End Get
    End Property

    ''' <summary>
    ''' A mutable pair filled by Compute; each call creates its own instance.
    ''' </summary>
    Public Class SolveResults
      Property Inside As Boolean
      Property Index As Integer
    End Class
  End Class
End Namespace
