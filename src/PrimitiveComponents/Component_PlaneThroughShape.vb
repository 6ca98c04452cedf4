' Makes a planar surface on a given plane that covers a shape's extent, measured in the plane's
' coordinates and widened on every side by an inflation margin. In Total mode the eight corners of
' the shape's bounding box are projected onto the plane. In Section mode only the places where the
' shape crosses the plane count; these are found through CurveExtents, BrepExtents or MeshExtents,
' which all grow the same pair of intervals passed by reference. The mode is held in m_section,
' toggled from the context menu with undo, shown as the component message and saved with the
' document.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect
Imports System.Drawing
Imports System.Collections.Generic
Imports Rhino.Collections
Imports Grasshopper.Kernel.Parameters

Namespace PrimitiveComponents
Public Class Component_PlaneThroughShape : Inherits GH_Component

#Region "Fields"
    ''' <summary>
    ''' Backing field for SectionLogic; False means the bounding-box (Total) extent is used.
    ''' </summary>
    Dim m_section As Boolean = False
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New("Plane Through Shape", "PxS", _
                   "Make a rectangular surface that is larger than a given shape.", _
                   "Surface", "Primitive")
    End Sub
#End Region

#Region "I/O"
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
        pManager.AddPlaneParameter("Plane", "P", "Surface plane", GH_ParamAccess.item)
        pManager.AddGeometryParameter("Shape", "S", "Shape to exceed", GH_ParamAccess.item)
        pManager.AddNumberParameter("Inflate", "I", "Boundary inflation amount", GH_ParamAccess.item, 1.0)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
        pManager.AddSurfaceParameter("Surface", "S", "Resulting planar surface", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
        Dim inflate As Double = 0.0
        Dim basePlane As Plane = Plane.Unset
        Dim shape As IGH_GeometricGoo = Nothing
        If Not DA.GetData(0, basePlane) Then Return
        If Not DA.GetData(1, shape) Then Return
        If Not DA.GetData(2, inflate) Then Return
        If Not basePlane.IsValid Then Return
        If Not RhinoMath.IsValidDouble(inflate) Then Return
        inflate = Math.Max(inflate, 0.0)

        ' Starting at (MaxValue, MinValue) makes the intervals empty, so the first point's Min and
        ' Max replace both ends.
        Dim uint As New Interval(Double.MaxValue, Double.MinValue)
        Dim vint As New Interval(Double.MaxValue, Double.MinValue)

        ' Conversions are tried as curve, brep, then mesh with primary conversion, then in the
        ' same order with secondary conversion. A shape that converts but misses the plane gives a
        ' warning and no output. A shape that converts to none of them falls through to the
        ' bounding-box extent.
        If Me.SectionLogic Then
            Dim shapeCurve As Curve = Nothing
            Dim shapeBrep As Brep = Nothing
            Dim shapeMesh As Mesh = Nothing
            If GH_Convert.ToCurve(shape, shapeCurve, GH_Conversion.Primary) Then
                ' GoTo Skip bypasses the bounding-box corners, so only the section extent is
                ' inflated.
                If Me.CurveExtents(basePlane, shapeCurve, uint, vint) Then GoTo Skip
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Plane does not intersect shape")
                Return
            ElseIf GH_Convert.ToBrep(shape, shapeBrep, GH_Conversion.Primary) Then
                If Me.BrepExtents(basePlane, shapeBrep, uint, vint) Then GoTo Skip
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Plane does not intersect shape")
                Return
            ElseIf GH_Convert.ToMesh(shape, shapeMesh, GH_Conversion.Primary) Then
                If Me.MeshExtents(basePlane, shapeMesh, uint, vint) Then GoTo Skip
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Plane does not intersect shape")
                Return
            ElseIf GH_Convert.ToCurve(shape, shapeCurve, GH_Conversion.Secondary) Then
                If Me.CurveExtents(basePlane, shapeCurve, uint, vint) Then GoTo Skip
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Plane does not intersect shape")
                Return
            ElseIf GH_Convert.ToBrep(shape, shapeBrep, GH_Conversion.Secondary) Then
                If Me.BrepExtents(basePlane, shapeBrep, uint, vint) Then GoTo Skip
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Plane does not intersect shape")
                Return
            ElseIf GH_Convert.ToMesh(shape, shapeMesh, GH_Conversion.Secondary) Then
                If Me.MeshExtents(basePlane, shapeMesh, uint, vint) Then GoTo Skip
                Me.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Plane does not intersect shape")
                Return
            End If
        End If
        ' The shape's world-aligned box is projected, so its corners can reach beyond the shape
        ' itself when the box and the plane are not aligned.
        Dim bbox As BoundingBox = shape.Boundingbox
        For Each pt As Point3d In bbox.GetCorners
            Dim u As Double, v As Double
            basePlane.ClosestParameter(pt, u, v)
            uint.T0 = Math.Min(uint.T0, u)
            uint.T1 = Math.Max(uint.T1, u)
            vint.T0 = Math.Min(vint.T0, v)
            vint.T1 = Math.Max(vint.T1, v)
        Next
Skip:
        ' Each end moves outward by inflate, so a u extent of (-3, 5) with inflate 1 becomes (-4,
        ' 6).
        uint.T0 -= inflate
        uint.T1 += inflate
        vint.T0 -= inflate
        vint.T1 += inflate

        Dim srf As New PlaneSurface(basePlane, uint, vint)
        DA.SetData(0, srf)
    End Sub

    ''' <summary>
    ''' Projects each point to plane parameters and widens x and y to include them. It returns False
    ''' only for a Nothing collection, so an empty one leaves the intervals unchanged and still
    ''' returns True.
    ''' </summary>
    Private Function PointExtents(ByVal basePlane As Plane, ByVal points As IEnumerable(Of Point3d), ByRef x As Interval, ByRef y As Interval) As Boolean
        If points Is Nothing Then Return False

        For Each pt As Point3d In points
            Dim u As Double, v As Double
            basePlane.ClosestParameter(pt, u, v)
            x.T0 = Math.Min(x.T0, u)
            x.T1 = Math.Max(x.T1, u)
            y.T0 = Math.Min(y.T0, v)
            y.T1 = Math.Max(y.T1, v)
        Next

        Return True
    End Function

    Private Function CurveExtents(ByVal basePlane As Plane, ByVal shapeCurve As Curve, ByRef X As Interval, ByRef Y As Interval) As Boolean
        ' Intersections are found within 1e-6 of the plane; no events at all means the curve does
        ' not reach the plane.
        Dim intersections As CurveIntersections = Intersection.CurvePlane(shapeCurve, basePlane, 0.000001)
        If intersections Is Nothing Then Return False
        If intersections.Count = 0 Then Return False

        Dim pts As New List(Of Point3d)
        For Each ccx As IntersectionEvent In intersections
            pts.Add(ccx.PointA)
            ' An overlap adds the corners of the part of the curve lying in the plane, boxed in plane
            ' coordinates.
            If ccx.IsOverlap Then
                ' If Trim returns Nothing, the whole curve's box is used. The box is in plane
                ' coordinates, so PointAt turns each corner back into a world point before
                ' PointExtents projects it again.
                For Each c As Point3d In If(shapeCurve.Trim(ccx.OverlapA), shapeCurve).GetBoundingBox(basePlane).GetCorners()
                    pts.Add(basePlane.PointAt(c.X, c.Y))
                Next
            End If
        Next

        Return PointExtents(basePlane, pts, X, Y)

    End Function

    Private Function BrepExtents(ByVal basePlane As Plane, ByVal shapeBrep As Brep, ByRef X As Interval, ByRef Y As Interval) As Boolean
        Dim crvs() As Curve = Nothing
        Dim pts() As Point3d = Nothing

        ' The plane cut yields section curves and isolated points; either kind alone is enough for
        ' success.
        Intersection.BrepPlane(shapeBrep, basePlane, 0.000001, crvs, pts)
        Dim rc As Boolean = False

        If pts IsNot Nothing AndAlso pts.Length > 0 Then
            rc = PointExtents(basePlane, pts, X, Y)
        End If

        If crvs IsNot Nothing AndAlso crvs.Length > 0 Then
            rc = True
            For Each crv As Curve In crvs
                ' A bounding box taken in the plane already has X and Y in plane coordinates, so
                ' its corners widen the intervals directly without ClosestParameter.
                Dim bb As BoundingBox = crv.GetBoundingBox(basePlane)
                For Each pt As Point3d In bb.GetCorners
                    X.T0 = Math.Min(X.T0, pt.X)
                    X.T1 = Math.Max(X.T1, pt.X)
                    Y.T0 = Math.Min(Y.T0, pt.Y)
                    Y.T1 = Math.Max(Y.T1, pt.Y)
                Next
            Next
        End If

        Return rc
    End Function

    Private Function MeshExtents(ByVal basePlane As Plane, ByVal shapeMesh As Mesh, ByRef X As Interval, ByRef Y As Interval) As Boolean
        ' Every vertex of every section polyline is projected; only the absence of any polylines
        ' counts as a miss.
        Dim polylines() As Polyline = Intersection.MeshPlane(shapeMesh, basePlane)
        If polylines Is Nothing OrElse polylines.Length = 0 Then Return False

        For Each pl As Polyline In polylines
            For Each pt As Point3d In pl
                Dim u As Double, v As Double
                basePlane.ClosestParameter(pt, u, v)
                X.T0 = Math.Min(X.T0, u)
                X.T1 = Math.Max(X.T1, u)
                Y.T0 = Math.Min(Y.T0, v)
                Y.T1 = Math.Max(Y.T1, v)
            Next
        Next

        Return True
    End Function
#End Region

#Region "Add-in props"
    Public Overrides ReadOnly Property Exposure As Grasshopper.Kernel.GH_Exposure
        Get
            Return GH_Exposure.primary Or GH_Exposure.obscure
        End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid As System.Guid
        Get
            Return New Guid("{D8698126-0E91-4AE7-BA05-2490258573EA}")
        End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
        Get
            Return My.Resources.Resources.PlaneThroughShape_24x24
        End Get
    End Property

    ''' <summary>
    ''' Setting the value also refreshes the label under the component to Section or Total, so Read
    ''' and the menu both keep the label in step.
    ''' </summary>
    Public Property SectionLogic() As Boolean
        Get
            Return m_section
        End Get
        Set(value As Boolean)
            m_section = value
            If m_section Then
                MyBase.Message = "Section"
            Else
                MyBase.Message = "Total"
            End If
        End Set
    End Property

    Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As System.Windows.Forms.ToolStripDropDown)
        MyBase.AppendAdditionalComponentMenuItems(menu)
        ' The checkmark mirrors the current mode; clicking the item calls Menu_SectionClicked.
        GH_DocumentObject.Menu_AppendItem(menu, "Section Only",
                                          AddressOf Menu_SectionClicked,
                                          True,
                                          Me.SectionLogic).ToolTipText = _
            "When checked only the intersection of the shape with the plane is considered"
    End Sub


    Private Sub Menu_SectionClicked(sender As Object, e As System.EventArgs)
        ' The undo record is made before the toggle so that undo restores the earlier mode, and
        ' ExpireSolution(True) then recomputes with the new one.
        MyBase.RecordUndoEvent("Section Only")
        Me.SectionLogic = Not Me.SectionLogic
        MyBase.ExpireSolution(True)
    End Sub

    Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
        ' Stored under the key SectionLogic, which Read looks up by the same name.
        writer.SetBoolean("SectionLogic", Me.SectionLogic)
        Return MyBase.Write(writer)
    End Function

    Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
        ' Going through the property restores the message label along with the mode.
        Me.SectionLogic = reader.GetBoolean("SectionLogic")
        Return MyBase.Read(reader)
    End Function
#End Region

End Class
End Namespace
