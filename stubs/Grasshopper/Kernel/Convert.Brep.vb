' Stand-in for Grasshopper (host of Surface Components): GH_Convert's casts to Breps and single-face surfaces.
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace Grasshopper.Kernel
  Partial Public Class GH_Convert
    Public Shared Function ToBrep(data As Object, ByRef value As Brep, conversion As GH_Conversion) As Boolean
      data = Unwrap(data)
      If TypeOf data Is Brep AndAlso conversion.HasFlag(GH_Conversion.Primary) Then
        value = DirectCast(data, Brep).DuplicateBrep()
        Return True
      End If
      Return False
    End Function

    ''' <summary>What a surface goo takes: a Brep of one face.</summary>
    Friend Shared Function ToSurfaceBrep(data As Object, ByRef value As Brep) As Boolean
      Return False
    End Function
  End Class
End Namespace
