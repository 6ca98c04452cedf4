' Stand-in for RhinoCommon (host of Surface Components): Brep.CreateSolid, the closed regions that Breps bound, on their tessellation.
' Each Brep is cut by the others (as BSP half-spaces) into pieces; pieces with a free side that no piece of another Brep shares are
' dropped until none is left. The rest bound cells: around each shared side the pieces are sorted by angle, and neighbours face one
' cell, so a face dividing the region bounds a cell on each side. Each bounded cell is turned outward and built into a Brep of
' planar faces. Only closed results are returned. Inputs are tessellated together, their edges matched within tolerance, so a
' curved face and a planar cap that meet at an edge share its points.
Namespace Rhino.Geometry
  Partial Public Class Brep
    Public Shared Function CreateSolid(breps As IEnumerable(Of Brep), tolerance As Double) As Brep()
      Dim tol As Double = Math.Max(tolerance, 0.000001)
      ' The inputs' faces in one Brep whose edges are matched, so faces of two inputs that meet at an edge share its points.
      Dim joint As New Brep(), inputOf As New Dictionary(Of BrepFace, Integer)
      Dim inputs As New List(Of List(Of Point3d()))
      For Each b As Brep In breps
        If b Is Nothing Then Continue For
        Dim first As Integer = joint.Faces.Count
        joint.Append(b)
        For fi As Integer = first To joint.Faces.Count - 1
          inputOf(joint.Faces(fi)) = inputs.Count
        Next
        inputs.Add(New List(Of Point3d()))
      Next
      joint.MatchEdges(tol)
      For Each t As BrepOpsCore.TessTri In BrepOpsCore.Tessellate(joint, BrepOpsCore.Divisions)
        inputs(inputOf(t.Face)).Add(t.P)
      Next
      ' Pieces: the connected polygons of one input that lie on one side of each other input.
      Dim owner As New List(Of Integer), pieceOf As New List(Of Integer), all As New List(Of Point3d())
      Dim pieceCount As Integer = 0
      For i As Integer = 0 To inputs.Count - 1
        Dim sets As New List(Of List(Of Point3d())) From {inputs(i)}
        For j As Integer = 0 To inputs.Count - 1
          If j = i Then Continue For
          Dim cut As New List(Of List(Of Point3d()))
          For Each s As List(Of Point3d()) In sets
            Dim outside As List(Of Point3d()) = Nothing, inside As List(Of Point3d()) = Nothing
            BspCsg.Split(s, inputs(j), outside, inside)
            If outside.Count > 0 Then cut.Add(outside)
            If inside.Count > 0 Then cut.Add(inside)
          Next
          sets = cut
        Next
        For Each s As List(Of Point3d()) In sets
          For Each g As List(Of Point3d()) In BspCsg.Components(s, tol)
            owner.Add(i)
            For Each p As Point3d() In g
              all.Add(p) : pieceOf.Add(pieceCount)
            Next
            pieceCount += 1
          Next
        Next
      Next
      If pieceCount = 0 Then Return New Brep() {}
      Dim w As BrepOpsCore.Welded = BrepOpsCore.Weld(all)
      ' Each piece's free sides, those its own polygons do not run both ways, with the loop that runs each.
      Dim free As New List(Of Dictionary(Of Long, Integer))
      For k As Integer = 0 To pieceCount - 1
        free.Add(New Dictionary(Of Long, Integer))
      Next
      For li As Integer = 0 To w.Loops.Count - 1
        Dim f As Dictionary(Of Long, Integer) = free(pieceOf(w.Source(li)))
        Dim l As List(Of Integer) = w.Loops(li)
        For k As Integer = 0 To l.Count - 1
          Dim a As Integer = l(k), b As Integer = l((k + 1) Mod l.Count)
          Dim key As Long = Key2(Math.Min(a, b), Math.Max(a, b))
          If f.ContainsKey(key) Then f.Remove(key) Else f(key) = li
        Next
      Next
      ' Drop pieces with a free side no live piece of another input shares.
      Dim live(pieceCount - 1) As Boolean
      For k As Integer = 0 To pieceCount - 1 : live(k) = True : Next
      Dim changed As Boolean = True
      Dim holders As Dictionary(Of Long, List(Of Integer)) = Nothing
      While changed
        changed = False
        holders = New Dictionary(Of Long, List(Of Integer))
        For k As Integer = 0 To pieceCount - 1
          If Not live(k) Then Continue For
          For Each key As Long In free(k).Keys
            If Not holders.ContainsKey(key) Then holders(key) = New List(Of Integer)
            holders(key).Add(k)
          Next
        Next
        For k As Integer = 0 To pieceCount - 1
          If Not live(k) Then Continue For
          For Each key As Long In free(k).Keys
            Dim kk As Integer = k
            If Not holders(key).Exists(Function(o) owner(o) <> owner(kk)) Then live(k) = False : changed = True : Exit For
          Next
        Next
      End While
      ' Cells: around each shared side the pieces holding it are sorted by their angle about it, and the wedge between
      ' two neighbours lies in one cell, so the side of each that faces the wedge belongs to that cell. Node 2k is the
      ' side piece k's polygons face, 2k + 1 its back.
      Dim cells As New DisjointSets(2 * pieceCount)
      For Each kv In holders
        Dim ks As List(Of Integer) = kv.Value
        If ks.Count < 2 Then Continue For
        Dim pa As Point3d = w.Verts(CInt(kv.Key \ 1000000000L)), d As Vector3d = w.Verts(CInt(kv.Key Mod 1000000000L)) - pa
        d.Unitize()
        Dim r As New Vector3d(0, 0, 0), angle(ks.Count - 1) As Double, up(ks.Count - 1) As Boolean, order(ks.Count - 1) As Integer
        For i As Integer = 0 To ks.Count - 1
          Dim li As Integer = free(ks(i))(kv.Key), c As New Point3d(0, 0, 0)
          For Each v As Integer In w.Loops(li)
            c += (1.0 / w.Loops(li).Count) * w.Verts(v)
          Next
          Dim u As Vector3d = (c - pa) - ((c - pa) * d) * d
          If i = 0 Then r = u
          angle(i) = Math.Atan2(Vector3d.CrossProduct(d, r) * u, r * u)
          up(i) = w.Normals(li) * Vector3d.CrossProduct(d, u) > 0
          order(i) = i
        Next
        Array.Sort(angle, order)
        For t As Integer = 0 To ks.Count - 1
          Dim i As Integer = order(t), j As Integer = order((t + 1) Mod ks.Count)
          cells.Union(2 * ks(i) + If(up(i), 0, 1), 2 * ks(j) + If(up(j), 1, 0))
        Next
      Next
      Dim shells As New Dictionary(Of Integer, List(Of Integer))
      For n As Integer = 0 To 2 * pieceCount - 1
        If Not live(n \ 2) OrElse cells.Find(n) = cells.Find(n Xor 1) Then Continue For
        If Not shells.ContainsKey(cells.Find(n)) Then shells(cells.Find(n)) = New List(Of Integer)
        shells(cells.Find(n)).Add(n)
      Next
      ' Each cell's polygons turned to face out of it; the region around everything (negative volume) is left out.
      Dim result As New List(Of Brep)
      Dim polysOf As New List(Of List(Of Point3d()))
      For k As Integer = 0 To pieceCount - 1
        polysOf.Add(New List(Of Point3d()))
      Next
      For pi As Integer = 0 To all.Count - 1
        polysOf(pieceOf(pi)).Add(all(pi))
      Next
      For Each nodes As List(Of Integer) In shells.Values
        Dim polys As New List(Of Point3d())
        For Each n As Integer In nodes
          For Each q As Point3d() In polysOf(n \ 2)
            Dim p As Point3d() = CType(q.Clone(), Point3d())
            If n Mod 2 = 0 Then Array.Reverse(p)
            polys.Add(p)
          Next
        Next
        If BspCsg.Volume(polys) <= 0 Then Continue For
        Dim b As Brep = BrepOpsCore.FromPolygons(polys)
        If b IsNot Nothing AndAlso b.IsSolid Then result.Add(b)
      Next
      Return result.ToArray()
    End Function

    Private Shared Function Key2(a As Integer, b As Integer) As Long
      Return CLng(a) * 1000000000L + b
    End Function
  End Class
End Namespace
