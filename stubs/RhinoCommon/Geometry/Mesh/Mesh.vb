' Stand-in for RhinoCommon (host of Surface Components): polygon meshes.
Namespace Rhino.Geometry
  Partial Public MustInherit Class Mesh
    Inherits GeometryBase
    Public Function DuplicateMesh() As Mesh
      Return DirectCast(Duplicate(), Mesh)
    End Function
  End Class

  Public Class MeshPoint
  End Class
End Namespace

Namespace Rhino.Geometry.Intersect
  Public Class MeshIntersectionCache
  End Class
End Namespace
