' Holds two components that extrude a profile curve or brep. Component_ExtrudeLinear moves the
' profile from its own plane into a frame on the axis line, either the given one or one built by
' AxisFrame. It then extrudes the profile by the axis vector, through Extrude_Curve for curves and
' Extrude_Face and Extrude_Brep for breps. Component_ExtrudeAlongCurve sweeps along a rail curve
' instead. Curves go through Extrude, while a brep is rebuilt from its base, a copy moved by the
' rail's start-to-end vector, and the sweep of each naked edge. Both components try primary
' conversions before secondary ones and duplicate geometry before changing it.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports GH_IO

Namespace SurfaceComponents
    Public Class Component_ExtrudeLinear
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Extrude Linear", "Extrude", "Extrude curves and surfaces along a straight path.", "Surface", "Freeform")
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
            pManager.AddGeometryParameter("Profile", "P", "Profile curve or surface", GH_ParamAccess.item)
            pManager.AddPlaneParameter("Orientation (P)", "Po", "Plane indicating orientation of profile shape", GH_ParamAccess.item, Rhino.Geometry.Plane.WorldXY)
            pManager.AddLineParameter("Axis", "A", "Extrusion axis", GH_ParamAccess.item)
            ' Left optional; when it is not supplied the plane stays Plane.Unset, and the
            ' extrusion methods then derive a frame from the axis.
            pManager.AddPlaneParameter("Orientation (A)", "Ao", "Optional orientational plane for the axis", GH_ParamAccess.item)
            pManager(3).Optional = True
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
            pManager.AddBrepParameter("Extrusion", "E", "Extrusion result", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(iData As IGH_DataAccess)
            ' Read input
            Dim goo As IGH_GeometricGoo = Nothing
            Dim bPlnBase As Plane = Plane.Unset
            Dim axLine As Line = Line.Unset
            Dim axBase As Plane = Plane.Unset
            ' The first three inputs are required; if any is missing nothing is output and no
            ' message is added.
            If (iData.GetData(0, goo) AndAlso iData.GetData(1, bPlnBase) AndAlso iData.GetData(2, axLine)) Then
                ' The return value is ignored on purpose: a missing plane leaves axBase unset,
                ' which is the signal for AxisFrame.
                iData.GetData(3, axBase)

                ' An invalid profile plane or axis silently produces no output.
                If (bPlnBase.IsValid AndAlso axLine.IsValid) Then

                    Dim crv As Curve = Nothing
                    Dim res As Brep
                    ' Primary conversions are tried before secondary ones, so geometry that really
                    ' is a curve or brep is not taken through a looser coercion. Each successful
                    ' branch sets the output and returns, so at most one branch runs.
                    If (GH_Convert.ToCurve_Primary(goo, crv)) Then
                        res = Extrude_Curve(crv, bPlnBase, axLine, axBase)
                        If (res Is Nothing) Then
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve could not be extruded.")
                            Return
                        End If
                        iData.SetData(0, res)
                        Return
                    End If

                    res = Nothing
                    If (GH_Convert.ToBrep_Primary(goo, res)) Then
                        res = Extrude_Face(res, bPlnBase, axLine, axBase)
                        If (res Is Nothing) Then
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep could not be extruded.")
                            Return
                        End If
                        iData.SetData(0, res)
                        Return
                    End If

                    crv = Nothing
                    ' The secondary attempts run only when neither primary conversion succeeded,
                    ' and their error messages name the input type.
                    If (GH_Convert.ToCurve_Secondary(goo, crv)) Then
                        res = Extrude_Curve(crv, bPlnBase, axLine, axBase)
                        If (res Is Nothing) Then
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, goo.TypeName & " could not be extruded.")
                            Return
                        End If
                        iData.SetData(0, res)
                        Return
                    End If

                    res = Nothing
                    If (GH_Convert.ToBrep_Secondary(goo, res)) Then
                        res = Extrude_Face(res, bPlnBase, axLine, axBase)
                        If (res Is Nothing) Then
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, goo.TypeName & " could not be extruded.")
                            Return
                        End If
                        iData.SetData(0, res)
                        Return
                    End If

                    ' Reached only when all four conversions fail.
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Cannot extrude " & goo.TypeName & " geometry.")

                End If
            End If

        End Sub

        ''' <summary>
        ''' Builds a frame whose normal is the axis direction and whose Y axis points as close to
        ''' world +Z as the plane allows. For an axis along world X, world Z projects onto the plane
        ''' unchanged, so Y = (0,0,1) and X = Y × tangent = (0,1,0); X × Y then gives back the
        ''' tangent.
        ''' </summary>
        Private Shared Function AxisFrame(axis As Line) As Plane
            Dim bfr As New Plane(axis.From, axis.UnitTangent)
            ' A vertical axis has no unique upward direction in its plane, so world XY at the axis
            ' start is used instead.
            If (bfr.ZAxis.X = 0 AndAlso bfr.ZAxis.Y = 0) Then
                Return New Plane(axis.From, Vector3d.XAxis, Vector3d.YAxis)
            End If
            Dim t As Double, u As Double
            ' Projects the point one unit above the origin onto the plane; the offset from the
            ' origin is the in-plane upward direction.
            bfr.ClosestParameter(bfr.Origin + Vector3d.ZAxis, t, u)
            Dim y As Vector3d = bfr.PointAt(t, u) - bfr.Origin
            ' Unitize fails on a zero-length vector, and the plain normal-based frame is kept in
            ' that case.
            If (Not y.Unitize()) Then
                Return bfr
            End If
            bfr.YAxis = y
            ' Setting the axes directly leaves ZAxis as the axis tangent, so X is computed from Y
            ' and the tangent to keep the frame right-handed.
            bfr.XAxis = Vector3d.CrossProduct(y, axis.UnitTangent)
            Return bfr
        End Function

        ''' <summary>
        ''' Public API for modeless extrusion of a curve
        ''' </summary>
        ''' <param name="prCurve">curve to extrude</param>
        ''' <param name="prBase">base plane of the curve. This should typically be something like the world-XY plane or some other plane that defines
        ''' the curve's placement in space</param>
        ''' <param name="axLine">the axis of the extrusion</param>
        ''' <param name="axBase">optional orientational plane for the axis</param>
        Public Shared Function Extrude_Curve(prCurve As Curve, prBase As Plane, axLine As Line, axBase As Plane) As Brep
            ' The curve is duplicated so the transform below does not move the caller's geometry.
            Dim dup As Curve = prCurve.DuplicateCurve()
            If (Not axBase.IsValid) Then
                axBase = AxisFrame(axLine)
            End If
            ' A change of basis between the axis frame and the profile plane carries the profile
            ' from its own plane into the axis frame.
            Dim xform As Transform = Transform.ChangeBasis(axBase, prBase)
            dup.Transform(xform)
            ' Direction is the full From-to-To vector, so the extrusion length equals the axis
            ' length; a 10-unit axis gives a 10-unit extrusion.
            Dim srf As Surface = Rhino.Geometry.Surface.CreateExtrusion(dup, axLine.Direction)
            If (srf Is Nothing) Then
                Return Nothing
            End If
            Dim brp As Brep = srf.ToBrep()
            ' Surfaces with kinks are split into separate faces. The document angle tolerance is
            ' clamped to 0.1°–2° in radians, so 5° becomes 2° and 1° stays 1°.
            brp.Faces.SplitKinkyFaces(RhinoMath.Clamp(GH_Component.DocumentAngleTolerance(), RhinoMath.ToRadians(0.1), RhinoMath.ToRadians(2.0)))
            Return brp
        End Function

        ''' <summary>
        ''' Test API of a modeless face extrusion
        ''' </summary>
        ''' <param name="prFace">The planar face to extrude</param>
        ''' <param name="prBase">the base plane of the planar curve. This should typically be something like the world-XY plane or some other plane that defines
        '''  the curve's placement in the world coordinate system</param>
        ''' <param name="axLine">the axis of extrusion</param>
        ''' <param name="axBase">a plane which orients the axis of extrusion</param>
        Public Shared Function Extrude_Face(prFace As Brep, prBase As Plane, axLine As Line, axBase As Plane) As Brep
            ' The brep is duplicated for the same reason as in Extrude_Curve, and the same frame
            ' logic places it.
            Dim dup As Brep = prFace.DuplicateBrep()
            If (Not axBase.IsValid) Then
                axBase = AxisFrame(axLine)
            End If
            Dim xform As Transform = Transform.ChangeBasis(axBase, prBase)
            dup.Transform(xform)
            Return Extrude_Brep(dup, axLine.Direction)
        End Function

        ' Helper to extrude simple planar breps
        Public Shared Function Extrude_Brep(brp As Brep, dir As Vector3d) As Brep
            ' A zero direction would give degenerate sides, so the brep comes back unchanged.
            If dir.IsZero Then Return brp
            Dim bord As New List(Of Curve)()
            For i = 0 To brp.Edges.Count - 1
                ' Only extrude naked edges
                If brp.Edges(i).TrimCount = 1 Then
                    Dim edge As Curve = brp.Edges(i).DuplicateCurve()
                    bord.Add(edge)
                End If
            Next

            ' A brep with no naked edges is already closed and is returned as is.
            If bord.Count = 0 Then
                Return brp
            End If

            Dim parts As New List(Of Brep)()
            parts.Add(brp) ' Keep the base brep

            ' Each boundary curve becomes one side wall; walls that fail to build are left out,
            ' which may leave a gap in the join.
            For i = 0 To bord.Count - 1
                Dim srf As Surface = Surface.CreateExtrusion(bord(i), dir)
                If srf IsNot Nothing Then
                    Dim side As Brep = srf.ToBrep()
                    side.Faces.SplitKinkyFaces(RhinoMath.Clamp(GH_Component.DocumentAngleTolerance(), RhinoMath.ToRadians(0.1), RhinoMath.ToRadians(2.0)))
                    parts.Add(side)
                End If
            Next

            ' The cap is a copy of the base moved by the full direction vector, so it meets the
            ' far ends of the side walls.
            Dim top As Brep = brp.DuplicateBrep()
            top.Translate(dir)
            parts.Add(top)

            ' Joined at a fixed 0.0001 tolerance; when joining returns Nothing the untouched base
            ' is returned, and otherwise only the first piece is.
            Dim brps As Brep() = Brep.JoinBreps(parts, 0.0001)
            If brps Is Nothing Then Return brp
            Return brps(0)
        End Function

        ''' <summary>
        ''' The tier sets the toolbar section, and the obscure flag is combined with it.
        ''' </summary>
        Public Overloads Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        ' Unique ID for this specific version of the component
        Public Overloads Overrides ReadOnly Property ComponentGuid As Guid
            Get
                Return New Guid("{8EFD5EB9-A896-486e-9F98-D8D1A07A49F3}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.ExtrudeLinear_24x24
            End Get
        End Property

    End Class
End Namespace

Namespace SurfaceComponents
    Public Class Component_ExtrudeAlongCurve
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Extrude Along", "ExtrCrv", "Extrude curves and surfaces along a curve.", "Surface", "Freeform")
        End Sub

        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
            pManager.AddGeometryParameter("Base", "B", "Profile curve or surface", GH_ParamAccess.item)
            pManager.AddCurveParameter("Curve", "C", "Extrusion curve", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
            pManager.AddBrepParameter("Extrusion", "E", "Extrusion result", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim goo As IGH_GeometricGoo = Nothing
            Dim rail As Curve = Nothing
            ' Both inputs are required; if either is missing nothing is output.
            If (DA.GetData(0, goo) AndAlso DA.GetData(1, rail)) Then
                Dim crv As Curve = Nothing
                Dim brp As Brep = Nothing
                ' The nested checks give the same priority as the linear component: primary curve,
                ' primary brep, secondary curve, secondary brep. Each deeper test runs only when
                ' the one above it failed.
                If (Not GH_Convert.ToCurve_Primary(goo, crv) OrElse crv Is Nothing) Then
                    If (Not GH_Convert.ToBrep_Primary(goo, brp) OrElse brp Is Nothing) Then
                        If (Not GH_Convert.ToCurve_Secondary(goo, crv) OrElse crv Is Nothing) Then
                            If (Not GH_Convert.ToBrep_Secondary(goo, brp) OrElse brp Is Nothing) Then
                                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Only curves and breps can be extruded")
                                Return
                            End If
                        End If
                    End If
                End If

                ' A curve found by either conversion takes precedence over a brep.
                If (crv IsNot Nothing) Then
                    Dim res As Brep = Extrude(crv, rail)
                    DA.SetData(0, res)
                ElseIf (brp IsNot Nothing) Then
                    Dim parts As New List(Of Brep)()
                    parts.Add(brp)
                    Dim top As Brep = brp.DuplicateBrep()
                    ' The cap moves by the rail's chord, so for a curved rail the cap sits at the
                    ' rail's end point with no rotation.
                    top.Translate(rail.PointAtEnd - rail.PointAtStart)
                    parts.Add(top)

                    For Each edge As BrepEdge In brp.Edges
                        ' Only extrude naked edges
                        If (edge.Valence = EdgeAdjacency.Naked) Then
                            ' A BrepEdge is passed as a curve. Extrude moves a copy of the rail,
                            ' so each call computes the offset from the rail's own start.
                            Dim res As Brep = Extrude(edge, rail)
                            If (res IsNot Nothing) Then
                                parts.Add(res)
                            End If
                        End If
                    Next

                    ' Joins with the document tolerance, unlike the fixed tolerance used in the
                    ' linear component.
                    Dim resu As Brep() = Brep.JoinBreps(parts, GH_Component.DocumentTolerance())
                    If (resu Is Nothing OrElse resu.Length = 0) Then
                        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep failed to extrude")
                    Else
                        ' Several pieces mean the walls did not close up; the error is shown, but
                        ' the first piece is still output.
                        If (resu.Length > 1) Then
                            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep extrusion resulted in disjoint fragment")
                        End If
                        DA.SetData(0, resu(0))
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Instance method because it adds runtime messages to this component. The rail copy is
        ''' moved so it starts at the profile's start point, so the sum surface sweeps from the
        ''' profile itself. A profile starting at (5,0,0) with a rail from (0,0,0) to (0,0,10) moves
        ''' the rail copy to run from (5,0,0) to (5,0,10).
        ''' </summary>
        Public Function Extrude(crv As Curve, rail As Curve) As Brep
            Dim diff As Vector3d = crv.PointAtStart - rail.PointAtStart
            ' The rail is duplicated before translating so the caller's rail is not moved.
            rail = rail.DuplicateCurve()
            rail.Translate(diff)
            Dim sumSurf As SumSurface = SumSurface.Create(crv, rail)
            If (sumSurf Is Nothing) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve extrusion failed")
                Return Nothing
            End If

            Dim rebr As Brep = sumSurf.ToBrep()
            ' Uses the same clamped angle tolerance as the linear extrusion to split kinked faces.
            rebr.Faces.SplitKinkyFaces(RhinoMath.Clamp(GH_Component.DocumentAngleTolerance(), RhinoMath.ToRadians(0.1), RhinoMath.ToRadians(2.0)))
            Return rebr
        End Function

        Public Overloads Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.tertiary Or GH_Exposure.obscure
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property ComponentGuid As Guid
            Get
                ' Must stay constant so saved definitions keep finding this component.
                Return New Guid("{38A5638B-6D01-4417-BF11-976D925F8A71}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.ExtrudeAlong_24x24
            End Get
        End Property

    End Class
End Namespace
