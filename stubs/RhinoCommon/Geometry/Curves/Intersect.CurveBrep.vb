' Stand-in for RhinoCommon (host of Surface Components): Intersection.CurveBrep, on at least 256 samples of the curve against each face.
' A crossing is a sign change of the distance along the face normal, refined by bisection and kept when it lies on the face within its trims; a run of samples on the face (within tolerance) is an overlap, returned as a polyline along the curve.
Namespace Rhino.Geometry.Intersect
  Partial Public Class Intersection
    Public Shared Function CurveBrep(curve As Curve, brep As Brep, tolerance As Double, ByRef overlapCurves As Curve(), ByRef intersectionPoints As Point3d()) As Boolean
      If curve Is Nothing OrElse brep Is Nothing Then Return False
      Dim tol As Double = Math.Max(tolerance, RhinoMath.ZeroTolerance)
      Dim base As List(Of Double) = curve.SampleParameters()
      Dim k As Integer = Math.Max(1, CInt(Math.Ceiling(256 / Math.Max(1, base.Count - 1))))
      Dim ts As New List(Of Double) From {base(0)}
      For i As Integer = 1 To base.Count - 1
        For j As Integer = 1 To k
          ts.Add(base(i - 1) + (base(i) - base(i - 1)) * j / k)
        Next
      Next
      Dim hits As New List(Of KeyValuePair(Of Double, Point3d))
      Dim overlaps As New List(Of Curve)
      For Each face As BrepFace In brep.Faces
        Dim f As BrepFace = face
        ' Signed distance along the face normal at the closest point, and whether that point is on the face.
        Dim onFace As Func(Of Double, Boolean) =
          Function(t)
            Dim u As Double, v As Double, p As Point3d = curve.PointAt(t)
            f.ClosestPoint(p, u, v)
            Return p.DistanceTo(f.PointAt(u, v)) <= tol AndAlso f.IsInsideTrims(New Point2d(u, v))
          End Function
        Dim dist As Func(Of Double, Double) =
          Function(t)
            Dim u As Double, v As Double, p As Point3d = curve.PointAt(t)
            f.ClosestPoint(p, u, v)
            Return f.NormalAt(u, v) * (p - f.PointAt(u, v))
          End Function
        Dim ds As List(Of Double) = ts.Select(dist).ToList()
        Dim ons As List(Of Boolean) = ts.Select(onFace).ToList()
        Dim i0 As Integer = 0
        While i0 < ts.Count
          If ons(i0) AndAlso Math.Abs(ds(i0)) <= tol Then
            Dim i1 As Integer = i0
            While i1 + 1 < ts.Count AndAlso ons(i1 + 1) AndAlso Math.Abs(ds(i1 + 1)) <= tol
              i1 += 1
            End While
            Dim a As Double = ts(i0), b As Double = ts(i1)
            If curve.PointAt(a).DistanceTo(curve.PointAt(b)) > tol Then
              Dim pts As New List(Of Point3d)
              For j As Integer = i0 To i1
                pts.Add(curve.PointAt(ts(j)))
              Next
              overlaps.Add(New PolylineCurve(pts))
            Else
              ' A crossing that happens to fall near a sample: find it exactly between the neighbours.
              Dim t As Double = a
              If i0 > 0 AndAlso i1 < ts.Count - 1 AndAlso Math.Sign(ds(i0 - 1)) * Math.Sign(ds(i1 + 1)) < 0 Then t = Bisect(dist, ts(i0 - 1), ts(i1 + 1))
              hits.Add(New KeyValuePair(Of Double, Point3d)(t, curve.PointAt(t)))
            End If
            i0 = i1 + 1
            Continue While
          End If
          If i0 > 0 AndAlso Math.Sign(ds(i0 - 1)) <> Math.Sign(ds(i0)) AndAlso Not (ons(i0 - 1) AndAlso Math.Abs(ds(i0 - 1)) <= tol) Then
            Dim t As Double = Bisect(dist, ts(i0 - 1), ts(i0))
            If onFace(t) Then hits.Add(New KeyValuePair(Of Double, Point3d)(t, curve.PointAt(t)))
          End If
          i0 += 1
        End While
      Next
      ' Points shared by neighbouring faces, or lying on an overlap, count once.
      Dim points As New List(Of Point3d)
      For Each h In hits.OrderBy(Function(x) x.Key)
        Dim p As Point3d = h.Value
        If points.Any(Function(q) q.DistanceTo(p) <= tol) Then Continue For
        If overlaps.Any(Function(c) c.ClosestPoint(p).DistanceTo(p) <= tol) Then Continue For
        points.Add(p)
      Next
      overlapCurves = Curve.JoinCurves(overlaps, tol)
      intersectionPoints = points.ToArray()
      Return True
    End Function
  End Class
End Namespace
