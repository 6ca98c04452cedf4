' Stand-in for RhinoCommon (host of Surface Components): area and volume mass properties, integrated exactly over
' flat triangles: a Brep's faces, split at their creases, tessellated (BrepTessellation.FaceTriangles) at two densities
' and extrapolated (Richardson), planar closed curves' fine polygons (added up over a curve list), a mesh's faces. The errors given are the change from the finer
' tessellation to the extrapolated value (zero on affine faces and on meshes), or from a curve's polygon half as fine.
' The overload over a list of curves is in Curves/AreaMassProperties.Curves.vb. The tolerance of the Compute overloads is
' accepted; the flags of the Brep and mesh overloads leave the moments not asked for at zero (the area is always computed).
Imports System.Collections.Generic

Namespace Rhino.Geometry
  ''' <summary>Sums the mass, first moments and second moments (xx, yy, zz, xy, yz, zx) of triangles or tetrahedra.</summary>
  Friend Class MassSums
    Public Mass As Double
    Public First As Vector3d
    Public S(5) As Double

    ''' <summary>A triangle of the given (signed) area, or the tetrahedron (origin, a, b, c) when solid.</summary>
    Public Sub Add(a As Point3d, b As Point3d, c As Point3d, solid As Boolean, Optional area As Double = Double.NaN)
      Dim m As Double, d As Double
      If solid Then
        m = New Vector3d(a) * Vector3d.CrossProduct(New Vector3d(b), New Vector3d(c)) / 6
        d = 20
      Else
        m = If(Double.IsNaN(area), Vector3d.CrossProduct(b - a, c - a).Length / 2, area)
        d = 12
      End If
      Mass += m
      Dim sx As Double = a.X + b.X + c.X, sy As Double = a.Y + b.Y + c.Y, sz As Double = a.Z + b.Z + c.Z
      First += New Vector3d(sx, sy, sz) * (m / If(solid, 4, 3))
      Dim pts As Point3d() = {a, b, c}
      Dim q(5) As Double
      For Each p As Point3d In pts
        q(0) += p.X * p.X : q(1) += p.Y * p.Y : q(2) += p.Z * p.Z
        q(3) += p.X * p.Y : q(4) += p.Y * p.Z : q(5) += p.Z * p.X
      Next
      S(0) += m / d * (q(0) + sx * sx) : S(1) += m / d * (q(1) + sy * sy) : S(2) += m / d * (q(2) + sz * sz)
      S(3) += m / d * (q(3) + sx * sy) : S(4) += m / d * (q(4) + sy * sz) : S(5) += m / d * (q(5) + sz * sx)
    End Sub

    Public Sub Add(other As MassSums)
      Mass += other.Mass
      First += other.First
      For i As Integer = 0 To 5
        S(i) += other.S(i)
      Next
    End Sub

    ''' <summary>Richardson's step for an error going with the square of the size: (4 fine - coarse) / 3.</summary>
    Public Shared Function Extrapolate(fine As MassSums, coarse As MassSums) As MassSums
      Dim r As New MassSums()
      r.Mass = (4 * fine.Mass - coarse.Mass) / 3
      r.First = (4 * fine.First - coarse.First) / 3
      For i As Integer = 0 To 5
        r.S(i) = (4 * fine.S(i) - coarse.S(i)) / 3
      Next
      Return r
    End Function

    ''' <summary>The Brep's sums extrapolated from two tessellations, and the finer of them (to measure the error by).</summary>
    Public Shared Sub OfBrep(brep As Brep, solid As Boolean, ByRef best As MassSums, ByRef fine As MassSums)
      Dim flat As Boolean = True
      For Each f As BrepFace In brep.Faces
        flat = flat AndAlso BrepTessellation.IsAffine(f.UnderlyingSurface())
      Next
      ' a curved face is measured in pieces split at its creases, so that no triangle folds across one
      If Not flat Then
        brep = brep.DuplicateBrep()
        brep.Faces.SplitKinkyFaces(RhinoMath.ToRadians(1))
      End If
      fine = OfBrep(brep, solid, 64)
      ' affine faces are tessellated exactly at any density
      best = If(flat, fine, Extrapolate(fine, OfBrep(brep, solid, 32)))
    End Sub

    ''' <summary>A copy with the moments not asked for left at zero.</summary>
    Public Function Only(firstMoments As Boolean, secondMoments As Boolean, productMoments As Boolean) As MassSums
      Dim r As New MassSums() With {.Mass = Mass, .First = If(firstMoments, First, Vector3d.Zero)}
      For i As Integer = 0 To 5
        If If(i < 3, secondMoments, productMoments) Then r.S(i) = S(i)
      Next
      Return r
    End Function

    Public Sub Merge(other As MassSums)
      Mass += other.Mass
      First += other.First
      For i As Integer = 0 To 5
        S(i) += other.S(i)
      Next
    End Sub

    Public Shared Function OfBrep(brep As Brep, solid As Boolean, divisions As Integer) As MassSums
      Dim sums As New MassSums()
      For Each f As BrepFace In brep.Faces
        Dim t As FaceTessellation = BrepTessellation.FaceTriangles(f, divisions)
        For Each tri As Integer() In t.Triangles
          sums.Add(t.Points(tri(0)), t.Points(tri(1)), t.Points(tri(2)), solid)
        Next
      Next
      Return sums
    End Function

    ''' <summary>The mesh's faces, quads cut along A–C.</summary>
    Public Shared Function OfMesh(mesh As Mesh, solid As Boolean) As MassSums
      Dim sums As New MassSums()
      For i As Integer = 0 To mesh.Faces.Count - 1
        Dim f As MeshFace = mesh.Faces(i)
        Dim a As Point3d = mesh.Vertices.Point3dAt(f.A), b As Point3d = mesh.Vertices.Point3dAt(f.B), c As Point3d = mesh.Vertices.Point3dAt(f.C)
        sums.Add(a, b, c, solid)
        If f.IsQuad Then sums.Add(a, c, mesh.Vertices.Point3dAt(f.D), solid)
      Next
      Return sums
    End Function

    ''' <summary>The region inside a closed planar curve, as the fan of its polygon, signed along the polygon's normal.</summary>
    Public Shared Function OfCurve(curve As Curve, count As Integer) As MassSums
      Dim sums As New MassSums()
      Dim pts As List(Of Point3d) = BrepCurveSampling.Sample(curve, count)
      Dim n As Vector3d = BrepCurveSampling.NewellNormal(pts)
      If Not n.Unitize() Then Return sums
      For i As Integer = 1 To pts.Count - 2
        Dim a As Point3d = pts(0), b As Point3d = pts(i), c As Point3d = pts(i + 1)
        sums.Add(a, b, c, False, Vector3d.CrossProduct(b - a, c - a) * n / 2)
      Next
      Return sums
    End Function
  End Class

  ''' <summary>What area and volume properties share: the moments from the sums, and their errors from a coarser run.</summary>
  Public MustInherit Class MassPropertiesBase
    Friend m_fine, m_coarse As MassSums

    Friend Sub New(fine As MassSums, coarse As MassSums)
      m_fine = fine : m_coarse = coarse
    End Sub

    ''' <summary>Leaves the moments not asked for at zero, as the flagged Compute overloads do.</summary>
    Friend Sub Keep(firstMoments As Boolean, secondMoments As Boolean, productMoments As Boolean)
      m_fine = m_fine.Only(firstMoments, secondMoments, productMoments)
      m_coarse = m_coarse.Only(firstMoments, secondMoments, productMoments)
    End Sub

    Friend ReadOnly Property Mass As Double
      Get
        Return m_fine.Mass
      End Get
    End Property

    Friend ReadOnly Property MassError As Double
      Get
        Return Math.Abs(m_fine.Mass - m_coarse.Mass)
      End Get
    End Property

    Private Shared Function Err(a As Vector3d, b As Vector3d) As Vector3d
      Return New Vector3d(Math.Abs(a.X - b.X), Math.Abs(a.Y - b.Y), Math.Abs(a.Z - b.Z))
    End Function

    Private Shared Function CentroidOf(s As MassSums) As Point3d
      Return If(s.Mass = 0, Point3d.Origin, New Point3d(s.First / s.Mass))
    End Function

    Private Shared Function WorldSecond(s As MassSums) As Vector3d
      Return New Vector3d(s.S(0), s.S(1), s.S(2))
    End Function

    Private Shared Function WorldProduct(s As MassSums) As Vector3d
      Return New Vector3d(s.S(3), s.S(4), s.S(5))
    End Function

    Private Shared Function CentroidSecond(s As MassSums) As Vector3d
      Dim c As Point3d = CentroidOf(s)
      Return New Vector3d(s.S(0) - s.Mass * c.X * c.X, s.S(1) - s.Mass * c.Y * c.Y, s.S(2) - s.Mass * c.Z * c.Z)
    End Function

    Private Shared Function Inertia(second As Vector3d) As Vector3d
      Return New Vector3d(second.Y + second.Z, second.X + second.Z, second.X + second.Y)
    End Function

    Private Shared Function Gyration(inertia As Vector3d, mass As Double) As Vector3d
      If mass = 0 Then Return Vector3d.Zero
      Return New Vector3d(Math.Sqrt(Math.Abs(inertia.X / mass)), Math.Sqrt(Math.Abs(inertia.Y / mass)), Math.Sqrt(Math.Abs(inertia.Z / mass)))
    End Function

    Friend ReadOnly Property SumsCentroid As Point3d
      Get
        Return CentroidOf(m_fine)
      End Get
    End Property

    Friend ReadOnly Property SumsCentroidError As Vector3d
      Get
        Return Err(CentroidOf(m_fine) - Point3d.Origin, CentroidOf(m_coarse) - Point3d.Origin)
      End Get
    End Property

    Public ReadOnly Property WorldCoordinatesFirstMoments As Vector3d
      Get
        Return m_fine.First
      End Get
    End Property

    Public ReadOnly Property WorldCoordinatesSecondMoments As Vector3d
      Get
        Return WorldSecond(m_fine)
      End Get
    End Property

    Public ReadOnly Property WorldCoordinatesSecondMomentsError As Vector3d
      Get
        Return Err(WorldSecond(m_fine), WorldSecond(m_coarse))
      End Get
    End Property

    Public ReadOnly Property WorldCoordinatesProductMoments As Vector3d
      Get
        Return WorldProduct(m_fine)
      End Get
    End Property

    Public ReadOnly Property WorldCoordinatesMomentsOfInertia As Vector3d
      Get
        Return Inertia(WorldSecond(m_fine))
      End Get
    End Property

    Public ReadOnly Property WorldCoordinatesMomentsOfInertiaError As Vector3d
      Get
        Return Err(Inertia(WorldSecond(m_fine)), Inertia(WorldSecond(m_coarse)))
      End Get
    End Property

    Public ReadOnly Property WorldCoordinatesRadiiOfGyration As Vector3d
      Get
        Return Gyration(Inertia(WorldSecond(m_fine)), m_fine.Mass)
      End Get
    End Property

    Public ReadOnly Property CentroidCoordinatesSecondMoments As Vector3d
      Get
        Return CentroidSecond(m_fine)
      End Get
    End Property

    Public ReadOnly Property CentroidCoordinatesSecondMomentsError As Vector3d
      Get
        Return Err(CentroidSecond(m_fine), CentroidSecond(m_coarse))
      End Get
    End Property

    Public ReadOnly Property CentroidCoordinatesMomentsOfInertia As Vector3d
      Get
        Return Inertia(CentroidSecond(m_fine))
      End Get
    End Property

    Public ReadOnly Property CentroidCoordinatesMomentsOfInertiaError As Vector3d
      Get
        Return Err(Inertia(CentroidSecond(m_fine)), Inertia(CentroidSecond(m_coarse)))
      End Get
    End Property

    Public ReadOnly Property CentroidCoordinatesRadiiOfGyration As Vector3d
      Get
        Return Gyration(Inertia(CentroidSecond(m_fine)), m_fine.Mass)
      End Get
    End Property
  End Class

  Partial Public Class AreaMassProperties
    Inherits MassPropertiesBase

    Friend Sub New(fine As MassSums, coarse As MassSums)
      MyBase.New(fine, coarse)
    End Sub

    Public ReadOnly Property Area As Double
      Get
        Return Mass
      End Get
    End Property

    Public ReadOnly Property AreaError As Double
      Get
        Return MassError
      End Get
    End Property

    Public ReadOnly Property Centroid As Point3d
      Get
        Return SumsCentroid
      End Get
    End Property

    Public ReadOnly Property CentroidError As Vector3d
      Get
        Return SumsCentroidError
      End Get
    End Property

    Public Shared Function Compute(brep As Brep) As AreaMassProperties
      If brep Is Nothing Then Return Nothing
      Dim best As MassSums = Nothing, fine As MassSums = Nothing
      MassSums.OfBrep(brep, False, best, fine)
      Return New AreaMassProperties(best, fine)
    End Function

    Public Shared Function Compute(brep As Brep, area As Boolean, firstMoments As Boolean, secondMoments As Boolean, productMoments As Boolean) As AreaMassProperties
      Dim amp As AreaMassProperties = Compute(brep)
      amp?.Keep(firstMoments, secondMoments, productMoments)
      Return amp
    End Function

    ''' <summary>Exact over the mesh's flat faces, so the errors are zero.</summary>
    Public Shared Function Compute(mesh As Mesh) As AreaMassProperties
      If mesh Is Nothing Then Return Nothing
      Return New AreaMassProperties(MassSums.OfMesh(mesh, False), MassSums.OfMesh(mesh, False))
    End Function

    Public Shared Function Compute(mesh As Mesh, area As Boolean, firstMoments As Boolean, secondMoments As Boolean, productMoments As Boolean) As AreaMassProperties
      Dim amp As AreaMassProperties = Compute(mesh)
      amp?.Keep(firstMoments, secondMoments, productMoments)
      Return amp
    End Function

    Public Shared Function Compute(surface As Surface) As AreaMassProperties
      If surface Is Nothing Then Return Nothing
      Return Compute(Brep.CreateFromSurface(surface))
    End Function

    ''' <summary>The region inside a closed planar curve; Nothing when the curve is open or not planar.</summary>
    Public Shared Function Compute(closedPlanarCurve As Curve, tolerance As Double) As AreaMassProperties
      If closedPlanarCurve Is Nothing Then Return Nothing
      If tolerance <= 0 Then tolerance = Brep.DefaultTolerance
      Dim pts As List(Of Point3d) = BrepCurveSampling.Sample(closedPlanarCurve, 480)
      If pts(0).DistanceTo(pts(pts.Count - 1)) > tolerance Then Return Nothing
      Dim pl As Plane, dev As Double
      If Plane.FitPlaneToPoints(pts, pl, dev) <> PlaneFitResult.Success OrElse dev > tolerance Then Return Nothing
      Return New AreaMassProperties(MassSums.OfCurve(closedPlanarCurve, 480), MassSums.OfCurve(closedPlanarCurve, 240))
    End Function

    Public Shared Function Compute(closedPlanarCurve As Curve) As AreaMassProperties
      Return Compute(closedPlanarCurve, Brep.DefaultTolerance)
    End Function

    ''' <summary>The regions inside closed planar curves, added up; Nothing unless every curve is closed and planar. The moment flags are accepted and ignored.</summary>
    Public Shared Function Compute(curves As IEnumerable(Of Curve), area As Boolean, firstMoments As Boolean, secondMoments As Boolean, productMoments As Boolean) As AreaMassProperties
      Dim fine As New MassSums(), coarse As New MassSums()
      For Each crv As Curve In curves
        Dim one As AreaMassProperties = Compute(crv)
        If one Is Nothing Then Return Nothing
        fine.Add(one.m_fine)
        coarse.Add(one.m_coarse)
      Next
      Return New AreaMassProperties(fine, coarse)
    End Function

  End Class

  Public Class VolumeMassProperties
    Inherits MassPropertiesBase

    Friend Sub New(fine As MassSums, coarse As MassSums)
      MyBase.New(fine, coarse)
    End Sub

    Public ReadOnly Property Volume As Double
      Get
        Return Mass
      End Get
    End Property

    Public ReadOnly Property VolumeError As Double
      Get
        Return MassError
      End Get
    End Property

    Public ReadOnly Property Centroid As Point3d
      Get
        Return SumsCentroid
      End Get
    End Property

    Public ReadOnly Property CentroidError As Vector3d
      Get
        Return SumsCentroidError
      End Get
    End Property

    ''' <summary>By the divergence theorem over the faces' tessellation (an open Brep counts as closed through the origin).</summary>
    Public Shared Function Compute(brep As Brep) As VolumeMassProperties
      If brep Is Nothing Then Return Nothing
      Dim best As MassSums = Nothing, fine As MassSums = Nothing
      MassSums.OfBrep(brep, True, best, fine)
      Return New VolumeMassProperties(best, fine)
    End Function

    ''' <summary>By the divergence theorem over the mesh's faces (an open mesh counts as closed through the origin).</summary>
    Public Shared Function Compute(mesh As Mesh) As VolumeMassProperties
      If mesh Is Nothing Then Return Nothing
      Return New VolumeMassProperties(MassSums.OfMesh(mesh, True), MassSums.OfMesh(mesh, True))
    End Function

    Public Shared Function Compute(mesh As Mesh, volume As Boolean, firstMoments As Boolean, secondMoments As Boolean, productMoments As Boolean) As VolumeMassProperties
      Dim vmp As VolumeMassProperties = Compute(mesh)
      vmp?.Keep(firstMoments, secondMoments, productMoments)
      Return vmp
    End Function

    Public Shared Function Compute(brep As Brep, volume As Boolean, firstMoments As Boolean, secondMoments As Boolean, productMoments As Boolean) As VolumeMassProperties
      Dim vmp As VolumeMassProperties = Compute(brep)
      vmp?.Keep(firstMoments, secondMoments, productMoments)
      Return vmp
    End Function
  End Class
End Namespace
