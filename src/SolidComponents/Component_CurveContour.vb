' Builds plane sections of a curve and returns the crossing points and their curve parameters as
' data trees. Component_CurveContour1 takes a start point, a normal and a spacing. It walks the
' plane down until the shared test Component_Contour1.IsSectionPlane reports TooLow against the
' curve's bounding box, then steps upward, calling Contour at each level until the test reports
' TooHigh. Component_CurveContour2 places planes at explicit offsets or accumulated distances from
' a base plane and reuses the same Contour routine. Both write one branch per section under a path
' built from the input's target path and the solve iteration.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Drawing
Imports System.Linq
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace SolidComponents
    Public Class Component_CurveContour1
        Inherits GH_Component
        Sub New()
            MyBase.New("Curve Contour", "Contour", "Create a set of Curve contours", "Curve", "Division")
        End Sub

        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.CurveContour_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{88CFF285-7F5E-41b3-96D5-9588FF9A52B1}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddCurveParameter("Curve", "C", "Curve to contour", GH_ParamAccess.item)
            pManager.AddPointParameter("Point", "P", "Contour start point", GH_ParamAccess.item, Point3d.Origin)
            pManager.AddVectorParameter("Direction", "N", "Contour normal direction", GH_ParamAccess.item, Vector3d.ZAxis)
            ' Distance has no default value, so the component cannot solve until a spacing is
            ' supplied.
            pManager.AddNumberParameter("Distance", "D", "Distance between contours", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddPointParameter("Contours", "C", "Resulting contour points (grouped by section)", GH_ParamAccess.tree)
            pManager.AddNumberParameter("Parameters", "t", "Curve parameters for all contour points", GH_ParamAccess.tree)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim crv As Curve = Nothing
            Dim org As Point3d = Point3d.Unset
            Dim dir As Vector3d = Vector3d.Unset
            Dim dist As Double = Double.NaN

            ' Each input must deliver data; a missing item ends this iteration with no output and
            ' no message.
            If (Not DA.GetData(0, crv)) Then Return
            If (Not DA.GetData(1, org)) Then Return
            If (Not DA.GetData(2, dir)) Then Return
            If (Not DA.GetData(3, dist)) Then Return

            ' Unset or non-finite values also end the iteration quietly; only a zero direction and
            ' a too-small spacing raise errors below.
            If (Not org.IsValid) OrElse (Not dir.IsValid) OrElse (Not RhinoMath.IsValidDouble(dist)) Then
                Return
            End If

            If (dir.IsTiny) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Normal direction vector cannot be zero-length")
                Return
            End If

            ' The spacing must be at least the document absolute tolerance in size; with a zero or
            ' near-zero step the stepping loops below could not move the plane across the box.
            If (Math.Abs(dist) < GH_Component.DocumentTolerance) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Contour distance must be larger than the document absolute tolerance")
                Return
            End If

            ' A negative spacing is folded into the direction. With org at the origin, dir Z and
            ' dist -2, dist becomes 2 and dir becomes -Z, so the levels are still Z = ..., -2, 0,
            ' 2, ... but they are visited from high to low Z, which reverses the branch order.
            If (dist < 0) Then
                dist = Math.Abs(dist)
                dir.Reverse()
            End If

            ' Unitizing makes dist a true distance along the normal; a direction of length 5 would
            ' otherwise space the planes five times too far apart.
            dir.Unitize()
            ' The box is used only for the plane-versus-box tests, never for the intersections
            ' themselves.
            Dim bbox As BoundingBox = crv.GetBoundingBox(True)

            Dim points As GH_Structure(Of GH_Point) = New GH_Structure(Of GH_Point)()
            Dim parameters As GH_Structure(Of GH_Number) = New GH_Structure(Of GH_Number)()

            ' A target path {0} on iteration 3 becomes {0;3} and then {3}; each section later
            ' appends its branch index, giving {3;0}, {3;1}, and so on.
            Dim basePath As GH_Path = DA.ParameterTargetPath(0)
            basePath = basePath.AppendElement(DA.Iteration)
            basePath = basePath.CullFirstElement()

            ' Move origin (downwards) until all contours are out of range
            Dim baseplane As Plane = New Plane(org, dir)

            ' Each pass tests the plane built in the previous pass, so the plane left when the
            ' loop exits is the first one found TooLow. It lies at org - k*dist*dir for a whole k,
            ' which keeps every later level on the grid through the input point.
            For i As Integer = 0 To Integer.MaxValue
                Dim relation As PlaneSection = Component_Contour1.IsSectionPlane(baseplane, bbox)

                If (relation = PlaneSection.TooLow) Then
                    Exit For
                End If

                baseplane = New Plane(org - i * dist * dir, dir)
            Next

            ' Every upward level is measured from this lowest grid level.
            org = baseplane.Origin
            ' nonempty turns True at the first section with points. branch counts the emitted
            ' branches and starts at -1 so the first one gets index 0.
            Dim nonempty As Boolean = False
            Dim branch As Integer = -1
            Dim contourCount As Integer = 0

            ' Solve in upward direction from lowest point
            For contourCount = 0 To Integer.MaxValue
                ' Level k sits at org + k*dist*dir; with org at Z = -4 and dist 2, the planes are
                ' at -4, -2, 0, 2 and so on.
                Dim plane As Plane = New Plane(org + contourCount * dist * dir, dir)
                Dim relation As PlaneSection = Component_Contour1.IsSectionPlane(plane, bbox)

                ' We can exit as soon as we've determined that all subsequent contours are irrelevant.

                If (relation = PlaneSection.TooHigh) Then
                    Exit For
                End If

                Dim pts As List(Of GH_Point) = Nothing
                Dim pars As List(Of GH_Number) = Nothing
                ' Contour leaves both lists Nothing when the plane misses the curve; the next two
                ' lines turn that into empty lists so AppendRange always receives a list.
                Contour(crv, plane, pts, pars)
                If (pts Is Nothing) Then pts = New List(Of GH_Point)()
                If (pars Is Nothing) Then pars = New List(Of GH_Number)()

                ' Insert empty lists only between filled lists
                ' This effectively avoids embedding empty lists at the top and bottom
                If (pts.Count = 0) AndAlso (Not nonempty) Then Continue For

                ' Sections empty, A, empty, B, empty give branches 0 = A, 1 = empty, 2 = B and 3 =
                ' empty; the cull below removes only branch 3.
                branch += 1
                points.AppendRange(pts, basePath.AppendElement(branch))
                ' Points and parameters share the same path and order, so item j in one branch
                ' belongs to item j in the other.
                parameters.AppendRange(pars, basePath.AppendElement(branch))
                nonempty = True
            Next

            ' Cull empty list from the top of the tree.
            For i As Integer = points.PathCount - 1 To 0 Step -1
                ' Walks back from the last path and drops null or empty point branches, with their
                ' parameter branches. It stops at the first filled one, so gaps between filled
                ' sections stay.
                If (points.Branches(i) Is Nothing) Then
                    parameters.RemovePath(points.Paths(i))
                    points.RemovePath(points.Paths(i))
                ElseIf (points.Branches(i).Count = 0) Then
                    parameters.RemovePath(points.Paths(i))
                    points.RemovePath(points.Paths(i))
                Else
                    Exit For
                End If
            Next

            DA.SetDataTree(0, points)
            DA.SetDataTree(1, parameters)
        End Sub

        ''' <summary>
        ''' Intersects the curve with one plane at document tolerance and returns, through the ByRef
        ''' lists, one point and its curve parameter for each intersection event, both taken from
        ''' the curve side of the event. With no events the lists are left exactly as the caller
        ''' passed them, so callers pass Nothing and replace it with empty lists afterwards.
        ''' </summary>
        Public Shared Sub Contour(ByVal curve As Curve, ByVal plane As Plane, ByRef points As List(Of GH_Point), ByRef [params] As List(Of GH_Number))
            Dim events As CurveIntersections = Intersection.CurvePlane(curve, plane, GH_Component.DocumentTolerance)
            If (events Is Nothing) OrElse (events.Count = 0) Then Return

            'output
            points = New List(Of GH_Point)()
            [params] = New List(Of GH_Number)()

            For Each ccx As IntersectionEvent In events
                points.Add(New GH_Point(ccx.PointA))
                [params].Add(New GH_Number(ccx.ParameterA))
            Next
        End Sub
    End Class

    Public Class Component_CurveContour2
        Inherits GH_Component

        Sub New()
            MyBase.New("Contour (ex)", "Contour", "Create a set of Curve contours", "Curve", "Division")
        End Sub

        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.CurveContour2_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.primary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{3E7E4827-6EDD-4e10-93AC-CC234414D2B9}")
            End Get
        End Property

        ''' <summary>
        ''' Offsets and Distances are both optional here, but SolveInstance refuses to run unless at
        ''' least one of them holds values.
        ''' </summary>
        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddCurveParameter("Curve", "C", "Curve to contour", GH_ParamAccess.item)
            pManager.AddPlaneParameter("Plane", "P", "Base plane for contours", GH_ParamAccess.item, Plane.WorldXY)
            pManager.AddNumberParameter("Offsets", "O", "Contour offsets from base plane (if omitted, you must specify distances instead)", GH_ParamAccess.list)
            pManager.AddNumberParameter("Distances", "D", "Distances between contours (if omitted, you must specify offset instead)", GH_ParamAccess.list)
            pManager(2).Optional = True
            pManager(3).Optional = True
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddPointParameter("Contours", "C", "Resulting contour points (grouped by section)", GH_ParamAccess.tree)
            pManager.AddNumberParameter("Parameters", "t", "Curve parameters for all contour points", GH_ParamAccess.tree)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim crv As Curve = Nothing
            Dim plane As Plane = Plane.Unset
            Dim offs As New List(Of Double)
            Dim dists As New List(Of Double)

            If (Not DA.GetData(0, crv)) Then Return
            If (Not DA.GetData(1, plane)) Then Return

            ' These results go unchecked because both inputs are optional; a missing list simply
            ' stays empty.
            DA.GetDataList(2, offs)
            DA.GetDataList(3, dists)

            ' An invalid plane ends the iteration without a message.
            If (Not plane.IsValid) Then
                Return
            End If
            If (offs.Count = 0) AndAlso (dists.Count = 0) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "You either have to specify Distances or Offsets")
                Return
            End If
            Dim points As New GH_Structure(Of GH_Point)()
            Dim parameters As New GH_Structure(Of GH_Number)()
            Dim basepath As GH_Path = DA.ParameterTargetPath(0)
            basepath = basepath.AppendElement(DA.Iteration)
            basepath = basepath.CullFirstElement()
            ' Offsets take priority when both lists are filled, and the distances are then
            ' ignored.
            If (offs.Count > 0) Then
                ' Every offset gets branch i even when its section is empty, so branch indices
                ' match the input order. Offsets {-1, 0, 2.5} give planes at those signed
                ' distances along the plane normal.
                For i = 0 To (offs.Count - 1)
                    ' Only the origin moves, so every section keeps the base plane's axes and
                    ' normal.
                    Dim pln As Plane = plane
                    pln.Origin = plane.Origin + (offs(i) * plane.Normal)
                    Dim pts As List(Of GH_Point) = Nothing
                    Dim pars As List(Of GH_Number) = Nothing
                    Component_CurveContour1.Contour(crv, pln, pts, pars)
                    If (pts Is Nothing) Then pts = New List(Of GH_Point)()
                    If (pars Is Nothing) Then pars = New List(Of GH_Number)()
                    points.AppendRange(pts, basepath.AppendElement(i))
                    parameters.AppendRange(pars, basepath.AppendElement(i))
                Next
            Else
                ' Distances accumulate before each plane is placed, so {1, 2, 3} gives planes at
                ' 1, 3 and 6 along the normal and none at the base plane itself. A negative
                ' distance steps back.
                Dim sum As Double = 0
                For i = 0 To (dists.Count - 1)
                    sum += dists(i)
                    Dim pln As Plane = plane
                    pln.Origin = plane.Origin + (sum * plane.Normal)
                    Dim pts As List(Of GH_Point) = Nothing
                    Dim pars As List(Of GH_Number) = Nothing
                    Component_CurveContour1.Contour(crv, pln, pts, pars)
                    If (pts Is Nothing) Then pts = New List(Of GH_Point)()
                    If (pars Is Nothing) Then pars = New List(Of GH_Number)()
                    points.AppendRange(pts, basepath.AppendElement(i))
                    parameters.AppendRange(pars, basepath.AppendElement(i))
                Next
            End If
            DA.SetDataTree(0, points)
            DA.SetDataTree(1, parameters)
        End Sub
    End Class
End Namespace
