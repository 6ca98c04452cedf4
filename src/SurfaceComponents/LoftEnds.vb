' Declares three loft end choices, Start, Finish and NoEnds, numbered 0 to 2.
Namespace SurfaceComponents
Public Enum LoftEnds
  Start
  Finish
  NoEnds
End Enum
End Namespace
