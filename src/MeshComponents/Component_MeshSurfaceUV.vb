' Builds a quad mesh over a surface from a grid of (U Count+1)×(V Count+1) samples, spaced either
' evenly in parameter or by arc length. SolveInstance fills three parallel lists (points, normals,
' and whether each sample lies on the trimmed face) through UVGrid or UVGridEqualized, then adds
' one quad per grid cell that passes the trim test. The equalized path chains GenerateUIsoSeries,
' FitEqualizedIsoCurve and PointAtRatio to build cross curves at equal length fractions before
' sampling along them.
Imports System
Imports System.Collections.Generic
 
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Namespace MeshComponents
    Public Class Component_MeshSurfaceUV
        Inherits GH_Component

#Region "Public Methods"

        Public Sub New()
            MyBase.New("Mesh Surface", "Mesh UV", "Create a Surface UV mesh", "Mesh", "Util")
        End Sub

#End Region

#Region "Component Interface"

        Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
            pManager.AddSurfaceParameter("Surface", "S", "Surface geometry", GH_ParamAccess.item)
            pManager.AddIntegerParameter("U Count", "U", "Number of quads in U direction", GH_ParamAccess.item, 5)
            pManager.AddIntegerParameter("V Count", "V", "Number of quads in V direction", GH_ParamAccess.item, 5)
            pManager.AddBooleanParameter("Overhang", "H", "Allow faces to overhang trims", GH_ParamAccess.item, True)
            pManager.AddBooleanParameter("Equalize", "Q", "Equalize span length", GH_ParamAccess.item, False)
        End Sub

        Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
            pManager.AddMeshParameter("Mesh", "M", "UV Mesh", GH_ParamAccess.item)
        End Sub

        Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
            Dim gh_srf As GH_Surface = Nothing
            Dim Nu As Integer
            Dim Nv As Integer
            Dim addTrimmedMesh As Boolean
            Dim equalize As Boolean

            If Not DA.GetData(0, gh_srf) Then Return
            If Not DA.GetData(1, Nu) Then Return
            If Not DA.GetData(2, Nv) Then Return
            If Not DA.GetData(3, addTrimmedMesh) Then Return
            If Not DA.GetData(4, equalize) Then Return

            ' Zero or negative counts and invalid surfaces end the solve silently with no output.
            If (Nu < 1 OrElse Nv < 1 OrElse gh_srf.IsValid = False) Then
                Return
            End If

            Dim pts As New List(Of Point3d)
            Dim nor As New List(Of Vector3d)
            Dim inc As New List(Of Boolean)
            If equalize = True Then
                If Not UVGridEqualized(gh_srf, Nu, Nv, pts, nor, inc) Then
                    AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Span lengths could not be equalized")
                    Return
                End If
            Else
                UVGrid(gh_srf, Nu, Nv, pts, nor, inc)
            End If

            Dim mesh As New Mesh
            ' Both grid builders add samples u-major with v inner, so vertex i, normal i and
            ' inc(i) describe the same sample.
            For i As Integer = 0 To pts.Count - 1
                mesh.Vertices.Add(pts(i))
                mesh.Normals.Add(nor(i))
            Next

            For u As Integer = 0 To Nu - 1
                For v As Integer = 0 To Nv - 1
                    ' Sample (u, v) sits at u·(Nv+1)+v; for Nu = Nv = 2 there are 9 samples, and
                    ' cell u = 1, v = 0 uses 3, 6, 7, 4, i.e. (1,0), (2,0), (2,1), (1,1).
                    Dim index_a As Integer = u * (Nv + 1) + v
                    Dim index_b As Integer = index_a + (Nv + 1)
                    Dim index_c As Integer = index_b + 1
                    Dim index_d As Integer = index_a + 1
                    ' With overhang, a cell is kept if any corner lies on the face, so the mesh
                    ' reaches past trim edges; without it, all four corners must lie on the face.
                    If addTrimmedMesh Then
                        If inc(index_a) OrElse inc(index_b) OrElse inc(index_c) OrElse inc(index_d) Then
                            mesh.Faces.AddFace(index_a, index_b, index_c, index_d)
                        End If
                    Else
                        If inc(index_a) AndAlso inc(index_b) AndAlso inc(index_c) AndAlso inc(index_d) Then
                            mesh.Faces.AddFace(index_a, index_b, index_c, index_d)
                        End If
                    End If
                Next
            Next

            ' Drops samples that no kept cell uses, such as those outside the trims.
            mesh.Vertices.CullUnused()
            DA.SetData(0, mesh)
        End Sub


        Protected Sub UVGrid(ByVal srf As GH_Surface, ByVal Nu As Integer, ByVal Nv As Integer, ByVal pts As List(Of Point3d), ByVal nor As List(Of Vector3d), ByVal inc As List(Of Boolean))
            Dim face As BrepFace = srf.Face
            ' Only a face that is not a whole untrimmed surface needs the per-sample trim test;
            ' otherwise every sample counts as inside.
            Dim is_trimmed As Boolean = Not srf.Value.IsSurface
            For u As Integer = 0 To Nu
                ' VB's / on two Integers yields a Double, so u / Nu runs 0, 0.2 … 1 for Nu = 5;
                ' steps are equal in parameter, not in length.
                Dim tu As Double = face.Domain(0).ParameterAt(u / Nu)
                For v As Integer = 0 To Nv
                    Dim tv As Double = face.Domain(1).ParameterAt(v / Nv)
                    pts.Add(face.PointAt(tu, tv))
                    nor.Add(face.NormalAt(tu, tv))
                    If is_trimmed Then
                        inc.Add(srf.IsPointOnFace(tu, tv))
                    Else
                        inc.Add(True)
                    End If
                Next
            Next
        End Sub

        Protected Function UVGridEqualized(ByVal srf As GH_Surface, ByVal Nu As Integer, ByVal Nv As Integer, ByVal pts As List(Of Point3d), ByVal nor As List(Of Vector3d), ByVal inc As List(Of Boolean)) As Boolean
            Dim face As BrepFace = srf.Face
            Dim is_trimmed As Boolean = Not srf.Value.IsSurface
            ' The series holds about twice the v span count plus one curves, each running along u
            ' at a fixed v.
            Dim iso_set As List(Of Curve) = GenerateUIsoSeries(face, 2)
            For u As Integer = 0 To Nu
                ' The cross curve joins the point at fraction u / Nu of each series curve's
                ' length, so columns are spaced equally by length along u.
                Dim iso As Curve = FitEqualizedIsoCurve(face, iso_set, u / Nu)
                If iso Is Nothing Then Return False
                For v As Integer = 0 To Nv
                    Dim tv As Double
                    ' Samples are spaced by equal length fractions along the cross curve and then
                    ' pulled back to face parameters; any failing step aborts the grid with False.
                    If Not iso.NormalizedLengthParameter(v / Nv, tv) Then Return False
                    Dim pt As Point3d = iso.PointAt(tv)
                    Dim tu, tw As Double
                    If Not face.ClosestPoint(pt, tu, tw) Then Return False
                    pts.Add(face.PointAt(tu, tw))
                    nor.Add(face.NormalAt(tu, tw))
                    If is_trimmed Then
                        inc.Add(srf.IsPointOnFace(tu, tw))
                    Else
                        inc.Add(True)
                    End If
                Next
            Next
            Return True
        End Function

        Protected Function GenerateUIsoSeries(ByVal srf As Surface, ByVal N As Double) As List(Of Curve)
            Dim dv0 As Double = srf.Domain(1).Min
            Dim dv1 As Double = srf.Domain(1).Max
            ' Convert.ToInt32 rounds; with N = 2 and 3 spans in v, iN = 6 and seven curves are
            ' made at v fractions 0, 1/6 … 1.
            Dim [iN] As Integer = Convert.ToInt32(N * srf.SpanCount(1))
            Dim iso_set As New List(Of Curve)
            For i As Integer = 0 To [iN]
                Dim v As Double = dv0 + (CType(i, Double) / CType([iN], Double)) * (dv1 - dv0)
                iso_set.Add(srf.IsoCurve(0, v))
            Next
            Return iso_set
        End Function

        Protected Function FitEqualizedIsoCurve(ByVal srf As Surface, ByVal c_set As List(Of Curve), ByVal ratio As Double) As Curve
            Dim pts As New List(Of Point2d)
            For i As Integer = 0 To c_set.Count - 1
                Dim c0 As Curve = c_set(i)
                Dim p As Point2d = PointAtRatio(srf, c0, ratio)
                pts.Add(p)
            Next
            ' The uv points are interpolated into a curve on the surface with tolerance 0.01; the
            ' caller treats a Nothing result as failure.
            Return srf.InterpolatedCurveOnSurfaceUV(pts, 0.01)
        End Function

        Protected Function PointAtRatio(ByVal srf As Surface, ByVal c As Curve, ByVal ratio As Double) As Point2d
            Dim tc As Double
            If Not c.NormalizedLengthParameter(ratio, tc) Then Return Nothing
            Dim tu, tv As Double
            If Not srf.ClosestPoint(c.PointAt(tc), tu, tv) Then Return Nothing
            ' On a surface closed in u the seam point can land at either domain end; near ratio 0
            ' it is pushed to the start and near 1 to the end, so the first and last columns stay
            ' on opposite sides.
            If ratio < 0.00001 AndAlso srf.IsClosed(0) Then
                Dim dom As Interval = srf.Domain(0)
                If (Math.Abs(tu - dom.Min)) > (Math.Abs(tu - dom.Max)) Then tu = dom.Min
            End If
            If ratio > 0.99999 AndAlso srf.IsClosed(0) Then
                Dim dom As Interval = srf.Domain(0)
                If (Math.Abs(tu - dom.Min)) < (Math.Abs(tu - dom.Max)) Then tu = dom.Max
            End If
            Return New Point2d(tu, tv)
        End Function

        Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
            Get
                Return GH_Exposure.obscure Or GH_Exposure.primary
            End Get
        End Property

        Public Overrides ReadOnly Property ComponentGuid() As Guid
            Get
                Return New Guid("{58CF422F-19F7-42f7-9619-FC198C51C657}")
            End Get
        End Property

        Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
            Get
                Return My.Resources.MeshSurfaceUV_24x24
            End Get
        End Property

#End Region

    End Class

End Namespace
