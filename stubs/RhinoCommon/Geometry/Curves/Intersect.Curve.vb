' Stand-in for RhinoCommon (host of Surface Components): curve intersection results (IntersectionEvent, CurveIntersections) and the curve-plane, line-plane and curve-curve intersections.
' Curves are crossed on their sample polylines and each crossing is refined by bisection on PointAt; a run of samples within tolerance of the plane is an overlap.
Namespace Rhino.Geometry.Intersect
  Public Class IntersectionEvent
    Public Property IsOverlap As Boolean
    Public Property PointA As Point3d
    Public Property PointA2 As Point3d
    Public Property PointB As Point3d
    Public Property PointB2 As Point3d
    Public Property ParameterA As Double
    Public Property ParameterB As Double
    Public Property OverlapA As Interval
    Public Property OverlapB As Interval

    Public ReadOnly Property IsPoint As Boolean
      Get
        Return Not IsOverlap
      End Get
    End Property
  End Class

  Public Class CurveIntersections
    Implements IEnumerable(Of IntersectionEvent)
    Private ReadOnly m_events As List(Of IntersectionEvent)

    Friend Sub New(events As List(Of IntersectionEvent))
      m_events = events
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return m_events.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As IntersectionEvent
      Get
        Return m_events(index)
      End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of IntersectionEvent) Implements IEnumerable(Of IntersectionEvent).GetEnumerator
      Return m_events.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
      Return m_events.GetEnumerator()
    End Function
  End Class

  Partial Public Class Intersection
    ''' <summary>Parameter t on the infinite line where it meets the plane; False when parallel.</summary>
    Public Shared Function LinePlane(line As Line, plane As Plane, ByRef lineParameter As Double) As Boolean
      Dim n As Vector3d = plane.ZAxis
      Dim den As Double = n * line.Direction
      If Math.Abs(den) <= RhinoMath.ZeroTolerance * Math.Max(1, line.Direction.Length * n.Length) Then Return False
      lineParameter = (n * (plane.Origin - line.From)) / den
      Return True
    End Function

    ''' <summary>Points where the curve crosses the plane, and overlaps where it lies in it, ordered along the curve.</summary>
    Public Shared Function CurvePlane(curve As Curve, plane As Plane, tolerance As Double) As CurveIntersections
      If curve Is Nothing OrElse Not plane.IsValid Then Return Nothing
      Dim n As Vector3d = plane.ZAxis
      n.Unitize()
      Dim dist As Func(Of Double, Double) = Function(t) n * (curve.PointAt(t) - plane.Origin)
      Dim ts As List(Of Double) = curve.SampleParameters()
      Dim ds As List(Of Double) = ts.Select(dist).ToList()
      Dim events As New List(Of IntersectionEvent)
      Dim i As Integer = 0
      While i < ts.Count
        If Math.Abs(ds(i)) <= tolerance Then
          ' A run of samples on the plane: one point, or an overlap when the run has length.
          Dim j As Integer = i
          While j + 1 < ts.Count AndAlso Math.Abs(ds(j + 1)) <= tolerance
            j += 1
          End While
          Dim a As Double = ts(i), b As Double = ts(j)
          If i > 0 Then a = Refine(dist, ts(i - 1), ts(i), tolerance)
          If j < ts.Count - 1 Then b = Refine(dist, ts(j), ts(j + 1), tolerance)
          ' The run has length when a sample in it lies off its start (a closed curve's run can end where it began).
          If j > i AndAlso Enumerable.Range(i, j - i + 1).Any(Function(k) curve.PointAt(ts(k)).DistanceTo(curve.PointAt(a)) > tolerance) Then
            events.Add(New IntersectionEvent With {.IsOverlap = True, .ParameterA = a, .OverlapA = New Interval(a, b), .PointA = curve.PointAt(a), .PointA2 = curve.PointAt(b), .PointB = plane.ClosestPoint(curve.PointAt(a)), .PointB2 = plane.ClosestPoint(curve.PointAt(b))})
          Else
            Dim t As Double = If(i = j, ts(i), 0.5 * (a + b))
            If i = j AndAlso i > 0 AndAlso i < ts.Count - 1 AndAlso Math.Abs(ds(i)) > 0 Then
              ' Near but not on the plane at a sample: find the exact crossing beside it.
              If Math.Sign(ds(i - 1)) <> Math.Sign(ds(i)) Then t = Bisect(dist, ts(i - 1), ts(i)) Else If Math.Sign(ds(i + 1)) <> Math.Sign(ds(i)) Then t = Bisect(dist, ts(i), ts(i + 1))
            End If
            AddPoint(events, curve, plane, t)
          End If
          i = j + 1
          Continue While
        End If
        If i > 0 AndAlso Math.Abs(ds(i - 1)) > tolerance AndAlso Math.Sign(ds(i - 1)) <> Math.Sign(ds(i)) Then
          AddPoint(events, curve, plane, Bisect(dist, ts(i - 1), ts(i)))
        End If
        i += 1
      End While
      ' A closed curve crossing at its seam gives the same point at both ends.
      If events.Count > 1 AndAlso curve.IsClosed AndAlso events(0).IsPoint AndAlso events(events.Count - 1).IsPoint AndAlso events(0).PointA.DistanceTo(events(events.Count - 1).PointA) <= tolerance Then events.RemoveAt(events.Count - 1)
      Return New CurveIntersections(events)
    End Function

    Private Shared Sub AddPoint(events As List(Of IntersectionEvent), curve As Curve, plane As Plane, t As Double)
      Dim p As Point3d = curve.PointAt(t)
      events.Add(New IntersectionEvent With {.ParameterA = t, .OverlapA = New Interval(t, t), .PointA = p, .PointA2 = p, .PointB = plane.ClosestPoint(p), .PointB2 = plane.ClosestPoint(p)})
    End Sub

    ''' <summary>The sign change of f between a and b, by bisection.</summary>
    Friend Shared Function Bisect(f As Func(Of Double, Double), a As Double, b As Double) As Double
      Dim fa As Double = f(a)
      For k As Integer = 0 To 60
        Dim m As Double = 0.5 * (a + b)
        Dim fm As Double = f(m)
        If fm = 0 Then Return m
        If Math.Sign(fm) = Math.Sign(fa) Then a = m : fa = fm Else b = m
      Next
      Return 0.5 * (a + b)
    End Function

    ''' <summary>Where |f| comes within tolerance between an outside parameter a and an inside one b.</summary>
    Private Shared Function Refine(f As Func(Of Double, Double), a As Double, b As Double, tolerance As Double) As Double
      For k As Integer = 0 To 60
        Dim m As Double = 0.5 * (a + b)
        If Math.Abs(f(m)) <= tolerance Then b = m Else a = m
      Next
      Return b
    End Function

    ''' <summary>Point crossings of two curves: sample segments that cross within tolerance, refined by alternating closest points.</summary>
    Public Shared Function CurveCurve(curveA As Curve, curveB As Curve, tolerance As Double, overlapTolerance As Double) As CurveIntersections
      If curveA Is Nothing OrElse curveB Is Nothing Then Return Nothing
      Dim ta As List(Of Double) = curveA.SampleParameters(), tb As List(Of Double) = curveB.SampleParameters()
      Dim pa As Polyline = curveA.SamplePoints(ta), pb As Polyline = curveB.SamplePoints(tb)
      Dim events As New List(Of IntersectionEvent)
      For i As Integer = 1 To pa.Count - 1
        For j As Integer = 1 To pb.Count - 1
          Dim s As Double, t As Double
          If Not SegmentClosest(pa(i - 1), pa(i), pb(j - 1), pb(j), s, t) Then Continue For
          Dim u As Double = ta(i - 1) + s * (ta(i) - ta(i - 1)), v As Double = tb(j - 1) + t * (tb(j) - tb(j - 1))
          For k As Integer = 0 To 20
            curveA.ClosestPoint(curveB.PointAt(v), u)
            curveB.ClosestPoint(curveA.PointAt(u), v)
          Next
          Dim p As Point3d = curveA.PointAt(u), q As Point3d = curveB.PointAt(v)
          If p.DistanceTo(q) > tolerance Then Continue For
          If events.Any(Function(e) e.PointA.DistanceTo(p) <= tolerance) Then Continue For
          events.Add(New IntersectionEvent With {.ParameterA = u, .ParameterB = v, .PointA = p, .PointA2 = p, .PointB = q, .PointB2 = q, .OverlapA = New Interval(u, u), .OverlapB = New Interval(v, v)})
        Next
      Next
      events.Sort(Function(x, y) x.ParameterA.CompareTo(y.ParameterA))
      Return New CurveIntersections(events)
    End Function

    ''' <summary>Closest parameters of two segments; False when they are farther apart than a tenth of their lengths.</summary>
    Private Shared Function SegmentClosest(a0 As Point3d, a1 As Point3d, b0 As Point3d, b1 As Point3d, ByRef s As Double, ByRef t As Double) As Boolean
      Dim d1 As Vector3d = a1 - a0, d2 As Vector3d = b1 - b0, r As Vector3d = a0 - b0
      Dim a As Double = d1 * d1, e As Double = d2 * d2, f As Double = d2 * r, c As Double = d1 * r, b As Double = d1 * d2
      Dim den As Double = a * e - b * b
      s = If(den > 1.0E-20, RhinoMath.Clamp((b * f - c * e) / den, 0, 1), 0)
      t = If(e > 0, RhinoMath.Clamp((b * s + f) / e, 0, 1), 0)
      s = If(a > 0, RhinoMath.Clamp((b * t - c) / a, 0, 1), 0)
      Dim gap As Double = (a0 + s * d1).DistanceTo(b0 + t * d2)
      Return gap <= 0.1 * Math.Sqrt(Math.Max(a, e)) + RhinoMath.ZeroTolerance
    End Function
  End Class
End Namespace
