' Stand-in for RhinoCommon (host of Surface Components): Brep.CreateSolid, the closed regions that Breps bound, on their tessellation.
' Each Brep is cut by the others (as BSP half-spaces) into pieces; pieces with a free side that no piece of another Brep shares are
' dropped until none is left; the rest are wound alike, turned outward and built into Breps of planar faces. Only closed results
' are returned. Inputs are tessellated together, their edges matched within tolerance, so a curved face and a planar cap that meet
' at an edge share its points.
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
      ' Each piece's free sides (directed), those its own polygons do not run both ways.
      Dim free As New List(Of Dictionary(Of Long, Boolean))
      For k As Integer = 0 To pieceCount - 1
        free.Add(New Dictionary(Of Long, Boolean))
      Next
      For li As Integer = 0 To w.Loops.Count - 1
        Dim f As Dictionary(Of Long, Boolean) = free(pieceOf(w.Source(li)))
        Dim l As List(Of Integer) = w.Loops(li)
        For k As Integer = 0 To l.Count - 1
          Dim a As Integer = l(k), b As Integer = l((k + 1) Mod l.Count)
          Dim key As Long = Key2(Math.Min(a, b), Math.Max(a, b))
          If f.ContainsKey(key) Then f.Remove(key) Else f(key) = (a < b)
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
      ' Wind neighbouring pieces alike (a shared side run in opposite directions), piece by piece from a seed.
      Dim flip(pieceCount - 1) As Boolean, shell(pieceCount - 1) As Integer
      For k As Integer = 0 To pieceCount - 1 : shell(k) = -1 : Next
      Dim shells As Integer = 0
      For seed As Integer = 0 To pieceCount - 1
        If Not live(seed) OrElse shell(seed) >= 0 Then Continue For
        shell(seed) = shells
        Dim queue As New Queue(Of Integer)
        queue.Enqueue(seed)
        While queue.Count > 0
          Dim k As Integer = queue.Dequeue()
          For Each kv In free(k)
            For Each o As Integer In holders(kv.Key)
              If o = k OrElse Not live(o) OrElse shell(o) >= 0 Then Continue For
              shell(o) = shells
              flip(o) = flip(k) Xor (free(o)(kv.Key) = kv.Value)
              queue.Enqueue(o)
            Next
          Next
        End While
        shells += 1
      Next
      Dim result As New List(Of Brep)
      For sh As Integer = 0 To shells - 1
        Dim polys As New List(Of Point3d())
        For pi As Integer = 0 To all.Count - 1
          Dim k As Integer = pieceOf(pi)
          If shell(k) <> sh Then Continue For
          Dim p As Point3d() = CType(all(pi).Clone(), Point3d())
          If flip(k) Then Array.Reverse(p)
          polys.Add(p)
        Next
        If BspCsg.Volume(polys) < 0 Then
          For Each p As Point3d() In polys
            Array.Reverse(p)
          Next
        End If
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
