' Stand-in for RhinoCommon (host of Surface Components): BSP-tree constructive solid geometry over planar polygons, shared (Friend) by the Brep and Mesh booleans and splits.
' Polygons are Point3d arrays wound counter-clockwise seen from outside (right-hand normal points out of the solid).
' Results are convex planar polygons; Triangulate fans them into triangles. Open inputs act as the half-spaces of their polygons' planes (of the polygons nearby, once many are parted by axis planes).
Namespace Rhino.Geometry
  Friend NotInheritable Class BspCsg
    Private Sub New()
    End Sub

    Private NotInheritable Class Poly
      Public Pts As List(Of Point3d)
      Public N As Vector3d
      Public W As Double

      Public Function Flipped() As Poly
        Dim p As New Poly With {.Pts = New List(Of Point3d)(Pts), .N = -N, .W = -W}
        p.Pts.Reverse()
        Return p
      End Function
    End Class

    Private NotInheritable Class Node
      Public HasPlane As Boolean
      Public N As Vector3d
      Public W As Double
      Public Front As Node
      Public Back As Node
      Public Polys As New List(Of Poly)
    End Class

    ' ---- Public (Friend) operations -------------------------------------------------------------

    ''' <summary>Everything inside A or B.</summary>
    Friend Shared Function Union(a As IEnumerable(Of Point3d()), b As IEnumerable(Of Point3d())) As List(Of Point3d())
      Dim eps As Double = Epsilon(a, b)
      Dim na As Node = Build(ToPolys(a, eps), eps), nb As Node = Build(ToPolys(b, eps), eps)
      ClipTo(na, nb, eps) : ClipTo(nb, na, eps)
      Invert(nb) : ClipTo(nb, na, eps) : Invert(nb)
      Return Both(na, nb)
    End Function

    ''' <summary>Everything inside both A and B.</summary>
    Friend Shared Function Intersection(a As IEnumerable(Of Point3d()), b As IEnumerable(Of Point3d())) As List(Of Point3d())
      Dim eps As Double = Epsilon(a, b)
      Dim na As Node = Build(ToPolys(a, eps), eps), nb As Node = Build(ToPolys(b, eps), eps)
      Invert(na) : ClipTo(nb, na, eps) : Invert(nb)
      ClipTo(na, nb, eps) : ClipTo(nb, na, eps)
      Invert(na) : Invert(nb)
      Return Both(na, nb)
    End Function

    ''' <summary>Everything inside A and outside B.</summary>
    Friend Shared Function Difference(a As IEnumerable(Of Point3d()), b As IEnumerable(Of Point3d())) As List(Of Point3d())
      Dim eps As Double = Epsilon(a, b)
      Dim na As Node = Build(ToPolys(a, eps), eps), nb As Node = Build(ToPolys(b, eps), eps)
      Invert(na) : ClipTo(na, nb, eps) : ClipTo(nb, na, eps)
      Invert(nb) : ClipTo(nb, na, eps)
      Invert(na)
      Return Both(na, nb)
    End Function

    ''' <summary>Sorts the polygons of A (a solid or an open surface) into the parts outside B and the parts inside B. Neither set is closed.</summary>
    Friend Shared Sub Split(a As IEnumerable(Of Point3d()), b As IEnumerable(Of Point3d()), ByRef outside As List(Of Point3d()), ByRef inside As List(Of Point3d()))
      Dim eps As Double = Epsilon(a, b)
      Dim nb As Node = Build(ToPolys(b, eps), eps)
      Dim pa As List(Of Poly) = ToPolys(a, eps)
      outside = ToArrays(ClipPolys(nb, pa, eps))
      Invert(nb)
      inside = ToArrays(ClipPolys(nb, pa, eps))
    End Sub

    ''' <summary>Fans each convex polygon into triangles.</summary>
    Friend Shared Function Triangulate(polys As IEnumerable(Of Point3d())) As List(Of Point3d())
      Dim tris As New List(Of Point3d())
      For Each p As Point3d() In polys
        For i As Integer = 1 To p.Length - 2
          tris.Add(New Point3d() {p(0), p(i), p(i + 1)})
        Next
      Next
      Return tris
    End Function

    ''' <summary>Groups polygons into pieces that share vertices (within tolerance).</summary>
    Friend Shared Function Components(polys As IList(Of Point3d()), tolerance As Double) As List(Of List(Of Point3d()))
      Dim sets As New DisjointSets(polys.Count)
      Dim cells As New Dictionary(Of Long, List(Of Integer))
      Dim pts As New List(Of Point3d), owners As New List(Of Integer)
      Dim tol As Double = Math.Max(tolerance, 1.0E-9)
      ' A point met before is joined to the first polygon it was met in, which is already joined to every point near it.
      Dim firstOwner As New Dictionary(Of (Double, Double, Double), Integer)
      For i As Integer = 0 To polys.Count - 1
        For Each p As Point3d In polys(i)
          Dim seen As Integer
          If firstOwner.TryGetValue((p.X, p.Y, p.Z), seen) Then sets.Union(i, seen) : Continue For
          firstOwner((p.X, p.Y, p.Z)) = i
          Dim cx As Long = CLng(Math.Floor(p.X / tol)), cy As Long = CLng(Math.Floor(p.Y / tol)), cz As Long = CLng(Math.Floor(p.Z / tol))
          For dx As Integer = -1 To 1
            For dy As Integer = -1 To 1
              For dz As Integer = -1 To 1
                Dim lst As List(Of Integer) = Nothing
                If cells.TryGetValue(CellKey(cx + dx, cy + dy, cz + dz), lst) Then
                  For Each j As Integer In lst
                    If owners(j) <> i AndAlso pts(j).DistanceTo(p) <= tol Then sets.Union(i, owners(j))
                  Next
                End If
              Next
            Next
          Next
          Dim key As Long = CellKey(cx, cy, cz)
          Dim own As List(Of Integer) = Nothing
          If Not cells.TryGetValue(key, own) Then own = New List(Of Integer) : cells(key) = own
          own.Add(pts.Count)
          pts.Add(p) : owners.Add(i)
        Next
      Next
      Dim groups As New Dictionary(Of Integer, List(Of Point3d()))
      Dim result As New List(Of List(Of Point3d()))
      For i As Integer = 0 To polys.Count - 1
        Dim r As Integer = sets.Find(i)
        Dim g As List(Of Point3d()) = Nothing
        If Not groups.TryGetValue(r, g) Then g = New List(Of Point3d()) : groups(r) = g : result.Add(g)
        g.Add(polys(i))
      Next
      Return result
    End Function

    ''' <summary>A hash of a grid cell (21 bits an axis, so far cells may share it; callers check distances).</summary>
    Friend Shared Function CellKey(cx As Long, cy As Long, cz As Long) As Long
      Return ((cx And &H1FFFFFL) << 42) Or ((cy And &H1FFFFFL) << 21) Or (cz And &H1FFFFFL)
    End Function

    ''' <summary>Signed volume enclosed by closed polygons (divergence theorem).</summary>
    Friend Shared Function Volume(polys As IEnumerable(Of Point3d())) As Double
      Dim v As Double = 0
      For Each t As Point3d() In Triangulate(polys)
        Dim a As New Vector3d(t(0)), b As New Vector3d(t(1)), c As New Vector3d(t(2))
        v += a * Vector3d.CrossProduct(b, c) / 6.0
      Next
      Return v
    End Function

    ' ---- BSP machinery ---------------------------------------------------------------------------

    Private Shared Function Epsilon(a As IEnumerable(Of Point3d()), b As IEnumerable(Of Point3d())) As Double
      Dim m As Double = 1.0
      For Each s As IEnumerable(Of Point3d()) In {a, b}
        For Each p As Point3d() In s
          For Each q As Point3d In p
            m = Math.Max(m, Math.Max(Math.Abs(q.X), Math.Max(Math.Abs(q.Y), Math.Abs(q.Z))))
          Next
        Next
      Next
      Return 0.0000001 * m
    End Function

    Private Shared Function ToPolys(src As IEnumerable(Of Point3d()), eps As Double) As List(Of Poly)
      Dim list As New List(Of Poly)
      For Each pts As Point3d() In src
        If pts Is Nothing OrElse pts.Length < 3 Then Continue For
        ' Newell's normal, robust for any planar polygon.
        Dim n As New Vector3d(0, 0, 0)
        Dim c As New Vector3d(0, 0, 0)
        Dim longest As Double = 0
        For i As Integer = 0 To pts.Length - 1
          Dim p As Point3d = pts(i), q As Point3d = pts((i + 1) Mod pts.Length)
          n = n + New Vector3d((p.Y - q.Y) * (p.Z + q.Z), (p.Z - q.Z) * (p.X + q.X), (p.X - q.X) * (p.Y + q.Y))
          c = c + New Vector3d(p)
          longest = Math.Max(longest, p.DistanceTo(q))
        Next
        ' A sliver no wider than eps (twice its area over its longest side) has no trustworthy plane: its own points
        ' would lie off it, and a tree node on that plane would pass the sliver on forever.
        If n.Length <= eps * longest Then Continue For
        n = n / n.Length
        list.Add(New Poly With {.Pts = New List(Of Point3d)(pts), .N = n, .W = n * (c / pts.Length)})
      Next
      Return list
    End Function

    ''' <summary>The polygons left in both trees: what the plain method gets by inserting B's into A's tree, which splits but never drops.</summary>
    Private Shared Function Both(na As Node, nb As Node) As List(Of Point3d())
      Dim r As List(Of Poly) = AllPolys(na)
      r.AddRange(AllPolys(nb))
      Return ToArrays(r)
    End Function

    Private Shared Function ToArrays(polys As List(Of Poly)) As List(Of Point3d())
      Dim r As New List(Of Point3d())
      For Each p As Poly In polys
        If p.Pts.Count >= 3 Then r.Add(p.Pts.ToArray())
      Next
      Return r
    End Function

    Private Shared Function Build(polys As List(Of Poly), eps As Double) As Node
      Dim root As New Node
      Insert(root, polys, eps)
      Return root
    End Function

    Private Shared Sub Insert(root As Node, polys As List(Of Poly), eps As Double)
      Dim stack As New Stack(Of KeyValuePair(Of Node, List(Of Poly)))
      stack.Push(New KeyValuePair(Of Node, List(Of Poly))(root, polys))
      While stack.Count > 0
        Dim item = stack.Pop()
        Dim node As Node = item.Key
        If item.Value.Count = 0 Then Continue While
        Dim front As New List(Of Poly), back As New List(Of Poly)
        If Not node.HasPlane Then
          node.HasPlane = True
          If Not (item.Value.Count > Leaf AndAlso MedianPlane(node, item.Value, eps, front, back)) Then node.N = item.Value(0).N : node.W = item.Value(0).W
        End If
        If front.Count = 0 Then
          For Each p As Poly In item.Value
            SplitPoly(node, p, node.Polys, node.Polys, front, back, eps)
          Next
        End If
        If front.Count > 0 Then
          If node.Front Is Nothing Then node.Front = New Node
          stack.Push(New KeyValuePair(Of Node, List(Of Poly))(node.Front, front))
        End If
        If back.Count > 0 Then
          If node.Back Is Nothing Then node.Back = New Node
          stack.Push(New KeyValuePair(Of Node, List(Of Poly))(node.Back, back))
        End If
      End While
    End Sub

    ''' <summary>Above this many polygons a new node parts them by MedianPlane.</summary>
    Private Const Leaf As Integer = 128

    ''' <summary>
    ''' Parts many polygons by an axis plane across their widest extent, in the widest gap between their corners in the
    ''' middle half (so it passes no corner closely and cuts off no sliver): a node that holds no polygon, so that the
    ''' tree of a finely faceted smooth solid stays shallow rather than chaining one facet plane after the other. Both
    ''' sides must keep polygons (else False and nothing is parted): every leaf of the plain tree below still lies beside
    ''' a polygon on its node's plane, so inside and outside stay as the plain tree has them.
    ''' </summary>
    Private Shared Function MedianPlane(node As Node, polys As List(Of Poly), eps As Double, front As List(Of Poly), back As List(Of Poly)) As Boolean
      Dim pts As New List(Of Point3d)
      For Each p As Poly In polys
        pts.AddRange(p.Pts)
      Next
      Dim d As Vector3d = New BoundingBox(pts).Diagonal
      Dim axis As Integer = If(d.X >= d.Y AndAlso d.X >= d.Z, 0, If(d.Y >= d.Z, 1, 2))
      node.N = {Vector3d.XAxis, Vector3d.YAxis, Vector3d.ZAxis}(axis)
      Dim keys As Double() = pts.ConvertAll(Function(q) If(axis = 0, q.X, If(axis = 1, q.Y, q.Z))).ToArray()
      Array.Sort(keys)
      Dim best As Integer = keys.Length \ 4
      For i As Integer = best To 3 * keys.Length \ 4 - 1
        If keys(i + 1) - keys(i) > keys(best + 1) - keys(best) Then best = i
      Next
      node.W = (keys(best) + keys(best + 1)) / 2
      For Each p As Poly In polys
        SplitPoly(node, p, front, back, front, back, eps)
      Next
      If front.Count > 0 AndAlso back.Count > 0 AndAlso front.Count < polys.Count AndAlso back.Count < polys.Count Then Return True
      front.Clear() : back.Clear()
      Return False
    End Function

    Private Shared Function Nodes(root As Node) As List(Of Node)
      Dim all As New List(Of Node)
      Dim stack As New Stack(Of Node)
      stack.Push(root)
      While stack.Count > 0
        Dim n As Node = stack.Pop()
        all.Add(n)
        If n.Front IsNot Nothing Then stack.Push(n.Front)
        If n.Back IsNot Nothing Then stack.Push(n.Back)
      End While
      Return all
    End Function

    Private Shared Sub Invert(root As Node)
      For Each n As Node In Nodes(root)
        For i As Integer = 0 To n.Polys.Count - 1
          n.Polys(i) = n.Polys(i).Flipped()
        Next
        n.N = -n.N : n.W = -n.W
        Dim t As Node = n.Front : n.Front = n.Back : n.Back = t
      Next
    End Sub

    Private Shared Function AllPolys(root As Node) As List(Of Poly)
      Dim r As New List(Of Poly)
      For Each n As Node In Nodes(root)
        r.AddRange(n.Polys)
      Next
      Return r
    End Function

    ''' <summary>Removes the parts of polys that lie inside (behind) the solid of the tree.</summary>
    Private Shared Function ClipPolys(root As Node, polys As List(Of Poly), eps As Double) As List(Of Poly)
      Dim result As New List(Of Poly)
      If Not root.HasPlane Then
        result.AddRange(polys)
        Return result
      End If
      Dim stack As New Stack(Of KeyValuePair(Of Node, List(Of Poly)))
      stack.Push(New KeyValuePair(Of Node, List(Of Poly))(root, polys))
      While stack.Count > 0
        Dim item = stack.Pop()
        Dim node As Node = item.Key
        If item.Value.Count = 0 Then Continue While
        Dim front As New List(Of Poly), back As New List(Of Poly)
        For Each p As Poly In item.Value
          SplitPoly(node, p, front, back, front, back, eps)
        Next
        If node.Front IsNot Nothing AndAlso node.Front.HasPlane Then
          stack.Push(New KeyValuePair(Of Node, List(Of Poly))(node.Front, front))
        Else
          result.AddRange(front)
        End If
        If node.Back IsNot Nothing AndAlso node.Back.HasPlane Then
          stack.Push(New KeyValuePair(Of Node, List(Of Poly))(node.Back, back))
        End If
      End While
      Return result
    End Function

    Private Shared Sub ClipTo(target As Node, bsp As Node, eps As Double)
      For Each n As Node In Nodes(target)
        n.Polys = ClipPolys(bsp, n.Polys, eps)
      Next
    End Sub

    Private Shared Sub SplitPoly(plane As Node, p As Poly, coFront As List(Of Poly), coBack As List(Of Poly), front As List(Of Poly), back As List(Of Poly), eps As Double)
      Const COPLANAR As Integer = 0, FRONT_ As Integer = 1, BACK_ As Integer = 2, SPANNING As Integer = 3
      Dim count As Integer = p.Pts.Count
      Dim types(count - 1) As Integer
      Dim dist(count - 1) As Double
      Dim polyType As Integer = 0
      Dim nx As Double = plane.N.X, ny As Double = plane.N.Y, nz As Double = plane.N.Z, w As Double = plane.W
      For i As Integer = 0 To count - 1
        Dim q As Point3d = p.Pts(i)
        Dim t As Double = nx * q.X + ny * q.Y + nz * q.Z - w
        dist(i) = t
        types(i) = If(t < -eps, BACK_, If(t > eps, FRONT_, COPLANAR))
        polyType = polyType Or types(i)
      Next
      Select Case polyType
        Case COPLANAR
          If plane.N * p.N > 0 Then coFront.Add(p) Else coBack.Add(p)
        Case FRONT_
          front.Add(p)
        Case BACK_
          back.Add(p)
        Case Else
          Dim f As New List(Of Point3d), b As New List(Of Point3d)
          For i As Integer = 0 To count - 1
            Dim j As Integer = (i + 1) Mod count
            Dim ti As Integer = types(i), tj As Integer = types(j)
            Dim vi As Point3d = p.Pts(i), vj As Point3d = p.Pts(j)
            If ti <> BACK_ Then f.Add(vi)
            If ti <> FRONT_ Then b.Add(vi)
            If (ti Or tj) = SPANNING Then
              Dim s As Double = dist(i) / (dist(i) - dist(j))
              Dim v As New Point3d(vi.X + (vj.X - vi.X) * s, vi.Y + (vj.Y - vi.Y) * s, vi.Z + (vj.Z - vi.Z) * s)
              f.Add(v) : b.Add(v)
            End If
          Next
          If f.Count >= 3 Then front.Add(New Poly With {.Pts = f, .N = p.N, .W = p.W})
          If b.Count >= 3 Then back.Add(New Poly With {.Pts = b, .N = p.N, .W = p.W})
      End Select
    End Sub
  End Class
End Namespace
