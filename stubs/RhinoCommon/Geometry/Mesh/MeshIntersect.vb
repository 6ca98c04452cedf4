' Stand-in for RhinoCommon (host of Surface Components): mesh intersections with rays, planes, polylines and other meshes.
' Quads are taken as the two triangles A-B-C and A-C-D, except by MeshPlane which cuts each face as a polygon.
' MeshMeshAccurate uses the tolerance only to join the pieces of its polylines.
Imports Rhino.Geometry

Namespace Rhino.Geometry.Intersect
  Partial Public Class Intersection
    ''' <summary>The factor the host applies to the document tolerance for mesh intersections.</summary>
    Public Const MeshIntersectionsTolerancesCoefficient As Double = 0.1

    ''' <summary>The ray parameter of the first hit (in units of the ray's direction), or -1 on a miss.</summary>
    Public Shared Function MeshRay(mesh As Mesh, ray As Ray3d) As Double
      Dim best As Double = Double.MaxValue
      For Each tri In mesh.AllTriangles()
        Dim t As Double = Mesh.RayTriangle(ray.Position, ray.Direction, tri.Item2(0), tri.Item2(1), tri.Item2(2))
        If Not Double.IsNaN(t) AndAlso t >= 0 AndAlso t < best Then best = t
      Next
      Return If(best = Double.MaxValue, -1.0, best)
    End Function

    ''' <summary>Where the polyline crosses the mesh, in order along the polyline, with the face of each point; a point on an edge between faces counts once.</summary>
    Public Shared Function MeshPolyline(mesh As Mesh, curve As PolylineCurve, ByRef faceIds As Integer()) As Point3d()
      Dim pl As Polyline = curve.ToPolyline()
      Dim hits As New List(Of Tuple(Of Double, Point3d, Integer))
      For i As Integer = 0 To pl.Count - 2
        Dim a As Point3d = pl(i), d As Vector3d = pl(i + 1) - pl(i)
        For Each tri In mesh.AllTriangles()
          Dim t As Double = Mesh.RayTriangle(a, d, tri.Item2(0), tri.Item2(1), tri.Item2(2))
          If Double.IsNaN(t) OrElse t < 0 OrElse t > 1 Then Continue For
          Dim p As Point3d = a + d * t
          If Not hits.Any(Function(h) h.Item2.DistanceTo(p) <= 1.0E-9) Then hits.Add(Tuple.Create(i + t, p, tri.Item1))
        Next
      Next
      hits.Sort(Function(x, y) x.Item1.CompareTo(y.Item1))
      faceIds = hits.Select(Function(h) h.Item3).ToArray()
      Return hits.Select(Function(h) h.Item2).ToArray()
    End Function

    ''' <summary>The section polylines: each face is cut where its boundary changes side (points on the plane count as above), and the cuts are chained through shared topology edges.</summary>
    Public Shared Function MeshPlane(mesh As Mesh, plane As Plane) As Polyline()
      Dim count As Integer
      Dim tv As Integer() = mesh.TopologyVertexMap(count)
      Dim pointOf As New Dictionary(Of Long, Point3d)
      Dim links As New Dictionary(Of Long, List(Of Long))
      For i As Integer = 0 To mesh.F.Count - 1
        Dim c As Integer() = mesh.Corners(mesh.F(i))
        Dim cuts As New List(Of Long)
        For k As Integer = 0 To c.Length - 1
          Dim a As Integer = c(k), b As Integer = c((k + 1) Mod c.Length)
          Dim da As Double = plane.DistanceTo(mesh.V(a)), db As Double = plane.DistanceTo(mesh.V(b))
          If (da >= 0) = (db >= 0) Then Continue For
          Dim key As Long = EdgeKey(tv(a), tv(b))
          If Not pointOf.ContainsKey(key) Then pointOf(key) = mesh.V(a) + (mesh.V(b) - mesh.V(a)) * (da / (da - db))
          cuts.Add(key)
        Next
        For k As Integer = 0 To cuts.Count - 2 Step 2
          Link(links, cuts(k), cuts(k + 1))
        Next
      Next
      Return Chain(links, pointOf).ToArray()
    End Function

    ''' <summary>As MeshPlane; the cache and tolerance are accepted and not used.</summary>
    Public Shared Function MeshPlane(mesh As Mesh, intersectionCache As MeshIntersectionCache, plane As Plane, tolerance As Double) As Polyline()
      Return MeshPlane(mesh, plane)
    End Function

    Friend Shared Function EdgeKey(a As Integer, b As Integer) As Long
      Return CLng(Math.Min(a, b)) * Integer.MaxValue + Math.Max(a, b)
    End Function

    Private Shared Sub Link(links As Dictionary(Of Long, List(Of Long)), a As Long, b As Long)
      If a = b Then Return
      If Not links.ContainsKey(a) Then links(a) = New List(Of Long)
      If Not links.ContainsKey(b) Then links(b) = New List(Of Long)
      links(a).Add(b) : links(b).Add(a)
    End Sub

    ''' <summary>Walks the links into polylines: open chains from their ends first, then closed loops (closed by repeating the first point).</summary>
    Friend Shared Function Chain(links As Dictionary(Of Long, List(Of Long)), pointOf As Dictionary(Of Long, Point3d)) As List(Of Polyline)
      Dim result As New List(Of Polyline)
      Dim used As New HashSet(Of Long)
      Dim starts As IEnumerable(Of Long) = links.Keys.Where(Function(k) links(k).Count <> 2).Concat(links.Keys.ToList())
      For Each s As Long In starts.ToList()
        If used.Contains(s) Then Continue For
        Dim pl As New Polyline()
        Dim cur As Long = s, prev As Long = Long.MinValue
        Do
          used.Add(cur)
          pl.Add(pointOf(cur))
          Dim nxt As Long = Long.MinValue
          For Each n As Long In links(cur)
            If n <> prev AndAlso (Not used.Contains(n) OrElse (n = s AndAlso pl.Count > 2)) Then nxt = n : Exit For
          Next
          If nxt = Long.MinValue Then Exit Do
          If nxt = s Then pl.Add(pointOf(s)) : Exit Do
          prev = cur : cur = nxt
        Loop
        If pl.Count > 1 Then result.Add(pl)
      Next
      Return result
    End Function

    ''' <summary>Where triangle p crosses triangle q: False when they miss or lie in one plane.</summary>
    Friend Shared Function TriangleTriangle(p As Point3d(), q As Point3d(), ByRef s0 As Point3d, ByRef s1 As Point3d) As Boolean
      Dim np As Vector3d = Vector3d.CrossProduct(p(1) - p(0), p(2) - p(0))
      Dim nq As Vector3d = Vector3d.CrossProduct(q(1) - q(0), q(2) - q(0))
      Dim dir As Vector3d = Vector3d.CrossProduct(np, nq)
      If dir.Length <= 1.0E-12 * np.Length * nq.Length Then Return False
      Dim a0, a1, b0, b1 As Point3d
      If Not CutByPlane(p, q(0), nq, a0, a1) OrElse Not CutByPlane(q, p(0), np, b0, b1) Then Return False
      Dim ta0 As Double = (a0 - Point3d.Origin) * dir, ta1 As Double = (a1 - Point3d.Origin) * dir
      Dim tb0 As Double = (b0 - Point3d.Origin) * dir, tb1 As Double = (b1 - Point3d.Origin) * dir
      If ta0 > ta1 Then Swap(a0, a1) : Swap(ta0, ta1)
      If tb0 > tb1 Then Swap(b0, b1) : Swap(tb0, tb1)
      Dim lo As Double = Math.Max(ta0, tb0), hi As Double = Math.Min(ta1, tb1)
      If hi - lo <= 1.0E-12 * dir.Length Then Return False
      s0 = If(ta0 >= tb0, a0, b0)
      s1 = If(ta1 <= tb1, a1, b1)
      Return True
    End Function

    Private Shared Sub Swap(Of T)(ByRef a As T, ByRef b As T)
      Dim x As T = a : a = b : b = x
    End Sub

    ''' <summary>The segment where a plane (through o with normal n) crosses triangle t.</summary>
    Private Shared Function CutByPlane(t As Point3d(), o As Point3d, n As Vector3d, ByRef s0 As Point3d, ByRef s1 As Point3d) As Boolean
      Dim d As Double() = t.Select(Function(x) (x - o) * n).ToArray()
      Dim pts As New List(Of Point3d)
      For k As Integer = 0 To 2
        Dim a As Integer = k, b As Integer = (k + 1) Mod 3
        If d(a) = 0 Then pts.Add(t(a))
        If (d(a) < 0 AndAlso d(b) > 0) OrElse (d(a) > 0 AndAlso d(b) < 0) Then pts.Add(t(a) + (t(b) - t(a)) * (d(a) / (d(a) - d(b))))
      Next
      If pts.Count < 2 Then Return False
      s0 = pts(0) : s1 = pts(pts.Count - 1)
      Return True
    End Function

    ''' <summary>The polylines where the meshes cross: the triangles' crossing segments, joined end to end within tolerance.</summary>
    Public Shared Function MeshMeshAccurate(meshA As Mesh, meshB As Mesh, tolerance As Double) As Polyline()
      Dim segs As New List(Of Point3d())
      Dim trisB = meshB.AllTriangles().ToList()
      For Each ta In meshA.AllTriangles()
        Dim boxA As New BoundingBox(ta.Item2)
        For Each tb In trisB
          Dim boxB As New BoundingBox(tb.Item2)
          If boxA.Max.X < boxB.Min.X OrElse boxB.Max.X < boxA.Min.X OrElse boxA.Max.Y < boxB.Min.Y OrElse boxB.Max.Y < boxA.Min.Y OrElse boxA.Max.Z < boxB.Min.Z OrElse boxB.Max.Z < boxA.Min.Z Then Continue For
          Dim s0, s1 As Point3d
          If TriangleTriangle(ta.Item2, tb.Item2, s0, s1) AndAlso s0.DistanceTo(s1) > tolerance * 0.01 Then segs.Add({s0, s1})
        Next
      Next
      Return JoinSegments(segs, Math.Max(tolerance, 1.0E-9)).ToArray()
    End Function

    Public Shared Function MeshMeshFast(meshA As Mesh, meshB As Mesh) As Line()
      Return MeshMeshAccurate(meshA, meshB, 0.001).SelectMany(Function(pl) Enumerable.Range(0, pl.Count - 1).Select(Function(i) New Line(pl(i), pl(i + 1)))).ToArray()
    End Function

    ''' <summary>Snaps segment ends lying within tolerance onto one node, chains the nodes and drops points collinear with their neighbours.</summary>
    Friend Shared Function JoinSegments(segs As List(Of Point3d()), tolerance As Double) As List(Of Polyline)
      Dim nodes As New List(Of Point3d)
      Dim nodeOf = Function(p As Point3d) As Integer
                     For i As Integer = 0 To nodes.Count - 1
                       If nodes(i).DistanceTo(p) <= tolerance Then Return i
                     Next
                     nodes.Add(p)
                     Return nodes.Count - 1
                   End Function
      Dim links As New Dictionary(Of Long, List(Of Long))
      Dim seen As New HashSet(Of Long)
      For Each s As Point3d() In segs
        Dim a As Integer = nodeOf(s(0)), b As Integer = nodeOf(s(1))
        If a <> b AndAlso seen.Add(EdgeKey(a, b)) Then Link(links, a, b)
      Next
      Dim pointOf As New Dictionary(Of Long, Point3d)
      For i As Integer = 0 To nodes.Count - 1
        pointOf(i) = nodes(i)
      Next
      Dim result As List(Of Polyline) = Chain(links, pointOf)
      For Each pl As Polyline In result
        Dim closed As Boolean = pl.Count > 3 AndAlso pl(0) = pl(pl.Count - 1)
        Dim i As Integer = 1
        While i < pl.Count - 1
          If Collinear(pl(i - 1), pl(i), pl(i + 1)) Then pl.RemoveAt(i) Else i += 1
        End While
        If closed AndAlso pl.Count > 4 AndAlso Collinear(pl(pl.Count - 2), pl(0), pl(1)) Then
          pl.RemoveAt(0)
          pl(pl.Count - 1) = pl(0)
        End If
      Next
      Return result
    End Function

    Private Shared Function Collinear(a As Point3d, b As Point3d, c As Point3d) As Boolean
      Dim u As Vector3d = b - a, v As Vector3d = c - b
      Return Vector3d.CrossProduct(u, v).Length <= 1.0E-9 * u.Length * v.Length AndAlso u * v > 0
    End Function
  End Class
End Namespace
