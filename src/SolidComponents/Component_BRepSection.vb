' Sections a Brep with a plane and returns the section curves, joined where possible, plus any
' isolated section points. Compute checks the plane, calls Intersection.BrepPlane at document
' tolerance and joins the resulting pieces. SolveInstance runs Compute per iteration on a task
' during pre-solve and writes the result afterwards, falling back to a synchronous call when no
' task result is stored.
Imports System
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports System.Threading.Tasks
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace SolidComponents
  Public Class Component_BRepSection
    Inherits GH_TaskCapableComponent(Of Component_BRepSection.SolveResults)

#Region "Class Constructor"

    Public Sub New()
      MyBase.New("Brep | Plane", "Sec", "Solve intersection events for a Brep and a plane (otherwise known as section).", "Intersect", "Mathematical")

    End Sub

#End Region

#Region "Parameter Management"

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Base Brep", GH_ParamAccess.item)
      ' Because of the World XY default, the plane input can be left unconnected and still yield a
      ' section.
      pManager.AddPlaneParameter("Plane", "P", "Section plane", GH_ParamAccess.item, Plane.WorldXY)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddCurveParameter("Curves", "C", "Section curves", GH_ParamAccess.list)
      pManager.AddPointParameter("Points", "P", "Section points", GH_ParamAccess.list)
    End Sub

#End Region

#Region "Async Solver"
    Public Class SolveResults
      Public Property Curves As Curve()
      Public Property Points As Point3d()
    End Class

    Public Function Compute(brep As Brep, section As Plane) As SolveResults
      ' An invalid plane returns Nothing without posting a message, so the component produces no
      ' output for that iteration and gives no warning.
      If Not (section.IsValid) Then
        Return Nothing
      End If

      Dim curves() As Curve = Nothing
      Dim pts() As Point3d = Nothing

      If Not Rhino.Geometry.Intersect.Intersection.BrepPlane(brep, section, GH_Component.DocumentTolerance, curves, pts) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
        Return Nothing
      End If


      Dim result As New SolveResults
      If curves IsNot Nothing AndAlso curves.Length > 0 Then
        ' Pieces whose ends lie within half the document tolerance are joined; with a tolerance of
        ' 0.01, ends 0.004 apart join and ends 0.006 apart stay separate.
        Dim joinedcurves As Curve() = Curve.JoinCurves(curves, 0.5 * GH_Component.DocumentTolerance)
        If joinedcurves IsNot Nothing AndAlso joinedcurves.Length > 0 Then
          result.Curves = joinedcurves
        Else
          ' If joining yields nothing, the raw section pieces are kept. If BrepPlane produced no
          ' curves, Curves stays Nothing while Points is still passed through.
          result.Curves = curves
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
      ' Pre-solve pass: start Compute on a task and add exactly one TaskList entry per iteration,
      ' Nothing when an input is missing, so results line up with iterations later.
      If Me.InPreSolve Then
        Dim baseBrep As Brep = Nothing
        Dim sectionPlane As Plane = Plane.Unset
        Dim solveTask As Task(Of SolveResults) = Nothing
        If DA.GetData(0, baseBrep) AndAlso DA.GetData(1, sectionPlane) Then
          solveTask = Task.Run(Function() Compute(baseBrep, sectionPlane), CancelToken)
        End If
        TaskList.Add(solveTask)
        Return
      End If

      Dim res As SolveResults = Nothing
      ' When there is no stored task result for this iteration, the inputs are read again and the
      ' section is computed synchronously.
      If Not GetSolveResults(DA, res) Then
        Dim baseBrep As Brep = Nothing
        Dim sectionPlane As Plane = Plane.Unset
        If Not DA.GetData(0, baseBrep) OrElse Not DA.GetData(1, sectionPlane) Then
          Return
        End If

        res = Compute(baseBrep, sectionPlane)
      End If

      If res IsNot Nothing Then
        DA.SetDataList(0, res.Curves)
        DA.SetDataList(1, res.Points)
      End If
    End Sub

#End Region

#Region "Component Properties"


    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{4FE828E8-FA95-4cc5-9A8C-C33856ECC783}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.Section_24x24
      End Get
    End Property

#End Region

  End Class
End Namespace
