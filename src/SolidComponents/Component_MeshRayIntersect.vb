Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports System
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Linq

Namespace SolidComponents
  ''' <summary>
  ''' Task-capable component: in pre-solve every iteration's inputs are stored in Results, and all
  ''' rays are then solved together in parallel on the first real SolveInstance call.
  ''' </summary>
  Public Class Component_MeshRayIntersect

    'Inherit from Grasshopper.Kernel.GH_TaskCapableComponent(Of SolveResults) to expose
    '(Solve)Instance to parallelization.
    Inherits GH_TaskCapableComponent(Of Component_MeshRayIntersect.SolveResults)

#Region "Component Information"
    ''' <summary>
    ''' Constructs a new instance. Specify all the component meta-data in the base constructor:
    ''' Name, NickName, Description, Category and SubCategory.
    ''' </summary>
    Public Sub New()
      MyBase.New("Mesh | Ray", "MeshRay",
        "Intersect a mesh with a semi-infinite ray",
        "Intersect", "Mathematical")
    End Sub

    ''' <summary>
    ''' Gets the Exposure of this component.
    ''' </summary>
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    ''' <summary>
    ''' Provides an Icon for every component that will be visible in the User Interface.
    ''' Icons need to be 24x24 pixels.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        ' You can add image files to your project resources and access them like this:
        Return My.Resources.MeshRayIntersect_24x24
      End Get
    End Property

    ''' <summary>
    ''' Each component must have a unique Guid to identify it.
    ''' It is vital this Guid doesn't change otherwise old ghx files
    ''' that use the old ID will partially fail during loading.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{4C02A168-9ABA-4f42-8951-2719F24D391F}")
      End Get
    End Property
#End Region

#Region "Input and output"
    ''' <summary>
    ''' Registers all the input parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterInputParams(
      ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh to intersect", GH_ParamAccess.item)
      pManager.AddPointParameter("Point", "P", "Ray start point", GH_ParamAccess.item)
      pManager.AddVectorParameter("Direction", "D", "Ray direction", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' Registers all the output parameters for this component.
    ''' </summary>
    Protected Overrides Sub RegisterOutputParams(
      ByVal pManager As GH_Component.GH_OutputParamManager)
      ' Use the pManager object to register your output parameters.
      ' Output parameters do not have default values, but they too must have the correct access type.
      pManager.AddPointParameter("Point", "X", "First intersection point", GH_ParamAccess.item)
      pManager.AddBooleanParameter("Hit", "H", "Boolean indicating hit or miss", GH_ParamAccess.item)
    End Sub
#End Region

#Region "SolveResults"
    ''' <summary>
    ''' A value type, so a copy taken from a List must be written back after Solve. Point and Hit
    ''' are nullable; on a miss both stay Nothing, so the outputs get no value.
    ''' </summary>
    Public Structure SolveResults
      Public Mesh As Mesh
      Public Ray As Ray3d
      Public Point As Point3d?
      Public Hit As Boolean?

      Friend Sub Solve()
        'If we are contructed using New UnsolvedResults. 
        If Mesh Is Nothing Then Return

        ' A negative parameter means the ray does not hit the mesh.
        Dim t = Rhino.Geometry.Intersect.Intersection.MeshRay(Mesh, Ray)

        If t >= 0 Then
          Point = Ray.PointAt(t)
          Hit = True
        End If
      End Sub
    End Structure
#End Region

#Region "Parallelization"
    'Set to private since it will never need to be serialized.
    Private ReadOnly Results As New List(Of SolveResults)
    'Since we cannot retrieve the "Last Iteration" from GH_DataAccess from parallel thread
    'we need to declare a global variable to enforce recalculation of results on the first
    'CalculatedResult method call.
    Private Solved As Boolean

    ''' <summary>
    ''' Returns a default SolveResults, whose Mesh is Nothing, for missing or invalid input. Solve
    ''' then does nothing, and that iteration outputs nothing.
    ''' </summary>
    Private Function NewUnsolvedResults(ByVal DA As IGH_DataAccess) As SolveResults
      Dim ghMesh As GH_Mesh = Nothing
      If Not DA.GetData(0, ghMesh) Then Return Nothing
      If ghMesh.Value Is Nothing Then Return Nothing

      Dim ghPoint As GH_Point = Nothing
      If Not DA.GetData(1, ghPoint) Then Return Nothing
      If Not ghPoint.IsValid Then Return Nothing
      Dim point = ghPoint.Value

      Dim ghVector As GH_Vector = Nothing
      If Not DA.GetData(2, ghVector) Then Return Nothing
      If Not ghVector.IsValid Then Return Nothing
      Dim vector = ghVector.Value
      ' A zero vector gives the ray no direction, so it is rejected with an error.
      If vector.IsZero Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Direction cannot be a zero-length vector")
        Return Nothing
      End If

      Return New SolveResults() With {.Mesh = ghMesh.Value, .Ray = New Ray3d(point, vector)}
    End Function

    ''' <summary>
    ''' Calculates the results for the current iteration and stores it in the Results
    ''' collection. This is the part that needs to be executed in parallel.
    ''' </summary>
    ''' <remarks>
    ''' DO NOT modify or even read any component state such as component input parameters.
    ''' Make sure you extract all relevant data from the input parameters outside this function
    ''' and add it to the SolveResults object. This data will be tampered with in Parallel mode
    ''' and cause the component to behave in an unreliable way.
    ''' </remarks>
    ''' <param name="DA">The DA object can be used to retrieve data from input parameters 
    ''' as it CAN be safely accessed from multiple parallel threads.</param>
    ''' 
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' One entry is added per iteration, in iteration order, so Results(DA.Iteration) later finds
      ' the right inputs.
      If InPreSolve Then
        Results.Add(NewUnsolvedResults(DA))
        Return
      End If

      Dim solveResult As SolveResults
      ' An empty Results means no pre-solve pass ran, so this iteration is solved directly on this
      ' thread.
      If Me.Results.Count = 0 Then
        solveResult = NewUnsolvedResults(DA)
        solveResult.Solve()
      Else
        ' Only the first call after pre-solve runs the parallel batch. Later iterations just read
        ' the results it stored.
        If Not Solved Then
          Solved = True
          ' Partitioner ranges are half-open, [Item1, Item2). Each range reads and writes only its
          ' own indices, and the list is not resized during the loop.
          Parallel.ForEach(Partitioner.Create(0, Me.Results.Count),
                         New ParallelOptions() With {.CancellationToken = CancelToken},
                         Sub(range, ls)
                           For i As Integer = range.Item1 To range.Item2 - 1
                             ' Calling Solve on Me.Results(i) directly would change a temporary
                             ' copy of the structure, and the result would be lost.
                             Dim item As SolveResults = Me.Results(i)
                             item.Solve() 'Solve the result
                             Me.Results(i) = item
                           Next i
                         End Sub)
        End If
        solveResult = Me.Results(DA.Iteration)
      End If

      DA.SetData(0, solveResult.Point)
      DA.SetData(1, solveResult.Hit)
    End Sub

    'AfterSolveInstance() should be overriden to clear the Results before control
    'is handed back to Grasshopper.
    'Otherwise, the results could (and most likely will) be serialized, and you certainly
    'do not want this.
    Protected Overrides Sub AfterSolveInstance()
      ' Clearing Results and resetting Solved makes the next solution start a fresh pre-solve
      ' instead of reusing these results.
      MyBase.AfterSolveInstance()
      Results.Clear()
      Solved = False
    End Sub
#End Region

  End Class
End Namespace
