' Declares three loft simplification modes, None, Rebuild and Refit, numbered 0 to 2.
Namespace SurfaceComponents
Public Enum LoftSimplify
  None
  Rebuild
  Refit
End Enum
End Namespace
