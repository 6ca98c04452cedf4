' Stand-in for Grasshopper (host of Surface Components): GH_Convert's casts to meshes.
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace Grasshopper.Kernel
  Partial Public Class GH_Convert
    Public Shared Function ToMesh(data As Object, ByRef value As Mesh, conversion As GH_Conversion) As Boolean
      data = Unwrap(data)
      If TypeOf data Is Mesh AndAlso conversion.HasFlag(GH_Conversion.Primary) Then
        value = DirectCast(data, Mesh).DuplicateMesh()
        Return True
      End If
      Return False
    End Function
  End Class
End Namespace
