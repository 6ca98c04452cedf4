' Intersects a Brep with a straight line that is treated as running past its drawn ends, and
' returns overlap curves and point hits. Two Grasshopper components share one approach. Each takes
' the Brep's bounding box, replaces the input line with the part of it that crosses that box,
' wraps it in a LineCurve and passes it to Intersection.CurveBrep at document tolerance. The
' hidden older class does all its work inline and takes a Boolean input that keeps only the first
' point. The newer class runs Compute on a task during the pre-solve pass and collects the result
' in the second pass; a menu toggle sets its first-only mode, which is saved with the document and
' switches the output access.
Imports System
Imports System.Windows.Forms
Imports System.Collections.Generic

Imports Grasshopper.Kernel
Imports System.Threading.Tasks
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace SolidComponents
  Public Class Component_BRepLineIntersect_OBSOLETE
    Inherits GH_Component
    Public Sub New()
      MyBase.New("Brep | Line", "BLX", "Solve intersection events for a Brep and a line.", "Intersect", "Mathematical")

    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        ' Hidden exposure keeps this class off the component toolbar, though it is still a full
        ' component under its own GUID.
        Return GH_Exposure.hidden
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{FF880808-6DAF-4f6c-88C1-058120AD6BA9}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.BRepLineIntersection_24x24
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Base Brep", GH_ParamAccess.item)
      pManager.AddLineParameter("Line", "L", "Intersection line", GH_ParamAccess.item)
      pManager.AddBooleanParameter("First", "F", "Limit to first intersection", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddCurveParameter("Curves", "C", "Intersection overlap curves", GH_ParamAccess.list)
      pManager.AddPointParameter("Points", "P", "Intersection points", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim baseBrep As Brep = Nothing
      Dim ln As Line = Line.Unset
      Dim first As Boolean = False
      If Not DA.GetData(0, baseBrep) OrElse Not DA.GetData(1, ln) OrElse Not DA.GetData(2, first) Then Return

      ' GetBoundingBox(False) asks for a fast box that may be loose; it only has to enclose the
      ' Brep for the line extension below.
      Dim box As BoundingBox = baseBrep.GetBoundingBox(False)
      If Not box.IsValid Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep bounding box could not be resolved")
        Return
      End If

      ' The segment is replaced by the part of its line that spans the box, so an input segment
      ' that stops short of the Brep can still hit it. This class does not inflate the box, so the
      ' new segment's ends can lie on the box faces.
      Dim tline As Line = Grasshopper.Kernel.Parameters.Param_Line.LineThroughBox(ln, box)
      If Not tline.IsValid Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Line through box operation could not be resolved")
        Return
      End If

      Dim crvs() As Curve = Nothing
      Dim pts() As Point3d = Nothing
      Dim lnCurve As Curve = New LineCurve(tline)

      If Not Rhino.Geometry.Intersect.Intersection.CurveBrep(lnCurve, baseBrep, GH_Component.DocumentTolerance, crvs, pts) Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
        Return
      End If
      ' With First set, only element 0 of the points array is output and the curves output gets
      ' nothing; the point order is whatever CurveBrep returned.
      If first Then
        ' If only the first point is required, output just that point.
        If pts Is Nothing OrElse pts.Length = 0 Then
          DA.SetDataList(1, Nothing)
          Return
        End If
        DA.SetData(1, pts(0))
        Return
      End If
      DA.SetDataList(0, crvs)
      DA.SetDataList(1, pts)
    End Sub
  End Class

  Public Class Component_BRepLineIntersect
    Inherits GH_TaskCapableComponent(Of Component_BRepLineIntersect.SolveResults)

#Region "Class Constructor"
    ''' <summary>
    ''' Set only by the menu toggle and by Read. When True, UpdateMessage switches both outputs to
    ''' item access and SolveInstance emits only the first curve and the first point.
    ''' </summary>
    Private _useFirst As Boolean = False
    Public Sub New()
      MyBase.New("Brep | Line", "BLX", "Solve intersection events for a Brep and a line.", "Intersect", "Mathematical")
      ' Must run after the base constructor has registered the parameters, because UpdateMessage
      ' sets the access on Params.Output(0) and Params.Output(1).
      UpdateMessage()
    End Sub

#End Region

#Region "Component Properties"

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{ED0742F9-6647-4d95-9DFD-9AD17080AE9C}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.BRepLineIntersection_24x24
      End Get
    End Property

#End Region

#Region "Parameter Management"

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddBrepParameter("Brep", "B", "Base Brep", GH_ParamAccess.item)
      pManager.AddLineParameter("Line", "L", "Intersection line", GH_ParamAccess.item)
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
    ''' Runs on a worker task in the pre-solve pass, or directly otherwise. It posts an error and
    ''' returns Nothing whenever the box, the extended line or the intersection fails, and
    ''' SolveInstance reads Nothing as no output.
    ''' </summary>
    Public Function Compute(brep As Brep, line As Line) As SolveResults
      Dim box As BoundingBox = brep.GetBoundingBox(False)
      If Not box.IsValid Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep bounding box could not be resolved")
        Return Nothing
      End If

      ' Inflate grows each side by a quarter of the diagonal. A 10 x 10 x 10 box has a diagonal of
      ' about 17.32, so each side grows by about 4.33 and each edge becomes about 18.66. The
      ' extended segment's ends then lie strictly outside the Brep's box, and every hit falls
      ' inside the segment.
      box.Inflate(box.Diagonal.Length * 0.25)

      Dim tline As Line = Grasshopper.Kernel.Parameters.Param_Line.LineThroughBox(line, box)
      If Not tline.IsValid Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Line through box operation could not be resolved")
        Return Nothing
      End If

      Dim crvs() As Curve = Nothing
      Dim pts() As Point3d = Nothing
      ' Using disposes the temporary LineCurve once CurveBrep has filled crvs and pts, including
      ' on the early failure return.
      Using lnCurve = New LineCurve(tline)
        If Not Rhino.Geometry.Intersect.Intersection.CurveBrep(lnCurve, brep, GH_Component.DocumentTolerance, crvs, pts) Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
          Return Nothing
        End If
      End Using

      Return New SolveResults() With {.Curves = crvs, .Points = pts}
    End Function

#End Region

#Region "Processing"

    Protected Overrides Sub SolveInstance(access As IGH_DataAccess)
      ' First pass: read the inputs and start Compute on a task that honours CancelToken. One
      ' TaskList entry is added per iteration, Nothing when inputs are missing, so the entries
      ' stay aligned with the iterations of the second pass.
      If Me.InPreSolve Then
        Dim baseBrep As Brep = Nothing
        Dim inputLine As Line = Line.Unset
        Dim solveTask As Task(Of SolveResults) = Nothing
        If access.GetData(0, baseBrep) AndAlso access.GetData(1, inputLine) Then
          solveTask = Task.Run(Function() Compute(baseBrep, inputLine), CancelToken)
        End If
        TaskList.Add(solveTask)
        Return
      End If

      Dim res As SolveResults = Nothing
      ' GetSolveResults fails when no task result exists for this iteration, such as a solve
      ' without the pre-solve pass; the inputs are then read again and Compute runs synchronously.
      If Not GetSolveResults(access, res) Then
        Dim baseBrep As Brep = Nothing
        Dim inputLine As Line = Line.Unset
        If Not access.GetData(0, baseBrep) OrElse Not access.GetData(1, inputLine) Then
          Return
        End If

        res = Compute(baseBrep, inputLine)
      End If

      If res IsNot Nothing Then
        ' Outputs use item access in this mode (see UpdateMessage), so SetData writes one value to
        ' each; an empty or Nothing array leaves that output unset.
        If _useFirst Then
          If Not res.Curves Is Nothing AndAlso res.Curves.Length > 0 Then
            access.SetData(0, res.Curves(0))
          End If
          If res.Points IsNot Nothing AndAlso res.Points.Length > 0 Then
            access.SetData(1, res.Points(0))
          End If
        Else
          access.SetDataList(0, res.Curves)
          access.SetDataList(1, res.Points)
        End If
      End If

    End Sub

#End Region

#Region "Custom GUI and IO"

    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As ToolStripDropDown)
      GH_DocumentObject.Menu_AppendItem(menu, "Limit To First", AddressOf Menu_LimitFirstClicked, True, _useFirst).ToolTipText = "When checked, only the first intersection is considered"
    End Sub

    Private Sub Menu_LimitFirstClicked(sender As Object, e As EventArgs)
      ' The undo event is recorded before the flag flips, so undo restores the previous state.
      RecordUndoEvent("Limit First")
      _useFirst = Not _useFirst
      UpdateMessage()
      ' ExpireSolution(True) recomputes at once so the outputs follow the new access mode.
      ExpireSolution(True)
    End Sub

    Private Sub UpdateMessage()
      If _useFirst Then
        Message = "Limit First"
        Params.Output(0).Access = GH_ParamAccess.item
        Params.Output(1).Access = GH_ParamAccess.item
      Else
        Message = Nothing
        Params.Output(0).Access = GH_ParamAccess.list
        Params.Output(1).Access = GH_ParamAccess.list
      End If
    End Sub

    Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetBoolean("LimitToFirst", _useFirst)
      Return MyBase.Write(writer)
    End Function

    Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
      MyBase.Read(reader)
      ' The flag is reset first so that a file without the LimitToFirst key loads with the mode
      ' off instead of keeping the current value; UpdateMessage then reapplies the matching access
      ' mode.
      _useFirst = False
      reader.TryGetBoolean("LimitToFirst", _useFirst)
      UpdateMessage()
      Return True
    End Function

#End Region

  End Class
End Namespace
