' Stand-in for Grasshopper (host of Surface Components): GH_Convert's casts to curves and lines.
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace Grasshopper.Kernel
  Partial Public Class GH_Convert
    Public Shared Function ToCurve(data As Object, ByRef value As Curve, conversion As GH_Conversion) As Boolean
      data = Unwrap(data)
      If TypeOf data Is Curve AndAlso conversion.HasFlag(GH_Conversion.Primary) Then
        value = DirectCast(data, Curve).DuplicateCurve()
        Return True
      End If
      Return False
    End Function
  End Class
End Namespace
