' Stand-in for RhinoCommon (host of Surface Components): MeshIntersectionCache as IDisposable, so a contour can hold one in a Using block; it keeps nothing, so disposing frees nothing.
Namespace Rhino.Geometry.Intersect
  Partial Public Class MeshIntersectionCache
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
  End Class
End Namespace
