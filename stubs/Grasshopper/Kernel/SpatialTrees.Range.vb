' Stand-in for Grasshopper (host of Surface Components): the point tree's bulk add and its leaf capacity (a list has no leaves, so the capacity is ignored).
Imports Rhino.Geometry

Namespace Grasshopper.Kernel.Geometry.SpatialTrees
  Partial Public Class Node3d(Of T)
    Public Sub New(coordinates As Coordinates3d(Of T), box As BoundingBox, capacity As Integer)
      Me.New(coordinates, box)
    End Sub

    Public Sub AddRange(items As IEnumerable(Of T))
      If items Is Nothing Then Return
      For Each item As T In items
        Add(item)
      Next
    End Sub
  End Class
End Namespace
