Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Rhino.Geometry
Imports GH_IO

Namespace SurfaceComponents
    ''' <summary>
    ''' Fits a patch surface through any mix of curves and points.
    ''' </summary>
    Public Class Component_Patch
        Inherits GH_Component

        ''' <summary>
        ''' Registers the component's name, nickname, description, and its Surface &gt; Freeform tab
        ''' and panel.
        ''' </summary>
        Public Sub New()
            MyBase.New("Patch", "Patch", "Create a patch surface", "Surface", "Freeform")
        End Sub

        Public Overloads Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                ' The flags are combined, so the component sits in the quarternary section and is
                ' also marked obscure.
                Return GH_Exposure.quarternary Or GH_Exposure.obscure
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As Bitmap
            Get
                Return My.Resources.Patch_24x24
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property ComponentGuid As Guid
            Get
                ' Grasshopper uses this Guid to identify the component in saved files, so it must
                ' not change.
                Return New Guid("{57B2184C-8931-4E70-9220-612EC5B3809A}")
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
            ' The indices 0 to 4 given here are the ones SolveInstance reads, so the order of
            ' these five registrations must match those calls.
            pManager.AddCurveParameter("Curves", "C", "Curves to patch", GH_ParamAccess.list)
            pManager.AddPointParameter("Points", "P", "Points to patch", GH_ParamAccess.list)
            pManager.AddIntegerParameter("Spans", "S", "Number of spans", GH_ParamAccess.item, 20)
            pManager.AddNumberParameter("Flexibility", "F", "Patch flexibility (low number; less flexibility)", GH_ParamAccess.item, 1.0)
            pManager.AddBooleanParameter("Trim", "T", "Attempt to trim the result", GH_ParamAccess.item, True)

            ' Curves and points are both optional, so either list may be empty; SolveInstance
            ' checks their combined count.
            pManager(0).Optional = True
            pManager(1).Optional = True
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
            pManager.AddSurfaceParameter("Patch", "P", "Patch result", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim crvs As New List(Of Curve)()
            Dim pts As New List(Of Point3d)()
            ' If GetData supplies nothing, spans stays 0 and is later raised to 2.
            Dim spans As Integer = 0
            Dim flex As Double = 1.0
            Dim trim As Boolean = True
            DA.GetDataList(0, crvs)
            DA.GetDataList(1, pts)
            DA.GetData(2, spans)
            DA.GetData(3, flex)
            DA.GetData(4, trim)

            ' CreatePatch takes GeometryBase, so curves go in as they are (nulls skipped) and each
            ' Point3d is wrapped as a Point object.
            Dim go As New List(Of GeometryBase)()
            For Each crv As Curve In crvs
                If (crv IsNot Nothing) Then
                    go.Add(crv)
                End If
            Next
            For Each pt As Point3d In pts
                go.Add(New Rhino.Geometry.Point(pt))
            Next

            ' With no curves and no points the method returns before setting any output.
            If (go.Count = 0) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "At least one point or curve is required for Patch")
                Return
            End If

            ' Out-of-range spans and flexibility are clamped with a warning instead of stopping
            ' the solution.
            If (spans < 2) Then
                ' For example, spans of 1 or -5 becomes 2, and the solution goes on.
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "At least two spans are required for patch")
                spans = 2
            End If

            If (flex <= 0) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Flexibility must be a non-zero, positive value")
                ' Zero or a negative value such as -3 becomes 0.001.
                flex = 0.001
            End If

            ' Spacing is 1% of the mean length of the input curves; points do not count. Curves of
            ' 100 and 300 give 200 * 0.01 = 2.0, and points alone give 0.
            Dim avgLen As Double = 0.0
            Dim count As Integer = 0
            For Each crv As Curve In crvs
                If (crv IsNot Nothing) Then
                    count += 1
                    avgLen += crv.GetLength()
                End If
            Next
            ' With only points, count stays 0, and the guard avoids dividing by zero.
            If count > 0 Then avgLen /= count
            avgLen *= 0.01

            ' One flag per edge of the starting surface. All False means no edge is held fixed.
            Dim fixEdges As Boolean() = New Boolean(3) {}

            ' The first patch only provides a starting surface. The second call refines it with
            ' trim, spacing and flexibility.
            Dim ns As Brep = Brep.CreatePatch(go, spans, spans, GH_Component.DocumentTolerance())
            ' Without a starting Brep there is no face to refine, so the method stops here with an
            ' error.
            If ns Is Nothing Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Patch could not be created")
                Return
            End If
            ' In RhinoCommon's argument order, this call passes the first face as the starting
            ' surface, the same span count in both directions, the trim flag, no tangency, the
            ' computed spacing, the clamped flexibility, a surface pull of 0.01 and the four
            ' unfixed edges.
            Dim bps As Brep = Brep.CreatePatch(go, ns.Faces(0), spans, spans, trim, False, avgLen, flex, 0.01, fixEdges, GH_Component.DocumentTolerance())
            DA.SetData(0, bps)
        End Sub
    End Class
End Namespace
