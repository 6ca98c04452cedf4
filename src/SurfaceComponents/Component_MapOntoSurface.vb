' Grasshopper component that transfers a curve from one surface to another by moving only its
' NURBS control points. Each control point is expressed in the source surface's coordinates:
' normalized u, normalized v, and a signed distance from the surface. It is then rebuilt at the
' same normalized u, v on the target and pushed along the target normal by that distance. Only the
' first face of each input Brep is used. The curve between control points follows from the moved
' points, not from the target surface itself.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.DocObjects
Imports Rhino.Geometry

Namespace SurfaceComponents

    Public Class Component_MapOntoSurface
        Inherits GH_Component

        Public Sub New()
            MyBase.New("Map to Surface", "Map Srf", "Map a curve onto a surface via control points.", "Transform", "Morph")
        End Sub

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{FC5B7D12-7247-4de0-81BC-9B2C2F8F72F6}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
            Get
                Return My.Resources.MapOntoSurface_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property Exposure As GH_Exposure
            Get
                Return GH_Exposure.tertiary
            End Get
        End Property

        Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
            pManager.AddCurveParameter("Curve", "C", "Curve to map", GH_ParamAccess.item)
            pManager.AddSurfaceParameter("Source", "S", "Base surface for initial coordinate space", GH_ParamAccess.item)
            pManager.AddSurfaceParameter("Target", "T", "Surface for target coordinate space", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
            pManager.AddCurveParameter("Curve", "C", "Mapped curve", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
            Dim crv As Curve = Nothing
            Dim src As Brep = Nothing
            Dim tgt As Brep = Nothing

            If Not DA.GetData(0, crv) Then
                Return
            End If
            If Not DA.GetData(1, src) Then
                Return
            End If
            If Not DA.GetData(2, tgt) Then
                Return
            End If

            'main loop
            Dim ncrv As NurbsCurve = crv.ToNurbsCurve
            ' ControlPoint is a structure, so each modified copy must be written back into the
            ' list, or the change is lost.
            For i = 0 To ncrv.Points.Count - 1
                Dim cp As ControlPoint = ncrv.Points.Item(i)

                ' Only face 0 of the source and target Breps is used, even when they hold several
                ' faces.
                Dim s As Point3d = SourceCoordinates(src.Faces(0), cp.Location)
                cp.Location = TargetCoordinates(tgt.Faces(0), s)
                ncrv.Points.Item(i) = cp
            Next

            DA.SetData(0, ncrv)
        End Sub

        ''' <summary>
        ''' Returns (normalized u, normalized v, signed offset). For example, a closest point at u =
        ''' 15 on domain [10,20] gives X = 0.5. Z is negative when the point lies on the side
        ''' opposite the surface normal. A failed projection returns Point3d.Unset.
        ''' </summary>
        Private Function SourceCoordinates(ByVal srf As Surface, ByVal pt As Point3d) As Point3d
            Dim u As Double = Nothing, v As Double = Nothing
            If Not srf.ClosestPoint(pt, u, v) Then
                Return Point3d.Unset
            End If

            Dim delta As Double = Nothing
            Dim closest As Point3d = srf.PointAt(u, v), n As Vector3d = srf.NormalAt(u, v)
            delta = pt.DistanceTo(closest)
            'offset direction, basically meaningless, but nice anyway
            If delta > RhinoMath.ZeroTolerance AndAlso (pt - closest).IsParallelTo(n, 0.5 * Math.PI) < 0 Then
                delta *= -1
            End If

            u = srf.Domain(0).NormalizedParameterAt(u)
            v = srf.Domain(1).NormalizedParameterAt(v)
            Return New Point3d(u, v, delta)
        End Function

        ''' <summary>
        ''' Reverses the normalization against the target's own domain. For example, X = 0.5 on
        ''' domain [0,4] gives u = 2. The point on the target is then moved along the target normal,
        ''' scaled by the stored Z.
        ''' </summary>
        Private Function TargetCoordinates(ByVal srf As Surface, ByVal crd As Point3d) As Point3d
            Dim u As Double = crd.X, v As Double = crd.Y
            u = srf.Domain(0).ParameterAt(u)
            v = srf.Domain(1).ParameterAt(v)

            Dim pt As Point3d = srf.PointAt(u, v), n As Vector3d = srf.NormalAt(u, v)
            Return pt + n * crd.Z
        End Function
    End Class

End Namespace
