' Stand-in for RhinoCommon (host of Surface Components): boundary representations. A Brep holds faces (a surface
' each, with trim loops kept as polygons of Point2d in the face's UV space), edges (a 3D curve each, with the trims
' that use it), vertices, loops and trims. Edges are matched by sampling within the given tolerance (default 0.01): a
' naked edge is first split where a naked edge running along part of it ends or turns off it (polylines at their
' corners, closed polylines at their starts too), and an edge may gather more than two trims.
Imports System.Collections
Imports System.Collections.Generic

Namespace Rhino.Geometry
  Public Enum EdgeAdjacency
    None = 0
    Naked = 1
    Interior = 2
    NonManifold = 3
  End Enum

  Public Enum BrepLoopType
    Unknown = 0
    Outer = 1
    Inner = 2
  End Enum

  Public Enum BrepSolidOrientation
    Unknown = -1
    None = 0
    Outward = 1
    Inward = 2
  End Enum

  ''' <summary>A read-only indexed list of Brep parts.</summary>
  Public Class BrepPartList(Of T)
    Implements IEnumerable(Of T)
    Friend ReadOnly Items As New List(Of T)

    Public ReadOnly Property Count As Integer
      Get
        Return Items.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As T
      Get
        Return Items(index)
      End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
      Return Items.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
      Return Items.GetEnumerator()
    End Function
  End Class

  Public Class BrepFaceList
    Inherits BrepPartList(Of BrepFace)
  End Class

  Public Class BrepEdgeList
    Inherits BrepPartList(Of BrepEdge)
  End Class

  Public Class BrepVertexList
    Inherits BrepPartList(Of BrepVertex)
  End Class

  Public Class BrepLoopList
    Inherits BrepPartList(Of BrepLoop)
  End Class

  Public Class BrepTrimList
    Inherits BrepPartList(Of BrepTrim)
  End Class

  Partial Public Class Brep
    Inherits GeometryBase

    Private ReadOnly m_faces As New BrepFaceList
    Private ReadOnly m_edges As New BrepEdgeList
    Private ReadOnly m_vertices As New BrepVertexList
    Private ReadOnly m_loops As New BrepLoopList
    Private ReadOnly m_trims As New BrepTrimList

    Public Sub New()
    End Sub

    Public ReadOnly Property Faces As BrepFaceList
      Get
        Return m_faces
      End Get
    End Property

    Public ReadOnly Property Edges As BrepEdgeList
      Get
        Return m_edges
      End Get
    End Property

    Public ReadOnly Property Vertices As BrepVertexList
      Get
        Return m_vertices
      End Get
    End Property

    Public ReadOnly Property Loops As BrepLoopList
      Get
        Return m_loops
      End Get
    End Property

    Public ReadOnly Property Trims As BrepTrimList
      Get
        Return m_trims
      End Get
    End Property

    Friend Shared ReadOnly Property DefaultTolerance As Double
      Get
        Return RhinoDoc.ActiveDoc.ModelAbsoluteTolerance
      End Get
    End Property

    Public Function DuplicateBrep() As Brep
      Return DirectCast(Duplicate(), Brep)
    End Function

    Public Overrides ReadOnly Property IsValid As Boolean
      Get
        Return m_faces.Count > 0
      End Get
    End Property

    ''' <summary>Every edge borders exactly two faces.</summary>
    Public ReadOnly Property IsSolid As Boolean
      Get
        If m_faces.Count = 0 Then Return False
        For Each e As BrepEdge In m_edges
          If e.TrimList.Count <> 2 Then Return False
        Next
        Return True
      End Get
    End Property

    ''' <summary>A Brep of one face whose outer loop is its domain rectangle.</summary>
    Public ReadOnly Property IsSurface As Boolean
      Get
        Return m_faces.Count = 1 AndAlso m_faces(0).IsSurface
      End Get
    End Property

    Public Overrides Function Duplicate() As GeometryBase
      Dim all As New List(Of Integer)
      For i As Integer = 0 To m_faces.Count - 1
        all.Add(i)
      Next
      Return ExtractFaces(all)
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      For Each f As BrepFace In m_faces
        f.m_surface.Transform(xform)
      Next
      For Each e As BrepEdge In m_edges
        e.m_curve.Transform(xform)
      Next
      For Each v As BrepVertex In m_vertices
        Dim p As Point3d = v.Location
        p.Transform(xform)
        v.Location = p
      Next
      Return True
    End Function

    Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
      Dim pts As New List(Of Point3d)
      For Each f As BrepFace In m_faces
        pts.AddRange(BrepTessellation.FaceTriangles(f, 16).Points)
      Next
      For Each e As BrepEdge In m_edges
        pts.AddRange(BrepCurveSampling.Sample(e, 32))
      Next
      Return If(pts.Count = 0, BoundingBox.Empty, New BoundingBox(pts))
    End Function

    Public Sub Flip()
      For Each f As BrepFace In m_faces
        f.OrientationIsReversed = Not f.OrientationIsReversed
      Next
    End Sub

    Public Function DuplicateEdgeCurves() As Curve()
      Return DuplicateEdgeCurves(False)
    End Function

    Public Function DuplicateEdgeCurves(nakedOnly As Boolean) As Curve()
      Dim result As New List(Of Curve)
      For Each e As BrepEdge In m_edges
        If Not nakedOnly OrElse e.Valence = EdgeAdjacency.Naked Then result.Add(e.DuplicateCurve())
      Next
      Return result.ToArray()
    End Function

    Public Function DuplicateVertices() As Point3d()
      Dim result As New List(Of Point3d)
      For Each v As BrepVertex In m_vertices
        result.Add(v.Location)
      Next
      Return result.ToArray()
    End Function

    ' ---- construction -------------------------------------------------------------------------------------------

    ''' <summary>One trim of a loop being built: its UV polyline and, optionally, the 3D curve of its edge.</summary>
    Friend Class TrimSpec
      Public UV As List(Of Point2d)
      Public Curve3d As Curve
      Public CurveReversed As Boolean
      Public Sub New(uv As List(Of Point2d), Optional curve3d As Curve = Nothing)
        Me.UV = uv : Me.Curve3d = curve3d
      End Sub
    End Class

    ''' <summary>
    ''' Adds a face on the surface (which the face then owns) with the given loops (the first is the outer one). Each
    ''' trim gets its own new edge (the given 3D curve, else the surface traced along the trim) unless it is singular.
    ''' Loops are turned so the outer one runs counter-clockwise in UV and the inner ones clockwise.
    ''' </summary>
    Friend Function AddFace(surface As Surface, loops As List(Of List(Of TrimSpec)), Optional reversed As Boolean = False) As BrepFace
      Dim face As New BrepFace(Me, surface) With {.OrientationIsReversed = reversed}
      m_faces.Items.Add(face)
      For li As Integer = 0 To loops.Count - 1
        Dim specs As List(Of TrimSpec) = loops(li)
        Dim poly As New List(Of Point2d)
        For Each s As TrimSpec In specs
          poly.AddRange(s.UV)
        Next
        Dim wantCcw As Boolean = (li = 0)
        Dim flip As Boolean = (BrepTessellation.SignedArea(poly) > 0) <> wantCcw
        Dim lp As New BrepLoop(face, If(li = 0, BrepLoopType.Outer, BrepLoopType.Inner))
        face.m_loops.Add(lp)
        m_loops.Items.Add(lp)
        Dim order As New List(Of TrimSpec)(specs)
        If flip Then order.Reverse()
        For Each s As TrimSpec In order
          Dim uv As New List(Of Point2d)(s.UV)
          If flip Then uv.Reverse()
          Dim tr As New BrepTrim(lp, uv)
          lp.m_trims.Add(tr)
          m_trims.Items.Add(tr)
          Dim c As Curve = s.Curve3d
          If c Is Nothing Then c = New BrepTraceCurve(surface.DuplicateSurface(), s.UV)
          If IsSingular(c) Then Continue For
          Dim e As New BrepEdge(Me, c)
          m_edges.Items.Add(e)
          e.TrimList.Add(tr)
          tr.m_edge = e
          tr.IsReversed = flip Xor s.CurveReversed
        Next
      Next
      Return face
    End Function

    Private Shared Function IsSingular(c As Curve) As Boolean
      If c.PointAtStart.DistanceTo(c.PointAtEnd) > RhinoMath.ZeroTolerance * 1000 Then Return False
      Dim pts As List(Of Point3d) = BrepCurveSampling.Sample(c, 8)
      For Each p As Point3d In pts
        If p.DistanceTo(pts(0)) > RhinoMath.ZeroTolerance * 1000 Then Return False
      Next
      Return True
    End Function

    ''' <summary>A face on the whole domain of the surface, its four sides as trims.</summary>
    Friend Function AddUntrimmedFace(surface As Surface, Optional reversed As Boolean = False) As BrepFace
      Dim u As Interval = surface.Domain(0), v As Interval = surface.Domain(1)
      Dim c As Point2d() = {New Point2d(u.T0, v.T0), New Point2d(u.T1, v.T0), New Point2d(u.T1, v.T1), New Point2d(u.T0, v.T1)}
      Dim lp As New List(Of TrimSpec)
      For i As Integer = 0 To 3
        lp.Add(New TrimSpec(New List(Of Point2d) From {c(i), c((i + 1) Mod 4)}))
      Next
      Return AddFace(surface, New List(Of List(Of TrimSpec)) From {lp}, reversed)
    End Function

    ''' <summary>Merges naked edges that run along each other within tolerance (three or more into one non-manifold edge), then rebuilds the vertices.</summary>
    Friend Sub MatchEdges(tolerance As Double)
      SplitAtEdgeEnds(tolerance)
      ' each naked edge's ends and box, to pass over pairs that cannot match
      Dim ends As New Dictionary(Of BrepEdge, Point3d())
      Dim boxes As New Dictionary(Of BrepEdge, BoundingBox)
      For Each e As BrepEdge In m_edges
        If e.TrimList.Count <> 1 Then Continue For
        ends(e) = {e.PointAtStart, e.PointAtEnd}
        Dim bb As New BoundingBox(BrepCurveSampling.Sample(e, 16))
        bb.Inflate(tolerance + 0.1 * bb.Diagonal.Length)
        boxes(e) = bb
      Next
      Dim i As Integer = 0
      While i < m_edges.Count
        Dim a As BrepEdge = m_edges(i)
        If ends.ContainsKey(a) Then
          For j As Integer = m_edges.Count - 1 To i + 1 Step -1
            Dim b As BrepEdge = m_edges(j)
            If b.TrimList.Count <> 1 OrElse Not MayMatch(ends(a), ends(b), boxes(a), boxes(b), tolerance) Then Continue For
            Dim sameDir As Boolean
            If Not BrepCurveSampling.Coincide(a, b, tolerance, sameDir) Then Continue For
            For Each t As BrepTrim In b.TrimList
              t.m_edge = a
              If Not sameDir Then t.IsReversed = Not t.IsReversed
              a.TrimList.Add(t)
            Next
            m_edges.Items.RemoveAt(j)
          Next
        End If
        i += 1
      End While
      RebuildVertices(tolerance)
    End Sub

    Private Shared Function MayMatch(ea As Point3d(), eb As Point3d(), ba As BoundingBox, bb As BoundingBox, tolerance As Double) As Boolean
      If ba.Max.X < bb.Min.X OrElse bb.Max.X < ba.Min.X OrElse ba.Max.Y < bb.Min.Y OrElse bb.Max.Y < ba.Min.Y OrElse ba.Max.Z < bb.Min.Z OrElse bb.Max.Z < ba.Min.Z Then Return False
      Dim closedA As Boolean = ea(0).DistanceTo(ea(1)) <= tolerance, closedB As Boolean = eb(0).DistanceTo(eb(1)) <= tolerance
      If closedA OrElse closedB Then Return closedA = closedB
      Return (ea(0).DistanceTo(eb(0)) <= tolerance AndAlso ea(1).DistanceTo(eb(1)) <= tolerance) OrElse
             (ea(0).DistanceTo(eb(1)) <= tolerance AndAlso ea(1).DistanceTo(eb(0)) <= tolerance)
    End Function

    ''' <summary>
    ''' Splits each naked edge where a naked edge that runs along part of it ends or turns off it, so the pieces can
    ''' match: at the other edge's ends (a closed polyline's start too; a smooth closed edge has none) with a side along it, and at its polyline corners with
    ''' one side along it and the other off it (a side is along it when its point 10 tolerances, at most halfway, from the
    ''' corner is). Edges are seen as their polylines, a polyline's own corners else its sample polyline, so the corners
    ''' are exact.
    ''' </summary>
    Private Sub SplitAtEdgeEnds(tolerance As Double)
      Dim naked As List(Of BrepEdge) = m_edges.Items.FindAll(Function(e) e.TrimList.Count = 1)
      Dim poly As New Dictionary(Of BrepEdge, List(Of Point3d)), corners As New Dictionary(Of BrepEdge, Boolean), boxes As New Dictionary(Of BrepEdge, BoundingBox)
      For Each e As BrepEdge In naked
        Dim pl As Polyline = Nothing
        corners(e) = e.TryGetPolyline(pl)
        poly(e) = If(corners(e), New List(Of Point3d)(pl), New List(Of Point3d)(e.Sampled()))
        Dim bb As New BoundingBox(poly(e))
        bb.Inflate(tolerance)
        boxes(e) = bb
      Next
      For Each a As BrepEdge In naked
        Dim pa As List(Of Point3d) = poly(a), at As New List(Of Point3d)
        Dim onA As Func(Of Point3d, Boolean) = Function(q) boxes(a).Contains(q) AndAlso BrepCurveSampling.DistanceToPolyline(q, pa) <= tolerance
        For Each b As BrepEdge In naked
          Dim pb As List(Of Point3d) = poly(b), last As Integer = pb.Count - 1
          If b Is a Then Continue For
          Dim closed As Boolean = pb(0).DistanceTo(pb(last)) <= tolerance
          For k As Integer = 0 To last
            Dim isEnd As Boolean = (k = 0 OrElse k = last)
            If (Not isEnd AndAlso Not corners(b)) OrElse (closed AndAlso (k = last OrElse Not corners(b))) Then Continue For
            Dim p As Point3d = pb(k)
            If p.DistanceTo(pa(0)) <= tolerance OrElse p.DistanceTo(pa(pa.Count - 1)) <= tolerance OrElse at.Exists(Function(q) q.DistanceTo(p) <= tolerance) OrElse Not onA(p) Then Continue For
            Dim k0 As Integer = If(k > 0, k - 1, If(closed, last - 1, -1)), k1 As Integer = If(k < last, k + 1, -1)
            Dim before As Boolean = k0 >= 0 AndAlso onA(Toward(p, pb(k0), 10 * tolerance)), after As Boolean = k1 >= 0 AndAlso onA(Toward(p, pb(k1), 10 * tolerance))
            If If(isEnd, before OrElse after, before <> after) Then at.Add(p)
          Next
        Next
        If at.Count > 0 Then SplitEdge(a, at)
      Next
    End Sub

    ''' <summary>The point the given distance from p toward q, but no further than halfway.</summary>
    Private Shared Function Toward(p As Point3d, q As Point3d, distance As Double) As Point3d
      Return p + Math.Min(0.5, distance / Math.Max(p.DistanceTo(q), distance)) * (q - p)
    End Function

    ''' <summary>Replaces a naked edge and its trim by pieces that end at the given points, each edge the surface traced along its trim.</summary>
    Private Sub SplitEdge(e As BrepEdge, at As List(Of Point3d))
      Dim t As BrepTrim = e.TrimList(0)
      Dim srf As Surface = t.Face.UnderlyingSurface()
      ' where along the trim's polyline each point falls: segment index plus fraction
      Dim places As New List(Of Double)
      For Each p As Point3d In at
        Dim best As Double = 0, bestD As Double = Double.MaxValue
        For k As Integer = 0 To t.m_uv.Count - 2
          Dim lo As Double = 0, hi As Double = 1
          For it As Integer = 1 To 60
            Dim m1 As Double = lo + (hi - lo) / 3, m2 As Double = hi - (hi - lo) / 3
            If TrimPoint(srf, t.m_uv, k + m1).DistanceTo(p) < TrimPoint(srf, t.m_uv, k + m2).DistanceTo(p) Then hi = m2 Else lo = m1
          Next
          Dim d As Double = TrimPoint(srf, t.m_uv, k + lo).DistanceTo(p)
          If d < bestD Then bestD = d : best = k + lo
        Next
        places.Add(best)
      Next
      places.Sort()
      places.Add(t.m_uv.Count - 1)
      Dim lp As BrepLoop = t.m_loop
      Dim index As Integer = lp.m_trims.IndexOf(t)
      lp.m_trims.RemoveAt(index) : m_trims.Items.Remove(t) : m_edges.Items.Remove(e)
      Dim from As Double = 0
      For Each place As Double In places
        Dim uv As New List(Of Point2d) From {TrimUV(t.m_uv, from)}
        For k As Integer = CInt(Math.Floor(from)) + 1 To CInt(Math.Ceiling(place)) - 1
          uv.Add(t.m_uv(k))
        Next
        uv.Add(TrimUV(t.m_uv, place))
        from = place
        Dim piece As New BrepTrim(lp, uv)
        lp.m_trims.Insert(index, piece) : index += 1
        m_trims.Items.Add(piece)
        Dim pe As New BrepEdge(Me, New BrepTraceCurve(srf.DuplicateSurface(), uv))
        pe.TrimList.Add(piece) : piece.m_edge = pe
        m_edges.Items.Add(pe)
      Next
    End Sub

    Private Shared Function TrimUV(uv As List(Of Point2d), place As Double) As Point2d
      Dim k As Integer = CInt(Math.Min(Math.Floor(place), uv.Count - 2)), f As Double = place - k
      Return New Point2d(uv(k).X + f * (uv(k + 1).X - uv(k).X), uv(k).Y + f * (uv(k + 1).Y - uv(k).Y))
    End Function

    Private Shared Function TrimPoint(srf As Surface, uv As List(Of Point2d), place As Double) As Point3d
      Dim p As Point2d = TrimUV(uv, place)
      Return srf.PointAt(p.X, p.Y)
    End Function

    ''' <summary>Vertices at the edges' end points, merged within tolerance.</summary>
    Friend Sub RebuildVertices(tolerance As Double)
      m_vertices.Items.Clear()
      Dim grid As New BrepOpsCore.PointGrid(tolerance), pts As New List(Of Point3d)
      For Each e As BrepEdge In m_edges
        e.StartVertex = VertexAt(e.PointAtStart, grid, pts)
        e.EndVertex = VertexAt(e.PointAtEnd, grid, pts)
        e.StartVertex.EdgeList.Add(e)
        If e.EndVertex IsNot e.StartVertex Then e.EndVertex.EdgeList.Add(e)
      Next
    End Sub

    ''' <summary>The vertex within tolerance of p (found through the grid of the vertices' points), else a new one.</summary>
    Private Function VertexAt(p As Point3d, grid As BrepOpsCore.PointGrid, pts As List(Of Point3d)) As BrepVertex
      Dim j As Integer = grid.Find(p, pts)
      If j >= 0 Then Return m_vertices(j)
      Dim nv As New BrepVertex(Me, p)
      m_vertices.Items.Add(nv)
      pts.Add(p) : grid.Add(p, pts.Count - 1)
      Return nv
    End Function

    ''' <summary>Turns faces so each interior edge is run in opposite directions by its two trims.</summary>
    Friend Sub OrientFaces()
      Dim done As New HashSet(Of BrepFace)
      For Each seed As BrepFace In m_faces
        If done.Contains(seed) Then Continue For
        done.Add(seed)
        Dim queue As New Queue(Of BrepFace)
        queue.Enqueue(seed)
        While queue.Count > 0
          Dim f As BrepFace = queue.Dequeue()
          For Each lp As BrepLoop In f.m_loops
            For Each t As BrepTrim In lp.m_trims
              If t.m_edge Is Nothing OrElse t.m_edge.TrimList.Count <> 2 Then Continue For
              Dim other As BrepTrim = If(t.m_edge.TrimList(0) Is t, t.m_edge.TrimList(1), t.m_edge.TrimList(0))
              Dim g As BrepFace = other.Face
              If done.Contains(g) Then Continue For
              If t.RunsForward = other.RunsForward Then g.OrientationIsReversed = Not g.OrientationIsReversed
              done.Add(g)
              queue.Enqueue(g)
            Next
          Next
        End While
      Next
    End Sub

    ''' <summary>A new Brep of copies of the given faces with the edges and vertices they use.</summary>
    Friend Function ExtractFaces(faceIndices As IEnumerable(Of Integer)) As Brep
      Dim b As New Brep()
      Dim edgeMap As New Dictionary(Of BrepEdge, BrepEdge)
      For Each fi As Integer In faceIndices
        Dim f As BrepFace = m_faces(fi)
        Dim nf As New BrepFace(b, f.m_surface.DuplicateSurface()) With {.OrientationIsReversed = f.OrientationIsReversed}
        b.m_faces.Items.Add(nf)
        For Each lp As BrepLoop In f.m_loops
          Dim nl As New BrepLoop(nf, lp.LoopType)
          nf.m_loops.Add(nl)
          b.m_loops.Items.Add(nl)
          For Each t As BrepTrim In lp.m_trims
            Dim nt As New BrepTrim(nl, New List(Of Point2d)(t.m_uv)) With {.IsReversed = t.IsReversed}
            nl.m_trims.Add(nt)
            b.m_trims.Items.Add(nt)
            If t.m_edge Is Nothing Then Continue For
            Dim ne As BrepEdge = Nothing
            If Not edgeMap.TryGetValue(t.m_edge, ne) Then
              ne = New BrepEdge(b, t.m_edge.m_curve.DuplicateCurve())
              edgeMap(t.m_edge) = ne
              b.m_edges.Items.Add(ne)
            End If
            ne.TrimList.Add(nt)
            nt.m_edge = ne
          Next
        Next
      Next
      b.RebuildVertices(DefaultTolerance)
      Return b
    End Function

    ''' <summary>Splits into the groups of faces connected through shared edges.</summary>
    Friend Function ConnectedPieces() As List(Of Brep)
      Dim pieces As New List(Of Brep)
      Dim seen As New HashSet(Of BrepFace)
      For Each seed As BrepFace In m_faces
        If seen.Contains(seed) Then Continue For
        Dim group As New List(Of Integer)
        Dim stack As New Stack(Of BrepFace)
        stack.Push(seed)
        seen.Add(seed)
        While stack.Count > 0
          Dim f As BrepFace = stack.Pop()
          group.Add(f.FaceIndex)
          For Each t As BrepTrim In f.m_loops.SelectMany(Function(lp) lp.m_trims)
            If t.m_edge Is Nothing Then Continue For
            For Each o As BrepTrim In t.m_edge.TrimList
              If seen.Add(o.Face) Then stack.Push(o.Face)
            Next
          Next
        End While
        group.Sort()
        pieces.Add(ExtractFaces(group))
      Next
      Return pieces
    End Function

    ''' <summary>Outward for a solid of positive volume, inward for negative, None when not solid.</summary>
    Public ReadOnly Property SolidOrientation As BrepSolidOrientation
      Get
        If Not IsSolid Then Return BrepSolidOrientation.None
        Dim v As Double = BrepTessellation.SignedVolume(Me)
        Return If(v >= 0, BrepSolidOrientation.Outward, BrepSolidOrientation.Inward)
      End Get
    End Property

    ' ---- makers -------------------------------------------------------------------------------------------------

    Public Shared Function CreateFromSurface(surface As Surface) As Brep
      If surface Is Nothing Then Return Nothing
      Dim face As BrepFace = TryCast(surface, BrepFace)
      If face IsNot Nothing Then Return face.DuplicateFace(False)
      Dim b As New Brep()
      b.AddUntrimmedFace(surface.DuplicateSurface())
      b.MatchEdges(DefaultTolerance)
      Return b
    End Function

    ''' <summary>Six faces with outward normals, joined.</summary>
    Public Shared Function CreateFromBox(box As Box) As Brep
      If Not box.IsValid Then Return Nothing
      Dim c As Point3d() = box.GetCorners()
      ' each face as corners counter-clockwise seen from outside
      Dim quads As Integer()() = {New Integer() {0, 3, 2, 1}, New Integer() {4, 5, 6, 7}, New Integer() {0, 1, 5, 4},
                                  New Integer() {1, 2, 6, 5}, New Integer() {2, 3, 7, 6}, New Integer() {3, 0, 4, 7}}
      Dim b As New Brep()
      For Each q As Integer() In quads
        b.AddUntrimmedFace(New BrepPlaneSurface(c(q(0)), c(q(1)), c(q(3))))
      Next
      b.MatchEdges(DefaultTolerance)
      If b.SolidOrientation = BrepSolidOrientation.Inward Then b.Flip()
      Return b
    End Function

    Public Shared Function CreateFromBox(box As BoundingBox) As Brep
      Return CreateFromBox(New Box(box))
    End Function

    Public Shared Function CreatePlanarBreps(inputLoop As Curve) As Brep()
      Return CreatePlanarBreps(New Curve() {inputLoop}, DefaultTolerance)
    End Function

    Public Shared Function CreatePlanarBreps(inputLoops As IEnumerable(Of Curve)) As Brep()
      Return CreatePlanarBreps(inputLoops, DefaultTolerance)
    End Function

    ''' <summary>
    ''' Closed planar curves make trimmed planar faces: each curve that lies inside another (an odd number deep)
    ''' becomes a hole in it. Curves not closed or not planar are skipped; Nothing when nothing is made.
    ''' </summary>
    Public Shared Function CreatePlanarBreps(inputLoops As IEnumerable(Of Curve), tolerance As Double) As Brep()
      If inputLoops Is Nothing Then Return Nothing
      Dim loops As New List(Of List(Of LoopPart))
      For Each c As Curve In inputLoops
        If c IsNot Nothing Then loops.Add(New List(Of LoopPart) From {New LoopPart(c, False)})
      Next
      Dim result As List(Of Brep) = PlanarBrepsFromLoops(loops, tolerance)
      Return If(result.Count = 0, Nothing, result.ToArray())
    End Function

    ''' <summary>A curve of a loop, and whether the loop runs against it.</summary>
    Friend Structure LoopPart
      Public Curve As Curve
      Public Reversed As Boolean
      Public Sub New(c As Curve, reversed As Boolean)
        Curve = c : Me.Reversed = reversed
      End Sub
    End Structure

    ''' <summary>The loop's polygon along the loop's direction, its first point repeated at the end.</summary>
    Private Shared Function LoopPolygon(parts As List(Of LoopPart)) As List(Of Point3d)
      Dim pts As New List(Of Point3d)
      For Each part As LoopPart In parts
        Dim p As List(Of Point3d) = BrepCurveSampling.Polygon(part.Curve)
        If part.Reversed Then p.Reverse()
        If pts.Count > 0 Then p.RemoveAt(0)
        pts.AddRange(p)
      Next
      Return pts
    End Function

    ''' <summary>Planar faces from closed planar loops of curves; loops inside others become holes. A trim per curve.</summary>
    Friend Shared Function PlanarBrepsFromLoops(loops As List(Of List(Of LoopPart)), tolerance As Double) As List(Of Brep)
      If tolerance <= 0 Then tolerance = DefaultTolerance
      Dim kept As New List(Of List(Of LoopPart)), polys As New List(Of List(Of Point3d)), planes As New List(Of Plane)
      For Each parts As List(Of LoopPart) In loops
        Dim pts As List(Of Point3d) = LoopPolygon(parts)
        If pts.Count < 4 OrElse pts(0).DistanceTo(pts(pts.Count - 1)) > tolerance Then Continue For
        pts.RemoveAt(pts.Count - 1)
        Dim pl As Plane, dev As Double
        If Plane.FitPlaneToPoints(pts, pl, dev) <> PlaneFitResult.Success OrElse dev > tolerance Then Continue For
        If Vector3d.CrossProduct(pl.XAxis, pl.YAxis) * BrepCurveSampling.NewellNormal(pts) < 0 Then pl = New Plane(pl.Origin, pl.YAxis, pl.XAxis)
        kept.Add(parts) : polys.Add(pts) : planes.Add(pl)
      Next
      ' a loop's depth is the number of coplanar loops around it; its parent the smallest of them
      Dim n As Integer = kept.Count
      Dim parent(Math.Max(n - 1, 0)) As Integer, depth(Math.Max(n - 1, 0)) As Integer
      For i As Integer = 0 To n - 1
        parent(i) = -1
        Dim best As Double = Double.MaxValue
        For j As Integer = 0 To n - 1
          If i = j OrElse Not Coplanar(planes(i), planes(j), polys(i), tolerance) Then Continue For
          Dim outer As List(Of Point2d) = ToUV(planes(j), polys(j))
          If Not BrepTessellation.Inside(outer, ToUV(planes(j), polys(i))(0)) Then Continue For
          depth(i) += 1
          Dim area As Double = Math.Abs(BrepTessellation.SignedArea(outer))
          If area < best Then best = area : parent(i) = j
        Next
      Next
      Dim result As New List(Of Brep)
      For i As Integer = 0 To n - 1
        If depth(i) Mod 2 = 1 Then Continue For
        Dim pl As Plane = planes(i)
        Dim specs As New List(Of List(Of TrimSpec)) From {LoopSpecs(pl, kept(i))}
        For j As Integer = 0 To n - 1
          If parent(j) = i AndAlso depth(j) Mod 2 = 1 Then specs.Add(LoopSpecs(pl, kept(j)))
        Next
        Dim bb As New BoundingBox(ToUV(pl, polys(i)).ConvertAll(Function(p) New Point3d(p.X, p.Y, 0)))
        Dim b As New Brep()
        b.AddFace(New BrepPlaneSurface(pl, New Interval(bb.Min.X, bb.Max.X), New Interval(bb.Min.Y, bb.Max.Y)), specs)
        b.MatchEdges(tolerance)
        result.Add(b)
      Next
      Return result
    End Function

    Private Shared Function Coplanar(a As Plane, b As Plane, pts As List(Of Point3d), tolerance As Double) As Boolean
      If Math.Abs(a.Normal * b.Normal) < Math.Cos(RhinoDoc.ActiveDoc.ModelAngleToleranceRadians) Then Return False
      Return Math.Abs(b.DistanceTo(pts(0))) <= tolerance
    End Function

    Private Shared Function ToUV(pl As Plane, pts As List(Of Point3d)) As List(Of Point2d)
      Return pts.ConvertAll(Function(p)
                              Dim s, t As Double
                              pl.ClosestParameter(p, s, t)
                              Return New Point2d(s, t)
                            End Function)
    End Function

    Private Shared Function LoopSpecs(pl As Plane, parts As List(Of LoopPart)) As List(Of TrimSpec)
      Dim specs As New List(Of TrimSpec)
      For Each part As LoopPart In parts
        Dim pts As List(Of Point3d) = BrepCurveSampling.Polygon(part.Curve)
        If part.Reversed Then pts.Reverse()
        specs.Add(New TrimSpec(ToUV(pl, pts), part.Curve.DuplicateCurve()) With {.CurveReversed = part.Reversed})
      Next
      Return specs
    End Function

    ''' <summary>Joins the Breps at edges that run along each other within tolerance; one Brep per connected piece.</summary>
    Public Shared Function JoinBreps(brepsToJoin As IEnumerable(Of Brep), tolerance As Double) As Brep()
      If brepsToJoin Is Nothing Then Return Nothing
      Dim all As New Brep()
      For Each b As Brep In brepsToJoin
        If b Is Nothing Then Continue For
        all.Append(b)
      Next
      If all.m_faces.Count = 0 Then Return Nothing
      all.MatchEdges(Math.Max(tolerance, RhinoMath.ZeroTolerance))
      all.OrientFaces()
      Dim pieces As List(Of Brep) = all.ConnectedPieces()
      For Each p As Brep In pieces
        If p.SolidOrientation = BrepSolidOrientation.Inward Then p.Flip()
      Next
      Return pieces.ToArray()
    End Function

    ''' <summary>Adds copies of the other Brep's parts, without joining them.</summary>
    Public Sub Append(other As Brep)
      Dim copy As Brep = other.DuplicateBrep()
      For Each f As BrepFace In copy.m_faces
        f.m_brep = Me
        m_faces.Items.Add(f)
      Next
      For Each e As BrepEdge In copy.m_edges
        e.m_brep = Me
        m_edges.Items.Add(e)
      Next
      m_loops.Items.AddRange(copy.m_loops)
      m_trims.Items.AddRange(copy.m_trims)
      RebuildVertices(DefaultTolerance)
    End Sub
  End Class

  ''' <summary>A face: a surface (its own) seen through the Brep, with orientation and trim loops.</summary>
  Partial Public Class BrepFace
    Inherits Surface

    Friend m_brep As Brep
    Friend m_surface As Surface
    Friend ReadOnly m_loops As New List(Of BrepLoop)

    Friend Sub New(brep As Brep, surface As Surface)
      m_brep = brep : m_surface = surface
    End Sub

    Public ReadOnly Property Brep As Brep
      Get
        Return m_brep
      End Get
    End Property

    Public ReadOnly Property FaceIndex As Integer
      Get
        Return m_brep.Faces.Items.IndexOf(Me)
      End Get
    End Property

    Public Property OrientationIsReversed As Boolean

    Public Function UnderlyingSurface() As Surface
      Return m_surface
    End Function

    Public ReadOnly Property Loops As IList(Of BrepLoop)
      Get
        Return m_loops.AsReadOnly()
      End Get
    End Property

    Public ReadOnly Property OuterLoop As BrepLoop
      Get
        Return m_loops.Find(Function(l) l.LoopType = BrepLoopType.Outer)
      End Get
    End Property

    ''' <summary>One loop, the domain rectangle.</summary>
    Public ReadOnly Property IsSurface As Boolean
      Get
        If m_loops.Count <> 1 Then Return False
        Dim poly As List(Of Point2d) = BrepTessellation.CleanPolygon(m_loops(0).Polygon())
        Dim u As Interval = Domain(0), v As Interval = Domain(1)
        Dim area As Double = Math.Abs(BrepTessellation.SignedArea(poly))
        If Math.Abs(area - u.Length * v.Length) > 0.000001 * Math.Abs(u.Length * v.Length) Then Return False
        For Each p As Point2d In poly
          If Math.Abs(p.X - u.T0) > 0.000000001 AndAlso Math.Abs(p.X - u.T1) > 0.000000001 AndAlso
             Math.Abs(p.Y - v.T0) > 0.000000001 AndAlso Math.Abs(p.Y - v.T1) > 0.000000001 Then Return False
        Next
        Return True
      End Get
    End Property

    Public Overrides Function Domain(direction As Integer) As Interval
      Return m_surface.Domain(direction)
    End Function

    Public Overrides Function PointAt(u As Double, v As Double) As Point3d
      Return m_surface.PointAt(u, v)
    End Function

    ''' <summary>A copy of the underlying surface.</summary>
    Public Overrides Function Duplicate() As GeometryBase
      Return m_surface.Duplicate()
    End Function

    Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
      Return New BoundingBox(BrepTessellation.FaceTriangles(Me, 16).Points)
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      Return m_surface.Transform(xform)
    End Function

    ''' <summary>A Brep of this face alone.</summary>
    Public Function DuplicateFace(duplicateMeshes As Boolean) As Brep
      Return m_brep.ExtractFaces(New Integer() {FaceIndex})
    End Function

    ''' <summary>Indices of the edges around the face.</summary>
    Public Function AdjacentEdges() As Integer()
      Dim result As New List(Of Integer)
      For Each lp As BrepLoop In m_loops
        For Each t As BrepTrim In lp.m_trims
          If t.m_edge IsNot Nothing AndAlso Not result.Contains(t.m_edge.EdgeIndex) Then result.Add(t.m_edge.EdgeIndex)
        Next
      Next
      Return result.ToArray()
    End Function

    ''' <summary>Indices of the other faces that share an edge with this one.</summary>
    Public Function AdjacentFaces() As Integer()
      Dim result As New List(Of Integer)
      Dim me_ As Integer = FaceIndex
      For Each ei As Integer In AdjacentEdges()
        For Each fi As Integer In m_brep.Edges(ei).AdjacentFaces()
          If fi <> me_ AndAlso Not result.Contains(fi) Then result.Add(fi)
        Next
      Next
      Return result.ToArray()
    End Function
  End Class

  Public Class BrepLoop
    Friend ReadOnly m_face As BrepFace
    Friend ReadOnly m_trims As New List(Of BrepTrim)

    Friend Sub New(face As BrepFace, type As BrepLoopType)
      m_face = face : LoopType = type
    End Sub

    Public ReadOnly Property LoopType As BrepLoopType

    Public ReadOnly Property Face As BrepFace
      Get
        Return m_face
      End Get
    End Property

    Public ReadOnly Property Brep As Brep
      Get
        Return m_face.Brep
      End Get
    End Property

    Public ReadOnly Property LoopIndex As Integer
      Get
        Return Brep.Loops.Items.IndexOf(Me)
      End Get
    End Property

    Public ReadOnly Property Trims As IList(Of BrepTrim)
      Get
        Return m_trims.AsReadOnly()
      End Get
    End Property

    ''' <summary>The loop's polygon in UV, without repeating its first point.</summary>
    Friend Function Polygon() As List(Of Point2d)
      Dim poly As New List(Of Point2d)
      For Each t As BrepTrim In m_trims
        For Each p As Point2d In t.m_uv
          If poly.Count = 0 OrElse Not (poly(poly.Count - 1).X = p.X AndAlso poly(poly.Count - 1).Y = p.Y) Then poly.Add(p)
        Next
      Next
      If poly.Count > 1 AndAlso poly(0).X = poly(poly.Count - 1).X AndAlso poly(0).Y = poly(poly.Count - 1).Y Then poly.RemoveAt(poly.Count - 1)
      Return poly
    End Function

    ''' <summary>The loop in UV as a closed polyline curve (z = 0).</summary>
    Public Function To2dCurve() As Curve
      Dim poly As List(Of Point2d) = Polygon()
      poly.Add(poly(0))
      Return New BrepTraceCurve(Nothing, poly)
    End Function

    ''' <summary>The loop in 3D: its edges' own curves in the loop's order, each turned the way its trim runs.</summary>
    Public Function To3dCurve() As Curve
      Dim pc As New PolyCurve()
      For Each t As BrepTrim In m_trims
        If t.m_edge Is Nothing Then Continue For
        Dim c As Curve = t.m_edge.EdgeCurve.DuplicateCurve()
        pc.Append(If(t.IsReversed, Curve.Reversed(c), c))
      Next
      Return If(pc.SegmentCount = 1, pc.SegmentCurve(0), pc)
    End Function
  End Class

  Public Class BrepTrim
    Friend ReadOnly m_loop As BrepLoop
    Friend ReadOnly m_uv As List(Of Point2d)
    Friend m_edge As BrepEdge

    Friend Sub New(lp As BrepLoop, uv As List(Of Point2d))
      m_loop = lp : m_uv = uv
    End Sub

    ''' <summary>True when the trim runs against its edge's direction.</summary>
    Public Property IsReversed As Boolean

    Public ReadOnly Property [Loop] As BrepLoop
      Get
        Return m_loop
      End Get
    End Property

    Public ReadOnly Property Face As BrepFace
      Get
        Return m_loop.Face
      End Get
    End Property

    Public ReadOnly Property Edge As BrepEdge
      Get
        Return m_edge
      End Get
    End Property

    Public ReadOnly Property TrimIndex As Integer
      Get
        Return m_loop.Brep.Trims.Items.IndexOf(Me)
      End Get
    End Property

    ''' <summary>Whether the trim, seen from the face's outside, runs along its edge.</summary>
    Friend ReadOnly Property RunsForward As Boolean
      Get
        Return IsReversed = Face.OrientationIsReversed
      End Get
    End Property
  End Class

  ''' <summary>An edge: a 3D curve (its own) with the trims that use it.</summary>
  Public Class BrepEdge
    Inherits Curve

    Friend m_brep As Brep
    Friend m_curve As Curve
    Friend ReadOnly TrimList As New List(Of BrepTrim)

    Friend Sub New(brep As Brep, curve As Curve)
      m_brep = brep : m_curve = curve
    End Sub

    Public ReadOnly Property Brep As Brep
      Get
        Return m_brep
      End Get
    End Property

    Public ReadOnly Property EdgeIndex As Integer
      Get
        Return m_brep.Edges.Items.IndexOf(Me)
      End Get
    End Property

    Public ReadOnly Property EdgeCurve As Curve
      Get
        Return m_curve
      End Get
    End Property

    Public Property StartVertex As BrepVertex
    Public Property EndVertex As BrepVertex

    Public ReadOnly Property PointAtStart As Point3d
      Get
        Return m_curve.PointAt(m_curve.Domain.T0)
      End Get
    End Property

    Public ReadOnly Property PointAtEnd As Point3d
      Get
        Return m_curve.PointAt(m_curve.Domain.T1)
      End Get
    End Property

    Public ReadOnly Property Valence As EdgeAdjacency
      Get
        Select Case TrimList.Count
          Case 0 : Return EdgeAdjacency.None
          Case 1 : Return EdgeAdjacency.Naked
          Case 2 : Return EdgeAdjacency.Interior
          Case Else : Return EdgeAdjacency.NonManifold
        End Select
      End Get
    End Property

    Public Function TrimIndices() As Integer()
      Return TrimList.ConvertAll(Function(t) t.TrimIndex).ToArray()
    End Function

    ''' <summary>Indices of the faces the edge borders, one per trim.</summary>
    Public Function AdjacentFaces() As Integer()
      Return TrimList.ConvertAll(Function(t) t.Face.FaceIndex).ToArray()
    End Function

    Public Overrides Property Domain As Interval
      Get
        Return m_curve.Domain
      End Get
      Set(value As Interval)
        m_curve.Domain = value
      End Set
    End Property

    Public Overrides Function PointAt(t As Double) As Point3d
      Return m_curve.PointAt(t)
    End Function

    Public Overrides Function TryGetPolyline(ByRef polyline As Polyline) As Boolean
      Return m_curve.TryGetPolyline(polyline)
    End Function

    Friend Overrides Function SampleParameters() As List(Of Double)
      Return m_curve.SampleParameters()
    End Function

    ''' <summary>A copy of the edge's curve.</summary>
    Public Overrides Function Duplicate() As GeometryBase
      Return m_curve.Duplicate()
    End Function

    Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
      Return m_curve.GetBoundingBox(accurate)
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      Return m_curve.Transform(xform)
    End Function
  End Class

  Public Class BrepVertex
    Friend ReadOnly m_brep As Brep
    Friend ReadOnly EdgeList As New List(Of BrepEdge)

    Friend Sub New(brep As Brep, location As Point3d)
      m_brep = brep : Me.Location = location
    End Sub

    Public Property Location As Point3d

    Public ReadOnly Property VertexIndex As Integer
      Get
        Return m_brep.Vertices.Items.IndexOf(Me)
      End Get
    End Property

    Public Function EdgeIndices() As Integer()
      Return EdgeList.ConvertAll(Function(e) e.EdgeIndex).ToArray()
    End Function
  End Class

  Partial Public Class Surface
    ''' <summary>A Brep of one face on the whole surface (a capped extrusion may give its caps too).</summary>
    Public Overridable Function ToBrep() As Brep
      Return Brep.CreateFromSurface(Me)
    End Function
  End Class

  Partial Public Structure Box
    Public Function ToBrep() As Brep
      Return Brep.CreateFromBox(Me)
    End Function
  End Structure
End Namespace
