' Stand-in for RhinoCommon (host of Surface Components): the Brep's own small geometry: an affine planar patch, a curve
' traced over a surface (or a plain polyline), curve sampling, and the tessellation of Brep faces into 3D triangles
' clipped by their trims (BrepTessellation.FaceTriangles), which measures and meshing share; StitchedFaces gives faces
' that share an edge the same points along it and drops triangles collapsed at a pole, for meshes and solid operations.
Imports System.Collections.Generic

Namespace Rhino.Geometry
  ''' <summary>The plane patch O + u·U + v·V over a rectangle of (u, v); exact under affine transforms.</summary>
  Friend Class BrepPlaneSurface
    Inherits Surface
    Private m_origin As Point3d
    Private m_u, m_v As Vector3d
    Private ReadOnly m_domain(1) As Interval

    ''' <summary>The parallelogram at origin spanned towards xPoint and yPoint, with domains 0 to their lengths.</summary>
    Public Sub New(origin As Point3d, xPoint As Point3d, yPoint As Point3d)
      Dim x As Vector3d = xPoint - origin, y As Vector3d = yPoint - origin
      m_origin = origin
      m_u = x / x.Length : m_v = y / y.Length
      m_domain(0) = New Interval(0, x.Length) : m_domain(1) = New Interval(0, y.Length)
    End Sub

    Public Sub New(plane As Plane, xExtents As Interval, yExtents As Interval)
      m_origin = plane.Origin : m_u = plane.XAxis : m_v = plane.YAxis
      m_domain(0) = xExtents : m_domain(1) = yExtents
    End Sub

    Public Overrides Function Domain(direction As Integer) As Interval
      Return m_domain(direction)
    End Function

    Public Overrides Function PointAt(u As Double, v As Double) As Point3d
      Return m_origin + u * m_u + v * m_v
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Return DirectCast(MemberwiseClone(), BrepPlaneSurface).WithOwnDomain()
    End Function

    Private Function WithOwnDomain() As BrepPlaneSurface
      Dim d As Interval() = {m_domain(0), m_domain(1)}
      Dim copy As New BrepPlaneSurface(New Plane(m_origin, m_u, m_v), d(0), d(1))
      copy.m_u = m_u : copy.m_v = m_v
      Return copy
    End Function

    Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
      Return New BoundingBox({PointAt(m_domain(0).T0, m_domain(1).T0), PointAt(m_domain(0).T1, m_domain(1).T0),
                              PointAt(m_domain(0).T0, m_domain(1).T1), PointAt(m_domain(0).T1, m_domain(1).T1)})
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      m_origin.Transform(xform)
      m_u = xform * m_u : m_v = xform * m_v
      Return True
    End Function
  End Class

  ''' <summary>
  ''' A polyline through points, or, given a surface, the surface traced along a polyline in its UV space. The
  ''' parameter runs evenly over the segments.
  ''' </summary>
  Friend Class BrepTraceCurve
    Inherits Curve
    Private ReadOnly m_srf As Surface
    Private ReadOnly m_pts As List(Of Point3d)
    Private m_domain As Interval

    Public Sub New(srf As Surface, uv As List(Of Point2d))
      Me.New(srf, uv.ConvertAll(Function(p) New Point3d(p.X, p.Y, 0)))
    End Sub

    Public Sub New(srf As Surface, pts As List(Of Point3d))
      m_srf = srf : m_pts = pts
      m_domain = New Interval(0, pts.Count - 1)
    End Sub

    Public Overrides Property Domain As Interval
      Get
        Return m_domain
      End Get
      Set(value As Interval)
        m_domain = value
      End Set
    End Property

    ''' <summary>A polyline when the points are in 3D, the surface is affine, or each segment traces a straight line on it.</summary>
    Public Overrides Function TryGetPolyline(ByRef polyline As Polyline) As Boolean
      Dim pl As New Polyline()
      For Each p As Point3d In m_pts
        pl.Add(If(m_srf Is Nothing, p, m_srf.PointAt(p.X, p.Y)))
      Next
      If m_srf IsNot Nothing AndAlso Not BrepTessellation.IsAffine(m_srf) Then
        For i As Integer = 0 To pl.Count - 2
          For k As Integer = 1 To 7
            Dim q As Point3d = PointAt(m_domain.ParameterAt((i + k / 8.0) / (pl.Count - 1)))
            If q.DistanceTo(BrepCurveSampling.ClosestOnSegment(q, pl(i), pl(i + 1))) > 0.000000001 * (pl(i).DistanceTo(pl(i + 1)) + 1) Then Return False
          Next
        Next
      End If
      polyline = pl
      Return True
    End Function

    ''' <summary>Its UV points when it traces srf (the two surfaces meet at each of them), else Nothing.</summary>
    Friend Function UVOn(srf As Surface) As List(Of Point2d)
      If m_srf Is Nothing Then Return Nothing
      For Each p As Point3d In m_pts
        Dim a As Point3d = m_srf.PointAt(p.X, p.Y)
        If a.DistanceTo(srf.PointAt(p.X, p.Y)) > 0.000000001 * (1 + Math.Abs(a.X) + Math.Abs(a.Y) + Math.Abs(a.Z)) Then Return Nothing
      Next
      Return m_pts.ConvertAll(Function(p) New Point2d(p.X, p.Y))
    End Function

    ''' <summary>Each segment's ends, with 256 steps between on a curved surface.</summary>
    Friend Overrides Function SampleParameters() As List(Of Double)
      Dim steps As Integer = If(m_srf Is Nothing OrElse BrepTessellation.IsAffine(m_srf), 1, 256)
      Return UniformParameters(m_domain, steps * Math.Max(1, m_pts.Count - 1))
    End Function

    Public Overrides Function PointAt(t As Double) As Point3d
      Dim s As Double = m_domain.NormalizedParameterAt(t) * (m_pts.Count - 1)
      Dim i As Integer = CInt(Math.Max(0, Math.Min(m_pts.Count - 2, Math.Floor(s))))
      Dim f As Double = s - i
      Dim a As Point3d = m_pts(i), b As Point3d = m_pts(Math.Min(i + 1, m_pts.Count - 1))
      Dim p As New Point3d(a.X + f * (b.X - a.X), a.Y + f * (b.Y - a.Y), a.Z + f * (b.Z - a.Z))
      Return If(m_srf Is Nothing, p, m_srf.PointAt(p.X, p.Y))
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Return New BrepTraceCurve(If(m_srf Is Nothing, Nothing, m_srf.DuplicateSurface()), New List(Of Point3d)(m_pts)) With {.Domain = m_domain}
    End Function

    Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
      Return New BoundingBox(BrepCurveSampling.Sample(Me, If(m_srf Is Nothing, m_pts.Count - 1, 16 * (m_pts.Count - 1))))
    End Function

    Public Overrides Function Transform(xform As Transform) As Boolean
      If m_srf IsNot Nothing Then Return m_srf.Transform(xform)
      For i As Integer = 0 To m_pts.Count - 1
        Dim p As Point3d = m_pts(i)
        p.Transform(xform)
        m_pts(i) = p
      Next
      Return True
    End Function
  End Class

  Friend Module BrepCurveSampling
    ''' <summary>count + 1 points at even parameters over the curve's domain.</summary>
    Friend Function Sample(c As Curve, count As Integer) As List(Of Point3d)
      Dim d As Interval = c.Domain
      Dim pts As New List(Of Point3d)(count + 1)
      For i As Integer = 0 To count
        pts.Add(c.PointAt(d.ParameterAt(i / count)))
      Next
      Return pts
    End Function

    ''' <summary>A polygon of the curve: a polyline's own corners, else the curve's sample polyline.</summary>
    Friend Function Polygon(c As Curve) As List(Of Point3d)
      Dim pl As Polyline = Nothing
      If c.TryGetPolyline(pl) Then Return New List(Of Point3d)(pl)
      Return New List(Of Point3d)(c.Sampled())
    End Function

    ''' <summary>Newell's normal of a closed polygon: its direction follows the winding, its length twice the area.</summary>
    Friend Function NewellNormal(pts As IList(Of Point3d)) As Vector3d
      Dim n As New Vector3d(0, 0, 0)
      For i As Integer = 0 To pts.Count - 1
        Dim a As Point3d = pts(i), b As Point3d = pts((i + 1) Mod pts.Count)
        n += New Vector3d((a.Y - b.Y) * (a.Z + b.Z), (a.Z - b.Z) * (a.X + b.X), (a.X - b.X) * (a.Y + b.Y))
      Next
      Return n
    End Function

    ''' <summary>Distance from a point to a polyline.</summary>
    Friend Function DistanceToPolyline(p As Point3d, poly As List(Of Point3d)) As Double
      Dim best As Double = Double.MaxValue
      For i As Integer = 0 To poly.Count - 2
        best = Math.Min(best, p.DistanceTo(ClosestOnSegment(p, poly(i), poly(i + 1))))
      Next
      Return best
    End Function

    Friend Function ClosestOnSegment(p As Point3d, a As Point3d, b As Point3d) As Point3d
      Dim ab As Vector3d = b - a
      Dim l2 As Double = ab * ab
      If l2 = 0 Then Return a
      Dim t As Double = Math.Max(0, Math.Min(1, ((p - a) * ab) / l2))
      Return a + t * ab
    End Function

    ''' <summary>Whether two curves run along each other within tolerance, and whether in the same direction.</summary>
    Friend Function Coincide(a As Curve, b As Curve, tolerance As Double, ByRef sameDirection As Boolean) As Boolean
      Const N As Integer = 64
      ' two straight segments: exactly when their ends pair up within tolerance
      Dim la As Polyline = Nothing, lb As Polyline = Nothing
      If a.TryGetPolyline(la) AndAlso b.TryGetPolyline(lb) AndAlso la.Count = 2 AndAlso lb.Count = 2 Then
        Dim same As Double = Math.Max(la(0).DistanceTo(lb(0)), la(1).DistanceTo(lb(1))), other As Double = Math.Max(la(0).DistanceTo(lb(1)), la(1).DistanceTo(lb(0)))
        sameDirection = same <= other
        Return Math.Min(same, other) <= tolerance
      End If
      Dim pa As List(Of Point3d) = Sample(a, N), pb As List(Of Point3d) = Sample(b, N)
      Dim aClosed As Boolean = pa(0).DistanceTo(pa(N)) <= tolerance, bClosed As Boolean = pb(0).DistanceTo(pb(N)) <= tolerance
      If aClosed <> bClosed Then Return False
      If Not aClosed Then
        If pa(0).DistanceTo(pb(0)) <= tolerance AndAlso pa(N).DistanceTo(pb(N)) <= tolerance Then
          sameDirection = True
        ElseIf pa(0).DistanceTo(pb(N)) <= tolerance AndAlso pa(N).DistanceTo(pb(0)) <= tolerance Then
          sameDirection = False
        Else
          Return False
        End If
      End If
      ' a fine polyline of each, so the chord sag stays well under tolerance
      Dim fa As List(Of Point3d) = Sample(a, 4 * N), fb As List(Of Point3d) = Sample(b, 4 * N)
      For Each p As Point3d In pb
        If DistanceToPolyline(p, fa) > tolerance Then Return False
      Next
      For Each p As Point3d In pa
        If DistanceToPolyline(p, fb) > tolerance Then Return False
      Next
      If aClosed Then
        ' compare where b's first steps land along a
        Dim i0 As Integer = NearestIndex(pb(0), pa), i1 As Integer = NearestIndex(pb(2), pa)
        Dim diff As Integer = ((i1 - i0) Mod N + N) Mod N
        sameDirection = diff < N \ 2
      End If
      Return True
    End Function

    Private Function NearestIndex(p As Point3d, pts As List(Of Point3d)) As Integer
      Dim best As Integer = 0
      For i As Integer = 1 To pts.Count - 2
        If p.DistanceTo(pts(i)) < p.DistanceTo(pts(best)) Then best = i
      Next
      Return best
    End Function
  End Module

  ''' <summary>A face's tessellation: points on the surface, their UV, and triangles (index triples) wound so their
  ''' right-hand normal points out of the face (its orientation taken into account).</summary>
  Friend Class FaceTessellation
    Public ReadOnly Points As New List(Of Point3d)
    Public ReadOnly UV As New List(Of Point2d)
    Public ReadOnly Triangles As New List(Of Integer())
  End Class

  Friend Module BrepTessellation
    ''' <summary>
    ''' The face's trimmed region in UV cut into triangles (the loops are exact polygon edges), then, unless the
    ''' surface is affine in (u, v), split evenly until no triangle spans more than 1/divisions of the domain in u or v
    ''' (one with a corner over 150 degrees first cut in two from that corner).
    ''' </summary>
    Friend Function FaceTriangles(face As BrepFace, divisions As Integer) As FaceTessellation
      Dim result As New FaceTessellation()
      Dim outer As List(Of Point2d) = Nothing, holes As New List(Of List(Of Point2d))
      For Each lp As BrepLoop In face.Loops
        Dim poly As List(Of Point2d) = CleanPolygon(lp.Polygon())
        If poly.Count < 3 Then Continue For
        If lp.LoopType = BrepLoopType.Outer Then outer = poly Else holes.Add(poly)
      Next
      If outer Is Nothing Then Return result
      Dim srf As Surface = face.UnderlyingSurface()
      Dim du As Double = srf.Domain(0).Length, dv As Double = srf.Domain(1).Length
      Dim flat As Boolean = IsAffine(srf)
      Dim index As New Dictionary(Of (Double, Double), Integer)
      For Each tri As Point2d() In Triangulate(outer, holes)
        Dim pieces As New List(Of Point2d())
        Split(tri, If(flat, 0.0, 1.0 / Math.Max(1, divisions)), du, dv, 0, pieces)
        For Each piece As Point2d() In pieces
          Dim ids(2) As Integer
          For k As Integer = 0 To 2
            If Not index.TryGetValue((piece(k).X, piece(k).Y), ids(k)) Then
              ids(k) = result.Points.Count
              index((piece(k).X, piece(k).Y)) = ids(k)
              result.UV.Add(piece(k))
              result.Points.Add(srf.PointAt(piece(k).X, piece(k).Y))
            End If
          Next
          If face.OrientationIsReversed Then result.Triangles.Add({ids(0), ids(2), ids(1)}) Else result.Triangles.Add(ids)
        Next
      Next
      Return result
    End Function

    ''' <summary>
    ''' Every face's triangles (FaceTriangles), stitched along the Brep's edges: each face's rim along an edge takes the
    ''' points that the other faces on that edge have along it, each put in its nearest rim side (whose triangle is split
    ''' into a fan), so faces that share an edge share its points, a planar cap's sampled rim and its curved wall's alike.
    ''' </summary>
    Friend Function StitchedFaces(brep As Brep, divisions As Integer) As List(Of FaceTessellation)
      Dim faces As New List(Of FaceTessellation), owners As New List(Of Dictionary(Of (Integer, Integer), Integer))
      Dim rims As New Dictionary(Of BrepTrim, List(Of (Integer, Integer))), faceOf As New Dictionary(Of BrepTrim, Integer)
      Dim box As BoundingBox = BoundingBox.Empty
      For Each f As BrepFace In brep.Faces
        Dim t As FaceTessellation = FaceTriangles(f, divisions)
        Dim owner As New Dictionary(Of (Integer, Integer), Integer)
        For ti As Integer = 0 To t.Triangles.Count - 1
          For k As Integer = 0 To 2
            owner((t.Triangles(ti)(k), t.Triangles(ti)((k + 1) Mod 3))) = ti
          Next
        Next
        box.Union(New BoundingBox(t.Points))
        ' a trim's rim: the sides of one triangle only whose ends and middle lie on the trim in UV
        Dim boundary As List(Of (Integer, Integer)) = owner.Keys.Where(Function(sd) Not owner.ContainsKey((sd.Item2, sd.Item1))).ToList()
        Dim eps As Double = 0.000000001 * (f.Domain(0).Length + f.Domain(1).Length)
        For Each lp As BrepLoop In f.Loops
          For Each tr As BrepTrim In lp.Trims
            If tr.Edge Is Nothing Then Continue For
            Dim uv As List(Of Point3d) = tr.m_uv.ConvertAll(Function(p) New Point3d(p.X, p.Y, 0))
            Dim onTrim As Func(Of Point2d, Boolean) = Function(p) BrepCurveSampling.DistanceToPolyline(New Point3d(p.X, p.Y, 0), uv) <= eps
            rims(tr) = boundary.FindAll(Function(sd) onTrim(t.UV(sd.Item1)) AndAlso onTrim(t.UV(sd.Item2)) AndAlso onTrim(Mid(t.UV(sd.Item1), t.UV(sd.Item2))))
            faceOf(tr) = faces.Count
          Next
        Next
        faces.Add(t) : owners.Add(owner)
      Next
      Dim same As Double = RhinoMath.SqrtEpsilon * (1 + If(box.IsValid, box.Diagonal.Length, 0))
      ' for each face, the points to put in each rim side: those the edge's other trims have and this one lacks
      Dim inserts As New List(Of Dictionary(Of (Integer, Integer), List(Of Point3d)))
      For Each t As FaceTessellation In faces
        inserts.Add(New Dictionary(Of (Integer, Integer), List(Of Point3d)))
      Next
      ' a rim's points; along an open edge inner ones only (on two of its sides), as its ends are the edge's vertices, which
      ' each face has already; a closed edge's rims may start at different points, so there the ends count too
      Dim rimPoints As Func(Of BrepTrim, Boolean, List(Of Point3d)) =
        Function(tr, inner) rims(tr).SelectMany(Function(sd) {sd.Item1, sd.Item2}).GroupBy(Function(i) i).Where(Function(g) Not inner OrElse g.Count() = 2).Select(Function(g) faces(faceOf(tr)).Points(g.Key)).ToList()
      ' each inner rim point of a trim with its shorter rim side's length
      Dim innerSides As Func(Of BrepTrim, Dictionary(Of Integer, Double)) =
        Function(tr)
          Dim pts As List(Of Point3d) = faces(faceOf(tr)).Points, d As New Dictionary(Of Integer, Double), seen As New Dictionary(Of Integer, Integer)
          For Each sd As (Integer, Integer) In rims(tr)
            For Each i As Integer In {sd.Item1, sd.Item2}
              d(i) = Math.Min(If(d.ContainsKey(i), d(i), Double.MaxValue), pts(sd.Item1).DistanceTo(pts(sd.Item2)))
              seen(i) = If(seen.ContainsKey(i), seen(i), 0) + 1
            Next
          Next
          For Each i As Integer In seen.Keys.Where(Function(k) seen(k) < 2).ToList()
            d.Remove(i)
          Next
          Return d
        End Function
      ' an inner rim point within a quarter side of an inner point of the edge's first trim moves onto it, rather than
      ' leave the two a sliver apart
      For Each e As BrepEdge In brep.Edges
        Dim ref As BrepTrim = e.TrimList.Find(Function(tr) rims.ContainsKey(tr))
        If ref Is Nothing Then Continue For
        Dim refSides As Dictionary(Of Integer, Double) = innerSides(ref), refPts As List(Of Point3d) = faces(faceOf(ref)).Points
        For Each tb As BrepTrim In e.TrimList
          If tb Is ref OrElse Not rims.ContainsKey(tb) Then Continue For
          Dim pts As List(Of Point3d) = faces(faceOf(tb)).Points
          For Each kv As KeyValuePair(Of Integer, Double) In innerSides(tb)
            Dim best As Integer = -1, bestD As Double = Double.MaxValue
            For Each r As Integer In refSides.Keys
              If pts(kv.Key).DistanceTo(refPts(r)) < bestD Then bestD = pts(kv.Key).DistanceTo(refPts(r)) : best = r
            Next
            If best >= 0 AndAlso bestD <= 0.25 * Math.Min(kv.Value, refSides(best)) Then pts(kv.Key) = refPts(best)
          Next
        Next
      Next
      For Each e As BrepEdge In brep.Edges
        Dim closed As Boolean = e.PointAtStart.DistanceTo(e.PointAtEnd) <= same
        For Each ta As BrepTrim In e.TrimList
          If Not rims.ContainsKey(ta) OrElse rims(ta).Count = 0 Then Continue For
          Dim t As FaceTessellation = faces(faceOf(ta)), into As Dictionary(Of (Integer, Integer), List(Of Point3d)) = inserts(faceOf(ta))
          Dim own As List(Of Point3d) = rimPoints(ta, False)
          For Each tb As BrepTrim In e.TrimList
            If tb Is ta OrElse Not rims.ContainsKey(tb) Then Continue For
            For Each q As Point3d In rimPoints(tb, Not closed)
              If own.Exists(Function(p) p.DistanceTo(q) <= same) Then Continue For
              Dim best As (Integer, Integer) = rims(ta)(0), bestD As Double = Double.MaxValue
              For Each sd As (Integer, Integer) In rims(ta)
                Dim d As Double = q.DistanceTo(BrepCurveSampling.ClosestOnSegment(q, t.Points(sd.Item1), t.Points(sd.Item2)))
                If d < bestD Then bestD = d : best = sd
              Next
              If Not into.ContainsKey(best) Then into(best) = New List(Of Point3d)
              If Not into(best).Exists(Function(p) p.DistanceTo(q) <= same) Then into(best).Add(q)
            Next
          Next
        Next
      Next
      ' each side with points: its triangle (i, j, k) becomes the fan i, q1, ..., qn, j about k
      For fi As Integer = 0 To faces.Count - 1
        Dim t As FaceTessellation = faces(fi), owner As Dictionary(Of (Integer, Integer), Integer) = owners(fi)
        For Each kv As KeyValuePair(Of (Integer, Integer), List(Of Point3d)) In inserts(fi)
          Dim i As Integer = kv.Key.Item1, j As Integer = kv.Key.Item2
          Dim a As Point3d = t.Points(i), ab As Vector3d = t.Points(j) - a
          Dim along As Func(Of Point3d, Double) = Function(q) ((q - a) * ab) / (ab * ab)
          Dim tri As Integer() = t.Triangles(owner((i, j)))
          Dim k As Integer = tri((Array.IndexOf(tri, j) + 1) Mod 3)
          Dim chain As New List(Of Integer) From {i}
          For Each q As Point3d In kv.Value.OrderBy(along)
            Dim s As Double = Math.Max(0, Math.Min(1, along(q)))
            t.UV.Add(New Point2d(t.UV(i).X + s * (t.UV(j).X - t.UV(i).X), t.UV(i).Y + s * (t.UV(j).Y - t.UV(i).Y)))
            t.Points.Add(q)
            chain.Add(t.Points.Count - 1)
          Next
          chain.Add(j)
          Dim slot As Integer = owner((i, j))
          For m As Integer = 0 To chain.Count - 2
            Dim nt As Integer() = {chain(m), chain(m + 1), k}
            If m > 0 Then slot = t.Triangles.Count : t.Triangles.Add(nt) Else t.Triangles(slot) = nt
            For n As Integer = 0 To 2
              owner((nt(n), nt((n + 1) Mod 3))) = slot
            Next
          Next
        Next
        ' a triangle with two corners at one point (at a pole or apex) covers nothing: left out
        t.Triangles.RemoveAll(Function(tri)
                                Dim sides As Double() = {t.Points(tri(0)).DistanceTo(t.Points(tri(1))), t.Points(tri(1)).DistanceTo(t.Points(tri(2))), t.Points(tri(2)).DistanceTo(t.Points(tri(0)))}
                                Return sides.Min() <= 0.0000000001 * sides.Max()
                              End Function)
      Next
      Return faces
    End Function

    Private Sub Split(t As Point2d(), limit As Double, du As Double, dv As Double, depth As Integer, into As List(Of Point2d()))
      Dim big As Boolean = False
      If limit > 0 AndAlso depth < 9 Then
        For k As Integer = 0 To 2
          Dim a As Point2d = t(k), b As Point2d = t((k + 1) Mod 3)
          If Math.Abs(a.X - b.X) > limit * du * 1.000001 OrElse Math.Abs(a.Y - b.Y) > limit * dv * 1.000001 Then big = True
        Next
      End If
      If Not big Then
        into.Add(t)
        Return
      End If
      For k As Integer = 0 To 2
        Dim a As Point2d = t(k), b As Point2d = t((k + 1) Mod 3), c As Point2d = t((k + 2) Mod 3)
        Dim ux As Double = a.X - c.X, uy As Double = a.Y - c.Y, vx As Double = b.X - c.X, vy As Double = b.Y - c.Y
        If ux * vx + uy * vy < -0.866 * Math.Sqrt((ux * ux + uy * uy) * (vx * vx + vy * vy)) Then
          ' A corner over 150 degrees is first cut square to its opposite side: quartered as it is, such a triangle's
          ' flat pieces would lie side by side across a curved surface and add area.
          Dim s As Double = -(ux * (b.X - a.X) + uy * (b.Y - a.Y)) / ((b.X - a.X) ^ 2 + (b.Y - a.Y) ^ 2)
          Dim f As New Point2d(a.X + s * (b.X - a.X), a.Y + s * (b.Y - a.Y))
          Split({a, f, c}, limit, du, dv, depth + 1, into)
          Split({f, b, c}, limit, du, dv, depth + 1, into)
          Return
        End If
      Next
      Dim m As Point2d() = {Mid(t(0), t(1)), Mid(t(1), t(2)), Mid(t(2), t(0))}
      Split({t(0), m(0), m(2)}, limit, du, dv, depth + 1, into)
      Split({m(0), t(1), m(1)}, limit, du, dv, depth + 1, into)
      Split({m(2), m(1), t(2)}, limit, du, dv, depth + 1, into)
      Split({m(0), m(1), m(2)}, limit, du, dv, depth + 1, into)
    End Sub

    Private Function Mid(a As Point2d, b As Point2d) As Point2d
      Return New Point2d((a.X + b.X) / 2, (a.Y + b.Y) / 2)
    End Function

    ''' <summary>Whether the surface is P00 + s·(P10 - P00) + t·(P01 - P00) over its domain, checked on a 5 x 5 grid.</summary>
    Friend Function IsAffine(srf As Surface) As Boolean
      If TypeOf srf Is BrepPlaneSurface Then Return True
      Dim u As Interval = srf.Domain(0), v As Interval = srf.Domain(1)
      Dim p00 As Point3d = srf.PointAt(u.T0, v.T0)
      Dim eu As Vector3d = srf.PointAt(u.T1, v.T0) - p00, ev As Vector3d = srf.PointAt(u.T0, v.T1) - p00
      Dim size As Double = eu.Length + ev.Length
      For i As Integer = 0 To 4
        For j As Integer = 0 To 4
          Dim q As Point3d = p00 + (i / 4.0) * eu + (j / 4.0) * ev
          If q.DistanceTo(srf.PointAt(u.ParameterAt(i / 4.0), v.ParameterAt(j / 4.0))) > 0.000000001 * (size + 1) Then Return False
        Next
      Next
      Return True
    End Function

    Friend Function SignedArea(poly As IList(Of Point2d)) As Double
      Dim a As Double = 0
      For i As Integer = 0 To poly.Count - 1
        Dim p As Point2d = poly(i), q As Point2d = poly((i + 1) Mod poly.Count)
        a += p.X * q.Y - q.X * p.Y
      Next
      Return a / 2
    End Function

    ''' <summary>Even-odd point in polygon.</summary>
    Friend Function Inside(poly As IList(Of Point2d), p As Point2d) As Boolean
      Dim c As Boolean = False
      For i As Integer = 0 To poly.Count - 1
        Dim a As Point2d = poly(i), b As Point2d = poly((i + 1) Mod poly.Count)
        If (a.Y > p.Y) <> (b.Y > p.Y) AndAlso p.X < a.X + (p.Y - a.Y) * (b.X - a.X) / (b.Y - a.Y) Then c = Not c
      Next
      Return c
    End Function

    ''' <summary>Drops repeated points, a closing repeat and points on a straight run.</summary>
    Friend Function CleanPolygon(poly As List(Of Point2d)) As List(Of Point2d)
      Dim pts As New List(Of Point2d)
      Dim scale As Double = 0
      For Each p As Point2d In poly
        scale = Math.Max(scale, Math.Max(Math.Abs(p.X), Math.Abs(p.Y)))
      Next
      Dim eps As Double = 0.000000000001 * (scale + 1)
      For Each p As Point2d In poly
        If pts.Count > 0 AndAlso Math.Abs(pts(pts.Count - 1).X - p.X) <= eps AndAlso Math.Abs(pts(pts.Count - 1).Y - p.Y) <= eps Then Continue For
        pts.Add(p)
      Next
      While pts.Count > 1 AndAlso Math.Abs(pts(0).X - pts(pts.Count - 1).X) <= eps AndAlso Math.Abs(pts(0).Y - pts(pts.Count - 1).Y) <= eps
        pts.RemoveAt(pts.Count - 1)
      End While
      Dim changed As Boolean = True
      While changed AndAlso pts.Count > 3
        changed = False
        For i As Integer = pts.Count - 1 To 0 Step -1
          If pts.Count <= 3 Then Exit For
          Dim a As Point2d = pts((i + pts.Count - 1) Mod pts.Count), b As Point2d = pts(i Mod pts.Count), c As Point2d = pts((i + 1) Mod pts.Count)
          Dim cross As Double = (b.X - a.X) * (c.Y - b.Y) - (b.Y - a.Y) * (c.X - b.X)
          Dim dot As Double = (b.X - a.X) * (c.X - b.X) + (b.Y - a.Y) * (c.Y - b.Y)
          If Math.Abs(cross) <= eps * eps * 1000 AndAlso dot >= 0 Then
            pts.RemoveAt(i)
            changed = True
          End If
        Next
      End While
      Return pts
    End Function

    Private Function Cross(o As Point2d, a As Point2d, b As Point2d) As Double
      Return (a.X - o.X) * (b.Y - o.Y) - (a.Y - o.Y) * (b.X - o.X)
    End Function

    Private Function SegmentsCross(a As Point2d, b As Point2d, c As Point2d, d As Point2d) As Boolean
      If a.Equals(c) OrElse a.Equals(d) OrElse b.Equals(c) OrElse b.Equals(d) Then Return False
      Dim d1 As Double = Cross(c, d, a), d2 As Double = Cross(c, d, b), d3 As Double = Cross(a, b, c), d4 As Double = Cross(a, b, d)
      Return ((d1 > 0 AndAlso d2 < 0) OrElse (d1 < 0 AndAlso d2 > 0)) AndAlso ((d3 > 0 AndAlso d4 < 0) OrElse (d3 < 0 AndAlso d4 > 0))
    End Function

    ''' <summary>Triangles (counter-clockwise) of the outer polygon less the holes: holes are bridged in, then ears cut.</summary>
    Friend Function Triangulate(outer As List(Of Point2d), holes As List(Of List(Of Point2d))) As List(Of Point2d())
      Dim poly As New List(Of Point2d)(outer)
      If SignedArea(poly) < 0 Then poly.Reverse()
      Dim pending As New List(Of List(Of Point2d))
      For Each h As List(Of Point2d) In holes
        Dim hh As New List(Of Point2d)(h)
        If SignedArea(hh) > 0 Then hh.Reverse()
        pending.Add(hh)
      Next
      pending.Sort(Function(a, b) MaxX(b).CompareTo(MaxX(a)))
      While pending.Count > 0
        Dim h As List(Of Point2d) = pending(0)
        pending.RemoveAt(0)
        Dim m As Integer = 0
        For i As Integer = 1 To h.Count - 1
          If h(i).X > h(m).X Then m = i
        Next
        Dim best As Integer = -1, bestD As Double = Double.MaxValue
        For i As Integer = 0 To poly.Count - 1
          Dim d As Double = (poly(i).X - h(m).X) ^ 2 + (poly(i).Y - h(m).Y) ^ 2
          If d >= bestD OrElse Not Visible(h(m), poly(i), poly, h, pending) Then Continue For
          best = i : bestD = d
        Next
        If best < 0 Then Continue While
        Dim merged As New List(Of Point2d)
        merged.AddRange(poly.GetRange(0, best + 1))
        For k As Integer = 0 To h.Count
          merged.Add(h((m + k) Mod h.Count))
        Next
        merged.AddRange(poly.GetRange(best, poly.Count - best))
        poly = merged
      End While
      Return EarClip(poly)
    End Function

    Private Function MaxX(h As List(Of Point2d)) As Double
      Dim x As Double = Double.MinValue
      For Each p As Point2d In h
        x = Math.Max(x, p.X)
      Next
      Return x
    End Function

    Private Function Visible(a As Point2d, b As Point2d, poly As List(Of Point2d), hole As List(Of Point2d), others As List(Of List(Of Point2d))) As Boolean
      Dim rings As New List(Of List(Of Point2d)) From {poly, hole}
      rings.AddRange(others)
      For Each r As List(Of Point2d) In rings
        For i As Integer = 0 To r.Count - 1
          If SegmentsCross(a, b, r(i), r((i + 1) Mod r.Count)) Then Return False
        Next
      Next
      Return True
    End Function

    Private Function EarClip(poly As List(Of Point2d)) As List(Of Point2d())
      Dim tris As New List(Of Point2d())
      Dim idx As New List(Of Integer)
      For i As Integer = 0 To poly.Count - 1
        idx.Add(i)
      Next
      Dim scale As Double = 0
      For Each p As Point2d In poly
        scale = Math.Max(scale, Math.Max(Math.Abs(p.X), Math.Abs(p.Y)))
      Next
      Dim eps As Double = 0.000000000001 * (scale + 1) ^ 2
      ' the search for the next ear starts past the last one cut, so ears go round the polygon and no corner gathers a fan of slivers
      Dim guard As Integer = 0, start As Integer = 0
      While idx.Count > 3 AndAlso guard < 100000
        guard += 1
        Dim found As Boolean = False
        Dim bestI As Integer = -1, bestC As Double = Double.MinValue
        ' only reflex corners can lie inside a convex corner's triangle
        Dim reflex As New List(Of Integer)
        For k As Integer = 0 To idx.Count - 1
          If Cross(poly(idx((k + idx.Count - 1) Mod idx.Count)), poly(idx(k)), poly(idx((k + 1) Mod idx.Count))) <= eps Then reflex.Add(idx(k))
        Next
        For s As Integer = 0 To idx.Count - 1
          Dim k As Integer = (start + s) Mod idx.Count
          Dim a As Point2d = poly(idx((k + idx.Count - 1) Mod idx.Count)), b As Point2d = poly(idx(k)), c As Point2d = poly(idx((k + 1) Mod idx.Count))
          Dim cr As Double = Cross(a, b, c)
          If cr > bestC Then bestC = cr : bestI = k
          If Math.Abs(cr) <= eps Then
            ' a spike or a straight run: drop the middle point without a triangle
            idx.RemoveAt(k)
            found = True
            start = k
            Exit For
          End If
          If cr < 0 Then Continue For
          Dim ear As Boolean = True
          For Each j As Integer In reflex
            Dim p As Point2d = poly(j)
            If p.Equals(a) OrElse p.Equals(b) OrElse p.Equals(c) Then Continue For
            If Cross(a, b, p) >= 0 AndAlso Cross(b, c, p) >= 0 AndAlso Cross(c, a, p) >= 0 Then ear = False : Exit For
          Next
          If Not ear Then Continue For
          tris.Add({a, b, c})
          idx.RemoveAt(k)
          found = True
          start = k + 1
          Exit For
        Next
        If Not found Then
          ' no clean ear (a polygon that touches itself): cut the most convex corner
          Dim k As Integer = bestI
          tris.Add({poly(idx((k + idx.Count - 1) Mod idx.Count)), poly(idx(k)), poly(idx((k + 1) Mod idx.Count))})
          idx.RemoveAt(k)
        End If
      End While
      If idx.Count = 3 AndAlso Cross(poly(idx(0)), poly(idx(1)), poly(idx(2))) > eps Then tris.Add({poly(idx(0)), poly(idx(1)), poly(idx(2))})
      Return tris
    End Function

    ''' <summary>The volume enclosed by the Brep's faces as oriented (divergence theorem over the tessellation).</summary>
    Friend Function SignedVolume(brep As Brep, Optional divisions As Integer = 16) As Double
      Dim v As Double = 0
      For Each f As BrepFace In brep.Faces
        Dim t As FaceTessellation = FaceTriangles(f, divisions)
        For Each tri As Integer() In t.Triangles
          Dim a As Point3d = t.Points(tri(0)), b As Point3d = t.Points(tri(1)), c As Point3d = t.Points(tri(2))
          v += New Vector3d(a) * Vector3d.CrossProduct(New Vector3d(b), New Vector3d(c))
        Next
      Next
      Return v / 6
    End Function
  End Module
End Namespace
