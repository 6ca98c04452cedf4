' Stand-in for RhinoCommon (host of Surface Components): the base class of every piece of geometry.
Namespace Rhino.Geometry
  Partial Public MustInherit Class GeometryBase
    Implements IDisposable

    Public MustOverride Function Duplicate() As GeometryBase
    Public MustOverride Function GetBoundingBox(accurate As Boolean) As BoundingBox
    Public MustOverride Function Transform(xform As Transform) As Boolean

    Public Overridable ReadOnly Property IsValid As Boolean
      Get
        Return True
      End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
  End Class
End Namespace
