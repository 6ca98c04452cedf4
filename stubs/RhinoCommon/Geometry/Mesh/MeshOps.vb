' Stand-in for RhinoCommon (host of Surface Components): mesh edits: flip, unify normals, weld, unweld, heal naked edges, split into disjoint pieces and by a plane.
Namespace Rhino.Geometry
  Partial Public Class Mesh
    Public Sub Flip(vertexNormals As Boolean, faceNormals As Boolean, faceOrientation As Boolean)
      If vertexNormals Then Normals.Flip()
      If faceNormals Then
        For i As Integer = 0 To FN.Count - 1
          FN(i) = ToF(-New Vector3d(FN(i)))
        Next
      End If
      If faceOrientation Then
        For i As Integer = 0 To F.Count - 1
          F(i) = Reversed(F(i))
        Next
        Touch()
      End If
    End Sub

    Private Shared Function Reversed(f0 As MeshFace) As MeshFace
      Return If(f0.IsTriangle, New MeshFace(f0.A, f0.C, f0.B), New MeshFace(f0.A, f0.D, f0.C, f0.B))
    End Function

    ''' <summary>True when face i runs from topology vertex a to b somewhere along its boundary.</summary>
    Private Function Runs(i As Integer, a As Integer, b As Integer, tv As Integer()) As Boolean
      Dim c As Integer() = Corners(F(i))
      For k As Integer = 0 To c.Length - 1
        If tv(c(k)) = a AndAlso tv(c((k + 1) Mod c.Length)) = b Then Return True
      Next
      Return False
    End Function

    ''' <summary>Walks each connected piece from its first face and reverses the faces whose shared edges run the same way as their neighbour's; returns how many were reversed.</summary>
    Public Function UnifyNormals() As Integer
      Dim count As Integer
      Dim tv As Integer() = TopologyVertexMap(count)
      Dim t As MeshTopologyEdgeList = TopologyEdges
      Dim neighbours As New List(Of List(Of Integer()))
      For i As Integer = 0 To F.Count - 1
        neighbours.Add(New List(Of Integer()))
      Next
      For e As Integer = 0 To t.Count - 1
        Dim fs As Integer() = t.GetConnectedFaces(e)
        If fs.Length <> 2 Then Continue For
        Dim ln As Line = t.EdgeLine(e)
        Dim a As Integer = -1, b As Integer = -1
        For Each c As Integer In Corners(F(fs(0)))
          If V(c) = ln.From Then a = tv(c)
          If V(c) = ln.To Then b = tv(c)
        Next
        neighbours(fs(0)).Add({fs(1), a, b})
        neighbours(fs(1)).Add({fs(0), a, b})
      Next
      Dim seen(F.Count - 1) As Boolean
      Dim flipped As Integer = 0
      For start As Integer = 0 To F.Count - 1
        If seen(start) Then Continue For
        seen(start) = True
        Dim queue As New Queue(Of Integer)({start})
        While queue.Count > 0
          Dim i As Integer = queue.Dequeue()
          For Each nb As Integer() In neighbours(i)
            Dim j As Integer = nb(0)
            If seen(j) Then Continue For
            seen(j) = True
            Dim dirI As Boolean = Runs(i, nb(1), nb(2), tv)
            Dim dirJ As Boolean = Runs(j, nb(1), nb(2), tv)
            If dirI = dirJ Then
              F(j) = Reversed(F(j))
              flipped += 1
            End If
            queue.Enqueue(j)
          Next
        End While
      Next
      If flipped > 0 Then
        Touch()
        FN.Clear()
      End If
      Return flipped
    End Function

    ''' <summary>
    ''' Groups the corners around each topology vertex: two faces that share an edge there fall in one group when their
    ''' normals differ by at most the angle (below it when below is set, and then only corners on one vertex: an unweld
    ''' never joins); without below, corners on one vertex stay together (a weld never parts).
    ''' </summary>
    Private Function CornerGroups(angle As Double, Optional below As Boolean = False) As List(Of List(Of Integer()))
      Dim count As Integer
      Dim tv As Integer() = TopologyVertexMap(count)
      Dim cs As New List(Of Integer())
      For i As Integer = 0 To F.Count - 1
        Dim c As Integer() = Corners(F(i))
        For k As Integer = 0 To c.Length - 1
          cs.Add({i, k, c(k)})
        Next
      Next
      Dim sets As New DisjointSets(cs.Count)
      Dim normals As Vector3d() = Enumerable.Range(0, F.Count).Select(Function(i) FaceNormal(i)).ToArray()
      Dim byTv = Enumerable.Range(0, cs.Count).GroupBy(Function(x) tv(cs(x)(2)))
      Dim groups As New List(Of List(Of Integer()))
      For Each grp In byTv
        Dim items As Integer() = grp.ToArray()
        For p As Integer = 0 To items.Length - 1
          For q As Integer = p + 1 To items.Length - 1
            Dim fa As Integer = cs(items(p))(0), fb As Integer = cs(items(q))(0)
            Dim same As Boolean = cs(items(p))(2) = cs(items(q))(2)
            If Not below AndAlso same Then
              sets.Union(items(q), items(p))
            ElseIf (same OrElse Not below) AndAlso SharesEdgeAt(fa, fb, grp.Key, tv) Then
              Dim ang As Double = Math.Acos(Math.Max(-1.0, Math.Min(1.0, normals(fa) * normals(fb))))
              If If(below, ang < angle - 1.0E-9, ang <= angle + 1.0E-9) Then sets.Union(items(q), items(p))
            End If
          Next
        Next
        For Each sub0 In items.GroupBy(Function(x) sets.Find(x))
          groups.Add(sub0.Select(Function(x) cs(x)).ToList())
        Next
      Next
      Return groups
    End Function

    Private Function SharesEdgeAt(fa As Integer, fb As Integer, vertex As Integer, tv As Integer()) As Boolean
      Return NeighboursAt(fa, vertex, tv).Overlaps(NeighboursAt(fb, vertex, tv))
    End Function

    ''' <summary>The topology vertices next to the given one around face i.</summary>
    Private Function NeighboursAt(i As Integer, vertex As Integer, tv As Integer()) As HashSet(Of Integer)
      Dim result As New HashSet(Of Integer)
      Dim c As Integer() = Corners(F(i))
      For k As Integer = 0 To c.Length - 1
        If tv(c(k)) = vertex Then
          result.Add(tv(c((k + 1) Mod c.Length)))
          result.Add(tv(c((k + c.Length - 1) Mod c.Length)))
        End If
      Next
      Return result
    End Function

    ''' <summary>Gives each corner group one vertex of its own; the group's normal is its faces' average.</summary>
    Private Sub Rebuild(groups As List(Of List(Of Integer())), setNormals As Boolean)
      Dim nv As New List(Of Point3d), nn As New List(Of Vector3f), nc As New List(Of Drawing.Color)
      Dim cn(F.Count - 1)() As Integer
      For i As Integer = 0 To F.Count - 1
        cn(i) = Corners(F(i))
      Next
      Dim hadN As Boolean = N.Count = V.Count, hadC As Boolean = C.Count = V.Count
      For Each grp In groups
        Dim index As Integer = nv.Count
        Dim old As Integer = grp(0)(2)
        nv.Add(V(old))
        If hadC Then nc.Add(C(old))
        Dim sum As New Vector3d(0, 0, 0)
        For Each cr As Integer() In grp
          cn(cr(0))(cr(1)) = index
          sum += FaceCross(cr(0))
        Next
        sum.Unitize()
        If setNormals OrElse Not hadN Then nn.Add(ToF(sum)) Else nn.Add(N(old))
      Next
      For i As Integer = 0 To F.Count - 1
        Dim c As Integer() = cn(i)
        F(i) = If(c.Length = 3, New MeshFace(c(0), c(1), c(2)), New MeshFace(c(0), c(1), c(2), c(3)))
      Next
      V.Clear() : V.AddRange(nv)
      N.Clear() : N.AddRange(nn)
      C.Clear() : C.AddRange(nc)
      Touch()
    End Sub

    ''' <summary>Merges the vertices at one location whose faces meet at an angle of at most angleToleranceRadians.</summary>
    Public Sub Weld(angleToleranceRadians As Double)
      Rebuild(CornerGroups(angleToleranceRadians), True)
    End Sub

    ''' <summary>Splits the vertices along edges whose faces meet at angleToleranceRadians or more.</summary>
    Public Function Unweld(angleToleranceRadians As Double, modifyNormals As Boolean) As Boolean
      Rebuild(CornerGroups(angleToleranceRadians, True), modifyNormals)
      Return True
    End Function

    ''' <summary>
    ''' Moves each naked topology vertex onto the nearest naked one within distance that shares no face with it (and was
    ''' not moved itself); a vertex moved onto stays. Returns True when any moved.
    ''' </summary>
    Public Function HealNakedEdges(distance As Double) As Boolean
      Dim count As Integer
      Dim tv As Integer() = TopologyVertexMap(count)
      Dim t As MeshTopologyEdgeList = TopologyEdges
      Dim naked(count - 1) As Boolean
      For e As Integer = 0 To t.Count - 1
        If t.GetConnectedFaces(e).Length = 1 Then
          naked(tv(t.EdgeEnd(e, 0))) = True : naked(tv(t.EdgeEnd(e, 1))) = True
        End If
      Next
      Dim at(count - 1) As Point3d, mates(count - 1) As HashSet(Of Integer)
      For i As Integer = 0 To V.Count - 1
        at(tv(i)) = V(i)
      Next
      For Each f0 As MeshFace In F
        For Each c As Integer In Corners(f0)
          If mates(tv(c)) Is Nothing Then mates(tv(c)) = New HashSet(Of Integer)
          mates(tv(c)).UnionWith(Corners(f0).Select(Function(x) tv(x)))
        Next
      Next
      Dim moved(count - 1) As Boolean, kept(count - 1) As Boolean
      For a As Integer = 0 To count - 1
        If Not naked(a) OrElse kept(a) Then Continue For
        Dim best As Integer = -1
        For b As Integer = 0 To count - 1
          If Not naked(b) OrElse moved(b) OrElse mates(a).Contains(b) OrElse at(a).DistanceTo(at(b)) > distance Then Continue For
          If best < 0 OrElse at(a).DistanceTo(at(b)) < at(a).DistanceTo(at(best)) Then best = b
        Next
        If best < 0 Then Continue For
        at(a) = at(best) : moved(a) = True : kept(best) = True
      Next
      For i As Integer = 0 To V.Count - 1
        If moved(tv(i)) Then V(i) = at(tv(i))
      Next
      Touch()
      Return moved.Contains(True)
    End Function

    ''' <summary>The pieces joined by shared topology edges or vertices.</summary>
    Public Function SplitDisjointPieces() As Mesh()
      Dim count As Integer
      Dim tv As Integer() = TopologyVertexMap(count)
      Dim sets As New DisjointSets(count)
      For Each f0 As MeshFace In F
        For Each c As Integer In Corners(f0)
          sets.Union(tv(c), tv(f0.A))
        Next
      Next
      Dim pieces As New List(Of Mesh)
      For Each grp In Enumerable.Range(0, F.Count).GroupBy(Function(i) sets.Find(tv(F(i).A)))
        pieces.Add(SubMesh(grp))
      Next
      Return pieces.ToArray()
    End Function

    ''' <summary>A copy holding only the given faces and the vertices they use.</summary>
    Friend Function SubMesh(faces As IEnumerable(Of Integer)) As Mesh
      Dim m As Mesh = DuplicateMesh()
      Dim keep As New HashSet(Of Integer)(faces)
      m.NG.Clear()
      m.Faces.DeleteFaces(Enumerable.Range(0, F.Count).Where(Function(i) Not keep.Contains(i)))
      Return m
    End Function

    ''' <summary>Cuts every face by the plane: the part above and the part below (each omitted when empty); new vertices on a cut edge are shared.</summary>
    Public Function Split(plane As Plane) As Mesh()
      Dim result As New List(Of Mesh)
      For Each side As Integer In {1, -1}
        Dim part As New Mesh()
        Dim map As New Dictionary(Of Long, Integer)
        Dim vertexOf As Func(Of Integer, Integer, Integer) =
          Function(a, b)
            Dim key As Long = If(a = b, -1 - a, CLng(Math.Min(a, b)) * Integer.MaxValue + Math.Max(a, b))
            Dim idx As Integer
            If map.TryGetValue(key, idx) Then Return idx
            Dim p As Point3d = V(a)
            If a <> b Then
              Dim da As Double = plane.DistanceTo(V(a)), db As Double = plane.DistanceTo(V(b))
              p = V(a) + (V(b) - V(a)) * (da / (da - db))
            End If
            idx = part.Vertices.Add(p)
            map.Add(key, idx)
            Return idx
          End Function
        For i As Integer = 0 To F.Count - 1
          Dim c As Integer() = Corners(F(i))
          Dim poly As New List(Of Integer)
          For k As Integer = 0 To c.Length - 1
            Dim a As Integer = c(k), b As Integer = c((k + 1) Mod c.Length)
            Dim sa As Boolean = Side0(plane.DistanceTo(V(a))) = side, sb As Boolean = Side0(plane.DistanceTo(V(b))) = side
            If sa Then poly.Add(vertexOf(a, a))
            If sa <> sb Then poly.Add(vertexOf(a, b))
          Next
          If poly.Count = c.Length Then
            part.Faces.AddFace(If(poly.Count = 3, New MeshFace(poly(0), poly(1), poly(2)), New MeshFace(poly(0), poly(1), poly(2), poly(3))))
          Else
            For k As Integer = 1 To poly.Count - 2
              part.Faces.AddFace(poly(0), poly(k), poly(k + 1))
            Next
          End If
        Next
        If part.Faces.Count > 0 Then
          part.Normals.ComputeNormals()
          result.Add(part)
        End If
      Next
      Return result.ToArray()
    End Function

    ''' <summary>Points on the plane count as above.</summary>
    Private Shared Function Side0(d As Double) As Integer
      Return If(d >= 0, 1, -1)
    End Function
  End Class
End Namespace
