' Stand-in for RhinoCommon (host of Surface Components): Brep queries and edits: closest point (on the faces'
' tessellation, then refined on the surface), point inclusion (rays against the tessellation), wireframe (edges and
' iso curves clipped by the trims), capping planar holes, merging coplanar faces, splitting kinky faces. The angle
' tolerance of JoinBreps is accepted and not used. A wireframe of density d has d iso curves each way inside a face.
Imports System.Collections.Generic

Namespace Rhino.Geometry
  Partial Public Class Brep
    Friend Const QueryDivisions As Integer = 32

    Public Shared Function JoinBreps(brepsToJoin As IEnumerable(Of Brep), tolerance As Double, angleTolerance As Double) As Brep()
      Return JoinBreps(brepsToJoin, tolerance)
    End Function

    Public Function ClosestPoint(testPoint As Point3d) As Point3d
      Dim cp As Point3d, ci As ComponentIndex, s, t As Double, n As Vector3d
      If Not ClosestPoint(testPoint, cp, ci, s, t, 0, n) Then Return Point3d.Unset
      Return cp
    End Function

    ''' <summary>
    ''' The closest point on the faces, with what it lies on (a vertex, an edge with its parameter s, or a face with
    ''' its (s, t)) and the face normal there, following the face's orientation. maximumDistance 0 or less: no limit.
    ''' </summary>
    Public Function ClosestPoint(testPoint As Point3d, ByRef pointOnBrep As Point3d, ByRef ci As ComponentIndex, ByRef s As Double, ByRef t As Double, maximumDistance As Double, ByRef normal As Vector3d) As Boolean
      Return ClosestPoint(Tessellate(), testPoint, pointOnBrep, ci, s, t, maximumDistance, normal)
    End Function

    ''' <summary>Each face's tessellation for the queries, in face order.</summary>
    Private Function Tessellate() As List(Of FaceTessellation)
      Dim all As New List(Of FaceTessellation)
      For Each f As BrepFace In m_faces
        all.Add(BrepTessellation.FaceTriangles(f, QueryDivisions))
      Next
      Return all
    End Function

    Private Function ClosestPoint(tessellations As List(Of FaceTessellation), testPoint As Point3d, ByRef pointOnBrep As Point3d, ByRef ci As ComponentIndex, ByRef s As Double, ByRef t As Double, maximumDistance As Double, ByRef normal As Vector3d) As Boolean
      Dim bestD As Double = Double.MaxValue, bestFace As BrepFace = Nothing, bestUV As Point2d
      For fi As Integer = 0 To m_faces.Count - 1
        Dim f As BrepFace = m_faces(fi)
        Dim tess As FaceTessellation = tessellations(fi)
        For Each tri As Integer() In tess.Triangles
          Dim w As Double() = Nothing
          Dim q As Point3d = BrepGeometry.ClosestOnTriangle(testPoint, tess.Points(tri(0)), tess.Points(tri(1)), tess.Points(tri(2)), w)
          Dim d As Double = q.DistanceTo(testPoint)
          If d < bestD Then
            bestD = d : bestFace = f
            bestUV = New Point2d(w(0) * tess.UV(tri(0)).X + w(1) * tess.UV(tri(1)).X + w(2) * tess.UV(tri(2)).X,
                                 w(0) * tess.UV(tri(0)).Y + w(1) * tess.UV(tri(1)).Y + w(2) * tess.UV(tri(2)).Y)
          End If
        Next
      Next
      If bestFace Is Nothing Then Return False
      bestUV = BrepGeometry.Refine(bestFace, testPoint, bestUV)
      pointOnBrep = bestFace.PointAt(bestUV.X, bestUV.Y)
      If maximumDistance > 0 AndAlso pointOnBrep.DistanceTo(testPoint) > maximumDistance Then Return False
      normal = bestFace.NormalAt(bestUV.X, bestUV.Y)
      s = bestUV.X : t = bestUV.Y
      ci = New ComponentIndex(ComponentIndexType.BrepFace, bestFace.FaceIndex)
      ' on a vertex or an edge when it lies there (to a tiny fraction of the Brep's size)
      Dim all As New List(Of Point3d)
      For Each tess As FaceTessellation In tessellations
        all.AddRange(tess.Points)
      Next
      Dim size As Double = New BoundingBox(all).Diagonal.Length
      Dim near As Double = 0.000001 * (size + 1)
      For Each v As BrepVertex In m_vertices
        If v.Location.DistanceTo(pointOnBrep) <= near Then
          pointOnBrep = v.Location
          ci = New ComponentIndex(ComponentIndexType.BrepVertex, v.VertexIndex)
          Return True
        End If
      Next
      For Each e As BrepEdge In m_edges
        Dim pts As List(Of Point3d) = BrepCurveSampling.Sample(e, 256)
        For i As Integer = 0 To pts.Count - 2
          Dim q As Point3d = BrepCurveSampling.ClosestOnSegment(pointOnBrep, pts(i), pts(i + 1))
          If q.DistanceTo(pointOnBrep) <= near Then
            Dim f As Double = If(pts(i).DistanceTo(pts(i + 1)) = 0, 0, q.DistanceTo(pts(i)) / pts(i).DistanceTo(pts(i + 1)))
            s = e.Domain.ParameterAt((i + f) / 256)
            ci = New ComponentIndex(ComponentIndexType.BrepEdge, e.EdgeIndex)
            Return True
          End If
        Next
      Next
      Return True
    End Function

    ''' <summary>
    ''' Inside a solid: rays in three directions crossing the tessellation an odd number of times (the majority counts).
    ''' A point within tolerance of the surface is inside unless strictlyIn. False for a Brep that is not solid.
    ''' </summary>
    Public Function IsPointInside(point As Point3d, tolerance As Double, strictlyIn As Boolean) As Boolean
      If Not IsSolid Then Return False
      Dim tessellations As List(Of FaceTessellation) = Tessellate()
      Dim cp As Point3d, ci As ComponentIndex, u, v As Double, n As Vector3d
      If ClosestPoint(tessellations, point, cp, ci, u, v, 0, n) AndAlso cp.DistanceTo(point) <= tolerance Then Return Not strictlyIn
      Dim dirs As Vector3d() = {New Vector3d(0.5773, 0.5774, 0.5775), New Vector3d(-0.4312, 0.7071, -0.5603), New Vector3d(0.1234, -0.3217, 0.9388)}
      Dim votes As Integer = 0
      For Each d As Vector3d In dirs
        Dim hits As Integer = 0
        For Each tess As FaceTessellation In tessellations
          For Each tri As Integer() In tess.Triangles
            If BrepGeometry.RayHitsTriangle(point, d, tess.Points(tri(0)), tess.Points(tri(1)), tess.Points(tri(2))) Then hits += 1
          Next
        Next
        If hits Mod 2 = 1 Then votes += 1
      Next
      Return votes >= 2
    End Function

    ''' <summary>The edges, then on each face density iso curves each way, cut to the face's trims.</summary>
    Public Function GetWireframe(density As Integer) As Curve()
      Dim wires As New List(Of Curve)(DuplicateEdgeCurves())
      For Each f As BrepFace In m_faces
        For dir As Integer = 0 To 1
          Dim d As Interval = f.Domain(dir)
          For k As Integer = 1 To density
            Dim c As Double = d.ParameterAt(k / (density + 1.0))
            For Each seg As Point2d() In BrepGeometry.IsoSegments(f, dir, c)
              wires.Add(New BrepTraceCurve(f.UnderlyingSurface().DuplicateSurface(), New List(Of Point2d)(seg)))
            Next
          Next
        Next
      Next
      Return wires.ToArray()
    End Function

    ''' <summary>The naked edges chained into closed loops; each planar one gets a planar face joined in. Nothing when none is capped.</summary>
    Public Function CapPlanarHoles(tolerance As Double) As Brep
      Dim naked As New List(Of Curve)
      For Each e As BrepEdge In m_edges
        If e.Valence = EdgeAdjacency.Naked Then naked.Add(e)
      Next
      Dim caps As List(Of Brep) = PlanarBrepsFromLoops(BrepGeometry.ChainLoops(naked, tolerance), tolerance)
      If caps.Count = 0 Then Return Nothing
      caps.Insert(0, Me)
      Dim joined As Brep() = JoinBreps(caps, tolerance)
      Return If(joined Is Nothing OrElse joined.Length <> 1, Nothing, joined(0))
    End Function

    ''' <summary>Adjacent planar faces in one plane (same side out) become one planar face; True when any were merged.</summary>
    Public Function MergeCoplanarFaces(tolerance As Double) As Boolean
      Dim n As Integer = m_faces.Count
      Dim planes(n - 1) As Plane, planar(n - 1) As Boolean
      For i As Integer = 0 To n - 1
        planar(i) = BrepGeometry.TryGetOrientedPlane(m_faces(i), planes(i))
      Next
      Dim group(n - 1) As Integer
      For i As Integer = 0 To n - 1
        group(i) = i
      Next
      Dim merged As Boolean = False
      For Each e As BrepEdge In m_edges
        If e.TrimList.Count <> 2 Then Continue For
        Dim a As Integer = e.TrimList(0).Face.FaceIndex, b As Integer = e.TrimList(1).Face.FaceIndex
        If a = b OrElse Not planar(a) OrElse Not planar(b) Then Continue For
        If planes(a).Normal * planes(b).Normal < Math.Cos(RhinoDoc.ActiveDoc.ModelAngleToleranceRadians) Then Continue For
        If Math.Abs(planes(a).DistanceTo(planes(b).Origin)) > tolerance Then Continue For
        Dim ga As Integer = Root(group, a), gb As Integer = Root(group, b)
        If ga <> gb Then group(gb) = ga : merged = True
      Next
      If Not merged Then Return False
      Dim keep As New List(Of Integer), pieces As New List(Of Brep)
      For i As Integer = 0 To n - 1
        Dim members As New List(Of Integer)
        For j As Integer = 0 To n - 1
          If Root(group, j) = i Then members.Add(j)
        Next
        If members.Count = 1 Then keep.Add(members(0))
        If members.Count < 2 Then Continue For
        ' the group's outline: edges that border only one of its faces
        Dim outline As New List(Of Curve)
        For Each e As BrepEdge In m_edges
          Dim inside As Integer = e.TrimList.FindAll(Function(tr) members.Contains(tr.Face.FaceIndex)).Count
          If inside = 1 Then outline.Add(e)
        Next
        Dim faces As List(Of Brep) = PlanarBrepsFromLoops(BrepGeometry.ChainLoops(outline, tolerance), tolerance)
        If faces.Count = 0 Then
          keep.AddRange(members)
          Continue For
        End If
        For Each fb As Brep In faces
          Dim pl As Plane
          If BrepGeometry.TryGetOrientedPlane(fb.Faces(0), pl) AndAlso pl.Normal * planes(i).Normal < 0 Then fb.Flip()
          pieces.Add(fb)
        Next
      Next
      keep.Sort()
      Dim rebuilt As Brep = ExtractFaces(keep)
      For Each p As Brep In pieces
        rebuilt.Append(p)
      Next
      rebuilt.MatchEdges(tolerance)
      ReplaceWith(rebuilt)
      Return True
    End Function

    Private Shared Function Root(group As Integer(), i As Integer) As Integer
      While group(i) <> i
        i = group(i)
      End While
      Return i
    End Function

    ''' <summary>Takes over the parts of another Brep.</summary>
    Friend Sub ReplaceWith(other As Brep)
      m_faces.Items.Clear() : m_edges.Items.Clear() : m_vertices.Items.Clear() : m_loops.Items.Clear() : m_trims.Items.Clear()
      For Each f As BrepFace In other.m_faces
        f.m_brep = Me
      Next
      For Each e As BrepEdge In other.m_edges
        e.m_brep = Me
      Next
      m_faces.Items.AddRange(other.m_faces) : m_edges.Items.AddRange(other.m_edges)
      m_loops.Items.AddRange(other.m_loops) : m_trims.Items.AddRange(other.m_trims)
      RebuildVertices(DefaultTolerance)
    End Sub
  End Class

  Partial Public Class BrepFaceList
    ''' <summary>
    ''' Splits untrimmed faces at the creases of their iso curves (BrepGeometry.Creases); trimmed faces are kept whole,
    ''' their edges split where the pieces' edges end so they join again. True when the faces are crease-free afterwards.
    ''' </summary>
    Public Function SplitKinkyFaces(kinkTolerance As Double) As Boolean
      Return SplitKinkyFaces(kinkTolerance, True)
    End Function

    Public Function SplitKinkyFaces(kinkTolerance As Double, compact As Boolean) As Boolean
      If Items.Count = 0 Then Return True
      Dim brep As Brep = Items(0).Brep
      Dim faces As New List(Of Brep), changed As Boolean = False
      For Each f As BrepFace In Items
        Dim cuts As List(Of Double)() = {BrepGeometry.Creases(f, 0, kinkTolerance), BrepGeometry.Creases(f, 1, kinkTolerance)}
        If Not f.IsSurface OrElse (cuts(0).Count = 2 AndAlso cuts(1).Count = 2) Then
          faces.Add(f.DuplicateFace(False))
          Continue For
        End If
        changed = True
        For iu As Integer = 0 To cuts(0).Count - 2
          For iv As Integer = 0 To cuts(1).Count - 2
            Dim part As New Brep()
            Dim sub_ As New BrepSubSurface(f.UnderlyingSurface().DuplicateSurface(), New Interval(cuts(0)(iu), cuts(0)(iu + 1)), New Interval(cuts(1)(iv), cuts(1)(iv + 1)))
            part.AddUntrimmedFace(sub_, f.OrientationIsReversed)
            faces.Add(part)
          Next
        Next
      Next
      If Not changed Then Return True
      Dim all As New Brep()
      For Each b As Brep In faces
        all.Append(b)
      Next
      all.MatchEdges(Brep.DefaultTolerance)
      brep.ReplaceWith(all)
      Return True
    End Function
  End Class

  ''' <summary>A surface seen on a smaller rectangle of its domain.</summary>
  Friend Class BrepSubSurface
    Inherits Surface
    Private ReadOnly m_srf As Surface
    Private ReadOnly m_u, m_v As Interval

    Public Sub New(srf As Surface, u As Interval, v As Interval)
      m_srf = srf : m_u = u : m_v = v
    End Sub

    Public Overrides Function Domain(direction As Integer) As Interval
      Return If(direction = 0, m_u, m_v)
    End Function

    Public Overrides Function PointAt(u As Double, v As Double) As Point3d
      Return m_srf.PointAt(u, v)
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Return New BrepSubSurface(m_srf.DuplicateSurface(), m_u, m_v)
    End Function

    Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
      Return Brep.CreateFromSurface(Me).GetBoundingBox(accurate)
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      Return m_srf.Transform(xform)
    End Function
  End Class

  Friend Module BrepGeometry
    ''' <summary>The closest point on triangle abc (Ericson's regions), with its barycentric weights.</summary>
    Friend Function ClosestOnTriangle(p As Point3d, a As Point3d, b As Point3d, c As Point3d, ByRef w As Double()) As Point3d
      Dim ab As Vector3d = b - a, ac As Vector3d = c - a, ap As Vector3d = p - a
      Dim d1 As Double = ab * ap, d2 As Double = ac * ap
      If d1 <= 0 AndAlso d2 <= 0 Then w = {1, 0, 0} : Return a
      Dim bp As Vector3d = p - b
      Dim d3 As Double = ab * bp, d4 As Double = ac * bp
      If d3 >= 0 AndAlso d4 <= d3 Then w = {0, 1, 0} : Return b
      Dim vc As Double = d1 * d4 - d3 * d2
      If vc <= 0 AndAlso d1 >= 0 AndAlso d3 <= 0 Then
        Dim v0 As Double = d1 / (d1 - d3)
        w = {1 - v0, v0, 0} : Return a + v0 * ab
      End If
      Dim cp As Vector3d = p - c
      Dim d5 As Double = ab * cp, d6 As Double = ac * cp
      If d6 >= 0 AndAlso d5 <= d6 Then w = {0, 0, 1} : Return c
      Dim vb As Double = d5 * d2 - d1 * d6
      If vb <= 0 AndAlso d2 >= 0 AndAlso d6 <= 0 Then
        Dim w0 As Double = d2 / (d2 - d6)
        w = {1 - w0, 0, w0} : Return a + w0 * ac
      End If
      Dim va As Double = d3 * d6 - d5 * d4
      If va <= 0 AndAlso (d4 - d3) >= 0 AndAlso (d5 - d6) >= 0 Then
        Dim w1 As Double = (d4 - d3) / ((d4 - d3) + (d5 - d6))
        w = {0, 1 - w1, w1} : Return b + w1 * (c - b)
      End If
      Dim denom As Double = 1 / (va + vb + vc)
      Dim v As Double = vb * denom, ww As Double = vc * denom
      w = {1 - v - ww, v, ww}
      Return a + v * ab + ww * ac
    End Function

    ''' <summary>Whether the ray from o along d passes through triangle abc (Möller–Trumbore).</summary>
    Friend Function RayHitsTriangle(o As Point3d, d As Vector3d, a As Point3d, b As Point3d, c As Point3d) As Boolean
      Dim e1 As Vector3d = b - a, e2 As Vector3d = c - a
      Dim pv As Vector3d = Vector3d.CrossProduct(d, e2)
      Dim det As Double = e1 * pv
      If Math.Abs(det) < 1.0E-300 Then Return False
      Dim tv As Vector3d = o - a
      Dim u As Double = (tv * pv) / det
      If u < 0 OrElse u > 1 Then Return False
      Dim qv As Vector3d = Vector3d.CrossProduct(tv, e1)
      Dim v As Double = (d * qv) / det
      If v < 0 OrElse u + v > 1 Then Return False
      Return (e2 * qv) / det > 0
    End Function

    ''' <summary>The foot of p on the face's surface by Newton steps from uv, kept when it lies in the trimmed region and no farther.</summary>
    Friend Function Refine(f As BrepFace, p As Point3d, uv As Point2d) As Point2d
      If BrepTessellation.IsAffine(f.UnderlyingSurface()) Then Return uv
      Dim u As Double = uv.X, v As Double = uv.Y
      f.UnderlyingSurface().Descend(p, u, v)
      Dim nuv As New Point2d(u, v)
      If f.IsPointOnFace(u, v) = PointFaceRelation.Exterior OrElse f.PointAt(u, v).DistanceTo(p) > f.PointAt(uv.X, uv.Y).DistanceTo(p) Then Return uv
      Return nuv
    End Function

    ''' <summary>The stretches of the iso line (u = c for dir 0, v = c for dir 1) inside the face's trims.</summary>
    Friend Function IsoSegments(f As BrepFace, dir As Integer, c As Double) As List(Of Point2d())
      Dim hits As New List(Of Double)
      For Each lp As BrepLoop In f.Loops
        Dim poly As List(Of Point2d) = lp.Polygon()
        For i As Integer = 0 To poly.Count - 1
          Dim a As Point2d = poly(i), b As Point2d = poly((i + 1) Mod poly.Count)
          Dim ac As Double = If(dir = 0, a.X, a.Y), bc As Double = If(dir = 0, b.X, b.Y)
          If (ac > c) = (bc > c) Then Continue For
          Dim f_ As Double = (c - ac) / (bc - ac)
          hits.Add(If(dir = 0, a.Y + f_ * (b.Y - a.Y), a.X + f_ * (b.X - a.X)))
        Next
      Next
      hits.Sort()
      Dim segs As New List(Of Point2d())
      For i As Integer = 0 To hits.Count - 2 Step 2
        If dir = 0 Then
          segs.Add({New Point2d(c, hits(i)), New Point2d(c, hits(i + 1))})
        Else
          segs.Add({New Point2d(hits(i), c), New Point2d(hits(i + 1), c)})
        End If
      Next
      Return segs
    End Function

    ''' <summary>
    ''' Curves chained end to end into closed loops: each step takes the curve with an end nearest the tip (within
    ''' tolerance), unless the loop's start is nearer, which closes it; so curves shorter than the tolerance chain in
    ''' order. Curves left over are dropped.
    ''' </summary>
    Friend Function ChainLoops(curves As List(Of Curve), tolerance As Double) As List(Of List(Of Brep.LoopPart))
      Dim loops As New List(Of List(Of Brep.LoopPart))
      Dim left As New List(Of Curve)(curves)
      While left.Count > 0
        Dim first As Curve = left(0)
        left.RemoveAt(0)
        Dim parts As New List(Of Brep.LoopPart) From {New Brep.LoopPart(first, False)}
        Dim start As Point3d = first.PointAt(first.Domain.T0), tip As Point3d = first.PointAt(first.Domain.T1)
        Do
          Dim best As Integer = -1, bestD As Double = Double.MaxValue, reversed As Boolean = False
          For i As Integer = 0 To left.Count - 1
            Dim c As Curve = left(i)
            Dim ds As Double = c.PointAt(c.Domain.T0).DistanceTo(tip), de As Double = c.PointAt(c.Domain.T1).DistanceTo(tip)
            If ds < bestD Then best = i : bestD = ds : reversed = False
            If de < bestD Then best = i : bestD = de : reversed = True
          Next
          If bestD > tolerance OrElse bestD >= tip.DistanceTo(start) Then Exit Do
          Dim nc As Curve = left(best)
          parts.Add(New Brep.LoopPart(nc, reversed))
          tip = If(reversed, nc.PointAt(nc.Domain.T0), nc.PointAt(nc.Domain.T1))
          left.RemoveAt(best)
        Loop
        If tip.DistanceTo(start) <= tolerance Then loops.Add(parts)
      End While
      Return loops
    End Function

    ''' <summary>The plane of a planar face (its tessellation flat to a tiny fraction of its size), its normal turned with the face's orientation.</summary>
    Friend Function TryGetOrientedPlane(f As BrepFace, ByRef plane As Plane) As Boolean
      Dim t As FaceTessellation = BrepTessellation.FaceTriangles(f, 4)
      Dim n As New Vector3d(0, 0, 0)
      For Each tri As Integer() In t.Triangles
        n += Vector3d.CrossProduct(t.Points(tri(1)) - t.Points(tri(0)), t.Points(tri(2)) - t.Points(tri(0)))
      Next
      If Not n.Unitize() Then Return False
      plane = New Plane(t.Points(0), n)
      Dim size As Double = New BoundingBox(t.Points).Diagonal.Length
      For Each p As Point3d In t.Points
        If Math.Abs(plane.DistanceTo(p)) > 0.000000001 * (size + 1) Then Return False
      Next
      Return plane.IsValid
    End Function

    ''' <summary>
    ''' Parameters of the domain's ends and of the creases of the surface along direction dir: on five iso curves, a
    ''' span of a 64-step grid whose tangents turn by more than angle is halved until the turn stays in one tiny span
    ''' (a crease, cut at its Corner) or falls under angle (a smooth bend). Chords too short to have a direction (poles,
    ''' collapsed edges) are passed over.
    ''' </summary>
    Friend Function Creases(f As BrepFace, dir As Integer, angle As Double) As List(Of Double)
      Const N As Integer = 64
      Dim srf As Surface = f.UnderlyingSurface()
      Dim d As Interval = srf.Domain(dir)
      Dim cuts As New List(Of Double) From {d.T0}
      If Not BrepTessellation.IsAffine(srf) Then
        For i As Integer = 0 To N - 1
          Dim a As Double = d.ParameterAt(i / N), b As Double = d.ParameterAt((i + 1) / N)
          If i > 0 AndAlso Turn(srf, dir, a, a) > angle Then AddCut(cuts, a, d)
          Kinks(srf, dir, a, b, angle, cuts)
        Next
      End If
      If cuts.Count > 1 AndAlso d.T1 - cuts(cuts.Count - 1) < 0.00001 * d.Length Then cuts.RemoveAt(cuts.Count - 1)
      cuts.Add(d.T1)
      Return cuts
    End Function

    Private Sub Kinks(srf As Surface, dir As Integer, a As Double, b As Double, angle As Double, cuts As List(Of Double))
      If Turn(srf, dir, a, b) <= angle Then Return
      Dim m As Double = (a + b) / 2
      If b - a < 0.000001 * srf.Domain(dir).Length Then AddCut(cuts, Corner(srf, dir, a, b), srf.Domain(dir)) : Return
      Kinks(srf, dir, a, m, angle, cuts)
      If Turn(srf, dir, m, m) > angle Then AddCut(cuts, m, srf.Domain(dir))
      Kinks(srf, dir, m, b, angle, cuts)
    End Sub

    ''' <summary>
    ''' The parameter of the kink in the tiny span [a, b]: on the iso curve that turns most, the point x where the line
    ''' arriving at a (its chord from a - h) and the line leaving b (its chord to b + h) meet, h = b - a, then the parameter
    ''' that reaches x, halving [a, b] by which line the curve is on. Exact where the curve is straight on both sides, as a
    ''' polyline is, however it is parameterized.
    ''' </summary>
    Private Function Corner(srf As Surface, dir As Integer, a As Double, b As Double) As Double
      Dim d As Interval = srf.Domain(dir), other As Interval = srf.Domain(1 - dir), h As Double = b - a
      Dim best As Double = -1, o As Double = 0, u1 As Vector3d, u2 As Vector3d, tiny As Double = TinyChord(srf)
      For j As Integer = 0 To 4
        Dim oj As Double = other.ParameterAt(j / 4.0)
        Dim v1 As Vector3d = Chord(srf, dir, Math.Max(d.T0, a - h), a, oj), v2 As Vector3d = Chord(srf, dir, b, Math.Min(d.T1, b + h), oj)
        If v1.Length <= tiny OrElse v2.Length <= tiny OrElse Not v1.Unitize() OrElse Not v2.Unitize() OrElse (v1 - v2).Length <= best Then Continue For
        best = (v1 - v2).Length : o = oj : u1 = v1 : u2 = v2
      Next
      Dim c As Double = u1 * u2
      If best < 0 OrElse 1 - c * c < 0.000000000001 Then Return (a + b) / 2
      ' x - C(a) from the lines' closest points C(a) + s1 u1 and C(b) + s2 u2
      Dim ab As Vector3d = Chord(srf, dir, a, b, o)
      Dim s1 As Double = (u1 * ab - c * (u2 * ab)) / (1 - c * c), s2 As Double = (c * (u1 * ab) - u2 * ab) / (1 - c * c)
      Dim x As Vector3d = 0.5 * (s1 * u1 + ab + s2 * u2)
      Dim lo As Double = a, hi As Double = b
      For it As Integer = 1 To 60
        Dim m As Double = (lo + hi) / 2
        If (Chord(srf, dir, a, m, o) - x) * (u1 + u2) < 0 Then lo = m Else hi = m
      Next
      Return (lo + hi) / 2
    End Function

    ''' <summary>Adds a cut unless it falls within a tiny span of the last one.</summary>
    Private Sub AddCut(cuts As List(Of Double), t As Double, d As Interval)
      If t - cuts(cuts.Count - 1) > 0.00001 * d.Length Then cuts.Add(t)
    End Sub

    ''' <summary>The largest angle, over five iso curves, between the tangent leaving t0 and the one arriving at t1.</summary>
    Private Function Turn(srf As Surface, dir As Integer, t0 As Double, t1 As Double) As Double
      Dim e As Double = 0.00000001 * srf.Domain(dir).Length, other As Interval = srf.Domain(1 - dir)
      Dim tiny As Double = TinyChord(srf), worst As Double = 0
      For j As Integer = 0 To 4
        Dim o As Double = other.ParameterAt(j / 4.0)
        Dim before As Vector3d = Chord(srf, dir, t1 - e, t1, o), after As Vector3d = Chord(srf, dir, t0, t0 + e, o)
        If before.Length <= tiny OrElse after.Length <= tiny OrElse Not before.Unitize() OrElse Not after.Unitize() Then Continue For
        worst = Math.Max(worst, Math.Acos(Math.Max(-1, Math.Min(1, before * after))))
      Next
      Return worst
    End Function

    ''' <summary>A chord length too short to have a direction (at a pole or a collapsed edge).</summary>
    Private Function TinyChord(srf As Surface) As Double
      Dim mid As Point3d = srf.PointAt(srf.Domain(0).Mid, srf.Domain(1).Mid)
      Return 0.000000000001 * (mid.DistanceTo(srf.PointAt(srf.Domain(0).T0, srf.Domain(1).T0)) + mid.DistanceTo(srf.PointAt(srf.Domain(0).T1, srf.Domain(1).T1)))
    End Function

    Private Function Chord(srf As Surface, dir As Integer, t0 As Double, t1 As Double, o As Double) As Vector3d
      If dir = 0 Then Return srf.PointAt(t1, o) - srf.PointAt(t0, o)
      Return srf.PointAt(o, t1) - srf.PointAt(o, t0)
    End Function
  End Module
End Namespace
