' Stand-in for Grasshopper (host of Surface Components): GH_Convert's casts to meshes: a mesh as it is, a Brep, surface or box by meshing with the default settings.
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
      If Not conversion.HasFlag(GH_Conversion.Secondary) Then Return False
      Dim brep As Brep = Nothing
      If TypeOf data Is Brep Then
        brep = DirectCast(data, Brep)
      ElseIf TypeOf data Is Surface Then
        brep = DirectCast(data, Surface).ToBrep()
      ElseIf TypeOf data Is Box AndAlso DirectCast(data, Box).IsValid Then
        value = Mesh.CreateFromBox(DirectCast(data, Box), 1, 1, 1)
        Return True
      End If
      If brep Is Nothing Then Return False
      Dim parts As Mesh() = Mesh.CreateFromBrep(brep, MeshingParameters.Default)
      If parts Is Nothing OrElse parts.Length = 0 Then Return False
      value = New Mesh()
      value.Append(parts)
      Return True
    End Function
  End Class
End Namespace
