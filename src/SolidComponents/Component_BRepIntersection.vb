' Intersects two Breps and outputs the intersection curves, joined where their ends meet, plus any
' isolated intersection points. Compute calls Intersection.BrepBrep at document tolerance and, on
' success, joins the raw curve pieces. SolveInstance runs Compute on a task in the pre-solve pass
' and writes the collected result in the second pass; it computes synchronously when no task
' result exists.
Imports System
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports System.Threading.Tasks
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace SolidComponents
  Public Class Component_BRepIntersection
    Inherits GH_TaskCapableComponent(Of Component_BRepIntersection.SolveResults)

#Region "Class Constructor"
    Public Sub New()
      MyBase.New("Brep | Brep", "BBX", "Solve intersection events for two Breps.", "Intersect", "Physical")
    End Sub

#End Region

#Region "Parameter Management"
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Brep A", "A", "First Brep", GH_ParamAccess.item)
      pManager.AddBrepParameter("Brep B", "B", "Second Brep", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddCurveParameter("Curves", "C", "Intersection curves", GH_ParamAccess.list)
      pManager.AddPointParameter("Points", "P", "Intersection points", GH_ParamAccess.list)
    End Sub
#End Region

#Region "Async Solver"
    Public Class SolveResults
      Public Property Curves As Curve()
      Public Property Points As Point3d()
    End Class

    Public Function Compute(A As Brep, B As Brep) As SolveResults
      Dim crvs() As Curve = Nothing
      Dim pts() As Point3d = Nothing
      ' On failure an error is posted and Nothing is returned, which SolveInstance treats as no
      ' output at all.
      If Not Rhino.Geometry.Intersect.Intersection.BrepBrep(A, B, DocumentTolerance, crvs, pts) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
        Return Nothing
      End If

      Dim result As New SolveResults
      If crvs IsNot Nothing AndAlso crvs.Length > 0 Then
        ' Ends closer than half the document tolerance are joined. With a tolerance of 0.01, two
        ' pieces whose ends are 0.004 apart become one curve, while a gap of 0.006 keeps them
        ' separate.
        Dim joinedcurves As Curve() = Curve.JoinCurves(crvs, 0.5 * DocumentTolerance)
        If joinedcurves IsNot Nothing AndAlso joinedcurves.Length > 0 Then
          result.Curves = joinedcurves
        Else
          result.Curves = crvs
        End If
      End If
      result.Points = pts

      Return result
    End Function

#End Region

#Region "Processing"
    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object can be used to retrieve data from input parameters and 
    ''' to store data in output parameters.</param>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' One TaskList entry is added per iteration, Nothing when either Brep is missing, so the
      ' second pass can match results to iterations through GetSolveResults.
      If Me.InPreSolve Then
        Dim brepA As Brep = Nothing
        Dim brepB As Brep = Nothing
        Dim solveTask As Task(Of SolveResults) = Nothing
        If DA.GetData(0, brepA) AndAlso DA.GetData(1, brepB) Then
          solveTask = Task.Run(Function() Compute(brepA, brepB), CancelToken)
        End If
        TaskList.Add(solveTask)
        Return
      End If

      Dim res As SolveResults = Nothing
      ' When no task result exists for this iteration, the inputs are read again and Compute runs
      ' synchronously on this thread.
      If Not GetSolveResults(DA, res) Then
        Dim brepA As Brep = Nothing
        Dim brepB As Brep = Nothing
        If Not DA.GetData(0, brepA) OrElse Not DA.GetData(1, brepB) Then
          Return
        End If

        res = Compute(brepA, brepB)
      End If

      If res IsNot Nothing Then
        DA.SetDataList(0, res.Curves)
        DA.SetDataList(1, res.Points)
      End If

    End Sub

#End Region

#Region "Component Properties"

    ''' <summary>
    ''' Provides an Icon for the component.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.BRepBrepIntersection_24x24
      End Get
    End Property

    ''' <summary>
    ''' Get the Exposure of the component.
    ''' </summary>
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New System.Guid("{904E4B56-484A-4814-B35F-AA4BAF362117}")
      End Get
    End Property
#End Region

  End Class

End Namespace
