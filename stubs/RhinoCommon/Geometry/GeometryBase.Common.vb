' Stand-in for RhinoCommon (host of Surface Components): geometry is a common object, as every wrapped native object is.
Namespace Rhino.Geometry
  Partial Public MustInherit Class GeometryBase
    Inherits Rhino.Runtime.CommonObject
  End Class
End Namespace
