' Stand-in for RhinoCommon (host of Surface Components): the members the surface makers' components read on shared
' types: GeometryBase.Translate and BrepEdge.TrimCount.
Namespace Rhino.Geometry
  Partial Public MustInherit Class GeometryBase
    Public Function Translate(translationVector As Vector3d) As Boolean
      Return Transform(Rhino.Geometry.Transform.Translation(translationVector))
    End Function
  End Class

  Partial Public Class BrepEdge
    Public ReadOnly Property TrimCount As Integer
      Get
        Return TrimList.Count
      End Get
    End Property
  End Class
End Namespace
