' Stand-in for RhinoCommon (host of Surface Components): BrepFaceList.SplitKinkyFaces, as an extension because BrepFaceList is not Partial.
' Kinks (tangent turns above the angle along the surface's iso-directions, sampled on a 32 x 32 grid) are found but not split:
' the call reports False when a face has one, True when every face is smooth. The compact flag is accepted and ignored.
Imports System.Runtime.CompilerServices

Namespace Rhino.Geometry
  Public Module BrepFaceListKinks
    <Extension>
    Public Function SplitKinkyFaces(faces As BrepFaceList, kinkTolerance As Double, compact As Boolean) As Boolean
      For Each f As BrepFace In faces
        Dim srf As Surface = f.UnderlyingSurface()
        If BrepTessellation.IsAffine(srf) Then Continue For
        Dim du As Interval = srf.Domain(0), dv As Interval = srf.Domain(1)
        Const n As Integer = 32
        For dir As Integer = 0 To 1
          For i As Integer = 0 To n
            For j As Integer = 1 To n - 1
              Dim a As Double = If(dir = 0, du, dv).ParameterAt(j / n), other As Double = If(dir = 0, dv, du).ParameterAt(i / n)
              Dim h As Double = 0.0001 * If(dir = 0, du, dv).Length
              Dim at As Func(Of Double, Point3d) = Function(s) If(dir = 0, srf.PointAt(s, other), srf.PointAt(other, s))
              Dim back As Vector3d = at(a) - at(a - h), fore As Vector3d = at(a + h) - at(a)
              If back.Length < 1.0E-12 OrElse fore.Length < 1.0E-12 Then Continue For
              Dim cosine As Double = back * fore / (back.Length * fore.Length)
              If Math.Acos(Math.Max(-1.0, Math.Min(1.0, cosine))) > kinkTolerance Then Return False
            Next
          Next
        Next
      Next
      Return True
    End Function
  End Module
End Namespace
