' Stand-in for RhinoCommon (host of Surface Components): the curve base class (every curve evaluates itself through Domain and PointAt) and Rhino.Collections.CurveList.
Namespace Rhino.Geometry
  Partial Public MustInherit Class Curve
    Inherits GeometryBase

    Public MustOverride Property Domain As Interval
    Public MustOverride Function PointAt(t As Double) As Point3d

    Public Function DuplicateCurve() As Curve
      Return DirectCast(Duplicate(), Curve)
    End Function
  End Class
End Namespace

Namespace Rhino.Collections
  Public Class CurveList
    Inherits List(Of Rhino.Geometry.Curve)
  End Class
End Namespace
