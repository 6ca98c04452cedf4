' Stand-in for RhinoCommon (host of Surface Components): solid booleans and splits of Breps by BSP-tree CSG on the faces' tessellation; results are Breps of planar faces.
' The tolerance tells disjoint pieces apart and finds where Split cuts lie on the cutter; in the booleans an open cutter acts as the half-spaces of its
' faces' planes, so it is taken to reach past the Brep it cuts. Curved faces are faceted (128 UV divisions).
Namespace Rhino.Geometry
  Partial Public Class Brep

    Public Shared Function CreateBooleanUnion(breps As IEnumerable(Of Brep), tolerance As Double) As Brep()
      Dim acc As List(Of Point3d()) = UnionOf(breps)
      If acc Is Nothing Then Return New Brep() {}
      Return BrepOpsCore.Pieces(acc, tolerance).ToArray()
    End Function

    Public Shared Function CreateBooleanIntersection(firstSet As IEnumerable(Of Brep), secondSet As IEnumerable(Of Brep), tolerance As Double) As Brep()
      Dim a As List(Of Point3d()) = UnionOf(firstSet), b As List(Of Point3d()) = UnionOf(secondSet)
      If a Is Nothing OrElse b Is Nothing Then Return New Brep() {}
      Return BrepOpsCore.Pieces(BspCsg.Intersection(a, b), tolerance).ToArray()
    End Function

    ''' <summary>Each Brep of the first set less all of the second set; a Brep the cutters miss comes back whole.</summary>
    Public Shared Function CreateBooleanDifference(firstSet As IEnumerable(Of Brep), secondSet As IEnumerable(Of Brep), tolerance As Double) As Brep()
      Dim b As List(Of Point3d()) = UnionOf(secondSet)
      Dim r As New List(Of Brep)
      For Each a As Brep In firstSet
        If a Is Nothing Then Continue For
        If b Is Nothing Then r.Add(a.DuplicateBrep()) : Continue For
        r.AddRange(BrepOpsCore.Pieces(BspCsg.Difference(BrepOpsCore.Polygons(a, BrepOpsCore.Divisions), b), tolerance))
      Next
      Return r.ToArray()
    End Function

    Public Shared Function CreateBooleanDifference(firstBrep As Brep, secondBrep As Brep, tolerance As Double) As Brep()
      Return CreateBooleanDifference({firstBrep}, {secondBrep}, tolerance)
    End Function

    ''' <summary>
    ''' The faces cut where the cutter passes: the pieces outside the cutter, then those inside. Cuts the BSP makes beyond the
    ''' cutter's own extent are joined back, so a cutter that does not cross a face leaves it whole. Empty when nothing is cut.
    ''' </summary>
    Public Function Split(cutter As Brep, intersectionTolerance As Double) As Brep()
      If cutter Is Nothing Then Return New Brep() {}
      Dim tol As Double = Math.Max(intersectionTolerance, 0.000001)
      Dim cut As List(Of Point3d()) = BrepOpsCore.Polygons(cutter, BrepOpsCore.Divisions)
      Dim outside As List(Of Point3d()) = Nothing, inside As List(Of Point3d()) = Nothing
      BspCsg.Split(BrepOpsCore.Polygons(Me, BrepOpsCore.Divisions), cut, outside, inside)
      If outside.Count = 0 OrElse inside.Count = 0 Then Return New Brep() {}
      Dim pieces As List(Of List(Of Point3d())) = BspCsg.Components(outside, tol)
      pieces.AddRange(BspCsg.Components(inside, tol))
      ' Join two pieces wherever a side they share lies away from the cutter.
      Dim all As New List(Of Point3d()), pieceOf As New List(Of Integer)
      For k As Integer = 0 To pieces.Count - 1
        For Each p As Point3d() In pieces(k)
          all.Add(p) : pieceOf.Add(k)
        Next
      Next
      Dim w As BrepOpsCore.Welded = BrepOpsCore.Weld(all)
      Dim holder As New Dictionary(Of Long, Integer)
      Dim sets As New DisjointSets(pieces.Count)
      For li As Integer = 0 To w.Loops.Count - 1
        Dim k As Integer = pieceOf(w.Source(li))
        Dim l As List(Of Integer) = w.Loops(li)
        For j As Integer = 0 To l.Count - 1
          Dim a As Integer = l(j), b As Integer = l((j + 1) Mod l.Count)
          Dim key As Long = CLng(Math.Min(a, b)) * 1000000000L + Math.Max(a, b)
          Dim other As Integer
          If Not holder.TryGetValue(key, other) Then holder(key) = k : Continue For
          If sets.Find(other) = sets.Find(k) Then Continue For
          Dim m As Point3d = 0.5 * (w.Verts(a) + w.Verts(b))
          If TriangleOps.DistanceTo(m, cut) > tol Then sets.Union(other, k)
        Next
      Next
      Dim groups As New Dictionary(Of Integer, List(Of Point3d()))
      Dim order As New List(Of Integer)
      For k As Integer = 0 To pieces.Count - 1
        Dim r As Integer = sets.Find(k)
        If Not groups.ContainsKey(r) Then groups(r) = New List(Of Point3d()) : order.Add(r)
        groups(r).AddRange(pieces(k))
      Next
      If order.Count < 2 Then Return New Brep() {}
      Dim result As New List(Of Brep)
      For Each r As Integer In order
        result.Add(BrepOpsCore.FromPolygons(groups(r)))
      Next
      Return result.ToArray()
    End Function

    Private Shared Function UnionOf(breps As IEnumerable(Of Brep)) As List(Of Point3d())
      Dim acc As List(Of Point3d()) = Nothing
      If breps Is Nothing Then Return Nothing
      For Each b As Brep In breps
        If b Is Nothing Then Continue For
        Dim p As List(Of Point3d()) = BrepOpsCore.Polygons(b, BrepOpsCore.Divisions)
        acc = If(acc Is Nothing, p, BspCsg.Union(acc, p))
      Next
      Return acc
    End Function
  End Class
End Namespace
