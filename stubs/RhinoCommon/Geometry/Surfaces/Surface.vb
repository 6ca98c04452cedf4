' Stand-in for RhinoCommon (host of Surface Components): the surface base class. Every surface evaluates itself through Domain and PointAt.
Namespace Rhino.Geometry
  Partial Public MustInherit Class Surface
    Inherits GeometryBase

    Public MustOverride Function Domain(direction As Integer) As Interval
    Public MustOverride Function PointAt(u As Double, v As Double) As Point3d

    Public Function DuplicateSurface() As Surface
      Return DirectCast(Duplicate(), Surface)
    End Function
  End Class

  Partial Public MustInherit Class PlaneSurface
    Inherits Surface
  End Class

  Partial Public MustInherit Class Extrusion
    Inherits Surface
  End Class

  Public Enum LoftType
    Normal = 0
    Loose = 1
    Tight = 2
    Straight = 3
    Developable = 4
    Uniform = 5
  End Enum
End Namespace
