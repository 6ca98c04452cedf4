' Stand-in for RhinoCommon (host of Surface Components): Circle, Sphere, Cone and Cylinder.
Namespace Rhino.Geometry
  Public Structure Circle
    Public Property Plane As Plane
    Public Property Radius As Double

    Public Sub New(plane As Plane, radius As Double)
      Me.Plane = plane : Me.Radius = radius
    End Sub

    ''' <summary>
    ''' The circle through three points: centre at the circumcentre, X towards the first point,
    ''' normal along (b - a) x (c - a). Collinear points leave it invalid.
    ''' </summary>
    Public Sub New(a As Point3d, b As Point3d, c As Point3d)
      Dim u As Vector3d = a - c, v As Vector3d = b - c
      Dim n As Vector3d = Vector3d.CrossProduct(u, v)
      Dim nn As Double = n * n
      If Not (nn > 0.0) Then Return
      Dim center As Point3d = c + Vector3d.CrossProduct((u * u) * v - (v * v) * u, n) / (2.0 * nn)
      Plane = New Plane(center, a - center, Vector3d.CrossProduct(n, a - center))
      Radius = center.DistanceTo(a)
    End Sub

    Public ReadOnly Property Center As Point3d
      Get
        Return Plane.Origin
      End Get
    End Property

    Public ReadOnly Property IsValid As Boolean
      Get
        Return RhinoMath.IsValidDouble(Radius) AndAlso Radius > 0.0 AndAlso Plane.IsValid
      End Get
    End Property

    ''' <summary>Exact: along each world axis the circle reaches Radius * sqrt(1 - n^2) from its centre (n the normal's component).</summary>
    Public ReadOnly Property BoundingBox As BoundingBox
      Get
        Dim n As Vector3d = Plane.ZAxis
        Dim e As New Vector3d(Radius * Math.Sqrt(Math.Max(0, 1 - n.X * n.X)), Radius * Math.Sqrt(Math.Max(0, 1 - n.Y * n.Y)), Radius * Math.Sqrt(Math.Max(0, 1 - n.Z * n.Z)))
        Return New BoundingBox(Center - e, Center + e)
      End Get
    End Property

    ''' <summary>The circle point at the test point's polar angle in the plane (angle 0 for the centre).</summary>
    Public Function ClosestPoint(testPoint As Point3d) As Point3d
      Dim s As Double, t As Double
      Plane.ClosestParameter(testPoint, s, t)
      Dim angle As Double = Math.Atan2(t, s)
      Return Plane.PointAt(Radius * Math.Cos(angle), Radius * Math.Sin(angle))
    End Function
  End Structure

  Public Structure Sphere
    Public Property EquatorialPlane As Plane
    Public Property Radius As Double

    Public Sub New(equatorialPlane As Plane, radius As Double)
      Me.EquatorialPlane = equatorialPlane : Me.Radius = radius
    End Sub

    Public ReadOnly Property Center As Point3d
      Get
        Return EquatorialPlane.Origin
      End Get
    End Property

    Public ReadOnly Property IsValid As Boolean
      Get
        Return RhinoMath.IsValidDouble(Radius) AndAlso Radius > 0.0 AndAlso EquatorialPlane.IsValid
      End Get
    End Property

    ''' <summary>Centre + Radius towards the point (along the plane X when the point is the centre).</summary>
    Public Function ClosestPoint(testPoint As Point3d) As Point3d
      Dim d As Vector3d = testPoint - Center
      If Not d.Unitize() Then d = EquatorialPlane.XAxis
      Return Center + Radius * d
    End Function

    ''' <summary>
    ''' Algebraic least squares: solves 2 c.p + k = |p|^2 for centre c and k = r^2 - |c|^2 over
    ''' all points. Exact for points on a sphere; invalid (unset) for fewer than four points or
    ''' coplanar ones.
    ''' </summary>
    Public Shared Function FitSphereToPoints(points As IEnumerable(Of Point3d)) As Sphere
      Dim failed As New Sphere(Plane.Unset, RhinoMath.UnsetValue)
      Dim a(3, 3) As Double, b(3) As Double, count As Integer = 0
      For Each p As Point3d In points
        Dim row As Double() = {2 * p.X, 2 * p.Y, 2 * p.Z, 1.0}
        Dim rhs As Double = p.X * p.X + p.Y * p.Y + p.Z * p.Z
        For i As Integer = 0 To 3
          For j As Integer = 0 To 3
            a(i, j) += row(i) * row(j)
          Next
          b(i) += row(i) * rhs
        Next
        count += 1
      Next
      If count < 4 Then Return failed
      ' Normal equations by Gauss-Jordan elimination with partial pivoting.
      For col As Integer = 0 To 3
        Dim piv As Integer = col
        For r As Integer = col + 1 To 3
          If Math.Abs(a(r, col)) > Math.Abs(a(piv, col)) Then piv = r
        Next
        If Math.Abs(a(piv, col)) <= 1.0E-12 * Math.Max(1.0, Math.Abs(a(0, 0)) + Math.Abs(a(3, 3))) Then Return failed
        For k As Integer = 0 To 3
          Dim t As Double = a(col, k) : a(col, k) = a(piv, k) : a(piv, k) = t
        Next
        Dim tb As Double = b(col) : b(col) = b(piv) : b(piv) = tb
        For r As Integer = 0 To 3
          If r = col Then Continue For
          Dim f As Double = a(r, col) / a(col, col)
          For k As Integer = col To 3
            a(r, k) -= f * a(col, k)
          Next
          b(r) -= f * b(col)
        Next
      Next
      Dim c As New Point3d(b(0) / a(0, 0), b(1) / a(1, 1), b(2) / a(2, 2))
      Dim r2 As Double = b(3) / a(3, 3) + (c - Point3d.Origin) * (c - Point3d.Origin)
      If Not (r2 > 0.0) Then Return failed
      Dim pl As Plane = Plane.WorldXY
      pl.Origin = c
      Return New Sphere(pl, Math.Sqrt(r2))
    End Function
  End Structure

  ''' <summary>Right circular cone: apex at the plane origin, base circle of Radius at Height along the plane Z.</summary>
  Public Structure Cone
    Public Property Plane As Plane
    Public Property Height As Double
    Public Property Radius As Double

    Public Sub New(plane As Plane, height As Double, radius As Double)
      Me.Plane = plane : Me.Height = height : Me.Radius = radius
    End Sub
  End Structure

  ''' <summary>Right circular cylinder on BasePlane, from Height1 to Height2 along its Z.</summary>
  Public Structure Cylinder
    Public Property BasePlane As Plane
    Public Property Radius As Double
    Public Property Height1 As Double
    Public Property Height2 As Double

    ''' <summary>Standing on the circle, from 0 to height along the circle's normal.</summary>
    Public Sub New(baseCircle As Circle, height As Double)
      BasePlane = baseCircle.Plane : Radius = baseCircle.Radius : Height1 = 0.0 : Height2 = height
    End Sub
  End Structure
End Namespace
