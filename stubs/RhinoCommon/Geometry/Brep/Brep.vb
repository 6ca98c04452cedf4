' Stand-in for RhinoCommon (host of Surface Components): boundary representations.
Namespace Rhino.Geometry
  Partial Public MustInherit Class Brep
    Inherits GeometryBase
    Public Function DuplicateBrep() As Brep
      Return DirectCast(Duplicate(), Brep)
    End Function
  End Class

  Partial Public MustInherit Class BrepFace
    Inherits Surface
  End Class

  Public Class AreaMassProperties
  End Class

  Public Class VolumeMassProperties
  End Class
End Namespace
