' Stand-in for RhinoCommon (host of Surface Components): NurbsSurface, evaluated exactly by tensor-product de Boor
' (rational when weights are given), and the spline interpolation that the surface makers share.
Namespace Rhino.Geometry
  Partial Public Class NurbsSurface
    Inherits Surface

    ' Full clamped knot vectors (count + degree + 1 knots each), control points (u index first) and weights.
    Friend m_degree(1) As Integer
    Friend m_knots(1)() As Double
    Friend m_cv(,) As Point3d
    Friend m_w(,) As Double

    Friend Sub New(degreeU As Integer, degreeV As Integer, knotsU As Double(), knotsV As Double(), cv As Point3d(,), Optional weights As Double(,) = Nothing)
      m_degree(0) = degreeU : m_degree(1) = degreeV
      m_knots(0) = knotsU : m_knots(1) = knotsV
      m_cv = cv
      If weights Is Nothing Then
        ReDim weights(cv.GetLength(0) - 1, cv.GetLength(1) - 1)
        For i As Integer = 0 To cv.GetLength(0) - 1
          For j As Integer = 0 To cv.GetLength(1) - 1
            weights(i, j) = 1.0
          Next
        Next
      End If
      m_w = weights
    End Sub

    Public Overrides Function Domain(direction As Integer) As Interval
      Dim k As Double() = m_knots(direction)
      Return New Interval(k(m_degree(direction)), k(k.Length - 1 - m_degree(direction)))
    End Function

    Public Overrides Function Degree(direction As Integer) As Integer
      Return m_degree(direction)
    End Function

    Public Overrides Function PointAt(u As Double, v As Double) As Point3d
      Dim su As Integer = SplineFit.FindSpan(m_knots(0), m_degree(0), u)
      Dim sv As Integer = SplineFit.FindSpan(m_knots(1), m_degree(1), v)
      Dim nu As Double() = SplineFit.Basis(m_knots(0), m_degree(0), su, u)
      Dim nv As Double() = SplineFit.Basis(m_knots(1), m_degree(1), sv, v)
      Dim x As Double, y As Double, z As Double, w As Double
      For a As Integer = 0 To m_degree(0)
        For b As Integer = 0 To m_degree(1)
          Dim i As Integer = su - m_degree(0) + a, j As Integer = sv - m_degree(1) + b
          Dim f As Double = nu(a) * nv(b) * m_w(i, j)
          x += f * m_cv(i, j).X : y += f * m_cv(i, j).Y : z += f * m_cv(i, j).Z : w += f
        Next
      Next
      Return New Point3d(x / w, y / w, z / w)
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Return New NurbsSurface(m_degree(0), m_degree(1), CType(m_knots(0).Clone(), Double()), CType(m_knots(1).Clone(), Double()), CType(m_cv.Clone(), Point3d(,)), CType(m_w.Clone(), Double(,)))
    End Function

    Public Overrides Function ToNurbsSurface() As NurbsSurface
      Return DirectCast(Duplicate(), NurbsSurface)
    End Function

    ''' <summary>Transforms the control points (exact for affine transforms).</summary>
    Public Overrides Function Transform(xform As Transform) As Boolean
      For i As Integer = 0 To m_cv.GetLength(0) - 1
        For j As Integer = 0 To m_cv.GetLength(1) - 1
          ' Only the Euclidean control points move and the weights are left as they are, unlike
          ' RhinoCommon, which transforms the homogeneous control points, so a projective
          ' transform on this stub can give a different surface.
          m_cv(i, j).Transform(xform)
        Next
      Next
      Return True
    End Function

    Public Overrides Function GetBoundingBox(accurate As Boolean) As BoundingBox
      ' In this stub the accurate box comes from the base class's 41 by 41 grid of sampled surface
      ' points, so it can fall slightly inside the true surface between samples, whereas
      ' RhinoCommon computes a tight box when accurate is True.
      If accurate Then Return MyBase.GetBoundingBox(True)
      Return New BoundingBox(m_cv.Cast(Of Point3d)())
    End Function

    ''' <summary>
    ''' The spline through a grid of points (grid(i, j) at uParams(i), vParams(j)): global interpolation
    ''' in u, then in v, with averaged knots. The degree drops where there are too few points.
    ''' </summary>
    Friend Shared Function Interpolate(grid As Point3d(,), uParams As Double(), vParams As Double(), degreeU As Integer, degreeV As Integer) As NurbsSurface
      Dim nu As Integer = grid.GetLength(0), nv As Integer = grid.GetLength(1)
      Dim pu As Integer = Math.Min(degreeU, nu - 1), pv As Integer = Math.Min(degreeV, nv - 1)
      Dim ku As Double() = SplineFit.AveragedKnots(uParams, pu), kv As Double() = SplineFit.AveragedKnots(vParams, pv)
      Dim cv(nu - 1, nv - 1) As Point3d
      Dim col(nu - 1) As Point3d
      For j As Integer = 0 To nv - 1
        For i As Integer = 0 To nu - 1 : col(i) = grid(i, j) : Next
        Dim r As Point3d() = SplineFit.Solve(ku, pu, uParams, col)
        For i As Integer = 0 To nu - 1 : cv(i, j) = r(i) : Next
      Next
      Dim row(nv - 1) As Point3d
      For i As Integer = 0 To nu - 1
        For j As Integer = 0 To nv - 1 : row(j) = cv(i, j) : Next
        Dim r As Point3d() = SplineFit.Solve(kv, pv, vParams, row)
        For j As Integer = 0 To nv - 1 : cv(i, j) = r(j) : Next
      Next
      Return New NurbsSurface(pu, pv, ku, kv, cv)
    End Function

    Private Shared Function GridOf(points As IEnumerable(Of Point3d), uCount As Integer, vCount As Integer) As Point3d(,)
      Dim pts As List(Of Point3d) = points.ToList()
      If uCount < 2 OrElse vCount < 2 OrElse pts.Count <> uCount * vCount Then Return Nothing
      Dim grid(uCount - 1, vCount - 1) As Point3d
      For i As Integer = 0 To uCount - 1
        For j As Integer = 0 To vCount - 1
          grid(i, j) = pts(i * vCount + j)
        Next
      Next
      Return grid
    End Function

    ''' <summary>The points (v index running fastest) as control points, on clamped uniform knots.</summary>
    Public Shared Function CreateFromPoints(points As IEnumerable(Of Point3d), uCount As Integer, vCount As Integer, uDegree As Integer, vDegree As Integer) As NurbsSurface
      Dim grid As Point3d(,) = GridOf(points, uCount, vCount)
      If grid Is Nothing Then Return Nothing
      Dim pu As Integer = Math.Max(1, Math.Min(uDegree, uCount - 1)), pv As Integer = Math.Max(1, Math.Min(vDegree, vCount - 1))
      Return New NurbsSurface(pu, pv, SplineFit.UniformKnots(uCount, pu), SplineFit.UniformKnots(vCount, pv), grid)
    End Function

    ''' <summary>
    ''' The surface through the points (v index running fastest), on chord-length parameters averaged over
    ''' the rows. Closed directions get the first row repeated at the end (a closed, not periodic, surface).
    ''' </summary>
    Public Shared Function CreateThroughPoints(points As IEnumerable(Of Point3d), uCount As Integer, vCount As Integer, uDegree As Integer, vDegree As Integer, uClosed As Boolean, vClosed As Boolean) As NurbsSurface
      Dim grid As Point3d(,) = GridOf(points, uCount, vCount)
      If grid Is Nothing Then Return Nothing
      Dim nu As Integer = uCount + If(uClosed, 1, 0), nv As Integer = vCount + If(vClosed, 1, 0)
      Dim g(nu - 1, nv - 1) As Point3d
      For i As Integer = 0 To nu - 1
        For j As Integer = 0 To nv - 1
          g(i, j) = grid(i Mod uCount, j Mod vCount)
        Next
      Next
      Return Interpolate(g, SplineFit.ChordParams(g, 0), SplineFit.ChordParams(g, 1), uDegree, vDegree)
    End Function
  End Class

  ''' <summary>B-spline basis, knots and global interpolation (Piegl and Tiller's algorithms).</summary>
  Friend Module SplineFit
    Function FindSpan(knots As Double(), p As Integer, t As Double) As Integer
      Dim n As Integer = knots.Length - p - 2
      If t >= knots(n + 1) Then
        Dim s As Integer = n
        While s > p AndAlso knots(s) >= knots(n + 1) : s -= 1 : End While
        Return s
      End If
      If t <= knots(p) Then Return p
      Dim lo As Integer = p, hi As Integer = n + 1
      Dim mid As Integer = (lo + hi) \ 2
      While t < knots(mid) OrElse t >= knots(mid + 1)
        If t < knots(mid) Then hi = mid Else lo = mid
        mid = (lo + hi) \ 2
      End While
      Return mid
    End Function

    Function Basis(knots As Double(), p As Integer, span As Integer, t As Double) As Double()
      Dim n(p) As Double, left(p) As Double, right(p) As Double
      n(0) = 1.0
      For j As Integer = 1 To p
        left(j) = t - knots(span + 1 - j) : right(j) = knots(span + j) - t
        Dim saved As Double = 0.0
        For r As Integer = 0 To j - 1
          Dim den As Double = right(r + 1) + left(j - r)
          Dim tmp As Double = If(den = 0.0, 0.0, n(r) / den)
          n(r) = saved + right(r + 1) * tmp
          saved = left(j - r) * tmp
        Next
        n(j) = saved
      Next
      Return n
    End Function

    Function Uniform(dom As Interval, count As Integer) As Double()
      Dim t(count - 1) As Double
      For i As Integer = 0 To count - 1
        t(i) = dom.ParameterAt(i / (count - 1.0))
      Next
      Return t
    End Function

    Function UniformKnots(count As Integer, p As Integer) As Double()
      Dim k(count + p) As Double
      For i As Integer = 0 To count + p
        k(i) = Math.Min(Math.Max(i - p, 0), count - p)
      Next
      Return k
    End Function

    Function AveragedKnots(t As Double(), p As Integer) As Double()
      Dim n As Integer = t.Length - 1
      Dim k(n + p + 1) As Double
      For i As Integer = 0 To p
        k(i) = t(0) : k(n + 1 + i) = t(n)
      Next
      For j As Integer = 1 To n - p
        Dim s As Double = 0.0
        For i As Integer = j To j + p - 1 : s += t(i) : Next
        k(j + p) = s / p
      Next
      Return k
    End Function

    ''' <summary>Chord-length parameters from 0 to 1 in one direction of a grid, averaged over its rows.</summary>
    Function ChordParams(g As Point3d(,), direction As Integer) As Double()
      Dim n As Integer = g.GetLength(direction), m As Integer = g.GetLength(1 - direction)
      Dim t(n - 1) As Double
      For r As Integer = 0 To m - 1
        Dim d(n - 1) As Double, total As Double = 0.0
        For i As Integer = 1 To n - 1
          Dim a As Point3d = If(direction = 0, g(i - 1, r), g(r, i - 1)), b As Point3d = If(direction = 0, g(i, r), g(r, i))
          total += a.DistanceTo(b) : d(i) = total
        Next
        For i As Integer = 1 To n - 1
          t(i) += If(total > 0.0, d(i) / total, i / (n - 1.0)) / m
        Next
      Next
      t(n - 1) = 1.0
      Return t
    End Function

    ''' <summary>Control points of the degree-p spline on these knots that passes through q(k) at t(k).</summary>
    Function Solve(knots As Double(), p As Integer, t As Double(), q As Point3d()) As Point3d()
      Dim n As Integer = q.Length
      Dim a(n - 1, n - 1) As Double, b(n - 1, 2) As Double
      For k As Integer = 0 To n - 1
        Dim s As Integer = FindSpan(knots, p, t(k))
        Dim f As Double() = Basis(knots, p, s, t(k))
        For r As Integer = 0 To p : a(k, s - p + r) = f(r) : Next
        b(k, 0) = q(k).X : b(k, 1) = q(k).Y : b(k, 2) = q(k).Z
      Next
      For c As Integer = 0 To n - 1
        Dim piv As Integer = c
        For r As Integer = c + 1 To n - 1
          If Math.Abs(a(r, c)) > Math.Abs(a(piv, c)) Then piv = r
        Next
        For k As Integer = 0 To n - 1
          Dim tmp As Double = a(c, k) : a(c, k) = a(piv, k) : a(piv, k) = tmp
        Next
        For k As Integer = 0 To 2
          Dim tmp As Double = b(c, k) : b(c, k) = b(piv, k) : b(piv, k) = tmp
        Next
        If a(c, c) = 0.0 Then Continue For
        For r As Integer = 0 To n - 1
          If r = c OrElse a(r, c) = 0.0 Then Continue For
          Dim f As Double = a(r, c) / a(c, c)
          For k As Integer = c To n - 1 : a(r, k) -= f * a(c, k) : Next
          For k As Integer = 0 To 2 : b(r, k) -= f * b(c, k) : Next
        Next
      Next
      Dim res(n - 1) As Point3d
      For k As Integer = 0 To n - 1
        res(k) = If(a(k, k) = 0.0, q(k), New Point3d(b(k, 0) / a(k, k), b(k, 1) / a(k, k), b(k, 2) / a(k, k)))
      Next
      Return res
    End Function
  End Module
End Namespace
