' Intersects a Brep with an arbitrary curve and returns overlap curves and intersection points, as
' a Grasshopper component that can solve in parallel. In the pre-solve pass SolveInstance starts
' Compute on a task for each iteration. In the second pass it collects that task's result, or
' calls Compute directly when none exists, and writes both arrays as lists. The curve is used
' exactly as given, with no bounding-box extension.
Imports System
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports System.Threading.Tasks
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace SolidComponents
  Public Class Component_BRepCurveIntersect
    Inherits GH_TaskCapableComponent(Of Component_BRepCurveIntersect.SolveResults)

#Region "Class Constructor"
    Public Sub New()
      MyBase.New("Brep | Curve", "BCX", "Solve intersection events for a Brep and a curve.", "Intersect", "Physical")

    End Sub

#End Region

#Region "Parameter Management"
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Base Brep", GH_ParamAccess.item)
      pManager.AddCurveParameter("Curve", "C", "Intersection curve", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddCurveParameter("Curves", "C", "Intersection overlap curves", GH_ParamAccess.list)
      pManager.AddPointParameter("Points", "P", "Intersection points", GH_ParamAccess.list)
    End Sub
#End Region

#Region "Async Solver"
    Public Class SolveResults
      Public Property Curves As Curve()
      Public Property Points As Point3d()
    End Class

    ''' <summary>
    ''' When CurveBrep fails, this posts only a warning rather than an error. It still returns a
    ''' SolveResults holding crvs and pts as they stand, so SolveInstance still attempts the output.
    ''' </summary>
    Public Function Compute(brp As Brep, crv As Curve) As SolveResults
      Dim crvs() As Curve = Nothing
      Dim pts() As Point3d = Nothing
      If Not Rhino.Geometry.Intersect.Intersection.CurveBrep(crv, brp, Grasshopper.Kernel.GH_Component.DocumentTolerance, crvs, pts) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Intersection failed")
      End If

      Return New SolveResults() With {.Curves = crvs, .Points = pts}
    End Function

#End Region

#Region "Processing"
    ''' <summary>
    ''' This is the method that actually does the work.
    ''' </summary>
    ''' <param name="DA">The DA object can be used to retrieve data from input parameters and 
    ''' to store data in output parameters.</param>
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      ' One TaskList entry is added per iteration, Nothing when an input is missing, so the
      ' entries stay in step with the second pass that reads them back through GetSolveResults.
      If Me.InPreSolve Then
        Dim baseBrep As Brep = Nothing
        Dim crv As Curve = Nothing
        Dim solveTask As Task(Of SolveResults) = Nothing
        If DA.GetData(0, baseBrep) AndAlso DA.GetData(1, crv) Then
          solveTask = Task.Run(Function() Compute(baseBrep, crv), CancelToken)
        End If
        TaskList.Add(solveTask)
        Return
      End If

      Dim res As SolveResults = Nothing
      ' When there is no stored task result for this iteration, for example when the solve skipped
      ' the pre-solve pass, the inputs are read again and the result is computed synchronously.
      If Not GetSolveResults(DA, res) Then
        Dim baseBrep As Brep = Nothing
        Dim crv As Curve = Nothing
        If Not DA.GetData(0, baseBrep) OrElse Not DA.GetData(1, crv) Then
          Return
        End If

        res = Compute(baseBrep, crv)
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
        Return My.Resources.Resources.BRepCurveIntersection_24x24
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
        Return New System.Guid("{20EF81E8-DF15-4a0c-ACF1-993A7607CAFB}")
      End Get
    End Property
#End Region

  End Class
End Namespace
