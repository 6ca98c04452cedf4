' Makes planar surfaces from a list of boundary curves and can solve them on background tasks. In
' the pre-solve pass, SolveInstance reads the curves through GetData and queues Compute on a task.
' In the following pass it collects that task's result, or calls GetData and Compute directly when
' no result is available. Compute gives a lone closed, planar, convex polyline of three or four
' segments, detected by ToPolyline, an untrimmed corner-point surface. Every other input goes to
' the general planar brep routine.
Option Explicit On

Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports System.Collections.Generic

Namespace SurfaceComponents
  Public Class Component_BoundarySurfaces
    Inherits GH_TaskCapableComponent(Of Brep())
    Public Sub New()
      MyBase.New("Boundary Surfaces", "Boundary", "Create planar surfaces from a collection of boundary edge curves.", "Surface", "Freeform")
    End Sub
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddCurveParameter("Edges", "E", "Boundary curves", GH_ParamAccess.list)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddSurfaceParameter("Surfaces", "S", "Resulting boundary surfaces", GH_ParamAccess.list)
    End Sub

    ''' <summary>
    ''' Returns Nothing for an empty list. A corner surface that fails to build falls through to
    ''' CreatePlanarBreps instead of ending the call.
    ''' </summary>
    Private Function Compute(edges As Rhino.Collections.CurveList) As Brep()
      If edges.Count = 0 Then Return Nothing
      Dim result As Brep() = Nothing
      If edges.Count = 1 Then
        Dim poly = ToPolyline(edges(0))
        If poly IsNot Nothing Then
          Select Case poly.SegmentCount
            Case 3
              Dim srf = Brep.CreateFromCornerPoints(poly(0), poly(1), poly(2), GH_Component.DocumentTolerance)
              If srf IsNot Nothing Then
                result = {srf}
                Return result
              End If
            Case 4
              Dim srf = Brep.CreateFromCornerPoints(poly(0), poly(1), poly(2), poly(3), GH_Component.DocumentTolerance)
              If srf IsNot Nothing Then
                result = {srf}
                Return result
              End If
          End Select
        End If
      End If

      result = Brep.CreatePlanarBreps(edges, GH_Component.DocumentTolerance)
      Return result
    End Function

    Private Function GetData(access As IGH_DataAccess) As Rhino.Collections.CurveList
      Dim iCurves As New List(Of GH_Curve)
      If Not access.GetDataList(0, iCurves) Then Return Nothing
      If iCurves Is Nothing Then Return Nothing
      If iCurves.Count = 0 Then Return Nothing

      Dim edges As New Rhino.Collections.CurveList
      For Each crv As GH_Curve In iCurves
        ' Null wrappers and empty curves are dropped, so only curves that actually loaded reach
        ' Compute.
        If crv IsNot Nothing AndAlso crv.Value IsNot Nothing Then edges.Add(crv.Value)
      Next

      If edges.Count = 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "All curves failed to load")
        Return Nothing
      End If
      Return edges
    End Function

    Protected Overrides Sub SolveInstance(access As IGH_DataAccess)

      If InPreSolve Then
        Dim args = GetData(access)
        Dim solveTask As Task(Of Brep()) = Nothing
        If args IsNot Nothing Then solveTask = Task.Run(Function() Compute(args), CancelToken)
        ' The entry is added even when it is Nothing, so an iteration with no usable input still
        ' takes its place in the task list.
        TaskList.Add(solveTask)
        Return
      End If

      Dim breps As Brep() = Nothing
      ' GetSolveResults returns False when no queued result is available for this iteration, and
      ' then the work is done here on the calling thread.
      If Not GetSolveResults(access, breps) Then
        Dim args = GetData(access)
        If args Is Nothing Then Return
        breps = Compute(args)
      End If

      If breps Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Planar surface routine returned no results")
        Return
      End If

      access.SetDataList(0, breps)
    End Sub

    Private Function ToPolyline(edge As Curve) As Polyline
      If edge Is Nothing Then Return Nothing
      Dim projPlane As Plane = Plane.WorldXY
      ' TryGetPlane overwrites the WorldXY default with the curve's own plane, accepting deviation
      ' up to twice the document tolerance.
      If Not edge.TryGetPlane(projPlane, (2 * DocumentTolerance)) Then Return Nothing
      Dim poly As Polyline = Nothing
      If Not edge.TryGetPolyline(poly) Then Return Nothing
      If Not poly.IsClosed Then Return Nothing

      ' Flattening onto the fitted plane removes that small deviation. ReduceSegments then merges
      ' nearly collinear segments, so a square drawn with an extra midpoint on one side still
      ' counts as four segments.
      poly.Transform(Transform.PlanarProjection(projPlane))
      poly.ReduceSegments(0.1 * DocumentTolerance)

      If poly.SegmentCount < 3 Then Return Nothing
      If poly.SegmentCount > 4 Then Return Nothing

      Dim knuckles As New List(Of Integer)
      Dim nodes As New Grasshopper.Kernel.Geometry.Node2List()
      ' A closed polyline repeats its first point at the end, so stopping at Count - 2 feeds each
      ' distinct vertex to the hull once.
      For i As Integer = 0 To poly.Count - 2
        Dim u As Double, v As Double
        projPlane.ClosestParameter(poly(i), u, v)
        nodes.Append(New Grasshopper.Kernel.Geometry.Node2(u, v))
      Next

      If Not Grasshopper.Kernel.Geometry.ConvexHull.Solver.Compute(nodes, knuckles) Then Return Nothing
      ' The hull keeps only convex corners, so matching the segment count shows the outline is
      ' convex. An arrow-shaped quad with one inward vertex yields three hull points against four
      ' segments and is rejected.
      If Not knuckles.Count = poly.SegmentCount Then Return Nothing
      Return poly
    End Function
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{D51E9B65-AA4E-4fd6-976C-CEF35D421D05}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.PlanarSrf_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Keywords() As IEnumerable(Of String)
      Get
        Return {"Planar", "Srf"}
      End Get
    End Property
  End Class
End Namespace
