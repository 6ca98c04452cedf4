' Sections one mesh with one plane per iteration and returns the intersection polylines as a list.
' In the pre-solve pass each readable input pair starts a background Task running Compute. A
' Nothing entry is queued for inputs that fail to read, so the task list stays aligned with
' iterations. The second pass collects results through GetSolveResults.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect
Imports System
Imports System.Collections.Generic
Imports System.Threading.Tasks

Namespace SolidComponents
  Public Class Component_MeshSection
    Inherits GH_TaskCapableComponent(Of Polyline())
    Public Sub New()
      MyBase.New("Mesh | Plane", "Sec",
        "Solve intersection events for a Mesh and a Plane (otherwise known as section).",
        "Intersect", "Mathematical")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Base Mesh", GH_ParamAccess.item)
      pManager.AddPlaneParameter("Plane", "P", "Section plane", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddCurveParameter("Curves", "C", "Section polylines", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' An invalid plane returns Nothing, and SolveInstance then outputs nothing for that iteration.
    ''' </summary>
    Public Function Compute(ByVal mesh As Mesh, ByVal section As Plane) As Polyline()
      If Not section.IsValid Then
        Return Nothing
      Else
        Return Intersection.MeshPlane(mesh, section)
      End If
    End Function

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' Pre-solve only schedules work; nothing is output until the second pass.
      If InPreSolve Then
        Dim mesh As Mesh = Nothing
        Dim plane As Plane = Rhino.Geometry.Plane.Unset
        Dim task_fun As Task(Of Polyline()) = Nothing
        If DA.GetData(0, mesh) AndAlso DA.GetData(1, plane) Then
          task_fun = Task.Run(Function() Compute(mesh, plane), CancelToken)
        End If
        TaskList.Add(task_fun)
        Return
      End If

      Dim Sections As Polyline() = Nothing
      ' When no precomputed result is available, the inputs are read again and the section is
      ' computed on this thread.
      If Not GetSolveResults(DA, Sections) Then
        Dim mesh As Mesh = Nothing
        Dim plane As Plane = Rhino.Geometry.Plane.Unset
        If Not DA.GetData(0, mesh) Then Return
        If Not DA.GetData(1, plane) Then Return
        If Not plane.IsValid Then Return
        Sections = Compute(mesh, plane)
      End If
      If Sections IsNot Nothing Then
        DA.SetDataList(0, Sections)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{3B1AE469-0E9B-461d-8C30-FA5A7DE8B7A9}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MeshSection_24x24
      End Get
    End Property
  End Class
End Namespace
