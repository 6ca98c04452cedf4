' Stand-in for RhinoCommon (host of Surface Components): Transform, a 4x4 matrix acting on homogeneous points.
Namespace Rhino.Geometry
  Public Structure Transform
    Public Property M00 As Double
    Public Property M01 As Double
    Public Property M02 As Double
    Public Property M03 As Double
    Public Property M10 As Double
    Public Property M11 As Double
    Public Property M12 As Double
    Public Property M13 As Double
    Public Property M20 As Double
    Public Property M21 As Double
    Public Property M22 As Double
    Public Property M23 As Double
    Public Property M30 As Double
    Public Property M31 As Double
    Public Property M32 As Double
    Public Property M33 As Double

    Public Shared ReadOnly Property Identity As Transform
      Get
        Return FromArray(New Double(,) {{1, 0, 0, 0}, {0, 1, 0, 0}, {0, 0, 1, 0}, {0, 0, 0, 1}})
      End Get
    End Property

    Public Shared Function Translation(motion As Vector3d) As Transform
      Return FromArray(New Double(,) {{1, 0, 0, motion.X}, {0, 1, 0, motion.Y}, {0, 0, 1, motion.Z}, {0, 0, 0, 1}})
    End Function

    ''' <summary>
    ''' Right-handed rotation by angleRadians about the axis through center. Sine and cosine within
    ''' SqrtEpsilon of 0 or 1 are snapped, so quarter turns are exact.
    ''' </summary>
    Public Shared Function Rotation(angleRadians As Double, rotationAxis As Vector3d, rotationCenter As Point3d) As Transform
      Dim s As Double = Math.Sin(angleRadians), c As Double = Math.Cos(angleRadians)
      If Math.Abs(s) >= 1.0 - RhinoMath.SqrtEpsilon AndAlso Math.Abs(c) <= RhinoMath.SqrtEpsilon Then
        c = 0.0 : s = Math.Sign(s)
      ElseIf Math.Abs(c) >= 1.0 - RhinoMath.SqrtEpsilon AndAlso Math.Abs(s) <= RhinoMath.SqrtEpsilon Then
        c = Math.Sign(c) : s = 0.0
      End If
      Dim k As Vector3d = rotationAxis
      If Not k.Unitize() Then Return Identity
      Dim t As Double = 1.0 - c
      Dim r As Double(,) = {
        {t * k.X * k.X + c, t * k.X * k.Y - s * k.Z, t * k.X * k.Z + s * k.Y, 0},
        {t * k.X * k.Y + s * k.Z, t * k.Y * k.Y + c, t * k.Y * k.Z - s * k.X, 0},
        {t * k.X * k.Z - s * k.Y, t * k.Y * k.Z + s * k.X, t * k.Z * k.Z + c, 0},
        {0, 0, 0, 1}}
      Dim cv As Double() = {rotationCenter.X, rotationCenter.Y, rotationCenter.Z}
      For i As Integer = 0 To 2 ' keep the centre fixed: translation = center - R * center
        r(i, 3) = cv(i) - (r(i, 0) * cv(0) + r(i, 1) * cv(1) + r(i, 2) * cv(2))
      Next
      Return FromArray(r)
    End Function

    ''' <summary>Maps plane0 onto plane1: the point at (u,v,w) in plane0 goes to (u,v,w) in plane1.</summary>
    Public Shared Function PlaneToPlane(plane0 As Plane, plane1 As Plane) As Transform
      Dim inv As Transform
      If Not Frame(plane0).TryGetInverse(inv) Then Return Unset()
      Return Frame(plane1) * inv
    End Function

    ''' <summary>
    ''' Change of basis: coordinates (a,b,c) relative to plane0 become the coordinates of the same
    ''' point relative to plane1. ChangeBasis(WorldXY, p) turns world points into p's coordinates.
    ''' </summary>
    Public Shared Function ChangeBasis(plane0 As Plane, plane1 As Plane) As Transform
      Dim inv As Transform
      If Not Frame(plane1).TryGetInverse(inv) Then Return Unset()
      Return inv * Frame(plane0)
    End Function

    ''' <summary>Orthogonal projection onto the plane: P - ((P - O).N) N.</summary>
    Public Shared Function PlanarProjection(plane As Plane) As Transform
      Dim n As Vector3d = plane.ZAxis
      n.Unitize()
      Dim nv As Double() = {n.X, n.Y, n.Z}
      Dim d As Double = (plane.Origin - Point3d.Origin) * n
      Dim m(3, 3) As Double
      For i As Integer = 0 To 2
        For j As Integer = 0 To 2
          m(i, j) = If(i = j, 1.0, 0.0) - nv(i) * nv(j)
        Next
        m(i, 3) = d * nv(i)
      Next
      m(3, 3) = 1.0
      Return FromArray(m)
    End Function

    ''' <summary>Gauss-Jordan inverse with partial pivoting; False when the matrix is singular.</summary>
    Public Function TryGetInverse(ByRef inverseTransform As Transform) As Boolean
      Dim a As Double(,) = ToArray()
      Dim b As Double(,) = Identity.ToArray()
      For col As Integer = 0 To 3
        Dim piv As Integer = col
        For r As Integer = col + 1 To 3
          If Math.Abs(a(r, col)) > Math.Abs(a(piv, col)) Then piv = r
        Next
        If Math.Abs(a(piv, col)) <= 1.0E-300 Then Return False
        For k As Integer = 0 To 3
          Dim t As Double = a(col, k) : a(col, k) = a(piv, k) : a(piv, k) = t
          t = b(col, k) : b(col, k) = b(piv, k) : b(piv, k) = t
        Next
        Dim p As Double = a(col, col)
        For k As Integer = 0 To 3
          a(col, k) /= p : b(col, k) /= p
        Next
        For r As Integer = 0 To 3
          If r = col OrElse a(r, col) = 0.0 Then Continue For
          Dim f As Double = a(r, col)
          For k As Integer = 0 To 3
            a(r, k) -= f * a(col, k) : b(r, k) -= f * b(col, k)
          Next
        Next
      Next
      inverseTransform = FromArray(b)
      Return True
    End Function

    Public Shared Operator *(a As Transform, b As Transform) As Transform
      Dim x As Double(,) = a.ToArray(), y As Double(,) = b.ToArray()
      Dim m(3, 3) As Double
      For i As Integer = 0 To 3
        For j As Integer = 0 To 3
          For k As Integer = 0 To 3
            m(i, j) += x(i, k) * y(k, j)
          Next
        Next
      Next
      Return FromArray(m)
    End Operator

    ''' <summary>The vector moved by the linear part of the matrix.</summary>
    Public Shared Operator *(m As Transform, v As Vector3d) As Vector3d
      Dim r As Vector3d = v
      r.Transform(m)
      Return r
    End Operator

    ''' <summary>Local-to-world matrix of a plane: columns X, Y, Z axes and the origin.</summary>
    Private Shared Function Frame(p As Plane) As Transform
      Return FromArray(New Double(,) {
        {p.XAxis.X, p.YAxis.X, p.ZAxis.X, p.Origin.X},
        {p.XAxis.Y, p.YAxis.Y, p.ZAxis.Y, p.Origin.Y},
        {p.XAxis.Z, p.YAxis.Z, p.ZAxis.Z, p.Origin.Z},
        {0, 0, 0, 1}})
    End Function

    ''' <summary>Every entry UnsetValue: what a failed construction returns.</summary>
    Private Shared Function Unset() As Transform
      Dim m(3, 3) As Double
      For i As Integer = 0 To 3
        For j As Integer = 0 To 3
          m(i, j) = RhinoMath.UnsetValue
        Next
      Next
      Return FromArray(m)
    End Function

    Private Function ToArray() As Double(,)
      Return New Double(,) {{M00, M01, M02, M03}, {M10, M11, M12, M13}, {M20, M21, M22, M23}, {M30, M31, M32, M33}}
    End Function

    Private Shared Function FromArray(m As Double(,)) As Transform
      Return New Transform With {
        .M00 = m(0, 0), .M01 = m(0, 1), .M02 = m(0, 2), .M03 = m(0, 3),
        .M10 = m(1, 0), .M11 = m(1, 1), .M12 = m(1, 2), .M13 = m(1, 3),
        .M20 = m(2, 0), .M21 = m(2, 1), .M22 = m(2, 2), .M23 = m(2, 3),
        .M30 = m(3, 0), .M31 = m(3, 1), .M32 = m(3, 2), .M33 = m(3, 3)}
    End Function
  End Structure
End Namespace
