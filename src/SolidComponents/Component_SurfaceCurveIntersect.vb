' Intersects one surface with one curve and reports the overlap curves and the intersection
' points. For each point it then adds the surface uv, the surface normal, the curve parameter and
' the curve tangent. The surface is intersected in its Brep form, and the per-point values are
' recovered afterwards by closest-point projection onto the face and onto the curve.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace SolidComponents
    Public Class Component_SurfaceCurveIntersect
        Inherits GH_Component

        Sub New()
            MyBase.New("Surface | Curve", "SCX", "Solve intersection events for a surface and a curve.", "Intersect", "Physical")
        End Sub

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
            pManager.AddCurveParameter("Curve", "C", "Intersection curve", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddCurveParameter("Curves", "C", "Intersection overlap curves", GH_ParamAccess.list)
            pManager.AddPointParameter("Points", "P", "Intersection points", GH_ParamAccess.list)
            pManager.AddPointParameter("UV Points", "uv", "Surface {uv} coordinates at intersection events", GH_ParamAccess.list)
            pManager.AddVectorParameter("Normals", "N", "Surface normal vector at intersection events", GH_ParamAccess.list)
            pManager.AddNumberParameter("Parameters", "t", "Curve parameter at intersection events", GH_ParamAccess.list)
            pManager.AddVectorParameter("Tangents", "T", "Curve tangent vector at intersection events", GH_ParamAccess.list)

            ' The uv output holds parameter-space coordinates, not model positions, so its preview
            ' is hidden.
            pManager.HideParameter(2)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim gh_srf As GH_Surface = Nothing
            Dim curve As Curve = Nothing
            If (Not DA.GetData(0, gh_srf)) Then Return
            If (Not DA.GetData(1, curve)) Then Return

            Dim curves() As Curve = Nothing
            Dim points() As Point3d = Nothing

            ' CurveBrep fills curves with overlap segments and points with single crossings; a
            ' False return stops the solve with an error and no outputs set.
            Dim rc As Boolean = Intersection.CurveBrep(curve, gh_srf.Value, GH_Component.DocumentTolerance, curves, points)
            If (Not rc) Then
                AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Intersection failed")
                Return
            End If

            DA.SetDataList(0, curves)
            ' These two outputs are set even when the per-event outputs below stay empty.
            DA.SetDataList(1, points)

            ' Ready to extract information about the events...

            If (Not points Is Nothing) AndAlso (points.Length > 0) Then
                ' Only point events produce per-event data and overlap curves get none; when there
                ' are no points, outputs 2 to 5 are left unset.
                Dim gh_points As New List(Of GH_Point)()
                Dim gh_nmls As New List(Of GH_Vector)()
                Dim gh_params As New List(Of GH_Number)()
                Dim gh_tangents As New List(Of GH_Vector)()

                ' The four lists grow together, so index i in each of them refers to points(i).
                For i As Integer = 0 To points.Length - 1
                    Dim u, v As Double
                    ' The intersection returns only world points, so the face uv and the curve t
                    ' are recovered by projecting each point back onto each object.
                    gh_srf.Face.ClosestPoint(points(i), u, v)

                    Dim t As Double
                    curve.ClosestPoint(points(i), t)

                    ' u and v are packed into a point's X and Y with Z set to zero; u 0.3 and v
                    ' 0.8 become (0.3, 0.8, 0).
                    gh_points.Add(New GH_Point(New Point3d(u, v, 0)))
                    gh_nmls.Add(New GH_Vector(gh_srf.Face.NormalAt(u, v)))
                    gh_params.Add(New GH_Number(t))
                    ' The tangent is evaluated at the projected parameter t, not at the world
                    ' point directly.
                    gh_tangents.Add(New GH_Vector(curve.TangentAt(t)))
                Next

                DA.SetDataList(2, gh_points)
                DA.SetDataList(3, gh_nmls)
                DA.SetDataList(4, gh_params)
                DA.SetDataList(5, gh_tangents)
            End If
        End Sub

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{68546DD0-AA82-471c-87E9-81CB16AC50ED}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As Bitmap
            Get
                Return My.Resources.SurfaceCurveIntersection_24x24
            End Get
        End Property

        Public Overrides ReadOnly Property Exposure() As GH_Exposure
            Get
                Return GH_Exposure.secondary Or GH_Exposure.obscure
            End Get
        End Property
    End Class
End Namespace
