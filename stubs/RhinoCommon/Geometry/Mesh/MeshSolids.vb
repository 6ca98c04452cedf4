' Stand-in for RhinoCommon (host of Surface Components): mesh booleans and splits by other meshes, done by the Brep operations' BSP-tree CSG on the faces as polygons.
' Results are welded meshes, one per connected piece; the tolerance, coplanar splitting, log, cancellation and progress arguments are accepted and ignored.
Namespace Rhino.Geometry
  Partial Public Class Mesh
    ''' <summary>Each face as a polygon of its corners; a quad whose corners are not in one plane as its two triangles.</summary>
    Friend Function ToPolygons() As List(Of Point3d())
      Dim result As New List(Of Point3d())
      For i As Integer = 0 To F.Count - 1
        Dim f0 As MeshFace = F(i)
        Dim n As Vector3d = Vector3d.CrossProduct(V(f0.B) - V(f0.A), V(f0.C) - V(f0.A))
        If f0.IsQuad AndAlso Math.Abs((V(f0.D) - V(f0.A)) * n) > 0.000000001 * n.Length * V(f0.D).DistanceTo(V(f0.A)) Then
          result.Add({V(f0.A), V(f0.B), V(f0.C)})
          result.Add({V(f0.A), V(f0.C), V(f0.D)})
        Else
          result.Add(Corners(f0).Select(Function(c) V(c)).ToArray())
        End If
      Next
      Return result
    End Function

    Private Shared Function Polygons(meshes As IEnumerable(Of Mesh)) As List(Of Point3d())
      Return meshes.Where(Function(m) m IsNot Nothing).SelectMany(Function(m) m.ToPolygons()).ToList()
    End Function

    ''' <summary>One mesh per connected piece of the polygons; corners closer than 1e-8 become one vertex, and polygons of more than four corners (counting those of other polygons on their edges) are fanned about their centres.</summary>
    Friend Shared Function FromPolygons(polys As List(Of Point3d())) As Mesh()
      Dim result As New List(Of Mesh)
      For Each piece As List(Of Point3d()) In BspCsg.Components(polys, 0.00000001)
        Dim m As New Mesh()
        Dim index As New Dictionary(Of (Long, Long, Long), Integer)
        Dim vertexOf = Function(p As Point3d) As Integer
                         Dim key = (CLng(Math.Round(p.X * 100000000.0)), CLng(Math.Round(p.Y * 100000000.0)), CLng(Math.Round(p.Z * 100000000.0)))
                         Dim i As Integer
                         If Not index.TryGetValue(key, i) Then
                           i = m.Vertices.Add(p)
                           index.Add(key, i)
                         End If
                         Return i
                       End Function
        Dim rings As New List(Of List(Of Integer))
        For Each poly As Point3d() In piece
          Dim ids As List(Of Integer) = poly.Select(vertexOf).ToList()
          ids = ids.Where(Function(x, k) x <> ids((k + 1) Mod ids.Count)).ToList()
          If ids.Count >= 3 Then rings.Add(ids)
        Next
        ' Corners of neighbouring polygons that lie on an edge are put into it, so the pieces meet edge to edge.
        For Each ids As List(Of Integer) In rings
          Dim full As New List(Of Integer)
          For k As Integer = 0 To ids.Count - 1
            Dim a As Point3d = m.V(ids(k)), b As Point3d = m.V(ids((k + 1) Mod ids.Count))
            full.Add(ids(k))
            Dim ab As Vector3d = b - a
            Dim onEdge As New List(Of Tuple(Of Double, Integer))
            For w As Integer = 0 To m.V.Count - 1
              Dim t As Double = ((m.V(w) - a) * ab) / (ab * ab)
              If t > 0.000000001 AndAlso t < 1 - 0.000000001 AndAlso (a + ab * t).DistanceTo(m.V(w)) < 0.00000001 Then onEdge.Add(Tuple.Create(t, w))
            Next
            full.AddRange(onEdge.OrderBy(Function(x) x.Item1).Select(Function(x) x.Item2))
          Next
          If full.Count = 3 Then
            m.Faces.AddFace(full(0), full(1), full(2))
          ElseIf full.Count = 4 Then
            m.Faces.AddFace(full(0), full(1), full(2), full(3))
          Else
            ' The polygons are convex, so a fan about the centre makes no slivers.
            Dim centre As New Vector3d(0, 0, 0)
            For Each x As Integer In ids
              centre += New Vector3d(m.V(x))
            Next
            Dim ci As Integer = m.Vertices.Add(New Point3d(centre / ids.Count))
            For k As Integer = 0 To full.Count - 1
              m.Faces.AddFace(ci, full(k), full((k + 1) Mod full.Count))
            Next
          End If
        Next
        If m.Faces.Count > 0 Then
          m.Normals.ComputeNormals()
          result.Add(m)
        End If
      Next
      Return result.ToArray()
    End Function

    ''' <summary>Everything inside any of the meshes.</summary>
    Public Shared Function CreateBooleanUnion(meshes As IEnumerable(Of Mesh)) As Mesh()
      Dim acc As List(Of Point3d()) = Nothing
      For Each m As Mesh In meshes.Where(Function(x) x IsNot Nothing)
        acc = If(acc Is Nothing, m.ToPolygons(), BspCsg.Union(acc, m.ToPolygons()))
      Next
      Return If(acc Is Nothing, New Mesh() {}, FromPolygons(acc))
    End Function

    ''' <summary>Everything inside the union of the first set and inside the union of the second.</summary>
    Public Shared Function CreateBooleanIntersection(firstSet As IEnumerable(Of Mesh), secondSet As IEnumerable(Of Mesh)) As Mesh()
      Dim a As List(Of Point3d()) = UnionPolygons(firstSet), b As List(Of Point3d()) = UnionPolygons(secondSet)
      If a.Count = 0 OrElse b.Count = 0 Then Return New Mesh() {}
      Return FromPolygons(BspCsg.Intersection(a, b))
    End Function

    ''' <summary>Everything inside the union of the first set and outside every mesh of the second.</summary>
    Public Shared Function CreateBooleanDifference(firstSet As IEnumerable(Of Mesh), secondSet As IEnumerable(Of Mesh)) As Mesh()
      Dim a As List(Of Point3d()) = UnionPolygons(firstSet), b As List(Of Point3d()) = UnionPolygons(secondSet)
      If a.Count = 0 Then Return New Mesh() {}
      If b.Count = 0 Then Return FromPolygons(a)
      Return FromPolygons(BspCsg.Difference(a, b))
    End Function

    Private Shared Function UnionPolygons(meshes As IEnumerable(Of Mesh)) As List(Of Point3d())
      Dim acc As List(Of Point3d()) = Nothing
      For Each m As Mesh In meshes.Where(Function(x) x IsNot Nothing)
        acc = If(acc Is Nothing, m.ToPolygons(), BspCsg.Union(acc, m.ToPolygons()))
      Next
      Return If(acc, New List(Of Point3d()))
    End Function

    ''' <summary>The pieces of this mesh outside and inside each splitter in turn (an open splitter acts as the sides of its faces' planes).</summary>
    Public Function Split(meshes As IEnumerable(Of Mesh), tolerance As Double, splitAtCoplanar As Boolean, textLog As Object, cancel As System.Threading.CancellationToken, progress As IProgress(Of Double)) As Mesh()
      Dim pieces As New List(Of List(Of Point3d())) From {ToPolygons()}
      For Each splitter As Mesh In meshes.Where(Function(x) x IsNot Nothing)
        Dim cut As New List(Of List(Of Point3d()))
        For Each piece As List(Of Point3d()) In pieces
          Dim outside As List(Of Point3d()) = Nothing, inside As List(Of Point3d()) = Nothing
          BspCsg.Split(piece, splitter.ToPolygons(), outside, inside)
          For Each part As List(Of Point3d()) In {outside, inside}
            If part IsNot Nothing AndAlso part.Count > 0 Then cut.AddRange(BspCsg.Components(part, 0.00000001))
          Next
        Next
        pieces = cut
      Next
      Return pieces.SelectMany(Function(p) FromPolygons(p)).ToArray()
    End Function
  End Class
End Namespace
