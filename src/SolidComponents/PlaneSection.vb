' Declares three plane section states, Valid, TooLow and TooHigh, numbered 0 to 2.
Namespace SolidComponents
Public Enum PlaneSection
  Valid
  TooLow
  TooHigh
End Enum
End Namespace
