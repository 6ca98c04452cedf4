' Stand-in for RhinoCommon (host of Surface Components): intersections on triangle lists (triangle-plane, triangle-triangle, segment-triangle, point-triangle) and chaining of segments into polylines.
Namespace Rhino.Geometry
  Friend NotInheritable Class TriangleOps
    Private Sub New()
    End Sub

    Friend Shared Function Normal(t As Point3d()) As Vector3d
      Dim n As Vector3d = Vector3d.CrossProduct(t(1) - t(0), t(2) - t(0))
      If n.Length > 0 Then n = n / n.Length
      Return n
    End Function

    Private Shared Function Lerp(a As Point3d, b As Point3d, da As Double, db As Double) As Point3d
      ' Interpolated in a fixed order of the two ends, so both triangles of a shared edge get the very same point.
      If b < a Then
        Dim tp As Point3d = a : a = b : b = tp
        Dim td As Double = da : da = db : db = td
      End If
      Dim s As Double = da / (da - db)
      Return New Point3d(a.X + (b.X - a.X) * s, a.Y + (b.Y - a.Y) * s, a.Z + (b.Z - a.Z) * s)
    End Function

    ''' <summary>Where a triangle meets the plane n·x = w: no point, one point (touch) or a segment. Coplanar triangles give nothing.</summary>
    Friend Shared Function CutByPlane(t As Point3d(), n As Vector3d, w As Double, eps As Double) As List(Of Point3d)
      Dim d(2) As Double
      Dim pos As Boolean = False, neg As Boolean = False, zeros As Integer = 0
      For i As Integer = 0 To 2
        d(i) = n * New Vector3d(t(i)) - w
        If Math.Abs(d(i)) <= eps Then d(i) = 0 : zeros += 1
        If d(i) > 0 Then pos = True
        If d(i) < 0 Then neg = True
      Next
      Dim pts As New List(Of Point3d)
      If zeros = 3 Then Return pts
      If Not (pos AndAlso neg) AndAlso zeros = 0 Then Return pts
      For i As Integer = 0 To 2
        Dim j As Integer = (i + 1) Mod 3
        If d(i) = 0 Then pts.Add(t(i))
        If d(i) * d(j) < 0 Then pts.Add(Lerp(t(i), t(j), d(i), d(j)))
      Next
      ' A triangle touching only with one vertex, with the rest on one side, counts as a touch point.
      If zeros = 2 AndAlso Not (pos AndAlso neg) Then Return pts
      Return pts
    End Function

    ''' <summary>Segments where triangles of A cross triangles of B. Coplanar pairs are skipped.</summary>
    Friend Shared Sub TriTri(a As IList(Of Point3d()), b As IList(Of Point3d()), eps As Double, segments As List(Of Line), touches As List(Of Point3d))
      Dim boxesB As New List(Of BoundingBox)
      Dim all As BoundingBox = BoundingBox.Empty
      For Each tb As Point3d() In b
        Dim bb As New BoundingBox(tb) : bb.Inflate(eps) : boxesB.Add(bb) : all.Union(bb)
      Next
      If b.Count = 0 Then Return
      ' Triangles of B binned in a grid of about one triangle per cell.
      Dim n As Integer = Math.Max(1, CInt(Math.Ceiling(Math.Pow(b.Count, 1 / 3.0))))
      Dim size As Vector3d = all.Max - all.Min
      Dim cell As Func(Of Double, Double, Double, Integer) = Function(v, lo, len) If(len <= 1.0E-12, 0, CInt(Math.Max(0.0, Math.Min(n - 1.0, Math.Floor((v - lo) / len * n)))))
      Dim bins As New Dictionary(Of Integer, List(Of Integer))
      For k As Integer = 0 To b.Count - 1
        Dim bb As BoundingBox = boxesB(k)
        For ix As Integer = cell(bb.Min.X, all.Min.X, size.X) To cell(bb.Max.X, all.Min.X, size.X)
          For iy As Integer = cell(bb.Min.Y, all.Min.Y, size.Y) To cell(bb.Max.Y, all.Min.Y, size.Y)
            For iz As Integer = cell(bb.Min.Z, all.Min.Z, size.Z) To cell(bb.Max.Z, all.Min.Z, size.Z)
              Dim key As Integer = (ix * n + iy) * n + iz
              If Not bins.ContainsKey(key) Then bins(key) = New List(Of Integer)
              bins(key).Add(k)
            Next
          Next
        Next
      Next
      Dim stamp(b.Count - 1) As Integer
      Dim round As Integer = 0
      For Each ta As Point3d() In a
        Dim ba As New BoundingBox(ta)
        ba.Inflate(eps)
        If ba.Min.X > all.Max.X OrElse ba.Max.X < all.Min.X OrElse ba.Min.Y > all.Max.Y OrElse ba.Max.Y < all.Min.Y OrElse ba.Min.Z > all.Max.Z OrElse ba.Max.Z < all.Min.Z Then Continue For
        Dim na As Vector3d = Normal(ta)
        Dim wa As Double = na * New Vector3d(ta(0))
        round += 1
        Dim candidates As New List(Of Integer)
        For ix As Integer = cell(ba.Min.X, all.Min.X, size.X) To cell(ba.Max.X, all.Min.X, size.X)
          For iy As Integer = cell(ba.Min.Y, all.Min.Y, size.Y) To cell(ba.Max.Y, all.Min.Y, size.Y)
            For iz As Integer = cell(ba.Min.Z, all.Min.Z, size.Z) To cell(ba.Max.Z, all.Min.Z, size.Z)
              Dim l As List(Of Integer) = Nothing
              If Not bins.TryGetValue((ix * n + iy) * n + iz, l) Then Continue For
              For Each k As Integer In l
                If stamp(k) <> round Then stamp(k) = round : candidates.Add(k)
              Next
            Next
          Next
        Next
        For Each k As Integer In candidates
          Dim bb As BoundingBox = boxesB(k)
          If bb.Min.X > ba.Max.X OrElse bb.Max.X < ba.Min.X OrElse bb.Min.Y > ba.Max.Y OrElse bb.Max.Y < ba.Min.Y OrElse bb.Min.Z > ba.Max.Z OrElse bb.Max.Z < ba.Min.Z Then Continue For
          Dim tb As Point3d() = b(k)
          Dim nb As Vector3d = Normal(tb)
          Dim wb As Double = nb * New Vector3d(tb(0))
          Dim sa As List(Of Point3d) = CutByPlane(ta, nb, wb, eps)
          If sa.Count = 0 Then Continue For
          Dim sb As List(Of Point3d) = CutByPlane(tb, na, wa, eps)
          If sb.Count = 0 Then Continue For
          Dim dir As Vector3d = Vector3d.CrossProduct(na, nb)
          If dir.Length < 1.0E-12 Then Continue For
          Dim a0 As Double = Double.MaxValue, a1 As Double = Double.MinValue, b0 As Double = Double.MaxValue, b1 As Double = Double.MinValue
          Dim pa0, pa1, pb0, pb1 As Point3d
          For Each p As Point3d In sa
            Dim s As Double = dir * New Vector3d(p)
            If s < a0 Then a0 = s : pa0 = p
            If s > a1 Then a1 = s : pa1 = p
          Next
          For Each p As Point3d In sb
            Dim s As Double = dir * New Vector3d(p)
            If s < b0 Then b0 = s : pb0 = p
            If s > b1 Then b1 = s : pb1 = p
          Next
          Dim lo As Double = Math.Max(a0, b0), hi As Double = Math.Min(a1, b1)
          If hi < lo - eps * dir.Length Then Continue For
          Dim p0 As Point3d = If(a0 >= b0, pa0, pb0), p1 As Point3d = If(a1 <= b1, pa1, pb1)
          If p0.DistanceTo(p1) <= eps Then
            touches.Add(p0)
          Else
            segments.Add(New Line(p0, p1))
          End If
        Next
      Next
    End Sub

    ''' <summary>Distance from a point to the nearest of the triangles.</summary>
    Friend Shared Function DistanceTo(p As Point3d, tris As IEnumerable(Of Point3d())) As Double
      Dim best As Double = Double.MaxValue
      For Each t As Point3d() In tris
        Dim lo As Double = Math.Max(Math.Max(Math.Min(t(0).X, Math.Min(t(1).X, t(2).X)) - p.X, p.X - Math.Max(t(0).X, Math.Max(t(1).X, t(2).X))), 0)
        lo = Math.Max(lo, Math.Max(Math.Min(t(0).Y, Math.Min(t(1).Y, t(2).Y)) - p.Y, p.Y - Math.Max(t(0).Y, Math.Max(t(1).Y, t(2).Y))))
        lo = Math.Max(lo, Math.Max(Math.Min(t(0).Z, Math.Min(t(1).Z, t(2).Z)) - p.Z, p.Z - Math.Max(t(0).Z, Math.Max(t(1).Z, t(2).Z))))
        If lo >= best Then Continue For
        best = Math.Min(best, p.DistanceTo(BrepGeometry.ClosestOnTriangle(p, t(0), t(1), t(2), Nothing)))
      Next
      Return best
    End Function

    ''' <summary>Where the segment p-q passes through the triangle: the fraction along p-q, or NaN.</summary>
    Friend Shared Function SegmentHit(p As Point3d, q As Point3d, t As Point3d(), eps As Double) As Double
      Dim e1 As Vector3d = t(1) - t(0), e2 As Vector3d = t(2) - t(0)
      Dim dv As Vector3d = q - p
      Dim h As Vector3d = Vector3d.CrossProduct(dv, e2)
      Dim a As Double = e1 * h
      If Math.Abs(a) < 1.0E-14 * Math.Max(1.0, dv.Length * e1.Length * e2.Length) Then Return Double.NaN
      Dim f As Double = 1.0 / a
      Dim s As Vector3d = p - t(0)
      Dim u As Double = f * (s * h)
      Dim tol As Double = 1.0E-9
      If u < -tol OrElse u > 1 + tol Then Return Double.NaN
      Dim qv As Vector3d = Vector3d.CrossProduct(s, e1)
      Dim v As Double = f * (dv * qv)
      If v < -tol OrElse u + v > 1 + tol Then Return Double.NaN
      Dim r As Double = f * (e2 * qv)
      If r < -tol OrElse r > 1 + tol Then Return Double.NaN
      Return Math.Min(1.0, Math.Max(0.0, r))
    End Function

    ''' <summary>The part [s0, s1] (fractions) of segment p-q that lies in the triangle's plane and inside it; False when none.</summary>
    Friend Shared Function SegmentOverlap(p As Point3d, q As Point3d, t As Point3d(), eps As Double, ByRef s0 As Double, ByRef s1 As Double) As Boolean
      Dim n As Vector3d = Normal(t)
      Dim w As Double = n * New Vector3d(t(0))
      If Math.Abs(n * New Vector3d(p) - w) > eps OrElse Math.Abs(n * New Vector3d(q) - w) > eps Then Return False
      s0 = 0 : s1 = 1
      For i As Integer = 0 To 2
        Dim a As Point3d = t(i), b As Point3d = t((i + 1) Mod 3)
        Dim inward As Vector3d = Vector3d.CrossProduct(n, b - a)
        inward.Unitize()
        Dim dp As Double = inward * (p - a), dq As Double = inward * (q - a)
        If dp < -eps AndAlso dq < -eps Then Return False
        If dp < 0 AndAlso dq < 0 Then Continue For
        If dp < 0 Then s0 = Math.Max(s0, dp / (dp - dq))
        If dq < 0 Then s1 = Math.Min(s1, dp / (dp - dq))
      Next
      Return s1 > s0
    End Function

    ''' <summary>
    ''' Joins segments whose ends meet into polylines (ends that coincide first, then open ends within tolerance, so short
    ''' segments are kept); closed loops repeat their first point at the end.
    ''' </summary>
    Friend Shared Function Chain(segments As IEnumerable(Of Line), tolerance As Double) As List(Of List(Of Point3d))
      Dim pts As New List(Of Point3d)
      Dim grid As New BrepOpsCore.PointGrid(Math.Max(0.000001 * tolerance, 1.0E-12))
      Dim index As Func(Of Point3d, Integer) =
        Function(p As Point3d)
          Dim j As Integer = grid.Find(p, pts)
          If j >= 0 Then Return j
          pts.Add(p)
          grid.Add(p, pts.Count - 1)
          Return pts.Count - 1
        End Function
      Dim adj As New Dictionary(Of Integer, List(Of Integer))
      Dim seen As New HashSet(Of Long)
      For Each s As Line In segments
        Dim i As Integer = index(s.From), j As Integer = index(s.To)
        If i = j Then Continue For
        Dim key As Long = CLng(Math.Min(i, j)) * 100000000L + Math.Max(i, j)
        If Not seen.Add(key) Then Continue For
        If Not adj.ContainsKey(i) Then adj(i) = New List(Of Integer)
        If Not adj.ContainsKey(j) Then adj(j) = New List(Of Integer)
        adj(i).Add(j) : adj(j).Add(i)
      Next
      Dim used As New HashSet(Of Long)
      Dim result As New List(Of List(Of Point3d))
      Dim walk As Action(Of Integer) =
        Sub(start As Integer)
          Dim chainPts As New List(Of Point3d) From {pts(start)}
          Dim cur As Integer = start
          Do
            Dim nxt As Integer = -1
            For Each j As Integer In adj(cur)
              Dim key As Long = CLng(Math.Min(cur, j)) * 100000000L + Math.Max(cur, j)
              If Not used.Contains(key) Then used.Add(key) : nxt = j : Exit For
            Next
            If nxt < 0 Then Exit Do
            chainPts.Add(pts(nxt))
            cur = nxt
            If cur = start Then Exit Do
          Loop
          If chainPts.Count >= 2 Then result.Add(chainPts)
        End Sub
      ' Open chains start at their ends, loops anywhere.
      For Each kv In adj
        If kv.Value.Count Mod 2 = 1 Then walk(kv.Key)
      Next
      For Each kv In adj
        For Each j As Integer In kv.Value
          Dim key As Long = CLng(Math.Min(kv.Key, j)) * 100000000L + Math.Max(kv.Key, j)
          If Not used.Contains(key) Then walk(kv.Key)
        Next
      Next
      ' Join open chains end to end within tolerance, and close those whose ends meet.
      Dim joined As Boolean = True
      While joined
        joined = False
        For a As Integer = 0 To result.Count - 1
          Dim ca As List(Of Point3d) = result(a)
          If ca(0) = ca(ca.Count - 1) Then Continue For
          For b As Integer = a + 1 To result.Count - 1
            Dim cb As List(Of Point3d) = result(b)
            If cb(0) = cb(cb.Count - 1) Then Continue For
            If ca(ca.Count - 1).DistanceTo(cb(cb.Count - 1)) <= tolerance OrElse ca(0).DistanceTo(cb(0)) <= tolerance Then cb.Reverse()
            If ca(ca.Count - 1).DistanceTo(cb(0)) <= tolerance Then
              ca.AddRange(cb.Skip(1))
            ElseIf ca(0).DistanceTo(cb(cb.Count - 1)) <= tolerance Then
              cb.AddRange(ca.Skip(1)) : result(a) = cb : ca = cb
            Else
              Continue For
            End If
            result.RemoveAt(b)
            joined = True
            Exit For
          Next
          If joined Then Exit For
        Next
      End While
      For Each c As List(Of Point3d) In result
        If c.Count > 3 AndAlso c(0) <> c(c.Count - 1) AndAlso c(0).DistanceTo(c(c.Count - 1)) <= tolerance Then c(c.Count - 1) = c(0)
      Next
      Return result
    End Function

    ''' <summary>Drops points that repeat an earlier one within tolerance, and points on the given polylines.</summary>
    Friend Shared Function Distinct(points As IEnumerable(Of Point3d), tolerance As Double, Optional away As IEnumerable(Of List(Of Point3d)) = Nothing) As Point3d()
      Dim r As New List(Of Point3d)
      For Each p As Point3d In points
        If r.Exists(Function(q) q.DistanceTo(p) <= tolerance) Then Continue For
        Dim onCurve As Boolean = False
        If away IsNot Nothing Then
          For Each pl As List(Of Point3d) In away
            For i As Integer = 0 To pl.Count - 2
              If New Line(pl(i), pl(i + 1)).DistanceTo(p, True) <= tolerance Then onCurve = True : Exit For
            Next
            If onCurve Then Exit For
          Next
        End If
        If Not onCurve Then r.Add(p)
      Next
      Return r.ToArray()
    End Function
  End Class
End Namespace
