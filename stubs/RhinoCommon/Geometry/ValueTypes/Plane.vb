' Stand-in for RhinoCommon (host of Surface Components): Plane (origin and orthonormal frame) and PlaneFitResult.
Namespace Rhino.Geometry
  Public Enum PlaneFitResult
    Success = 0
    Failure = -1
  End Enum

  Public Structure Plane
    Public Property Origin As Point3d
    Public Property XAxis As Vector3d
    Public Property YAxis As Vector3d
    Public Property ZAxis As Vector3d

    ''' <summary>Plane through origin with the given normal; X is a vector perpendicular to it.</summary>
    Public Sub New(origin As Point3d, normal As Vector3d)
      Dim z As Vector3d = normal
      z.Unitize()
      Dim x As Vector3d = PerpendicularTo(z)
      x.Unitize()
      Me.Origin = origin : XAxis = x : ZAxis = z : YAxis = Vector3d.CrossProduct(z, x)
    End Sub

    ''' <summary>Plane from a frame: X along xDirection, Y the part of yDirection square to it.</summary>
    Public Sub New(origin As Point3d, xDirection As Vector3d, yDirection As Vector3d)
      Dim x As Vector3d = xDirection
      x.Unitize()
      Dim y As Vector3d = yDirection - (yDirection * x) * x
      y.Unitize()
      Me.Origin = origin : XAxis = x : YAxis = y : ZAxis = Vector3d.CrossProduct(x, y)
    End Sub

    ''' <summary>Plane through three points: origin first, X towards xPoint, yPoint on the positive Y side.</summary>
    Public Sub New(origin As Point3d, xPoint As Point3d, yPoint As Point3d)
      Dim x As Vector3d = xPoint - origin
      Dim z As Vector3d = Vector3d.CrossProduct(x, yPoint - origin)
      x.Unitize()
      z.Unitize()
      Me.Origin = origin : XAxis = x : ZAxis = z : YAxis = Vector3d.CrossProduct(z, x)
    End Sub

    ''' <summary>A vector square to v, made from two of its components (zero only when v is zero).</summary>
    Private Shared Function PerpendicularTo(v As Vector3d) As Vector3d
      Dim ax As Double = Math.Abs(v.X), ay As Double = Math.Abs(v.Y), az As Double = Math.Abs(v.Z)
      If ay > ax Then
        If az > ay Then Return New Vector3d(0, v.Z, -v.Y)
        If az >= ax Then Return New Vector3d(0, -v.Z, v.Y)
        Return New Vector3d(v.Y, -v.X, 0)
      End If
      If az > ax Then Return New Vector3d(v.Z, 0, -v.X)
      If az > ay Then Return New Vector3d(-v.Z, 0, v.X)
      Return New Vector3d(-v.Y, v.X, 0)
    End Function

    Public Shared ReadOnly Property WorldXY As Plane
      Get
        Return New Plane With {.Origin = Point3d.Origin, .XAxis = Vector3d.XAxis, .YAxis = Vector3d.YAxis, .ZAxis = Vector3d.ZAxis}
      End Get
    End Property

    Public Shared ReadOnly Property Unset As Plane
      Get
        Return New Plane With {.Origin = Point3d.Unset, .XAxis = Vector3d.Unset, .YAxis = Vector3d.Unset, .ZAxis = Vector3d.Unset}
      End Get
    End Property

    Public ReadOnly Property Normal As Vector3d
      Get
        Return ZAxis
      End Get
    End Property

    Public Property OriginZ As Double
      Get
        Return Origin.Z
      End Get
      Set(value As Double)
        Origin = New Point3d(Origin.X, Origin.Y, value)
      End Set
    End Property

    ''' <summary>Valid origin and a right-handed orthonormal frame (to SqrtEpsilon).</summary>
    Public ReadOnly Property IsValid As Boolean
      Get
        If Not (Origin.IsValid AndAlso XAxis.IsValid AndAlso YAxis.IsValid AndAlso ZAxis.IsValid) Then Return False
        Dim tol As Double = RhinoMath.SqrtEpsilon
        If Math.Abs(XAxis.Length - 1) > tol OrElse Math.Abs(YAxis.Length - 1) > tol OrElse Math.Abs(ZAxis.Length - 1) > tol Then Return False
        If Math.Abs(XAxis * YAxis) > tol OrElse Math.Abs(YAxis * ZAxis) > tol OrElse Math.Abs(ZAxis * XAxis) > tol Then Return False
        Return (Vector3d.CrossProduct(XAxis, YAxis) - ZAxis).Length <= tol
      End Get
    End Property

    Public Function PointAt(u As Double, v As Double) As Point3d
      Return Origin + u * XAxis + v * YAxis
    End Function

    Public Function PointAt(u As Double, v As Double, w As Double) As Point3d
      Return Origin + u * XAxis + v * YAxis + w * ZAxis
    End Function

    ''' <summary>The plane coordinates (s, t) of the projection of the point.</summary>
    Public Function ClosestParameter(testPoint As Point3d, ByRef s As Double, ByRef t As Double) As Boolean
      Dim d As Vector3d = testPoint - Origin
      s = d * XAxis
      t = d * YAxis
      Return True
    End Function

    Public Function ClosestPoint(testPoint As Point3d) As Point3d
      Return testPoint - DistanceTo(testPoint) * ZAxis
    End Function

    ''' <summary>Signed distance: negative below the plane (against its normal).</summary>
    Public Function DistanceTo(testPoint As Point3d) As Double
      Return (testPoint - Origin) * ZAxis
    End Function

    ''' <summary>Swaps X and Y and reverses Z.</summary>
    Public Sub Flip()
      Dim x As Vector3d = XAxis
      XAxis = YAxis : YAxis = x : ZAxis = -ZAxis
    End Sub

    Public Function Translate(delta As Vector3d) As Boolean
      If Not delta.IsValid Then Return False
      Origin += delta
      Return True
    End Function

    ''' <summary>Moves the origin and axes by the transform and re-squares the frame (X kept, then Y).</summary>
    Public Function Transform(xform As Transform) As Boolean
      Dim o As Point3d = Origin
      o.Transform(xform)
      Dim ends As Point3d() = {Origin + XAxis, Origin + YAxis}
      For i As Integer = 0 To 1
        ends(i).Transform(xform)
      Next
      Dim result As New Plane(o, ends(0) - o, ends(1) - o)
      Origin = result.Origin : XAxis = result.XAxis : YAxis = result.YAxis : ZAxis = result.ZAxis
      Return IsValid
    End Function

    ''' <summary>
    ''' Least-squares plane: origin at the centroid, normal along the least eigenvector of the
    ''' covariance, X along the largest. Fails for fewer than three points or collinear points.
    ''' </summary>
    Public Shared Function FitPlaneToPoints(points As IEnumerable(Of Point3d), ByRef plane As Plane, ByRef maximumDeviation As Double) As PlaneFitResult
      Dim pts As New List(Of Point3d)(points)
      If pts.Count < 3 Then Return PlaneFitResult.Failure
      Dim c As New Vector3d(0, 0, 0)
      For Each p As Point3d In pts
        c += p - Point3d.Origin
      Next
      c /= pts.Count
      Dim m(2, 2) As Double
      For Each p As Point3d In pts
        Dim d As Double() = {p.X - c.X, p.Y - c.Y, p.Z - c.Z}
        For i As Integer = 0 To 2
          For j As Integer = 0 To 2
            m(i, j) += d(i) * d(j)
          Next
        Next
      Next
      Dim values As Double() = Nothing, vectors As Vector3d() = Nothing
      SymmetricEigen(m, values, vectors)
      ' values are sorted ascending
      If values(1) <= RhinoMath.SqrtEpsilon * Math.Max(values(2), 1.0) Then Return PlaneFitResult.Failure
      Dim z As Vector3d = vectors(0), x As Vector3d = vectors(2)
      plane = New Plane(Point3d.Origin + c, x, Vector3d.CrossProduct(z, x))
      maximumDeviation = 0.0
      For Each p As Point3d In pts
        maximumDeviation = Math.Max(maximumDeviation, Math.Abs(plane.DistanceTo(p)))
      Next
      Return PlaneFitResult.Success
    End Function

    ''' <summary>Jacobi rotations on a symmetric 3x3 matrix; eigenvalues ascending with their unit vectors.</summary>
    Private Shared Sub SymmetricEigen(a As Double(,), ByRef values As Double(), ByRef vectors As Vector3d())
      Dim v(2, 2) As Double
      For i As Integer = 0 To 2
        v(i, i) = 1.0
      Next
      For sweep As Integer = 1 To 50
        Dim off As Double = Math.Abs(a(0, 1)) + Math.Abs(a(0, 2)) + Math.Abs(a(1, 2))
        If off = 0.0 Then Exit For
        For p As Integer = 0 To 1
          For q As Integer = p + 1 To 2
            If a(p, q) = 0.0 Then Continue For
            Dim theta As Double = 0.5 * Math.Atan2(2 * a(p, q), a(q, q) - a(p, p))
            Dim cs As Double = Math.Cos(theta), sn As Double = Math.Sin(theta)
            For k As Integer = 0 To 2 ' columns p, q of a and v
              Dim akp As Double = a(k, p), akq As Double = a(k, q)
              a(k, p) = cs * akp - sn * akq : a(k, q) = sn * akp + cs * akq
              Dim vkp As Double = v(k, p), vkq As Double = v(k, q)
              v(k, p) = cs * vkp - sn * vkq : v(k, q) = sn * vkp + cs * vkq
            Next
            For k As Integer = 0 To 2 ' rows p, q of a
              Dim apk As Double = a(p, k), aqk As Double = a(q, k)
              a(p, k) = cs * apk - sn * aqk : a(q, k) = sn * apk + cs * aqk
            Next
          Next
        Next
      Next
      Dim order As Integer() = {0, 1, 2}
      Dim diag As Double() = {a(0, 0), a(1, 1), a(2, 2)}
      Array.Sort(CType(diag.Clone(), Double()), order)
      values = New Double(2) {}
      vectors = New Vector3d(2) {}
      For i As Integer = 0 To 2
        values(i) = diag(order(i))
        vectors(i) = New Vector3d(v(0, order(i)), v(1, order(i)), v(2, order(i)))
        vectors(i).Unitize()
      Next
    End Sub
  End Structure
End Namespace
