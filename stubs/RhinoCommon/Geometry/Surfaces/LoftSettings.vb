' Stand-in for RhinoCommon (host of Surface Components): the loft settings enums that loft options store (the fitting method).
Namespace Rhino.Geometry
  Public Enum LoftSimplify
    None = 0
    Rebuild = 1
    Refit = 2
  End Enum
End Namespace
