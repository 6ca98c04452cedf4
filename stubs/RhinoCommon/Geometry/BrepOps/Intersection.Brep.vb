' Stand-in for RhinoCommon (host of Surface Components): Brep intersections (Brep | Plane, Brep | Curve, Brep | Brep, Surface | Surface) on the faces' tessellation.
' Plane sections and curve hits are refined onto the true surfaces by Newton steps, on curved faces found from the curve's side of the surface;
' Brep | Brep curves stay on the tessellation.
' A plane or Brep lying along a face gives that face's outline (where the faces around it meet it); a curve running in a face gives an overlap curve
' (on a curved face, where the curve's samples lie within tolerance of the true surface).
Namespace Rhino.Geometry.Intersect
  Partial Public Class Intersection

    Public Shared Function BrepPlane(brep As Brep, plane As Plane, tolerance As Double, ByRef intersectionCurves As Curve(), ByRef intersectionPoints As Point3d()) As Boolean
      intersectionCurves = New Curve() {}
      intersectionPoints = New Point3d() {}
      If brep Is Nothing OrElse Not plane.IsValid Then Return False
      Dim n As Vector3d = plane.Normal
      n.Unitize()
      Dim w As Double = n * New Vector3d(plane.Origin)
      Dim tol As Double = Math.Max(tolerance, RhinoMath.ZeroTolerance)
      Dim segs As New List(Of Line), touches As New List(Of Point3d)
      For Each t As BrepOpsCore.TessTri In BrepOpsCore.Tessellate(brep, BrepOpsCore.Divisions)
        Dim pts As List(Of Point3d) = TriangleOps.CutByPlane(t.P, n, w, 0.000000001)
        Dim refined As New List(Of Point3d)
        For Each p As Point3d In pts
          refined.Add(OntoPlane(t, p, n, w))
        Next
        If refined.Count >= 2 Then
          If refined(0).DistanceTo(refined(1)) > 0 Then segs.Add(New Line(refined(0), refined(1)))
        ElseIf refined.Count = 1 Then
          touches.Add(refined(0))
        End If
      Next
      Dim chains As List(Of List(Of Point3d)) = TriangleOps.Chain(segs, 0.5 * tol)
      intersectionCurves = ToCurves(chains)
      intersectionPoints = TriangleOps.Distinct(touches, tol, chains)
      Return True
    End Function

    Public Shared Function BrepBrep(brepA As Brep, brepB As Brep, tolerance As Double, ByRef intersectionCurves As Curve(), ByRef intersectionPoints As Point3d()) As Boolean
      intersectionCurves = New Curve() {}
      intersectionPoints = New Point3d() {}
      If brepA Is Nothing OrElse brepB Is Nothing Then Return False
      Dim tol As Double = Math.Max(tolerance, RhinoMath.ZeroTolerance)
      Dim segs As New List(Of Line), touches As New List(Of Point3d)
      TriangleOps.TriTri(BrepOpsCore.Polygons(brepA, BrepOpsCore.Divisions), BrepOpsCore.Polygons(brepB, BrepOpsCore.Divisions), 0.000000001, segs, touches)
      Dim chains As List(Of List(Of Point3d)) = TriangleOps.Chain(segs, 0.5 * tol)
      intersectionCurves = ToCurves(chains)
      intersectionPoints = TriangleOps.Distinct(touches, tol, chains)
      Return True
    End Function

    Public Shared Function SurfaceSurface(surfaceA As Surface, surfaceB As Surface, tolerance As Double, ByRef intersectionCurves As Curve(), ByRef intersectionPoints As Point3d()) As Boolean
      intersectionCurves = New Curve() {}
      intersectionPoints = New Point3d() {}
      If surfaceA Is Nothing OrElse surfaceB Is Nothing Then Return False
      Return BrepBrep(Brep.CreateFromSurface(surfaceA), Brep.CreateFromSurface(surfaceB), tolerance, intersectionCurves, intersectionPoints)
    End Function

    Public Shared Function CurveBrep(curve As Curve, brep As Brep, tolerance As Double, ByRef overlapCurves As Curve(), ByRef intersectionPoints As Point3d()) As Boolean
      overlapCurves = New Curve() {}
      intersectionPoints = New Point3d() {}
      If curve Is Nothing OrElse brep Is Nothing Then Return False
      Dim tol As Double = Math.Max(tolerance, RhinoMath.ZeroTolerance)
      Const count As Integer = 256
      Dim dom As Interval = curve.Domain
      Dim ts(count) As Double, cp(count) As Point3d
      For i As Integer = 0 To count
        ts(i) = dom.ParameterAt(i / count)
        cp(i) = curve.PointAt(ts(i))
      Next
      Dim tris As List(Of BrepOpsCore.TessTri) = BrepOpsCore.Tessellate(brep, BrepOpsCore.Divisions)
      Dim hits As New List(Of KeyValuePair(Of Double, Point3d))
      Dim overlaps As New List(Of Interval)
      ' Curved faces' triangles only stand near the surface: there the curve's samples are measured against the true surface.
      ' Where two in a row lie on it (as on a triangle, within a tenth of the tolerance) the curve overlaps it, the stretch's
      ' ends found by bisection; elsewhere it hits it where the samples change side.
      Dim curved As List(Of BrepFace) = brep.Faces.Where(Function(f) Not BrepTessellation.IsAffine(f.UnderlyingSurface())).ToList()
      For Each f As BrepFace In curved
        Dim face As BrepFace = f
        Dim sideAt As Func(Of Double, Double) = Function(t) Side(face, curve.PointAt(t))
        Dim onFace As Func(Of Double, Boolean) = Function(t) Math.Abs(sideAt(t)) <= 0.1 * tol
        Dim sides As Double() = ts.Select(sideAt).ToArray()
        Dim ons As Boolean() = sides.Select(Function(d) Math.Abs(d) <= 0.1 * tol).ToArray()
        For i As Integer = 0 To count - 1
          Dim a As Double = ts(i), b As Double = ts(i + 1), i0 As Integer = i
          If ons(i) AndAlso ons(i + 1) Then
            If i > 0 AndAlso Not ons(i - 1) Then a = Curve.Bisect(onFace, a, ts(i - 1))
            If i + 1 < count AndAlso Not ons(i + 2) Then b = Curve.Bisect(onFace, b, ts(i + 2))
            overlaps.Add(New Interval(a, b))
          ElseIf sides(i) * sides(i + 1) <= 0 Then
            Dim tc As Double = Curve.Bisect(Function(t) sideAt(t) * sides(i0) > 0, a, b)
            If Math.Abs(sideAt(tc)) <= tol Then hits.Add(New KeyValuePair(Of Double, Point3d)(tc, curve.PointAt(tc)))
          End If
        Next
      Next
      For i As Integer = 0 To count - 1
        Dim sb As New BoundingBox({cp(i), cp(i + 1)})
        sb.Inflate(tol)
        For Each tri As BrepOpsCore.TessTri In tris
          If curved.Contains(tri.Face) Then Continue For
          Dim t As Point3d() = tri.P
          If Math.Max(t(0).X, Math.Max(t(1).X, t(2).X)) < sb.Min.X OrElse Math.Min(t(0).X, Math.Min(t(1).X, t(2).X)) > sb.Max.X Then Continue For
          If Math.Max(t(0).Y, Math.Max(t(1).Y, t(2).Y)) < sb.Min.Y OrElse Math.Min(t(0).Y, Math.Min(t(1).Y, t(2).Y)) > sb.Max.Y Then Continue For
          If Math.Max(t(0).Z, Math.Max(t(1).Z, t(2).Z)) < sb.Min.Z OrElse Math.Min(t(0).Z, Math.Min(t(1).Z, t(2).Z)) > sb.Max.Z Then Continue For
          Dim s0, s1 As Double
          If TriangleOps.SegmentOverlap(cp(i), cp(i + 1), t, 0.1 * tol, s0, s1) Then
            overlaps.Add(New Interval(ts(i) + s0 * (ts(i + 1) - ts(i)), ts(i) + s1 * (ts(i + 1) - ts(i))))
            Continue For
          End If
          Dim s As Double = TriangleOps.SegmentHit(cp(i), cp(i + 1), t, tol)
          If Double.IsNaN(s) Then Continue For
          Dim tc As Double = ts(i) + s * (ts(i + 1) - ts(i))
          hits.Add(New KeyValuePair(Of Double, Point3d)(tc, OntoCurveAndFace(curve, tri, tc, cp(i) + s * (cp(i + 1) - cp(i)))))
        Next
      Next
      ' Merge overlap intervals; each becomes a polyline along the curve.
      overlaps.Sort(Function(a, b) a.T0.CompareTo(b.T0))
      Dim merged As New List(Of Interval)
      Dim gap As Double = 0.000001 * dom.Length
      For Each iv As Interval In overlaps
        If merged.Count > 0 AndAlso iv.T0 <= merged(merged.Count - 1).T1 + gap Then
          merged(merged.Count - 1) = New Interval(merged(merged.Count - 1).T0, Math.Max(merged(merged.Count - 1).T1, iv.T1))
        Else
          merged.Add(iv)
        End If
      Next
      Dim chains As New List(Of List(Of Point3d))
      For Each iv As Interval In merged
        Dim pl As New List(Of Point3d)
        Dim m As Integer = Math.Max(1, CInt(Math.Ceiling(count * iv.Length / dom.Length)))
        For k As Integer = 0 To m
          pl.Add(curve.PointAt(iv.T0 + iv.Length * k / m))
        Next
        If pl(0).DistanceTo(pl(pl.Count - 1)) > tol OrElse m > 2 Then chains.Add(pl)
      Next
      hits.Sort(Function(a, b) a.Key.CompareTo(b.Key))
      Dim pts As New List(Of Point3d)
      For Each h In hits
        pts.Add(h.Value)
      Next
      overlapCurves = ToCurves(chains)
      intersectionPoints = TriangleOps.Distinct(pts, tol, chains)
      Return True
    End Function

    ''' <summary>The distance from p to the face, signed by the side of its surface's normal; NaN where the foot falls outside the trims.</summary>
    Private Shared Function Side(f As BrepFace, p As Point3d) As Double
      Dim u, v As Double
      If Not f.ClosestPoint(p, u, v) OrElse f.IsPointOnFace(u, v) = PointFaceRelation.Exterior Then Return Double.NaN
      Dim r As Vector3d = p - f.PointAt(u, v)
      Return If(r * f.UnderlyingSurface().NormalAt(u, v) < 0, -r.Length, r.Length)
    End Function

    Private Shared Function ToCurves(chains As List(Of List(Of Point3d))) As Curve()
      Dim r As New List(Of Curve)
      For Each c As List(Of Point3d) In chains
        If c.Count = 2 Then
          r.Add(New LineCurve(c(0), c(1)))
        Else
          r.Add(New PolylineCurve(c))
        End If
      Next
      Return r.ToArray()
    End Function

    ''' <summary>Moves a section point, found on a triangle, onto the face's surface within the plane (Newton steps in UV).</summary>
    Private Shared Function OntoPlane(t As BrepOpsCore.TessTri, p As Point3d, n As Vector3d, w As Double) As Point3d
      If BrepTessellation.IsAffine(t.Face.UnderlyingSurface()) Then Return p
      Dim uv As Point2d = UVOf(t, p)
      Dim u As Double = uv.X, v As Double = uv.Y
      Dim srf As Surface = t.Face.UnderlyingSurface()
      Dim h As Double = 0.000001 * Math.Max(srf.Domain(0).Length, srf.Domain(1).Length)
      Dim best As Point3d = p
      For k As Integer = 1 To 8
        Dim s As Point3d = srf.PointAt(u, v)
        Dim f As Double = n * New Vector3d(s) - w
        best = s
        If Math.Abs(f) < 0.000000000001 Then Exit For
        Dim gu As Double = n * (srf.PointAt(u + h, v) - srf.PointAt(u - h, v)) / (2 * h)
        Dim gv As Double = n * (srf.PointAt(u, v + h) - srf.PointAt(u, v - h)) / (2 * h)
        Dim g2 As Double = gu * gu + gv * gv
        If g2 < 1.0E-20 Then Return p
        u -= f * gu / g2 : v -= f * gv / g2
      Next
      Return If(best.DistanceTo(p) < 0.1 * Math.Max(1.0, p.DistanceTo(t.P(0))), best, p)
    End Function

    ''' <summary>Moves a curve hit onto both the curve and the face's surface (Newton steps in t, u, v).</summary>
    Private Shared Function OntoCurveAndFace(c As Curve, tri As BrepOpsCore.TessTri, t As Double, p As Point3d) As Point3d
      Dim srf As Surface = tri.Face.UnderlyingSurface()
      If BrepTessellation.IsAffine(srf) AndAlso c.PointAt(t).DistanceTo(p) < 0.000000001 Then Return p
      Dim uv As Point2d = UVOf(tri, p)
      Dim u As Double = uv.X, v As Double = uv.Y
      Dim hc As Double = 0.000001 * c.Domain.Length, hs As Double = 0.000001 * Math.Max(srf.Domain(0).Length, srf.Domain(1).Length)
      For k As Integer = 1 To 10
        Dim f As Vector3d = c.PointAt(t) - srf.PointAt(u, v)
        If f.Length < 0.000000001 Then Exit For
        Dim ct As Vector3d = (c.PointAt(t + hc) - c.PointAt(t - hc)) / (2 * hc)
        Dim su As Vector3d = (srf.PointAt(u + hs, v) - srf.PointAt(u - hs, v)) / (2 * hs)
        Dim sv As Vector3d = (srf.PointAt(u, v + hs) - srf.PointAt(u, v - hs)) / (2 * hs)
        ' Solve ct·dt - su·du - sv·dv = -f by Cramer's rule.
        Dim a As Vector3d = ct, b As Vector3d = -su, d As Vector3d = -sv
        Dim det As Double = a * Vector3d.CrossProduct(b, d)
        If Math.Abs(det) < 1.0E-20 Then Return p
        Dim r As Vector3d = -f
        t += r * Vector3d.CrossProduct(b, d) / det
        u += a * Vector3d.CrossProduct(r, d) / det
        v += a * Vector3d.CrossProduct(b, r) / det
      Next
      Dim q As Point3d = c.PointAt(t)
      Return If(q.DistanceTo(srf.PointAt(u, v)) < 0.000001 AndAlso q.DistanceTo(p) < 0.1 * Math.Max(1.0, p.DistanceTo(tri.P(0))), q, p)
    End Function

    Private Shared Function UVOf(t As BrepOpsCore.TessTri, p As Point3d) As Point2d
      ' Barycentric coordinates of p in the triangle.
      Dim v0 As Vector3d = t.P(1) - t.P(0), v1 As Vector3d = t.P(2) - t.P(0), v2 As Vector3d = p - t.P(0)
      Dim d00 As Double = v0 * v0, d01 As Double = v0 * v1, d11 As Double = v1 * v1, d20 As Double = v2 * v0, d21 As Double = v2 * v1
      Dim den As Double = d00 * d11 - d01 * d01
      If Math.Abs(den) < 1.0E-30 Then Return t.UV(0)
      Dim b1 As Double = (d11 * d20 - d01 * d21) / den, b2 As Double = (d00 * d21 - d01 * d20) / den
      Dim b0 As Double = 1 - b1 - b2
      Return New Point2d(b0 * t.UV(0).X + b1 * t.UV(1).X + b2 * t.UV(2).X, b0 * t.UV(0).Y + b1 * t.UV(1).Y + b2 * t.UV(2).Y)
    End Function
  End Class
End Namespace
