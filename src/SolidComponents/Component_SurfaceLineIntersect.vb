' Intersects a surface with a line and returns the overlap curves, the intersection points, and
' the surface uv and normal at each point. Both classes take the surface's bounding box and obtain
' a ray from the line with Param_Line.LineThroughBox. They intersect that ray as a LineCurve with
' the surface's Brep form, then recover uv and normals by projecting the points onto the face.
' Component_SurfaceLineIntersect_OBSOLETE reads the first-only choice from a Boolean input.
' Component_SurfaceLineIntersect keeps it in a field set from the context menu, stores it with the
' file and switches its outputs between item and list access to match.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace SolidComponents
    ''' <summary>
    ''' Hidden exposure keeps this class off the component toolbar.
    ''' </summary>
    Public Class Component_SurfaceLineIntersect_OBSOLETE
        Inherits GH_Component

        Sub New()
            MyBase.New("Surface | Line", "SCX", "Solve intersection events for a surface and a line.", "Intersect", "Mathematical")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
            pManager.AddLineParameter("Line", "L", "Intersection line", GH_ParamAccess.item)
            ' The False default means every intersection event is reported unless the input is
            ' set.
            pManager.AddBooleanParameter("First", "F", "Limit to first intersection", GH_ParamAccess.item, False)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddCurveParameter("Curves", "C", "Intersection overlap curves", GH_ParamAccess.list)
            pManager.AddPointParameter("Points", "P", "Intersection points", GH_ParamAccess.list)
            pManager.AddPointParameter("UV Points", "uv", "Surface {uv} coordinates at intersection events", GH_ParamAccess.list)
            pManager.AddVectorParameter("Normal", "N", "Surface normal vector at intersection events", GH_ParamAccess.list)

            pManager.HideParameter(2)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim gh_srf As GH_Surface = Nothing
            Dim line As Line = Nothing
            Dim first As Boolean = False

            If (Not DA.GetData(0, gh_srf)) Then Return
            If (Not DA.GetData(1, line)) Then Return
            If (Not DA.GetData(2, first)) Then Return

            ' An invalid box ends the solve with an error before any ray is built.
            Dim box As BoundingBox = gh_srf.Boundingbox
            If (Not box.IsValid) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Bounding box computatation failed")
                Return
            End If

            ' The intersection runs on the returned ray, not on the input segment, so the reach of
            ' the test depends on the box as well as on the line; an invalid ray is an error.
            Dim ray As Line = Param_Line.LineThroughBox(line, box)
            If (Not ray.IsValid) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Ray could not be projected.")
                Return
            End If

            Dim curves() As Curve = Nothing
            Dim points() As Point3d = Nothing

            ' A False return from CurveBrep is an error, and nothing is output.
            Dim rc As Boolean = Intersection.CurveBrep(New LineCurve(ray), gh_srf.Value, GH_Component.DocumentTolerance, curves, points)
            If (Not rc) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
                Return
            End If

            ' First mode outputs only points(0), the first event in the order CurveBrep returned,
            ' with its uv and normal. Output 0 stays empty, and nothing at all is written when
            ' there are no points.
            If (first) Then
                If (Not points Is Nothing) AndAlso (points.Length <> 0) Then
                    Dim u, v As Double
                    gh_srf.Face.ClosestPoint(points(0), u, v)

                    DA.SetData(1, points(0))
                    DA.SetData(2, New GH_Point(New Point3d(u, v, 0)))
                    DA.SetData(3, New GH_Vector(gh_srf.Face.NormalAt(u, v)))
                End If
            Else
                DA.SetDataList(0, curves)
                DA.SetDataList(1, points)

                ' Ready to extract information about the events...
                Dim gh_points As New List(Of GH_Point)()
                Dim gh_nmls As New List(Of GH_Vector)()

                ' The uv and normal lists grow in step with points, so index i in each refers to
                ' the same event.
                For Each pt As Point3d In points
                    Dim u, v As Double
                    gh_srf.Face.ClosestPoint(pt, u, v)

                    ' u and v are packed into X and Y with Z set to zero, as a point in parameter
                    ' space.
                    gh_points.Add(New GH_Point(New Point3d(u, v, 0)))
                    gh_nmls.Add(New GH_Vector(gh_srf.Face.NormalAt(u, v)))
                Next

                DA.SetDataList(2, gh_points)
                DA.SetDataList(3, gh_nmls)
            End If
        End Sub

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.hidden
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{C2C73357-BFD2-45af-89FF-40CA02A3442F}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.SurfaceLineIntersection_24x24
            End Get
        End Property
    End Class

    Public Class Component_SurfaceLineIntersect
        Inherits GH_Component
        ''' <summary>
        ''' When True, SolveInstance writes only the first intersection; the menu handler and Read
        ''' switch all four outputs to item access to match. It is saved in the file under the key
        ''' LimitToFirst.
        ''' </summary>
        Private m_first As Boolean = False

        Sub New()
            MyBase.New("Surface | Line", "SLX", "Solve intersection events for a surface and a line.", "Intersect", "Mathematical")
            ' m_first is still False here, so the constructor leaves the component's message
            ' cleared.
            UpdateMessage()
        End Sub

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{A834E823-AE01-44d8-9066-C138EEB6F391}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.SurfaceLineIntersection_24x24
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
            pManager.AddLineParameter("Line", "L", "Intersection line", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddCurveParameter("Curves", "C", "Intersection overlap curves", GH_ParamAccess.list)
            pManager.AddPointParameter("Points", "P", "Intersection points", GH_ParamAccess.list)
            pManager.AddPointParameter("UV Points", "uv", "Surface {uv} coordinates at intersection events", GH_ParamAccess.list)
            pManager.AddVectorParameter("Normal", "N", "Surface normal vector at intersection events", GH_ParamAccess.list)

            pManager.HideParameter(2)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim gh_srf As GH_Surface = Nothing
            Dim line As Line = Nothing

            If (Not DA.GetData(0, gh_srf)) Then Return
            If (Not DA.GetData(1, line)) Then Return

            Dim box As BoundingBox = gh_srf.Boundingbox
            If (Not box.IsValid) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Bounding box computatation failed")
                Return
            End If
            ' Growing the box by a quarter of its diagonal in every direction gives the ray a
            ' margin past the surface's own extents; a diagonal of 10 pushes each side out by 2.5.
            Dim diagonal As Double = box.Diagonal.Length
            box.Inflate(diagonal * 0.25)

            Dim ray As Line = Param_Line.LineThroughBox(line, box)
            If (Not ray.IsValid) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Ray could not be projected.")
                Return
            End If

            Dim curves() As Curve = Nothing
            Dim points() As Point3d = Nothing

            Dim rc As Boolean = Intersection.CurveBrep(New LineCurve(ray), gh_srf.Value, GH_Component.DocumentTolerance, curves, points)
            If (Not rc) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
                Return
            End If

            ' This branch works the same as the obsolete component's, but it is driven by the menu
            ' field instead of an input.
            If (m_first) Then
                If (Not points Is Nothing) AndAlso (points.Length <> 0) Then
                    Dim u, v As Double
                    gh_srf.Face.ClosestPoint(points(0), u, v)

                    DA.SetData(1, points(0))
                    DA.SetData(2, New GH_Point(New Point3d(u, v, 0)))
                    DA.SetData(3, New GH_Vector(gh_srf.Face.NormalAt(u, v)))
                End If
            Else
                DA.SetDataList(0, curves)
                DA.SetDataList(1, points)

                ' Ready to extract information about the events...
                Dim gh_points As New List(Of GH_Point)()
                Dim gh_nmls As New List(Of GH_Vector)()

                For Each pt As Point3d In points
                    Dim u, v As Double
                    gh_srf.Face.ClosestPoint(pt, u, v)

                    gh_points.Add(New GH_Point(New Point3d(u, v, 0)))
                    gh_nmls.Add(New GH_Vector(gh_srf.Face.NormalAt(u, v)))
                Next

                DA.SetDataList(2, gh_points)
                DA.SetDataList(3, gh_nmls)
            End If
        End Sub

        Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As ToolStripDropDown)
            ' The menu item's check mark reflects the current m_first value.
            Menu_AppendItem(menu, "Limit To First", AddressOf Menu_LimitFirstClicked, True, m_first).ToolTipText = "When checked, only the first intersection is considered"
        End Sub

        Private Sub Menu_LimitFirstClicked(ByVal sender As Object, ByVal e As EventArgs)
            ' The undo record is taken before anything changes, so undo restores the previous mode
            ' and output access.
            RecordUndoEvent("Limit First")
            If m_first Then
                m_first = False
                ' Leaving first mode returns outputs 0 to 3 to list access, matching the full
                ' lists that SolveInstance writes in that mode.
                Params.Output(0).Access = GH_ParamAccess.list
                Params.Output(1).Access = GH_ParamAccess.list
                Params.Output(2).Access = GH_ParamAccess.list
                Params.Output(3).Access = GH_ParamAccess.list
            Else
                m_first = True
                ' First mode writes single values with SetData, so all four outputs switch to item
                ' access.
                Params.Output(0).Access = GH_ParamAccess.item
                Params.Output(1).Access = GH_ParamAccess.item
                Params.Output(2).Access = GH_ParamAccess.item
                Params.Output(3).Access = GH_ParamAccess.item
            End If
            UpdateMessage()
            ' Expiring the solution reruns SolveInstance in the new mode at once.
            ExpireSolution(True)
        End Sub

        Private Sub UpdateMessage()
            If (m_first) Then
                Message = "Limit First"
            Else
                Message = Nothing
            End If
        End Sub

        Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
            ' The flag is written before the base state so that Read finds it under the same key.
            writer.SetBoolean("LimitToFirst", m_first)
            Return MyBase.Write(writer)
        End Function

        Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
            ' m_first is cleared before the lookup so that, if the key is absent, the component
            ' loads in list mode.
            m_first = False
            reader.TryGetBoolean("LimitToFirst", m_first)
            ' Reading bypasses the menu handler, so output access is re-synced here for all four
            ' outputs before the base Read runs.
            For i As Integer = 0 To 3
                Params.Output(i).Access = If(m_first, GH_ParamAccess.item, GH_ParamAccess.list)
            Next
            UpdateMessage()
            Return MyBase.Read(reader)
        End Function
    End Class
End Namespace
