' Stand-in for RhinoCommon (host of Surface Components): polygon meshes: vertices, tri and quad faces, vertex and face normals, vertex colours, ngons and topology edges.
' Vertices are kept in double precision and read out as Point3f; topology vertices are the groups of vertices at one location.
Imports System.Drawing

Namespace Rhino.Geometry
  Partial Public Class Mesh
    Inherits GeometryBase

    Friend ReadOnly V As New List(Of Point3d)
    Friend ReadOnly F As New List(Of MeshFace)
    Friend ReadOnly N As New List(Of Vector3f)
    Friend ReadOnly FN As New List(Of Vector3f)
    Friend ReadOnly C As New List(Of Color)
    Friend ReadOnly NG As New List(Of MeshNgon)
    Private _version As Integer
    Private _topoVersion As Integer = -1
    Private _topo As MeshTopologyEdgeList

    Public Sub New()
    End Sub

    ''' <summary>Called by every change of vertices or faces, so the topology is rebuilt when next asked for.</summary>
    Friend Sub Touch()
      _version += 1
    End Sub

    Public ReadOnly Property Vertices As MeshVertexList
      Get
        Return New MeshVertexList(Me)
      End Get
    End Property

    Public ReadOnly Property Faces As MeshFaceList
      Get
        Return New MeshFaceList(Me)
      End Get
    End Property

    Public ReadOnly Property Normals As MeshVertexNormalList
      Get
        Return New MeshVertexNormalList(Me)
      End Get
    End Property

    Public ReadOnly Property FaceNormals As MeshFaceNormalList
      Get
        Return New MeshFaceNormalList(Me)
      End Get
    End Property

    Public ReadOnly Property VertexColors As MeshVertexColorList
      Get
        Return New MeshVertexColorList(Me)
      End Get
    End Property

    Public ReadOnly Property Ngons As List(Of MeshNgon)
      Get
        Return NG
      End Get
    End Property

    Public ReadOnly Property TopologyEdges As MeshTopologyEdgeList
      Get
        If _topo Is Nothing OrElse _topoVersion <> _version Then
          _topo = New MeshTopologyEdgeList(Me)
          _topoVersion = _version
        End If
        Return _topo
      End Get
    End Property

    Public Function DuplicateMesh() As Mesh
      Return DirectCast(Duplicate(), Mesh)
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Dim m As New Mesh()
      m.V.AddRange(V) : m.F.AddRange(F) : m.N.AddRange(N) : m.FN.AddRange(FN) : m.C.AddRange(C)
      For Each g As MeshNgon In NG
        m.NG.Add(New MeshNgon(g.BoundaryVertexIndexList(), g.FaceIndexList()))
      Next
      Return m
    End Function

    Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
      Return If(V.Count = 0, BoundingBox.Empty, New BoundingBox(V))
    End Function

    ''' <summary>Moves the vertices; normals are turned by the linear part and unitized.</summary>
    Public Overrides Function Transform(xform As Transform) As Boolean
      For i As Integer = 0 To V.Count - 1
        Dim p As Point3d = V(i)
        p.Transform(xform)
        V(i) = p
      Next
      For Each list As List(Of Vector3f) In {N, FN}
        For i As Integer = 0 To list.Count - 1
          Dim v3 As New Vector3d(list(i))
          v3.Transform(xform)
          v3.Unitize()
          list(i) = ToF(v3)
        Next
      Next
      Touch()
      Return True
    End Function

    Public Function Rotate(angleRadians As Double, rotationAxis As Vector3d, rotationCenter As Point3d) As Boolean
      Return Transform(Rhino.Geometry.Transform.Rotation(angleRadians, rotationAxis, rotationCenter))
    End Function

    ''' <summary>At least one vertex and one face, every face valid and within the vertex list.</summary>
    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        If V.Count = 0 OrElse F.Count = 0 Then Return False
        For Each f0 As MeshFace In F
          If Not f0.IsValid() OrElse Math.Max(Math.Max(f0.A, f0.B), Math.Max(f0.C, f0.D)) >= V.Count Then Return False
        Next
        Return True
      End Get
    End Property

    ''' <summary>No topology edge borders only one face.</summary>
    Public ReadOnly Property IsClosed As Boolean
      Get
        Dim t As MeshTopologyEdgeList = TopologyEdges
        If t.Count = 0 Then Return False
        For i As Integer = 0 To t.Count - 1
          If t.GetConnectedFaces(i).Length < 2 Then Return False
        Next
        Return True
      End Get
    End Property

    ''' <summary>Closed, with no topology edge bordering more than two faces.</summary>
    Public ReadOnly Property IsSolid As Boolean
      Get
        If Not IsClosed Then Return False
        Dim t As MeshTopologyEdgeList = TopologyEdges
        Return Enumerable.Range(0, t.Count).All(Function(e) t.GetConnectedFaces(e).Length = 2)
      End Get
    End Property

    Public Sub Append(other As Mesh)
      If other Is Nothing Then Return
      Dim off As Integer = V.Count
      Dim keepN As Boolean = (N.Count = V.Count OrElse V.Count = 0) AndAlso other.N.Count = other.V.Count
      Dim keepC As Boolean = (C.Count = V.Count OrElse V.Count = 0) AndAlso other.C.Count = other.V.Count AndAlso (C.Count > 0 OrElse V.Count = 0)
      Dim keepFN As Boolean = FN.Count = F.Count AndAlso other.FN.Count = other.F.Count
      Dim fOff As Integer = F.Count
      V.AddRange(other.V)
      For Each f0 As MeshFace In other.F
        F.Add(New MeshFace(f0.A + off, f0.B + off, f0.C + off, f0.D + off))
      Next
      If keepN Then N.AddRange(other.N) Else N.Clear()
      If keepC Then C.AddRange(other.C) Else C.Clear()
      If keepFN Then FN.AddRange(other.FN) Else FN.Clear()
      For Each g As MeshNgon In other.NG
        NG.Add(New MeshNgon(g.BoundaryVertexIndexList().Select(Function(x) CUInt(x + off)), g.FaceIndexList().Select(Function(x) CUInt(x + fOff))))
      Next
      Touch()
    End Sub

    Public Sub Append(meshes As IEnumerable(Of Mesh))
      For Each m As Mesh In meshes
        Append(m)
      Next
    End Sub

    Friend Shared Function ToF(v As Vector3d) As Vector3f
      Return New Vector3f(CSng(v.X), CSng(v.Y), CSng(v.Z))
    End Function

    ''' <summary>The corners of a face, three for a triangle and four for a quad.</summary>
    Friend Function Corners(f0 As MeshFace) As Integer()
      Return If(f0.IsTriangle, {f0.A, f0.B, f0.C}, {f0.A, f0.B, f0.C, f0.D})
    End Function

    ''' <summary>Twice the area times the unit normal: the cross of the sides of a triangle, of the diagonals of a quad.</summary>
    Friend Function FaceCross(i As Integer) As Vector3d
      Dim f0 As MeshFace = F(i)
      If f0.IsTriangle Then Return Vector3d.CrossProduct(V(f0.B) - V(f0.A), V(f0.C) - V(f0.A))
      Return Vector3d.CrossProduct(V(f0.C) - V(f0.A), V(f0.D) - V(f0.B))
    End Function

    Friend Function FaceNormal(i As Integer) As Vector3d
      Dim n0 As Vector3d = FaceCross(i)
      n0.Unitize()
      Return n0
    End Function

    ''' <summary>The triangles of face i: itself, or a quad cut along A-C. Each item holds the corner slots (0 to 3) used.</summary>
    Friend Shared ReadOnly TriSlots As Integer()() = {New Integer() {0, 1, 2}, New Integer() {0, 2, 3}}

    Friend Function Triangles(i As Integer) As Integer()()
      Return If(F(i).IsTriangle, {TriSlots(0)}, TriSlots)
    End Function

    Friend Shared Function Corner(f0 As MeshFace, slot As Integer) As Integer
      Select Case slot
        Case 0 : Return f0.A
        Case 1 : Return f0.B
        Case 2 : Return f0.C
        Case Else : Return f0.D
      End Select
    End Function

    ''' <summary>Keeps the vertices marked True, renumbering faces and the per-vertex lists. Faces using a dropped vertex must be gone already.</summary>
    Friend Sub KeepVertices(keep As Boolean())
      Dim map(V.Count - 1) As Integer
      Dim nv As New List(Of Point3d), nn As New List(Of Vector3f), nc As New List(Of Color)
      For i As Integer = 0 To V.Count - 1
        If keep(i) Then
          map(i) = nv.Count
          nv.Add(V(i))
          If N.Count = V.Count Then nn.Add(N(i))
          If C.Count = V.Count Then nc.Add(C(i))
        Else
          map(i) = -1
        End If
      Next
      For i As Integer = 0 To F.Count - 1
        Dim f0 As MeshFace = F(i)
        F(i) = New MeshFace(map(f0.A), map(f0.B), map(f0.C), map(f0.D))
      Next
      V.Clear() : V.AddRange(nv)
      N.Clear() : N.AddRange(nn)
      C.Clear() : C.AddRange(nc)
      NG.Clear()
      Touch()
    End Sub

    ''' <summary>Removes the vertices no face uses; returns how many went.</summary>
    Friend Function CullUnusedVertices() As Integer
      Dim used(V.Count - 1) As Boolean
      For Each f0 As MeshFace In F
        used(f0.A) = True : used(f0.B) = True : used(f0.C) = True : used(f0.D) = True
      Next
      Dim count As Integer = used.Count(Function(u) Not u)
      If count > 0 Then KeepVertices(used)
      Return count
    End Function

    ''' <summary>Topology vertex of each vertex: vertices at exactly one location share one.</summary>
    Friend Function TopologyVertexMap(ByRef count As Integer) As Integer()
      Dim map(V.Count - 1) As Integer
      Dim seen As New Dictionary(Of (Double, Double, Double), Integer)
      For i As Integer = 0 To V.Count - 1
        Dim t As Integer
        Dim key = (V(i).X + 0.0, V(i).Y + 0.0, V(i).Z + 0.0)
        If Not seen.TryGetValue(key, t) Then
          t = seen.Count
          seen.Add(key, t)
        End If
        map(i) = t
      Next
      count = seen.Count
      Return map
    End Function
  End Class

  Public Class MeshVertexList
    Private ReadOnly m As Mesh
    Friend Sub New(owner As Mesh)
      m = owner
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return m.V.Count
      End Get
    End Property

    Default Public Property Item(index As Integer) As Point3f
      Get
        Dim p As Point3d = m.V(index)
        Return New Point3f(CSng(p.X), CSng(p.Y), CSng(p.Z))
      End Get
      Set(value As Point3f)
        SetVertex(index, value)
      End Set
    End Property

    Public Function Add(vertex As Point3d) As Integer
      m.V.Add(vertex)
      m.Touch()
      Return m.V.Count - 1
    End Function

    Public Function Add(x As Double, y As Double, z As Double) As Integer
      Return Add(New Point3d(x, y, z))
    End Function

    Public Function Point3dAt(index As Integer) As Point3d
      Return m.V(index)
    End Function

    ''' <summary>Sets the vertex, or adds it when index is Count.</summary>
    Public Function SetVertex(index As Integer, vertex As Point3d) As Boolean
      If index = m.V.Count Then m.V.Add(vertex) Else m.V(index) = vertex
      m.Touch()
      Return True
    End Function

    Public Function ToPoint3dArray() As Point3d()
      Return m.V.ToArray()
    End Function

    ''' <summary>Moves each group of vertices lying within distance of one another (but not all at one spot) to the group's average; returns how many vertices moved.</summary>
    Public Function Align(distance As Double, whichVertices As IEnumerable(Of Boolean)) As Integer
      Dim use As Boolean() = If(whichVertices Is Nothing, Enumerable.Repeat(True, m.V.Count).ToArray(), whichVertices.ToArray())
      Dim sets As New DisjointSets(m.V.Count)
      For i As Integer = 0 To m.V.Count - 1
        If Not use(i) Then Continue For
        For j As Integer = i + 1 To m.V.Count - 1
          If use(j) AndAlso m.V(i).DistanceTo(m.V(j)) <= distance Then sets.Union(j, i)
        Next
      Next
      Dim moved As Integer = 0
      For Each grp In Enumerable.Range(0, m.V.Count).GroupBy(Function(i) sets.Find(i))
        Dim sum As New Vector3d(0, 0, 0)
        For Each i As Integer In grp
          sum += New Vector3d(m.V(i))
        Next
        Dim avg As New Point3d(sum / grp.Count())
        For Each i As Integer In grp
          If m.V(i) <> avg Then
            m.V(i) = avg
            moved += 1
          End If
        Next
      Next
      m.Touch()
      Return moved
    End Function

    ''' <summary>Removes the vertices and the faces using them; with shrinkFaces a quad that loses one corner becomes a triangle.</summary>
    Public Function Remove(indices As IEnumerable(Of Integer), shrinkFaces As Boolean) As Boolean
      Dim keep As Boolean() = Enumerable.Repeat(True, m.V.Count).ToArray()
      For Each i As Integer In indices
        If i >= 0 AndAlso i < keep.Length Then keep(i) = False
      Next
      Dim faces As New List(Of MeshFace)
      For Each f0 As MeshFace In m.F
        Dim rest As Integer() = m.Corners(f0).Where(Function(c) keep(c)).ToArray()
        If rest.Length = m.Corners(f0).Length Then
          faces.Add(f0)
        ElseIf shrinkFaces AndAlso f0.IsQuad AndAlso rest.Length = 3 Then
          faces.Add(New MeshFace(rest(0), rest(1), rest(2)))
        End If
      Next
      m.F.Clear() : m.F.AddRange(faces) : m.FN.Clear()
      m.KeepVertices(keep)
      Return True
    End Function

    Public Function CullUnused() As Integer
      Return m.CullUnusedVertices()
    End Function

    Public Sub Clear()
      m.V.Clear() : m.N.Clear() : m.C.Clear()
      m.Touch()
    End Sub
  End Class

  Public Class MeshFaceList
    Private ReadOnly m As Mesh
    Friend Sub New(owner As Mesh)
      m = owner
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return m.F.Count
      End Get
    End Property

    Default Public Property Item(index As Integer) As MeshFace
      Get
        Return m.F(index)
      End Get
      Set(value As MeshFace)
        m.F(index) = value
        m.Touch()
      End Set
    End Property

    Public Function GetFace(index As Integer) As MeshFace
      Return m.F(index)
    End Function

    Public Function AddFace(face As MeshFace) As Integer
      m.F.Add(face)
      m.FN.Clear()
      m.Touch()
      Return m.F.Count - 1
    End Function

    Public Function AddFace(a As Integer, b As Integer, c As Integer) As Integer
      Return AddFace(New MeshFace(a, b, c))
    End Function

    Public Function AddFace(a As Integer, b As Integer, c As Integer, d As Integer) As Integer
      Return AddFace(New MeshFace(a, b, c, d))
    End Function

    ''' <summary>Removes the faces, then the vertices no face uses any more; returns how many faces went.</summary>
    Public Function DeleteFaces(faceIndexes As IEnumerable(Of Integer)) As Integer
      Dim drop As New HashSet(Of Integer)(faceIndexes.Where(Function(i) i >= 0 AndAlso i < m.F.Count))
      Dim kept As List(Of MeshFace) = m.F.Where(Function(f0, i) Not drop.Contains(i)).ToList()
      m.F.Clear() : m.F.AddRange(kept) : m.FN.Clear()
      m.Touch()
      m.CullUnusedVertices()
      Return drop.Count
    End Function

    ''' <summary>Cuts every quad along its shorter diagonal.</summary>
    Public Function ConvertQuadsToTriangles() As Boolean
      Dim faces As New List(Of MeshFace)
      For Each f0 As MeshFace In m.F
        If f0.IsTriangle Then
          faces.Add(f0)
        ElseIf m.V(f0.A).DistanceTo(m.V(f0.C)) <= m.V(f0.B).DistanceTo(m.V(f0.D)) Then
          faces.Add(New MeshFace(f0.A, f0.B, f0.C)) : faces.Add(New MeshFace(f0.A, f0.C, f0.D))
        Else
          faces.Add(New MeshFace(f0.A, f0.B, f0.D)) : faces.Add(New MeshFace(f0.B, f0.C, f0.D))
        End If
      Next
      m.F.Clear() : m.F.AddRange(faces) : m.FN.Clear()
      m.Touch()
      Return True
    End Function

    ''' <summary>
    ''' Joins pairs of triangles that share an edge (same vertex indices) into quads, when the angle between their normals is at
    ''' most angleToleranceRadians and the quad's shorter/longer diagonal ratio is at least minimumDiagonalLengthRatio. Pairs are
    ''' taken in face order.
    ''' </summary>
    Public Function ConvertTrianglesToQuads(angleToleranceRadians As Double, minimumDiagonalLengthRatio As Double) As Boolean
      Dim used(m.F.Count - 1) As Boolean
      Dim edgeFace As New Dictionary(Of Long, Integer)
      Dim result As New List(Of MeshFace)
      Dim replaced As New Dictionary(Of Integer, MeshFace)
      For i As Integer = 0 To m.F.Count - 1
        Dim f0 As MeshFace = m.F(i)
        If f0.IsQuad Then Continue For
        Dim c As Integer() = m.Corners(f0)
        For k As Integer = 0 To 2
          Dim a As Integer = c(k), b As Integer = c((k + 1) Mod 3), opp As Integer = c((k + 2) Mod 3)
          Dim key As Long = CLng(Math.Min(a, b)) * Integer.MaxValue + Math.Max(a, b)
          Dim j As Integer
          If edgeFace.TryGetValue(key, j) AndAlso Not used(j) AndAlso Not used(i) Then
            Dim g As Integer() = m.Corners(m.F(j))
            Dim oppJ As Integer = g.First(Function(x) x <> a AndAlso x <> b)
            Dim angle As Double = Math.Acos(Math.Max(-1.0, Math.Min(1.0, m.FaceNormal(i) * m.FaceNormal(j))))
            Dim d1 As Double = m.V(a).DistanceTo(m.V(b)), d2 As Double = m.V(opp).DistanceTo(m.V(oppJ))
            Dim ratio As Double = Math.Min(d1, d2) / Math.Max(d1, d2)
            If angle <= angleToleranceRadians AndAlso ratio >= minimumDiagonalLengthRatio Then
              used(i) = True : used(j) = True
              ' Triangle i runs a, b, opp; the quad runs a, oppJ, b, opp.
              replaced(j) = New MeshFace(a, oppJ, b, opp)
              Exit For
            End If
          End If
          If Not edgeFace.ContainsKey(key) Then edgeFace(key) = i
        Next
      Next
      For i As Integer = 0 To m.F.Count - 1
        If replaced.ContainsKey(i) Then
          result.Add(replaced(i))
        ElseIf Not used(i) Then
          result.Add(m.F(i))
        End If
      Next
      m.F.Clear() : m.F.AddRange(result) : m.FN.Clear()
      m.Touch()
      Return True
    End Function
  End Class

  Public Class MeshVertexNormalList
    Private ReadOnly m As Mesh
    Friend Sub New(owner As Mesh)
      m = owner
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return m.N.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As Vector3f
      Get
        Return m.N(index)
      End Get
    End Property

    Public Function Add(normal As Vector3d) As Integer
      m.N.Add(Mesh.ToF(normal))
      Return m.N.Count - 1
    End Function

    ''' <summary>Sets the normal, or adds it when index is Count.</summary>
    Public Function SetNormal(index As Integer, normal As Vector3d) As Boolean
      If index = m.N.Count Then m.N.Add(Mesh.ToF(normal)) Else m.N(index) = Mesh.ToF(normal)
      Return True
    End Function

    Public Sub Clear()
      m.N.Clear()
    End Sub

    ''' <summary>Each vertex normal is the unit sum of the area-weighted normals of the faces around it.</summary>
    Public Function ComputeNormals() As Boolean
      Dim sums(m.V.Count - 1) As Vector3d
      For i As Integer = 0 To m.F.Count - 1
        Dim n0 As Vector3d = m.FaceCross(i)
        For Each c As Integer In m.Corners(m.F(i))
          sums(c) += n0
        Next
      Next
      m.N.Clear()
      For Each s As Vector3d In sums
        s.Unitize()
        m.N.Add(Mesh.ToF(s))
      Next
      Return True
    End Function

    Public Sub Flip()
      For i As Integer = 0 To m.N.Count - 1
        m.N(i) = Mesh.ToF(-New Vector3d(m.N(i)))
      Next
    End Sub
  End Class

  Public Class MeshFaceNormalList
    Private ReadOnly m As Mesh
    Friend Sub New(owner As Mesh)
      m = owner
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return m.FN.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As Vector3f
      Get
        Return m.FN(index)
      End Get
    End Property

    Public Function ComputeFaceNormals() As Boolean
      m.FN.Clear()
      For i As Integer = 0 To m.F.Count - 1
        m.FN.Add(Mesh.ToF(m.FaceNormal(i)))
      Next
      Return True
    End Function
  End Class

  Public Class MeshVertexColorList
    Private ReadOnly m As Mesh
    Friend Sub New(owner As Mesh)
      m = owner
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return m.C.Count
      End Get
    End Property

    Default Public Property Item(index As Integer) As Color
      Get
        Return m.C(index)
      End Get
      Set(value As Color)
        m.C(index) = value
      End Set
    End Property

    Public Function Add(colour As Color) As Integer
      m.C.Add(colour)
      Return m.C.Count - 1
    End Function

    ''' <summary>Sets the colour, or adds it when index is Count.</summary>
    Public Function SetColor(index As Integer, colour As Color) As Boolean
      If index = m.C.Count Then m.C.Add(colour) Else m.C(index) = colour
      Return True
    End Function

    Public Sub Clear()
      m.C.Clear()
    End Sub

    ''' <summary>One colour for every vertex.</summary>
    Public Function CreateMonotoneMesh(baseColor As Color) As Boolean
      m.C.Clear()
      m.C.AddRange(Enumerable.Repeat(baseColor, m.V.Count))
      Return True
    End Function
  End Class

  ''' <summary>A polygon made of faces: its boundary vertices in order and its faces.</summary>
  Public Class MeshNgon
    Private ReadOnly _vertices As UInteger()
    Private ReadOnly _faces As UInteger()

    Public Sub New(vertices As IEnumerable(Of UInteger), faces As IEnumerable(Of UInteger))
      _vertices = vertices.ToArray()
      _faces = faces.ToArray()
    End Sub

    Public ReadOnly Property BoundaryVertexCount As Integer
      Get
        Return _vertices.Length
      End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As UInteger
      Get
        Return _vertices(index)
      End Get
    End Property

    Public Function BoundaryVertexIndexList() As UInteger()
      Return DirectCast(_vertices.Clone(), UInteger())
    End Function

    Public Function FaceIndexList() As UInteger()
      Return DirectCast(_faces.Clone(), UInteger())
    End Function
  End Class

  ''' <summary>The edges between topology vertices, each with the faces that use it, in order of first use.</summary>
  Public Class MeshTopologyEdgeList
    Private ReadOnly m As Mesh
    Private ReadOnly _ends As New List(Of Integer())
    Private ReadOnly _faces As New List(Of List(Of Integer))
    Private ReadOnly _ngonFaces As New HashSet(Of Integer)

    Friend Sub New(owner As Mesh)
      m = owner
      Dim tvCount As Integer
      Dim tv As Integer() = m.TopologyVertexMap(tvCount)
      Dim index As New Dictionary(Of Long, Integer)
      For i As Integer = 0 To m.F.Count - 1
        Dim c As Integer() = m.Corners(m.F(i))
        For k As Integer = 0 To c.Length - 1
          Dim a As Integer = tv(c(k)), b As Integer = tv(c((k + 1) Mod c.Length))
          Dim key As Long = CLng(Math.Min(a, b)) * Integer.MaxValue + Math.Max(a, b)
          Dim e As Integer
          If Not index.TryGetValue(key, e) Then
            e = _ends.Count
            index.Add(key, e)
            _ends.Add({c(k), c((k + 1) Mod c.Length)})
            _faces.Add(New List(Of Integer))
          End If
          If Not _faces(e).Contains(i) Then _faces(e).Add(i)
        Next
      Next
      For Each g As MeshNgon In m.NG
        For Each f0 As UInteger In g.FaceIndexList()
          _ngonFaces.Add(CInt(f0))
        Next
      Next
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return _ends.Count
      End Get
    End Property

    Public Function EdgeLine(edgeIndex As Integer) As Line
      Return New Line(m.V(_ends(edgeIndex)(0)), m.V(_ends(edgeIndex)(1)))
    End Function

    ''' <summary>The vertex index at one end (0 or 1) of the edge.</summary>
    Friend Function EdgeEnd(edgeIndex As Integer, [end] As Integer) As Integer
      Return _ends(edgeIndex)([end])
    End Function

    Public Function GetConnectedFaces(edgeIndex As Integer) As Integer()
      Return _faces(edgeIndex).ToArray()
    End Function

    ''' <summary>True when every face on the edge belongs to one ngon.</summary>
    Public Function IsNgonInterior(edgeIndex As Integer) As Boolean
      Dim fs As List(Of Integer) = _faces(edgeIndex)
      If fs.Count < 2 Then Return False
      For Each g As MeshNgon In m.NG
        Dim set0 As New HashSet(Of UInteger)(g.FaceIndexList())
        If fs.All(Function(f0) set0.Contains(CUInt(f0))) Then Return True
      Next
      Return False
    End Function
  End Class

  ''' <summary>A location on a mesh: its face and the four barycentric weights of the face's corners.</summary>
  Public Class MeshPoint
    Public Property Mesh As Mesh
    Public Property FaceIndex As Integer
    Public Property Point As Point3d
    Public Property T As Double() = New Double(3) {}
  End Class
End Namespace

Namespace Rhino.Geometry.Intersect
  ''' <summary>Accepted where the host caches intersection data; the stand-in keeps nothing in it.</summary>
  Public Class MeshIntersectionCache
  End Class
End Namespace
