' Stand-in for RhinoCommon (host of Surface Components): NurbsCurve, evaluated exactly by rational de Boor. Knots are kept as the host keeps them (point count + degree - 1, no end knots beyond those).
Imports Rhino.Collections

Namespace Rhino.Geometry
  Public Class NurbsCurve
    Inherits Curve
    Private ReadOnly m_degree As Integer
    Private ReadOnly m_points As NurbsCurvePointList
    Private ReadOnly m_knots As NurbsCurveKnotList

    Public Sub New(degree As Integer, pointCount As Integer)
      m_degree = degree
      m_points = New NurbsCurvePointList()
      m_knots = New NurbsCurveKnotList()
      For i As Integer = 0 To pointCount - 1
        m_points.Items.Add(New ControlPoint With {.Location = Point3d.Origin, .Weight = 1})
      Next
      For Each k As Double In ClampedKnots(degree, pointCount)
        m_knots.Items.Add(k)
      Next
    End Sub

    Friend Sub New(degree As Integer, points As IEnumerable(Of ControlPoint), knots As IEnumerable(Of Double))
      m_degree = degree
      m_points = New NurbsCurvePointList()
      m_points.Items.AddRange(points)
      m_knots = New NurbsCurveKnotList()
      m_knots.Items.AddRange(knots)
    End Sub

    Private Shared Function ClampedKnots(degree As Integer, pointCount As Integer) As List(Of Double)
      Dim ks As New List(Of Double)
      Dim spans As Integer = pointCount - degree
      For i As Integer = 0 To pointCount + degree - 2
        ks.Add(Math.Min(Math.Max(i - degree + 1, 0), spans))
      Next
      Return ks
    End Function

    Private Shared Function Cp(p As Point3d) As ControlPoint
      Return New ControlPoint With {.Location = p, .Weight = 1}
    End Function

    ''' <summary>Clamped uniform curve on the points; periodic wraps the first degree points round to close it smoothly.</summary>
    Public Shared Function Create(periodic As Boolean, degree As Integer, points As IEnumerable(Of Point3d)) As NurbsCurve
      Dim pts As New List(Of Point3d)(points)
      If periodic Then
        If pts.Count > 1 AndAlso pts(0).DistanceTo(pts(pts.Count - 1)) <= RhinoMath.ZeroTolerance Then pts.RemoveAt(pts.Count - 1)
        If pts.Count < degree + 1 Then Return Nothing
        Dim n As Integer = pts.Count + degree
        Dim ks As New List(Of Double)
        For i As Integer = 0 To n + degree - 2
          ks.Add(i - degree + 1)
        Next
        Return New NurbsCurve(degree, pts.Concat(pts.Take(degree)).Select(AddressOf Cp), ks)
      End If
      degree = Math.Min(degree, pts.Count - 1)
      If degree < 1 Then Return Nothing
      Return New NurbsCurve(degree, pts.Select(AddressOf Cp), ClampedKnots(degree, pts.Count))
    End Function

    Public Shared Function CreateControlPointCurve(points As IEnumerable(Of Point3d), degree As Integer) As NurbsCurve
      Return Create(False, degree, points)
    End Function

    Public Shared Function CreateControlPointCurve(points As IEnumerable(Of Point3d)) As NurbsCurve
      Return Create(False, 3, points)
    End Function

    ''' <summary>Degree 1 through the points, with the given parameters as knots.</summary>
    Friend Shared Function CreatePolyline(points As IEnumerable(Of Point3d), parameters As IEnumerable(Of Double)) As NurbsCurve
      Return New NurbsCurve(1, points.Select(AddressOf Cp), parameters)
    End Function

    Public Overrides ReadOnly Property Degree As Integer
      Get
        Return m_degree
      End Get
    End Property

    Public ReadOnly Property Order As Integer
      Get
        Return m_degree + 1
      End Get
    End Property

    Public ReadOnly Property Points As NurbsCurvePointList
      Get
        Return m_points
      End Get
    End Property

    Public ReadOnly Property Knots As NurbsCurveKnotList
      Get
        Return m_knots
      End Get
    End Property

    ''' <summary>
    ''' This stub treats the curve as rational only when some weight differs from 1. RhinoCommon
    ''' reports a stored rational flag instead, so a curve made rational there stays rational even
    ''' when every weight is back at 1.
    ''' </summary>
    Public ReadOnly Property IsRational As Boolean
      Get
        Return m_points.Items.Any(Function(c) Math.Abs(c.Weight - 1) > 1.0E-12)
      End Get
    End Property

    Public Overrides Property Domain As Interval
      Get
        Return New Interval(m_knots(m_degree - 1), m_knots(m_points.Count - 1))
      End Get
      Set(value As Interval)
        Dim d As Interval = Domain
        For i As Integer = 0 To m_knots.Count - 1
          m_knots(i) = value.ParameterAt(d.NormalizedParameterAt(m_knots(i)))
        Next
      End Set
    End Property

    Public Overrides Function PointAt(t As Double) As Point3d
      Dim n As Integer = m_points.Count, p As Integer = m_degree
      ' Full knot vector u(0..n+p): one more knot at either end.
      Dim u As New List(Of Double)(n + p + 1)
      u.Add(m_knots(0)) : u.AddRange(m_knots.Items) : u.Add(m_knots(m_knots.Count - 1))
      Dim k As Integer = p
      While k < n - 1 AndAlso t >= u(k + 1)
        k += 1
      End While
      Dim h(p)() As Double, w As Double
      For j As Integer = 0 To p
        Dim c As ControlPoint = m_points(k - p + j)
        w = c.Weight
        h(j) = New Double() {c.Location.X * w, c.Location.Y * w, c.Location.Z * w, w}
      Next
      For r As Integer = 1 To p
        For j As Integer = p To r Step -1
          Dim i As Integer = k - p + j
          Dim den As Double = u(i + p - r + 1) - u(i)
          Dim a As Double = If(den = 0, 0, (t - u(i)) / den)
          For c As Integer = 0 To 3
            h(j)(c) = (1 - a) * h(j - 1)(c) + a * h(j)(c)
          Next
        Next
      Next
      w = h(p)(3)
      Return New Point3d(h(p)(0) / w, h(p)(1) / w, h(p)(2) / w)
    End Function

    Private Function DistinctKnots() As List(Of Double)
      Dim d As Interval = Domain
      Dim ks As New List(Of Double)
      For Each k As Double In m_knots.Items
        If k >= d.T0 AndAlso k <= d.T1 AndAlso (ks.Count = 0 OrElse k > ks(ks.Count - 1)) Then ks.Add(k)
      Next
      Return ks
    End Function

    Public Overrides ReadOnly Property SpanCount As Integer
      Get
        Return DistinctKnots().Count - 1
      End Get
    End Property

    ''' <summary>The knots, each span cut into 24 x degree pieces.</summary>
    Friend Overrides Function SampleParameters() As List(Of Double)
      Dim ks As List(Of Double) = DistinctKnots()
      Dim m As Integer = If(m_degree = 1, 1, 24 * m_degree)
      Dim ts As New List(Of Double) From {ks(0)}
      For i As Integer = 1 To ks.Count - 1
        For j As Integer = 1 To m
          ts.Add(ks(i - 1) + (ks(i) - ks(i - 1)) * j / m)
        Next
      Next
      Return ts
    End Function

    Public Overrides Function TryGetPolyline(ByRef polyline As Polyline) As Boolean
      If m_degree <> 1 Then Return False
      polyline = m_points.ControlPolygon()
      Return True
    End Function

    Public Overrides Function ToNurbsCurve() As NurbsCurve
      Return DirectCast(Duplicate(), NurbsCurve)
    End Function

    Public Overrides Function Reverse() As Boolean
      m_points.Items.Reverse()
      Dim ks As List(Of Double) = m_knots.Items.Select(Function(k) -k).ToList()
      ks.Reverse()
      m_knots.Items.Clear()
      m_knots.Items.AddRange(ks)
      Return True
    End Function

    ''' <summary>Inserts t as a knot until it is a joint (multiplicity = degree), then starts the control points there; the old seam becomes a joint. The domain becomes [t, t + length].</summary>
    Public Overrides Function ChangeClosedCurveSeam(t As Double) As Boolean
      If Not IsClosed Then Return False
      Dim d As Interval = Domain, p As Integer = m_degree
      If t <= d.T0 OrElse t >= d.T1 Then Return True
      Dim u As New List(Of Double) From {m_knots(0)}
      u.AddRange(m_knots.Items) : u.Add(m_knots(m_knots.Count - 1))
      Dim q As List(Of Double()) = m_points.Items.Select(Function(c) New Double() {c.Location.X * c.Weight, c.Location.Y * c.Weight, c.Location.Z * c.Weight, c.Weight}).ToList()
      For Each x As Double In {d.T0, d.T1, t}
        InsertKnot(u, q, x)
      Next
      Dim j0 As Integer = u.FindLastIndex(Function(x) x = d.T0) - p, j1 As Integer = u.IndexOf(d.T1) - 1, jt As Integer = u.IndexOf(t) - 1
      Dim cps As List(Of Double()) = q.GetRange(jt, j1 - jt + 1).Concat(q.GetRange(j0 + 1, jt - j0)).ToList()
      Dim len As Double = d.Length
      Dim ks As New List(Of Double)
      ks.AddRange(Enumerable.Repeat(t, p))
      ks.AddRange(u.Where(Function(x) x > t AndAlso x < d.T1))
      ks.AddRange(Enumerable.Repeat(d.T1, p))
      ks.AddRange(u.Where(Function(x) x > d.T0 AndAlso x < t).Select(Function(x) x + len))
      ks.AddRange(Enumerable.Repeat(t + len, p))
      m_points.Items.Clear()
      m_points.Items.AddRange(cps.Select(Function(h) New ControlPoint With {.Location = New Point3d(h(0) / h(3), h(1) / h(3), h(2) / h(3)), .Weight = h(3)}))
      m_knots.Items.Clear()
      m_knots.Items.AddRange(ks)
      Return True
    End Function

    ''' <summary>Boehm insertion of t into the full knot vector u (homogeneous points q) until its multiplicity is at least the degree.</summary>
    Private Sub InsertKnot(u As List(Of Double), q As List(Of Double()), t As Double)
      Dim p As Integer = m_degree
      While u.Where(Function(x) x = t).Count() < p
        Dim k As Integer = Math.Min(u.FindLastIndex(Function(x) x <= t), q.Count - 1)
        Dim nq As New List(Of Double())
        For i As Integer = 0 To q.Count
          If i <= k - p Then
            nq.Add(q(i))
          ElseIf i > k Then
            nq.Add(q(i - 1))
          Else
            Dim a As Double = (t - u(i)) / (u(i + p) - u(i))
            nq.Add(Enumerable.Range(0, 4).Select(Function(c) (1 - a) * q(i - 1)(c) + a * q(i)(c)).ToArray())
          End If
        Next
        q.Clear() : q.AddRange(nq)
        u.Insert(k + 1, t)
      End While
    End Sub

    ''' <summary>
    ''' Only the Euclidean locations move and every weight is kept. For affine transforms this gives
    ''' the same curve as RhinoCommon. For a projective transform it differs, because RhinoCommon
    ''' transforms the homogeneous control points and so also changes the weights.
    ''' </summary>
    Public Overrides Function Transform(xform As Transform) As Boolean
      For i As Integer = 0 To m_points.Count - 1
        Dim c As ControlPoint = m_points(i)
        Dim p As Point3d = c.Location
        p.Transform(xform)
        c.Location = p
        m_points(i) = c
      Next
      Return True
    End Function

    Public Overrides Function Duplicate() As GeometryBase
      Return New NurbsCurve(m_degree, m_points.Items, m_knots.Items)
    End Function
  End Class

  Public Class NurbsCurvePointList
    Implements IEnumerable(Of ControlPoint)
    Friend ReadOnly Items As New List(Of ControlPoint)

    Public ReadOnly Property Count As Integer
      Get
        Return Items.Count
      End Get
    End Property

    Default Public Property Item(index As Integer) As ControlPoint
      Get
        Return Items(index)
      End Get
      Set(value As ControlPoint)
        Items(index) = value
      End Set
    End Property

    Public Function SetPoint(index As Integer, point As Point3d) As Boolean
      Items(index) = New ControlPoint With {.Location = point, .Weight = 1}
      Return True
    End Function

    Public Function SetPoint(index As Integer, point As Point3d, weight As Double) As Boolean
      Items(index) = New ControlPoint With {.Location = point, .Weight = weight}
      Return True
    End Function

    Public Function ControlPolygon() As Polyline
      Dim pl As New Polyline(Items.Count)
      For Each c As ControlPoint In Items
        pl.Add(c.Location)
      Next
      Return pl
    End Function

    Public Function GetEnumerator() As IEnumerator(Of ControlPoint) Implements IEnumerable(Of ControlPoint).GetEnumerator
      Return Items.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
      Return Items.GetEnumerator()
    End Function
  End Class

  Public Class NurbsCurveKnotList
    Implements IEnumerable(Of Double)
    Friend ReadOnly Items As New List(Of Double)

    Public ReadOnly Property Count As Integer
      Get
        Return Items.Count
      End Get
    End Property

    Default Public Property Item(index As Integer) As Double
      Get
        Return Items(index)
      End Get
      Set(value As Double)
        Items(index) = value
      End Set
    End Property

    Public Function GetEnumerator() As IEnumerator(Of Double) Implements IEnumerable(Of Double).GetEnumerator
      Return Items.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
      Return Items.GetEnumerator()
    End Function
  End Class
End Namespace
