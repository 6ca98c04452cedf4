' Stand-in for RhinoCommon (host of Surface Components): the Brep side of intersections and booleans: tessellated faces with their UV (stitched, so faces that share an edge share its points), and Breps of planar faces built from CSG polygons (a vertex that every face boundary through it runs straight through is dropped).
Namespace Rhino.Geometry
  Friend NotInheritable Class BrepOpsCore
    Private Sub New()
    End Sub

    ''' <summary>UV divisions of curved faces for every operation here (a sphere's volume within about 5e-4 relative).</summary>
    Friend Const Divisions As Integer = 128

    Friend NotInheritable Class TessTri
      Public P As Point3d()
      Public UV As Point2d()
      Public Face As BrepFace
    End Class

    Friend Shared Function Tessellate(brep As Brep, divisions As Integer) As List(Of TessTri)
      Dim r As New List(Of TessTri)
      Dim faces As List(Of FaceTessellation) = BrepTessellation.StitchedFaces(brep, divisions)
      For fi As Integer = 0 To faces.Count - 1
        Dim t As FaceTessellation = faces(fi), f As BrepFace = brep.Faces(fi)
        For Each ids As Integer() In t.Triangles
          r.Add(New TessTri With {.P = {t.Points(ids(0)), t.Points(ids(1)), t.Points(ids(2))}, .UV = {t.UV(ids(0)), t.UV(ids(1)), t.UV(ids(2))}, .Face = f})
        Next
      Next
      Return r
    End Function

    Friend Shared Function Polygons(brep As Brep, divisions As Integer) As List(Of Point3d())
      Dim r As New List(Of Point3d())
      For Each t As TessTri In Tessellate(brep, divisions)
        r.Add(t.P)
      Next
      Return r
    End Function

    ''' <summary>One Brep per connected piece of the polygons.</summary>
    Friend Shared Function Pieces(polys As List(Of Point3d()), tolerance As Double) As List(Of Brep)
      Dim r As New List(Of Brep)
      For Each g As List(Of Point3d()) In BspCsg.Components(polys, tolerance)
        Dim b As Brep = FromPolygons(g)
        If b IsNot Nothing AndAlso b.Faces.Count > 0 Then r.Add(b)
      Next
      Return r
    End Function

    ''' <summary>
    ''' A Brep of planar faces from planar polygons wound outward: vertices are merged, T-junctions mended, coplanar
    ''' neighbours merged into one face (outer loop and holes), and edges shared by the two faces they border.
    ''' </summary>
    Friend Shared Function FromPolygons(polys As List(Of Point3d())) As Brep
      Return Build(Weld(polys))
    End Function

    ''' <summary>Polygons as loops of merged vertex indices, T-junctions mended; Source is each loop's polygon index.</summary>
    Friend NotInheritable Class Welded
      Public Verts As New List(Of Point3d)
      Public Loops As New List(Of List(Of Integer))
      Public Normals As New List(Of Vector3d)
      Public Source As New List(Of Integer)
      Public Tol As Double
      Public Grid As PointGrid
      Public Function Vid(p As Point3d) As Integer
        Dim j As Integer = Grid.Find(p, Verts)
        If j >= 0 Then Return j
        Verts.Add(p)
        Grid.Add(p, Verts.Count - 1)
        Return Verts.Count - 1
      End Function
    End Class

    Friend Shared Function Weld(polys As List(Of Point3d())) As Welded
      ' Merge vertices.
      Dim scale As Double = 1.0
      For Each p As Point3d() In polys
        For Each q As Point3d In p
          scale = Math.Max(scale, Math.Max(Math.Abs(q.X), Math.Max(Math.Abs(q.Y), Math.Abs(q.Z))))
        Next
      Next
      ' within the BSP's own epsilon: a wider one joined cut points that the BSP keeps apart near a sliver's sharp corner
      ' (a cap's rim triangles cut by another solid's facet planes) and left cracks between the sides that hold them
      Dim w As New Welded With {.Tol = 0.0000001 * scale}
      w.Grid = New PointGrid(w.Tol)
      Dim tol As Double = w.Tol, verts As List(Of Point3d) = w.Verts, loops As List(Of List(Of Integer)) = w.Loops
      For pi As Integer = 0 To polys.Count - 1
        Dim p As Point3d() = polys(pi)
        Dim l As New List(Of Integer)
        For Each q As Point3d In p
          Dim i As Integer = w.Vid(q)
          If l.Count = 0 OrElse l(l.Count - 1) <> i Then l.Add(i)
        Next
        While l.Count > 1 AndAlso l(0) = l(l.Count - 1)
          l.RemoveAt(l.Count - 1)
        End While
        If l.Count < 3 Then Continue For
        Dim n As Vector3d = BrepCurveSampling.NewellNormal(p)
        If n.Length <= tol * tol Then Continue For
        n.Unitize()
        loops.Add(l) : w.Normals.Add(n) : w.Source.Add(pi)
      Next
      ' Mend T-junctions: put on each side every vertex lying inside it (vertices found through a grid of cells a mean side long).
      Dim h As Double = 0, sideCount As Integer = 0
      For Each l As List(Of Integer) In loops
        For k As Integer = 0 To l.Count - 1
          h += verts(l(k)).DistanceTo(verts(l((k + 1) Mod l.Count))) : sideCount += 1
        Next
      Next
      Dim near As New PointGrid(Math.Max(h / Math.Max(sideCount, 1), 1000 * tol))
      For vi As Integer = 0 To verts.Count - 1
        near.Add(verts(vi), vi)
      Next
      For li As Integer = 0 To loops.Count - 1
        Dim l As List(Of Integer) = loops(li)
        Dim mended As New List(Of Integer)
        For k As Integer = 0 To l.Count - 1
          Dim a As Point3d = verts(l(k)), b As Point3d = verts(l((k + 1) Mod l.Count))
          mended.Add(l(k))
          Dim d As Vector3d = b - a
          Dim len2 As Double = d * d
          Dim inner As New List(Of KeyValuePair(Of Double, Integer))
          Dim lo As New Point3d(Math.Min(a.X, b.X) - tol, Math.Min(a.Y, b.Y) - tol, Math.Min(a.Z, b.Z) - tol)
          Dim hi As New Point3d(Math.Max(a.X, b.X) + tol, Math.Max(a.Y, b.Y) + tol, Math.Max(a.Z, b.Z) + tol)
          For Each vi As Integer In near.InBox(lo, hi)
            Dim v As Point3d = verts(vi)
            If v.X < lo.X OrElse v.X > hi.X OrElse v.Y < lo.Y OrElse v.Y > hi.Y OrElse v.Z < lo.Z OrElse v.Z > hi.Z Then Continue For
            If vi = l(k) OrElse vi = l((k + 1) Mod l.Count) Then Continue For
            Dim s As Double = ((v - a) * d) / len2
            If s <= 0 OrElse s >= 1 Then Continue For
            If (a + s * d).DistanceTo(v) <= tol Then inner.Add(New KeyValuePair(Of Double, Integer)(s, vi))
          Next
          inner.Sort(Function(x, y) x.Key.CompareTo(y.Key))
          For Each kv In inner
            mended.Add(kv.Value)
          Next
        Next
        loops(li) = mended
      Next
      Return w
    End Function

    Private Shared Function Build(wd As Welded) As Brep
      Dim tol As Double = wd.Tol, verts As List(Of Point3d) = wd.Verts, loops As List(Of List(Of Integer)) = wd.Loops, normals As List(Of Vector3d) = wd.Normals
      Dim vid As Func(Of Point3d, Integer) = AddressOf wd.Vid
      ' Group coplanar polygons joined by a shared side.
      Dim sets As New DisjointSets(loops.Count)
      Dim sides As New Dictionary(Of Long, List(Of Integer))
      For li As Integer = 0 To loops.Count - 1
        Dim l As List(Of Integer) = loops(li)
        For k As Integer = 0 To l.Count - 1
          Dim key As Long = SideKey(l(k), l((k + 1) Mod l.Count))
          If Not sides.ContainsKey(key) Then sides(key) = New List(Of Integer)
          sides(key).Add(li)
        Next
      Next
      For li As Integer = 0 To loops.Count - 1
        Dim l As List(Of Integer) = loops(li)
        Dim w As Double = normals(li) * New Vector3d(verts(l(0)))
        For k As Integer = 0 To l.Count - 1
          Dim others As List(Of Integer) = Nothing
          If Not sides.TryGetValue(SideKey(l((k + 1) Mod l.Count), l(k)), others) Then Continue For
          For Each o As Integer In others
            If normals(o) * normals(li) > 1 - 0.000000001 AndAlso Math.Abs(normals(li) * New Vector3d(verts(loops(o)(0))) - w) <= tol Then
              sets.Union(o, li)
            End If
          Next
        Next
      Next
      Dim groups As New Dictionary(Of Integer, List(Of Integer))
      For li As Integer = 0 To loops.Count - 1
        Dim r As Integer = sets.Find(li)
        If Not groups.ContainsKey(r) Then groups(r) = New List(Of Integer)
        groups(r).Add(li)
      Next
      ' One face per group: its boundary is the sides not cancelled by a reverse side in the group.
      Dim brep As New Brep()
      Dim boundaries As New List(Of List(Of List(Of Integer))), faceNormals As New List(Of Vector3d)
      For Each g As List(Of Integer) In groups.Values
        Dim count As New Dictionary(Of Long, Integer)
        For Each li As Integer In g
          Dim l As List(Of Integer) = loops(li)
          For k As Integer = 0 To l.Count - 1
            Dim key As Long = SideKey(l(k), l((k + 1) Mod l.Count))
            count(key) = If(count.ContainsKey(key), count(key), 0) + 1
          Next
        Next
        Dim nextOf As New Dictionary(Of Integer, List(Of Integer))
        For Each li As Integer In g
          Dim l As List(Of Integer) = loops(li)
          For k As Integer = 0 To l.Count - 1
            Dim a As Integer = l(k), b As Integer = l((k + 1) Mod l.Count)
            Dim back As Integer = 0
            If count.TryGetValue(SideKey(b, a), back) AndAlso back > 0 Then
              count(SideKey(b, a)) = back - 1
              count(SideKey(a, b)) -= 1
              Continue For
            End If
            If count(SideKey(a, b)) <= 0 Then Continue For
            If Not nextOf.ContainsKey(a) Then nextOf(a) = New List(Of Integer)
            nextOf(a).Add(b)
          Next
        Next
        Dim boundary As New List(Of List(Of Integer))
        For Each start As Integer In nextOf.Keys.ToList()
          While nextOf(start).Count > 0
            Dim lp As New List(Of Integer) From {start}
            Dim cur As Integer = start
            Do
              Dim lst As List(Of Integer) = Nothing
              If Not nextOf.TryGetValue(cur, lst) OrElse lst.Count = 0 Then Exit Do
              Dim nx As Integer = lst(0)
              lst.RemoveAt(0)
              If nx = start Then Exit Do
              lp.Add(nx)
              cur = nx
            Loop
            If lp.Count >= 3 Then boundary.Add(lp)
          End While
        Next
        If boundary.Count = 0 Then Continue For
        boundaries.Add(boundary) : faceNormals.Add(normals(g(0)))
      Next
      ' A vertex that every boundary through it runs straight through (a T-junction mended on the polygons) is no corner.
      Dim corner As New HashSet(Of Integer)
      For Each boundary As List(Of List(Of Integer)) In boundaries
        For Each lp As List(Of Integer) In boundary
          For k As Integer = 0 To lp.Count - 1
            Dim p As Point3d = verts(lp((k + lp.Count - 1) Mod lp.Count)), q As Point3d = verts(lp((k + 1) Mod lp.Count)), v As Point3d = verts(lp(k))
            If (v - p) * (q - v) <= 0 OrElse v.DistanceTo(BrepCurveSampling.ClosestOnSegment(v, p, q)) > tol Then corner.Add(lp(k))
          Next
        Next
      Next
      For fi As Integer = 0 To boundaries.Count - 1
        For Each lp As List(Of Integer) In boundaries(fi)
          lp.RemoveAll(Function(i) Not corner.Contains(i))
        Next
        boundaries(fi).RemoveAll(Function(lp) lp.Count < 3)
        If boundaries(fi).Count > 0 Then AddPlanarFace(brep, boundaries(fi), faceNormals(fi), verts)
      Next
      ' Share edges between the two faces whose sides run between the same two vertices.
      Dim firstEdge As New Dictionary(Of Long, BrepEdge)
      Dim removed As New HashSet(Of BrepEdge)
      For Each e As BrepEdge In brep.Edges
        Dim key As Long = SideKey(Math.Min(vid(e.PointAtStart), vid(e.PointAtEnd)), Math.Max(vid(e.PointAtStart), vid(e.PointAtEnd)))
        Dim a As BrepEdge = Nothing
        If firstEdge.TryGetValue(key, a) AndAlso a.TrimList.Count = 1 Then
          Dim sameDir As Boolean = a.PointAtStart.DistanceTo(e.PointAtStart) < a.PointAtStart.DistanceTo(e.PointAtEnd)
          For Each t As BrepTrim In e.TrimList
            t.m_edge = a
            If Not sameDir Then t.IsReversed = Not t.IsReversed
            a.TrimList.Add(t)
          Next
          removed.Add(e)
        Else
          firstEdge(key) = e
        End If
      Next
      brep.Edges.Items.RemoveAll(Function(e) removed.Contains(e))
      ' Vertices at the merged points the edges end on.
      Dim vertexOf As New Dictionary(Of Integer, BrepVertex)
      For Each e As BrepEdge In brep.Edges
        For Each atStart As Boolean In {True, False}
          Dim i As Integer = vid(If(atStart, e.PointAtStart, e.PointAtEnd))
          Dim v As BrepVertex = Nothing
          If Not vertexOf.TryGetValue(i, v) Then
            v = New BrepVertex(brep, verts(i))
            brep.Vertices.Items.Add(v)
            vertexOf(i) = v
          End If
          If atStart Then e.StartVertex = v Else e.EndVertex = v
          If Not v.EdgeList.Contains(e) Then v.EdgeList.Add(e)
        Next
      Next
      Return brep
    End Function

    ''' <summary>Points hashed in cells of the tolerance, so a point within tolerance of one already added is found.</summary>
    Friend NotInheritable Class PointGrid
      Private ReadOnly m_tol As Double
      Private ReadOnly m_cells As New Dictionary(Of Long, List(Of Integer))
      Public Sub New(tolerance As Double)
        m_tol = Math.Max(tolerance, 1.0E-12)
      End Sub
      Private Function Key(cx As Long, cy As Long, cz As Long) As Long
        Return BspCsg.CellKey(cx, cy, cz)
      End Function
      Public Function Find(p As Point3d, pts As List(Of Point3d)) As Integer
        Dim cx As Long = CLng(Math.Floor(p.X / m_tol)), cy As Long = CLng(Math.Floor(p.Y / m_tol)), cz As Long = CLng(Math.Floor(p.Z / m_tol))
        ' Its own cell first, where a repeated point is.
        Dim own As List(Of Integer) = Nothing
        If m_cells.TryGetValue(Key(cx, cy, cz), own) Then
          For Each j As Integer In own
            If pts(j).DistanceTo(p) <= m_tol Then Return j
          Next
        End If
        For dx As Long = -1 To 1
          For dy As Long = -1 To 1
            For dz As Long = -1 To 1
              Dim l As List(Of Integer) = Nothing
              If m_cells.TryGetValue(Key(cx + dx, cy + dy, cz + dz), l) Then
                For Each j As Integer In l
                  If pts(j).DistanceTo(p) <= m_tol Then Return j
                Next
              End If
            Next
          Next
        Next
        Return -1
      End Function
      ''' <summary>The indices added in the cells that the box from lo to hi meets.</summary>
      Public Iterator Function InBox(lo As Point3d, hi As Point3d) As IEnumerable(Of Integer)
        For cx As Long = CLng(Math.Floor(lo.X / m_tol)) To CLng(Math.Floor(hi.X / m_tol))
          For cy As Long = CLng(Math.Floor(lo.Y / m_tol)) To CLng(Math.Floor(hi.Y / m_tol))
            For cz As Long = CLng(Math.Floor(lo.Z / m_tol)) To CLng(Math.Floor(hi.Z / m_tol))
              Dim l As List(Of Integer) = Nothing
              If m_cells.TryGetValue(Key(cx, cy, cz), l) Then
                For Each j As Integer In l
                  Yield j
                Next
              End If
            Next
          Next
        Next
      End Function
      Public Sub Add(p As Point3d, index As Integer)
        Dim k As Long = Key(CLng(Math.Floor(p.X / m_tol)), CLng(Math.Floor(p.Y / m_tol)), CLng(Math.Floor(p.Z / m_tol)))
        Dim l As List(Of Integer) = Nothing
        If Not m_cells.TryGetValue(k, l) Then l = New List(Of Integer) : m_cells(k) = l
        l.Add(index)
      End Sub
    End Class

    Private Shared Function SideKey(a As Integer, b As Integer) As Long
      Return CLng(a) * 1000000000L + b
    End Function

    Private Shared Sub AddPlanarFace(brep As Brep, boundary As List(Of List(Of Integer)), n As Vector3d, verts As List(Of Point3d))
      Dim o As Point3d = verts(boundary(0)(0))
      Dim x As Vector3d = If(Math.Abs(n.X) < 0.9, Vector3d.CrossProduct(n, Vector3d.XAxis), Vector3d.CrossProduct(n, Vector3d.YAxis))
      x.Unitize()
      Dim y As Vector3d = Vector3d.CrossProduct(n, x)
      Dim umin As Double = Double.MaxValue, vmin As Double = Double.MaxValue, umax As Double = Double.MinValue, vmax As Double = Double.MinValue
      For Each lp As List(Of Integer) In boundary
        For Each i As Integer In lp
          Dim d As Vector3d = verts(i) - o
          umin = Math.Min(umin, d * x) : umax = Math.Max(umax, d * x)
          vmin = Math.Min(vmin, d * y) : vmax = Math.Max(vmax, d * y)
        Next
      Next
      If umax - umin <= 0 OrElse vmax - vmin <= 0 Then Return
      Dim c As Point3d = o + umin * x + vmin * y
      Dim srf As New BrepPlaneSurface(c, c + (umax - umin) * x, c + (vmax - vmin) * y)
      ' The outer loop is the one of largest area; it runs counter-clockwise about n. Each side's edge is the line between its vertices.
      Dim uvOf As Func(Of List(Of Integer), List(Of Point2d)) = Function(lp) lp.ConvertAll(Function(i) New Point2d((verts(i) - c) * x, (verts(i) - c) * y))
      boundary.Sort(Function(a, b) Math.Abs(BrepTessellation.SignedArea(uvOf(b))).CompareTo(Math.Abs(BrepTessellation.SignedArea(uvOf(a)))))
      Dim specs As New List(Of List(Of Brep.TrimSpec))
      For Each bl As List(Of Integer) In boundary
        Dim uv As List(Of Point2d) = uvOf(bl)
        Dim lp As New List(Of Brep.TrimSpec)
        For k As Integer = 0 To uv.Count - 1
          Dim k1 As Integer = (k + 1) Mod uv.Count
          lp.Add(New Brep.TrimSpec(New List(Of Point2d) From {uv(k), uv(k1)}, New LineCurve(verts(bl(k)), verts(bl(k1)))))
        Next
        specs.Add(lp)
      Next
      brep.AddFace(srf, specs)
    End Sub
  End Class
End Namespace
