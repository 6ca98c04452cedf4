' Stand-in for RhinoCommon (host of Surface Components): the shared sampling behind the surface makers. Curves are sampled at
' normalized parameters (about 48 spans, split at the kinks: the curve's own breaks where it turns) and the makers' surfaces
' are cubic splines through those samples, joined with C0 knots at the kinks; frames along rails are rotation-minimizing
' (double reflection), and a closed rail is crossed at its start like any other point (mitered there when it turns there).
Namespace Rhino.Geometry
  Friend Module SurfaceMaking
    Const Spans As Integer = 48

    Function At(c As Curve, s As Double) As Point3d
      Return c.PointAt(c.Domain.ParameterAt(s))
    End Function

    ''' <summary>The point at normalized s, taken round a closed curve past its ends, else held at them.</summary>
    Function Around(c As Curve, s As Double) As Point3d
      If IsClosedCurve(c) Then Return At(c, s - Math.Floor(s))
      Return At(c, Math.Max(0.0, Math.Min(1.0, s)))
    End Function

    ''' <summary>Unit tangent at normalized s: the mean of the unit chords to either side (at a kink, the bisector; round a closed curve's start).</summary>
    Function TangentAt(c As Curve, s As Double) As Vector3d
      Const h As Double = 0.0001
      Dim p As Point3d = At(c, s)
      Dim a As Vector3d = p - Around(c, s - h), b As Vector3d = Around(c, s + h) - p
      a.Unitize() : b.Unitize()
      Dim t As Vector3d = a + b
      t.Unitize()
      Return t
    End Function

    Function IsClosedCurve(c As Curve) As Boolean
      Dim a As Point3d = At(c, 0), b As Point3d = At(c, 1)
      Return a.DistanceTo(b) <= 1.0E-8 * Math.Max(1.0, a.DistanceTo(At(c, 0.5)))
    End Function

    ''' <summary>Whether the curve is closed and its tangent turns at its start, from the one arriving at its end by more than a degree.</summary>
    Function StartIsKink(c As Curve) As Boolean
      If Not IsClosedCurve(c) Then Return False
      Dim a As Vector3d = c.DerivativeAt(c.Domain.T1, 1, CurveEvaluationSide.Below)(1), b As Vector3d = c.DerivativeAt(c.Domain.T0, 1, CurveEvaluationSide.Above)(1)
      Return a.Unitize() AndAlso b.Unitize() AndAlso a * b < Math.Cos(RhinoMath.ToRadians(1))
    End Function

    ''' <summary>
    ''' Normalized parameters of the corners inside the curve, exactly where they are: its own breaks (a polyline's vertices,
    ''' a polycurve's joints, a NURBS curve's knots) where its tangent turns (Curve.GetNextDiscontinuity).
    ''' </summary>
    Function Kinks(c As Curve) As List(Of Double)
      Dim res As New List(Of Double)
      Dim d As Interval = c.Domain, t As Double = d.Min
      While c.GetNextDiscontinuity(Continuity.G1_continuous, t, d.Max, t)
        res.Add(d.NormalizedParameterAt(t))
      End While
      Return res
    End Function

    ''' <summary>Normalized sample parameters common to the curves, with the indices of the kinks among them.</summary>
    Function RowParams(curves As IEnumerable(Of Curve), ByRef breaks As List(Of Integer)) As Double()
      Dim k As New List(Of Double)
      For Each c As Curve In curves
        k.AddRange(Kinks(c))
      Next
      k.Sort()
      Dim bounds As New List(Of Double) From {0.0}
      For Each s As Double In k
        If s - bounds(bounds.Count - 1) > 1.0E-4 Then bounds.Add(s)
      Next
      If 1.0 - bounds(bounds.Count - 1) < 1.0E-4 Then bounds.RemoveAt(bounds.Count - 1)
      bounds.Add(1.0)
      Dim res As New List(Of Double) From {0.0}
      breaks = New List(Of Integer)
      For i As Integer = 1 To bounds.Count - 1
        Dim n As Integer = Math.Max(3, CInt(Math.Round(Spans * (bounds(i) - bounds(i - 1)))))
        For j As Integer = 1 To n
          res.Add(bounds(i - 1) + (bounds(i) - bounds(i - 1)) * j / n)
        Next
        If i < bounds.Count - 1 Then breaks.Add(res.Count - 1)
      Next
      Return res.ToArray()
    End Function

    Function Row(c As Curve, s As Double()) As Point3d()
      Return s.Select(Function(x) At(c, x)).ToArray()
    End Function

    ''' <summary>
    ''' The surface through rows of points: rows(j)(i) at u = uDomain at s(i) and v = vParams(j); cubic in u
    ''' (C0 at the u break indices), degree degV in v (C0 at the v break indices).
    ''' </summary>
    Function ThroughRows(rows As IList(Of Point3d()), s As Double(), breaks As List(Of Integer), uDomain As Interval, vParams As Double(), degV As Integer, Optional vBreaks As List(Of Integer) = Nothing) As NurbsSurface
      Dim u As Double() = s.Select(Function(x) uDomain.ParameterAt(x)).ToArray()
      Dim g As Point3d(,) = GridOf(rows)
      Dim uCuts As List(Of Integer) = Cuts(breaks, u.Length), vCuts As List(Of Integer) = Cuts(vBreaks, vParams.Length)
      Dim uPieces As New List(Of NurbsSurface)
      For a As Integer = 0 To uCuts.Count - 2
        Dim vPieces As New List(Of NurbsSurface)
        For b As Integer = 0 To vCuts.Count - 2
          Dim i0 As Integer = uCuts(a), i1 As Integer = uCuts(a + 1), j0 As Integer = vCuts(b), j1 As Integer = vCuts(b + 1)
          Dim part(i1 - i0, j1 - j0) As Point3d
          For i As Integer = i0 To i1
            For j As Integer = j0 To j1 : part(i - i0, j - j0) = g(i, j) : Next
          Next
          vPieces.Add(NurbsSurface.Interpolate(part, u.Skip(i0).Take(i1 - i0 + 1).ToArray(), vParams.Skip(j0).Take(j1 - j0 + 1).ToArray(), 3, degV))
        Next
        uPieces.Add(Join(vPieces, 1))
      Next
      Dim res As NurbsSurface = Join(uPieces, 0)
      Return If(res, NurbsSurface.Interpolate(g, u, vParams, 3, degV))
    End Function

    Private Function Cuts(breaks As List(Of Integer), n As Integer) As List(Of Integer)
      Dim c As New List(Of Integer) From {0}
      If breaks IsNot Nothing Then c.AddRange(breaks)
      c.Add(n - 1)
      Return c
    End Function

    ''' <summary>Clamped pieces end to end in one direction (C0 joins of multiplicity degree); Nothing when their degrees differ.</summary>
    Function Join(pieces As List(Of NurbsSurface), d As Integer) As NurbsSurface
      If pieces.Any(Function(x) x Is Nothing) Then Return Nothing
      If pieces.Count = 1 Then Return pieces(0)
      Dim p As Integer = pieces(0).m_degree(d)
      If pieces.Any(Function(x) x.m_degree(d) <> p) Then Return Nothing
      Dim knots As New List(Of Double), lines As New List(Of Point3d()), wl As New List(Of Double())
      For k As Integer = 0 To pieces.Count - 1
        Dim pc As NurbsSurface = pieces(k), kn As Double() = pc.m_knots(d)
        For i As Integer = If(k = 0, 0, p + 1) To kn.Length - 1 - If(k = pieces.Count - 1, 0, 1) : knots.Add(kn(i)) : Next
        Dim m As Integer = pc.m_cv.GetLength(1 - d)
        For i As Integer = If(k = 0, 0, 1) To pc.m_cv.GetLength(d) - 1
          Dim line(m - 1) As Point3d, wline(m - 1) As Double
          For j As Integer = 0 To m - 1
            line(j) = If(d = 0, pc.m_cv(i, j), pc.m_cv(j, i)) : wline(j) = If(d = 0, pc.m_w(i, j), pc.m_w(j, i))
          Next
          lines.Add(line) : wl.Add(wline)
        Next
      Next
      Dim mm As Integer = lines(0).Length
      Dim cv(If(d = 0, lines.Count, mm) - 1, If(d = 0, mm, lines.Count) - 1) As Point3d
      Dim wt(cv.GetLength(0) - 1, cv.GetLength(1) - 1) As Double
      For i As Integer = 0 To lines.Count - 1
        For j As Integer = 0 To mm - 1
          If d = 0 Then
            cv(i, j) = lines(i)(j) : wt(i, j) = wl(i)(j)
          Else
            cv(j, i) = lines(i)(j) : wt(j, i) = wl(i)(j)
          End If
        Next
      Next
      Dim first As NurbsSurface = pieces(0)
      Return New NurbsSurface(first.m_degree(0), first.m_degree(1), If(d = 0, knots.ToArray(), first.m_knots(0)), If(d = 1, knots.ToArray(), first.m_knots(1)), cv, wt)
    End Function

    Function GridOf(rows As IList(Of Point3d())) As Point3d(,)
      Dim g(rows(0).Length - 1, rows.Count - 1) As Point3d
      For i As Integer = 0 To rows(0).Length - 1
        For j As Integer = 0 To rows.Count - 1 : g(i, j) = rows(j)(i) : Next
      Next
      Return g
    End Function

    ''' <summary>Parameters 0..1 for rows, by chord length of their mean distances (uniform when asked or when rows coincide).</summary>
    Function RowSpacing(rows As IList(Of Point3d()), uniform As Boolean) As Double()
      Dim n As Integer = rows.Count
      Dim t(n - 1) As Double
      For j As Integer = 1 To n - 1
        Dim d As Double = 0
        For i As Integer = 0 To rows(j).Length - 1 : d += rows(j)(i).DistanceTo(rows(j - 1)(i)) : Next
        t(j) = t(j - 1) + If(uniform, 1.0, d / rows(j).Length)
      Next
      For j As Integer = 1 To n - 1
        t(j) = If(t(n - 1) > 0, t(j) / t(n - 1), j / (n - 1.0))
      Next
      Return t
    End Function

    ''' <summary>A cubic spline surface through a 33 x 33 grid of the function over the two domains.</summary>
    Function FromFunction(f As Func(Of Double, Double, Point3d), du As Interval, dv As Interval, Optional nu As Integer = 33, Optional nv As Integer = 33) As NurbsSurface
      Dim u As Double() = SplineFit.Uniform(du, nu), v As Double() = SplineFit.Uniform(dv, nv)
      Dim g(nu - 1, nv - 1) As Point3d
      For i As Integer = 0 To nu - 1
        For j As Integer = 0 To nv - 1 : g(i, j) = f(u(i), v(j)) : Next
      Next
      Return NurbsSurface.Interpolate(g, u, v, 3, 3)
    End Function

    ''' <summary>
    ''' Miters rows of sections carried along a rail at its corners (stations s, corner indices breaks, and the first and
    ''' last rows where a closed rail turns at its start): the row at a corner is stretched along the bend by
    ''' 1 / cos(half the bend) so it lies on the bisecting plane, and between corners each column of the rows is sampled
    ''' again, evenly from plane to plane (running on straight past its last row where it must reach further), so that the
    ''' spline through the rows keeps to the sections' path.
    ''' </summary>
    Sub MiterRows(rows As IList(Of Point3d()), rail As Curve, s As Double(), breaks As List(Of Integer))
      Const h As Double = 0.0001
      If breaks Is Nothing Then Return
      Dim orig As Point3d()() = rows.Select(Function(r) r.ToArray()).ToArray()
      Dim planes As New Dictionary(Of Integer, Plane)
      For Each kb As Integer In Corners(rail, s, breaks)
        Dim k As Point3d = At(rail, s(kb))
        Dim tin As Vector3d = k - Around(rail, s(kb) - h), tout As Vector3d = Around(rail, s(kb) + h) - k
        If Not tin.Unitize() OrElse Not tout.Unitize() Then Continue For
        Dim d As Vector3d = tout - tin, bis As Vector3d = tin + tout
        If Not d.Unitize() OrElse Not bis.Unitize() Then Continue For
        Dim stretch As Double = 1 / (bis * tin) - 1
        rows(kb) = rows(kb).Select(Function(p) p + stretch * ((p - k) * d) * d).ToArray()
        planes(kb) = New Plane(k, bis)
      Next
      Dim c As List(Of Integer) = Cuts(breaks, s.Length)
      For a As Integer = 0 To c.Count - 2
        Dim lo As Integer = c(a), hi As Integer = c(a + 1), mid As Double = (lo + hi) / 2
        Dim n0 As Integer = If(planes.ContainsKey(lo), lo + 1, lo), n1 As Integer = If(planes.ContainsKey(hi), hi - 1, hi)
        If n1 <= n0 OrElse Not (planes.ContainsKey(lo) OrElse planes.ContainsKey(hi)) Then Continue For
        For j As Integer = 0 To orig(lo).Length - 1
          Dim col As Integer = j, x0 As Double = lo, x1 As Double = hi
          Dim side = Function(pl As Plane, x As Double) (ColumnAt(orig, col, n0, n1, x) - pl.Origin) * pl.ZAxis
          If planes.ContainsKey(lo) Then x0 = Crossing(Function(x) side(planes(lo), x), lo - (hi - lo), mid, lo)
          If planes.ContainsKey(hi) Then x1 = Crossing(Function(x) side(planes(hi), x), mid, hi + (hi - lo), hi)
          For i As Integer = lo To hi
            If Not planes.ContainsKey(i) Then rows(i)(j) = ColumnAt(orig, j, n0, n1, x0 + (i - lo) * (x1 - x0) / (hi - lo))
          Next
        Next
      Next
    End Sub

    ''' <summary>Indices of the rail's corners among its stations s: the kinks (breaks), and the first and last where a closed rail turns at its start.</summary>
    Function Corners(rail As Curve, s As Double(), breaks As List(Of Integer)) As List(Of Integer)
      Dim res As New List(Of Integer)(breaks)
      If StartIsKink(rail) Then res.AddRange({0, s.Length - 1})
      Return res
    End Function

    ''' <summary>
    ''' The frame to read a section's points in at station i: at a corner, of the station's frame (square to the bisector)
    ''' and that frame turned onto the incoming or the outgoing leg, the one the points lie flattest in, so that a section
    ''' drawn square to a leg at the corner is carried as drawn; elsewhere the station's frame.
    ''' </summary>
    Function SectionFrame(fr As Plane(), rail As Curve, s As Double(), breaks As List(Of Integer), i As Integer, pts As Point3d()) As Plane
      Const h As Double = 0.0001
      Dim f As Plane = fr(i)
      If Not Corners(rail, s, breaks).Contains(i) Then Return f
      Dim k As Point3d = At(rail, s(i))
      Dim best As Plane = f, flat As Double = pts.Sum(Function(p) Math.Abs(f.DistanceTo(p)))
      For Each leg As Vector3d In {k - Around(rail, s(i) - h), Around(rail, s(i) + h) - k}
        Dim axis As Vector3d = Vector3d.CrossProduct(f.ZAxis, leg)
        If Not leg.Unitize() OrElse Not axis.Unitize() Then Continue For
        Dim g As Plane = f
        g.Transform(Transform.Rotation(Math.Acos(Math.Max(-1, Math.Min(1, f.ZAxis * leg))), axis, f.Origin))
        Dim off As Double = pts.Sum(Function(p) Math.Abs(g.DistanceTo(p)))
        If off < flat Then best = g : flat = off
      Next
      Return best
    End Function

    ''' <summary>Column j of rows n0..n1 at the fractional row index x: the cubic through the four nearest rows, straight on past the ends.</summary>
    Private Function ColumnAt(rows As Point3d()(), j As Integer, n0 As Integer, n1 As Integer, x As Double) As Point3d
      If x < n0 Then Return rows(n0)(j) + (x - n0) * (rows(n0 + 1)(j) - rows(n0)(j))
      If x > n1 Then Return rows(n1)(j) + (x - n1) * (rows(n1)(j) - rows(n1 - 1)(j))
      Dim a As Integer = Math.Max(n0, Math.Min(n1 - 3, CInt(Math.Floor(x)) - 1)), b As Integer = Math.Min(n1, a + 3)
      Dim p As Point3d = Point3d.Origin
      For i As Integer = a To b
        Dim w As Double = 1
        For m As Integer = a To b
          If m <> i Then w *= (x - m) / (i - m)
        Next
        p += w * (rows(i)(j) - Point3d.Origin)
      Next
      Return p
    End Function

    ''' <summary>Where f, rising with x, crosses zero between a and b (by bisection); dflt when it does not.</summary>
    Private Function Crossing(f As Func(Of Double, Double), a As Double, b As Double, dflt As Double) As Double
      If f(a) > 0 OrElse f(b) < 0 Then Return dflt
      For k As Integer = 1 To 60
        Dim m As Double = (a + b) / 2
        If f(m) < 0 Then a = m Else b = m
      Next
      Return (a + b) / 2
    End Function

    ''' <summary>Rotation-minimizing frames (X axis, Y axis) at the points with the given unit tangents.</summary>
    Function Frames(pts As Point3d(), tangents As Vector3d()) As Plane()
      Dim n As Integer = pts.Length
      Dim res(n - 1) As Plane
      Dim r As Vector3d = New Plane(pts(0), tangents(0)).XAxis
      For i As Integer = 0 To n - 1
        If i > 0 Then
          Dim v1 As Vector3d = pts(i) - pts(i - 1), c1 As Double = v1 * v1
          If c1 > 0 Then
            Dim rl As Vector3d = r - (2 / c1) * (v1 * r) * v1
            Dim tl As Vector3d = tangents(i - 1) - (2 / c1) * (v1 * tangents(i - 1)) * v1
            Dim v2 As Vector3d = tangents(i) - tl, c2 As Double = v2 * v2
            r = If(c2 > 0, rl - (2 / c2) * (v2 * rl) * v2, rl)
          End If
          r = r - (r * tangents(i)) * tangents(i)
          r.Unitize()
        End If
        res(i) = New Plane(pts(i), r, Vector3d.CrossProduct(tangents(i), r))
      Next
      Return res
    End Function
  End Module
End Namespace
