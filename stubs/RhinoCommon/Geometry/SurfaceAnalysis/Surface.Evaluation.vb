' Stand-in for RhinoCommon (host of Surface Components): surface evaluation and analysis on the base Surface, written from Domain and PointAt alone (derivatives by central differences, one-sided at the domain's ends; at a pole, where one first derivative vanishes, the normal, frame and curvature are their limits there; closest point by a grid search then Newton steps that cross the seam of a closed direction; planarity on a sampled grid). Tolerances passed to IsPlanar/TryGetPlane are honoured on the sampled grid only.
Namespace Rhino.Geometry
  Partial Public MustInherit Class Surface
    ''' <summary>Central-difference step for a direction: 1e-4 of the domain length.</summary>
    Private Function StepOf(direction As Integer) As Double
      Dim d As Interval = Domain(direction)
      Return Math.Max(Math.Abs(d.Length) * 0.0001, 1.0E-09)
    End Function

    ''' <summary>Offsets (in steps) and weights of the first and second derivative stencils at t: central, or one-sided (second order) within a step of an end.</summary>
    Private Sub Stencil(direction As Integer, t As Double, h As Double, ByRef offsets As Double(), ByRef first As Double(), ByRef second As Double())
      Dim d As Interval = Domain(direction)
      If t - h < d.Min Then
        offsets = {0, 1, 2, 3} : first = {-1.5, 2, -0.5, 0} : second = {2, -5, 4, -1}
      ElseIf t + h > d.Max Then
        offsets = {0, -1, -2, -3} : first = {1.5, -2, 0.5, 0} : second = {2, -5, 4, -1}
      Else
        offsets = {-1, 0, 1} : first = {-0.5, 0, 0.5} : second = {1, -2, 1}
      End If
    End Sub

    ''' <summary>Point, first derivatives (Su, Sv) and, for numberDerivatives 2 and more, second derivatives (Suu, Suv, Svv); beyond the domain, the derivatives are those at its nearest point.</summary>
    Public Function Evaluate(u As Double, v As Double, numberDerivatives As Integer, ByRef point As Point3d, ByRef derivatives As Vector3d()) As Boolean
      If Not (RhinoMath.IsValidDouble(u) AndAlso RhinoMath.IsValidDouble(v)) Then Return False
      point = PointAt(u, v)
      If Not point.IsValid Then Return False
      Dim hu As Double = StepOf(0), hv As Double = StepOf(1)
      Dim cu As Double = RhinoMath.Clamp(u, Domain(0).Min, Domain(0).Max), cv As Double = RhinoMath.Clamp(v, Domain(1).Min, Domain(1).Max)
      Dim pc As Point3d = If(cu = u AndAlso cv = v, point, PointAt(cu, cv))
      Dim ou As Double() = Nothing, fu As Double() = Nothing, gu As Double() = Nothing, ov As Double() = Nothing, fv As Double() = Nothing, gv As Double() = Nothing
      Stencil(0, cu, hu, ou, fu, gu) : Stencil(1, cv, hv, ov, fv, gv)
      Dim at As Func(Of Double, Double, Vector3d) = Function(a, b) If(a = 0 AndAlso b = 0, Vector3d.Zero, PointAt(cu + a * hu, cv + b * hv) - pc)
      Dim su, sv, suu, svv, suv As Vector3d
      For i As Integer = 0 To ou.Length - 1
        Dim q As Vector3d = at(ou(i), 0)
        su += fu(i) / hu * q : suu += gu(i) / (hu * hu) * q
      Next
      For j As Integer = 0 To ov.Length - 1
        Dim q As Vector3d = at(0, ov(j))
        sv += fv(j) / hv * q : svv += gv(j) / (hv * hv) * q
      Next
      If numberDerivatives < 2 Then
        derivatives = If(numberDerivatives < 1, New Vector3d() {}, New Vector3d() {su, sv})
        Return su.IsValid AndAlso sv.IsValid
      End If
      For i As Integer = 0 To ou.Length - 1
        For j As Integer = 0 To ov.Length - 1
          If fu(i) <> 0 AndAlso fv(j) <> 0 Then suv += fu(i) * fv(j) / (hu * hv) * at(ou(i), ov(j))
        Next
      Next
      derivatives = New Vector3d() {su, sv, suu, suv, svv}
      Return su.IsValid AndAlso sv.IsValid
    End Function

    ''' <summary>A pole: |Su x Sv| below 1e-8 of |Su|² + |Sv|² (rounding leaves it a little off zero there).</summary>
    Private Shared Function AtPole(su As Vector3d, sv As Vector3d) As Boolean
      Return Vector3d.CrossProduct(su, sv).Length <= 0.00000001 * (su * su + sv * sv)
    End Function

    ''' <summary>
    ''' Su and Sv, each unit. At a pole (AtPole) the shorter one is replaced by the limit of its direction, s·Suv, s the
    ''' sign of a step from the pole towards the domain's middle in the other direction (S = pole + step·Suv + ... there).
    ''' </summary>
    Private Function Tangents(u As Double, v As Double, ByRef p As Point3d, ByRef su As Vector3d, ByRef sv As Vector3d) As Boolean
      Dim d As Vector3d() = Nothing
      If Not Evaluate(u, v, 1, p, d) Then Return False
      su = d(0) : sv = d(1)
      If AtPole(su, sv) AndAlso Evaluate(u, v, 2, p, d) Then
        If su.Length <= sv.Length Then
          su = If(v > Domain(1).Mid, -1.0, 1.0) * d(3)
        Else
          sv = If(u > Domain(0).Mid, -1.0, 1.0) * d(3)
        End If
      End If
      Return su.Unitize() AndAlso sv.Unitize()
    End Function

    ''' <summary>Unit Su x Sv, without any face orientation; at a pole, its limit (Tangents).</summary>
    Friend Function RawNormalAt(u As Double, v As Double) As Vector3d
      Dim p As Point3d, su, sv As Vector3d
      If Not Tangents(u, v, p, su, sv) Then Return Vector3d.Unset
      Dim n As Vector3d = Vector3d.CrossProduct(su, sv)
      If Not n.Unitize() Then Return Vector3d.Unset
      Return n
    End Function

    Private ReadOnly Property OrientationSign As Double
      Get
        Dim face As BrepFace = TryCast(Me, BrepFace)
        Return If(face IsNot Nothing AndAlso face.OrientationIsReversed, -1.0, 1.0)
      End Get
    End Property

    ''' <summary>Unit normal; on a Brep face it follows the face's orientation.</summary>
    Public Function NormalAt(u As Double, v As Double) As Vector3d
      Dim n As Vector3d = RawNormalAt(u, v)
      If Not n.IsValid Then Return n
      Return n * OrientationSign
    End Function

    ''' <summary>Origin at the point, X along Su, Z the (oriented) normal, Y = Z x X.</summary>
    Public Function FrameAt(u As Double, v As Double, ByRef frame As Plane) As Boolean
      Dim p As Point3d, su, sv As Vector3d
      If Not Tangents(u, v, p, su, sv) Then Return False
      Dim n As Vector3d = NormalAt(u, v)
      If Not n.IsValid Then Return False
      Dim x As Vector3d = su - (su * n) * n
      If Not x.Unitize() Then
        x = Vector3d.CrossProduct(sv, n)
        If Not x.Unitize() Then Return False
      End If
      frame = New Plane(p, x, Vector3d.CrossProduct(n, x))
      Return True
    End Function

    ''' <summary>Curvature from the first and second fundamental forms (normal as NormalAt gives it).</summary>
    Public Function CurvatureAt(u As Double, v As Double) As SurfaceCurvature
      Dim p As Point3d, d As Vector3d() = Nothing
      If Not Evaluate(u, v, 2, p, d) Then Return Nothing
      Dim n As Vector3d = NormalAt(u, v)
      If Not n.IsValid Then Return Nothing
      Dim e As Double = d(0) * d(0), f As Double = d(0) * d(1), g As Double = d(1) * d(1)
      Dim l As Double = d(2) * n, m As Double = d(3) * n, nn As Double = d(4) * n
      Dim x As Vector3d, y As Vector3d
      If AtPole(d(0), d(1)) AndAlso Tangents(u, v, p, x, y) Then
        ' A pole: its second fundamental form in the frame (x, n × x), x the limit tangent, from the normal curvatures
        ' of the curves through it.
        If d(0).Length > d(1).Length Then x = y
        y = Vector3d.CrossProduct(n, x)
        If Not PoleForm(u, v, n, x, y, l, m, nn) Then Return Nothing
        d = {x, y}
        e = 1 : f = 0 : g = 1
      End If
      Dim det As Double = e * g - f * f
      If Not (det > 1.0E-24) Then Return Nothing
      Dim gauss As Double = (l * nn - m * m) / det
      Dim mean As Double = (e * nn - 2 * f * m + g * l) / (2 * det)
      Dim root As Double = Math.Sqrt(Math.Max(0.0, mean * mean - gauss))
      Dim k1 As Double = mean + root, k2 As Double = mean - root
      If Math.Abs(k2) > Math.Abs(k1) Then
        Dim t As Double = k1 : k1 = k2 : k2 = t
      End If
      Dim dir1 As Vector3d = PrincipalDirection(k1, e, f, g, l, m, nn, d(0), d(1))
      If Not dir1.IsValid Then
        dir1 = d(0)
        dir1.Unitize()
      End If
      Dim dir2 As Vector3d = Vector3d.CrossProduct(n, dir1)
      dir2.Unitize()
      Return New SurfaceCurvature(New Point2d(u, v), p, n, gauss, mean, New Double() {k1, k2}, New Vector3d() {dir1, dir2})
    End Function

    ''' <summary>
    ''' The second fundamental form (l, m, nn) at a pole in the unit frame (x, y): the curves of the direction that does
    ''' not vanish pass through it at 8 values of the other, each along its tangent t with normal curvature
    ''' S''·n / |S'|² = l·tx² + 2m·tx·ty + nn·ty², fitted by least squares.
    ''' </summary>
    Private Function PoleForm(u As Double, v As Double, n As Vector3d, x As Vector3d, y As Vector3d, ByRef l As Double, ByRef m As Double, ByRef nn As Double) As Boolean
      Dim p As Point3d, d As Vector3d() = Nothing, pole As Integer = 0
      If Not Evaluate(u, v, 1, p, d) Then Return False
      If d(0).Length > d(1).Length Then pole = 1
      ' The normal equations' columns c0, c1, c2 and right side r, solved by Cramer's rule.
      Dim c0, c1, c2, r As Vector3d
      For k As Integer = 0 To 7
        Dim t As Double = Domain(pole).ParameterAt((k + 0.5) / 8)
        If Not Evaluate(If(pole = 0, t, u), If(pole = 0, v, t), 2, p, d) Then Return False
        Dim s1 As Vector3d = If(pole = 0, d(1), d(0)), s2 As Vector3d = If(pole = 0, d(4), d(2))
        Dim w As Double = s1 * s1
        If Not (w > 0) Then Continue For
        Dim tx As Double = (s1 * x) / Math.Sqrt(w), ty As Double = (s1 * y) / Math.Sqrt(w)
        Dim row As New Vector3d(tx * tx, 2 * tx * ty, ty * ty)
        c0 += row.X * row : c1 += row.Y * row : c2 += row.Z * row : r += (s2 * n) / w * row
      Next
      Dim full As Double = c0 * Vector3d.CrossProduct(c1, c2)
      If Not (Math.Abs(full) > 0.000000000001) Then Return False
      l = r * Vector3d.CrossProduct(c1, c2) / full
      m = c0 * Vector3d.CrossProduct(r, c2) / full
      nn = c0 * Vector3d.CrossProduct(c1, r) / full
      Return True
    End Function

    ''' <summary>Eigenvector of the shape operator for eigenvalue k, as a unit 3D tangent; Unset at an umbilic.</summary>
    Private Shared Function PrincipalDirection(k As Double, e As Double, f As Double, g As Double, l As Double, m As Double, nn As Double, su As Vector3d, sv As Vector3d) As Vector3d
      ' (L - kE) du + (M - kF) dv = 0 and (M - kF) du + (N - kG) dv = 0; use the row with more weight.
      Dim a As Double = l - k * e, b As Double = m - k * f, c As Double = nn - k * g
      Dim r1 As Double = a * a + b * b, r2 As Double = b * b + c * c
      Dim scale As Double = Math.Abs(l) + Math.Abs(m) + Math.Abs(nn) + Math.Abs(k) * (e + Math.Abs(f) + g)
      If Math.Max(r1, r2) <= (0.000001 * scale) ^ 2 Then Return Vector3d.Unset
      Dim dir As Vector3d = If(r1 >= r2, -b * su + a * sv, c * su - b * sv)
      If Not dir.Unitize() Then Return Vector3d.Unset
      Return dir
    End Function

    ''' <summary>Grid search (24 x 24), then Newton steps (Descend) from the nearest node and from the nearest one at another point (a pole's or a seam's nodes share one point); the nearer foot wins.</summary>
    Public Function ClosestPoint(testPoint As Point3d, ByRef u As Double, ByRef v As Double) As Boolean
      If Not testPoint.IsValid Then Return False
      Dim du As Interval = Domain(0), dv As Interval = Domain(1)
      Const N As Integer = 24
      Dim best As Double = Double.MaxValue, second As Double = Double.MaxValue, at As Point3d, u2, v2 As Double
      For i As Integer = 0 To N
        For j As Integer = 0 To N
          Dim uu As Double = du.ParameterAt(i / N), vv As Double = dv.ParameterAt(j / N)
          Dim q As Point3d = PointAt(uu, vv), dd As Double = q.DistanceTo(testPoint)
          Dim apart As Boolean = q.DistanceTo(at) > 1.0E-12 * (1 + Math.Abs(q.X) + Math.Abs(q.Y) + Math.Abs(q.Z))
          If dd < best Then
            If apart Then second = best : u2 = u : v2 = v
            best = dd : u = uu : v = vv : at = q
          ElseIf dd < second AndAlso apart Then
            second = dd : u2 = uu : v2 = vv
          End If
        Next
      Next
      If best = Double.MaxValue Then Return False
      Descend(testPoint, u, v)
      If second = Double.MaxValue Then Return True
      Descend(testPoint, u2, v2)
      If PointAt(u2, v2).DistanceTo(testPoint) < PointAt(u, v).DistanceTo(testPoint) Then u = u2 : v = v2
      Return True
    End Function

    ''' <summary>The domain's length in a direction where the surface closes on itself (its two edges meet at five points), else 0.</summary>
    Friend Function Period(direction As Integer) As Double
      Dim d As Interval = Domain(direction), o As Interval = Domain(1 - direction)
      Dim at As Func(Of Double, Double, Point3d) = Function(t, s) If(direction = 0, PointAt(t, s), PointAt(s, t))
      Dim gap As Double = 0, size As Double = 0
      For k As Integer = 0 To 4
        Dim s As Double = o.ParameterAt(k / 4)
        gap = Math.Max(gap, at(d.Min, s).DistanceTo(at(d.Max, s)))
        size = Math.Max(size, at(d.Min, s).DistanceTo(at(d.Mid, s)))
      Next
      Return If(size > 0 AndAlso gap <= 0.00000001 * size, d.Max - d.Min, 0.0)
    End Function

    ''' <summary>Newton steps on |S(u,v) - P|^2 from (u, v), halved until the distance does not grow; a step across the seam of a closed direction comes in from the other side, otherwise steps stop at the domain's edge.</summary>
    Friend Sub Descend(testPoint As Point3d, ByRef u As Double, ByRef v As Double)
      Dim du As Interval = Domain(0), dv As Interval = Domain(1)
      Dim pu As Double = Period(0), pv As Double = Period(1)
      Dim into As Func(Of Double, Interval, Double, Double) =
        Function(t, d, p) If(p > 0, d.Min + ((t - d.Min) Mod p + p) Mod p, RhinoMath.Clamp(t, d.Min, d.Max))
      For iteration As Integer = 0 To 40
        Dim p As Point3d, d As Vector3d() = Nothing
        If Not Evaluate(u, v, 2, p, d) Then Exit For
        Dim r As Vector3d = p - testPoint
        Dim gu As Double = d(0) * r, gv As Double = d(1) * r
        Dim a As Double = d(0) * d(0) + d(2) * r, b As Double = d(0) * d(1) + d(3) * r, c As Double = d(1) * d(1) + d(4) * r
        If Not (a > 0 AndAlso a * c - b * b > 0) Then
          ' Not convex here: Gauss-Newton instead.
          a = d(0) * d(0) : b = d(0) * d(1) : c = d(1) * d(1)
        End If
        Dim det As Double = a * c - b * b, stepU As Double = 0, stepV As Double = 0
        If Math.Abs(det) > 1.0E-12 * (a * a + c * c) Then
          stepU = -(c * gu - b * gv) / det : stepV = -(a * gv - b * gu) / det
        ElseIf a + c > 0 Then
          ' At a degenerate point (a pole) only one direction moves the point: step along it.
          If a > c Then stepU = -gu / a Else stepV = -gv / c
        Else
          Exit For
        End If
        ' Halve the step until the distance does not grow.
        Dim now As Double = r.Length, moved As Boolean = False
        For halving As Integer = 0 To 20
          Dim nu As Double = into(u + stepU, du, pu), nv As Double = into(v + stepV, dv, pv)
          If PointAt(nu, nv).DistanceTo(testPoint) <= now Then
            moved = Math.Abs(stepU) > 1.0E-14 * (1 + Math.Abs(du.Length)) OrElse Math.Abs(stepV) > 1.0E-14 * (1 + Math.Abs(dv.Length))
            moved = moved AndAlso (nu <> u OrElse nv <> v)
            u = nu : v = nv
            Exit For
          End If
          stepU *= 0.5 : stepV *= 0.5
        Next
        If Not moved Then Exit For
      Next
    End Sub

    ''' <summary>Sample points on a (count+1)^2 grid over the domain.</summary>
    Friend Function SampleGrid(count As Integer) As List(Of Point3d)
      Dim du As Interval = Domain(0), dv As Interval = Domain(1)
      Dim pts As New List(Of Point3d)((count + 1) * (count + 1))
      For i As Integer = 0 To count
        For j As Integer = 0 To count
          pts.Add(PointAt(du.ParameterAt(i / count), dv.ParameterAt(j / count)))
        Next
      Next
      Return pts
    End Function

    Public Function IsPlanar() As Boolean
      Return IsPlanar(RhinoMath.ZeroTolerance)
    End Function

    Public Function IsPlanar(tolerance As Double) As Boolean
      Dim plane As Plane
      Return TryGetPlane(plane, tolerance)
    End Function

    Public Function TryGetPlane(ByRef plane As Plane) As Boolean
      Return TryGetPlane(plane, RhinoMath.ZeroTolerance)
    End Function

    ''' <summary>Least-squares plane of a 32 x 32 sample grid, oriented along the normal at the domain's middle; True when every sample lies within tolerance of it.</summary>
    Public Function TryGetPlane(ByRef plane As Plane, tolerance As Double) As Boolean
      Dim fit As Plane, deviation As Double
      If Plane.FitPlaneToPoints(SampleGrid(32), fit, deviation) = PlaneFitResult.Failure Then Return False
      If deviation > tolerance + 1.0E-12 * (1 + GetBoundingBox(False).Diagonal.Length) Then Return False
      Dim mid As Vector3d = NormalAt(Domain(0).Mid, Domain(1).Mid)
      If mid.IsValid AndAlso mid * fit.ZAxis < 0 Then fit.Flip()
      plane = fit
      Return True
    End Function

    ''' <summary>Lengths of the longest of five isocurves in each direction, each measured as a 128-segment polyline.</summary>
    Public Function GetSurfaceSize(ByRef width As Double, ByRef height As Double) As Boolean
      width = 0 : height = 0
      For k As Integer = 0 To 4
        width = Math.Max(width, IsoLength(0, Domain(1).ParameterAt(k / 4)))
        height = Math.Max(height, IsoLength(1, Domain(0).ParameterAt(k / 4)))
      Next
      Return RhinoMath.IsValidDouble(width) AndAlso RhinoMath.IsValidDouble(height)
    End Function

    Private Function IsoLength(direction As Integer, constant As Double) As Double
      Dim dom As Interval = Domain(direction), length As Double = 0
      Dim prev As Point3d = If(direction = 0, PointAt(dom.T0, constant), PointAt(constant, dom.T0))
      For i As Integer = 1 To 128
        Dim t As Double = dom.ParameterAt(i / 128)
        Dim p As Point3d = If(direction = 0, PointAt(t, constant), PointAt(constant, t))
        length += prev.DistanceTo(p) : prev = p
      Next
      Return length
    End Function
  End Class

  ''' <summary>Curvature at a surface point. Kappa(0) is the principal curvature of larger magnitude; Direction(i) is its unit tangent direction.</summary>
  Public Class SurfaceCurvature
    Private ReadOnly m_kappa As Double(), m_direction As Vector3d()

    Friend Sub New(uv As Point2d, point As Point3d, normal As Vector3d, gaussian As Double, mean As Double, kappa As Double(), direction As Vector3d())
      Me.UVPoint = uv : Me.Point = point : Me.Normal = normal : Me.Gaussian = gaussian : Me.Mean = mean
      m_kappa = kappa : m_direction = direction
    End Sub

    Public ReadOnly Property UVPoint As Point2d
    Public ReadOnly Property Point As Point3d
    Public ReadOnly Property Normal As Vector3d
    Public ReadOnly Property Gaussian As Double
    Public ReadOnly Property Mean As Double

    Public Function Kappa(direction As Integer) As Double
      Return m_kappa(direction)
    End Function

    Public Function Direction(index As Integer) As Vector3d
      Return m_direction(index)
    End Function

    ''' <summary>Circle of radius 1/|k| centred at Point + Normal/k, in the plane of the normal and Direction(i); invalid where k is about zero.</summary>
    Public Function OsculatingCircle(direction As Integer) As Circle
      Dim k As Double = m_kappa(direction)
      If Not (Math.Abs(k) > 1.0E-08) Then Return New Circle()
      Dim center As Point3d = Point + Normal * (1.0 / k)
      Return New Circle(New Plane(center, Point - center, m_direction(direction)), 1.0 / Math.Abs(k))
    End Function
  End Class
End Namespace
