' Stand-in for Grasshopper (host of Surface Components): the point tree of Grasshopper.Kernel.Geometry.SpatialTrees, searched item by item.
Imports Rhino.Geometry

Namespace Grasshopper.Kernel.Geometry.SpatialTrees
  Public Delegate Function Coordinates3d(Of T)(item As T) As Point3d

  Public NotInheritable Class TreeDelegates
    Private Sub New()
    End Sub
    Public Shared Function Point3dCoordinates(item As Point3d) As Point3d
      Return item
    End Function
  End Class

  ''' <summary>An item in a tree with the index it was added under.</summary>
  Public Class Index3d(Of T)
    Public Sub New(item As T, globalIndex As Integer)
      Me.Item = item : Me.GlobalIndex = globalIndex
    End Sub
    Public ReadOnly Property Item As T
    Public ReadOnly Property GlobalIndex As Integer
  End Class

  ''' <summary>Items within a box; nearest and furthest items are found by distance from each item's coordinates.</summary>
  Public Class Node3d(Of T)
    Private ReadOnly _coordinates As Coordinates3d(Of T)
    Private ReadOnly _items As New List(Of Index3d(Of T))

    Public Sub New(coordinates As Coordinates3d(Of T), box As BoundingBox)
      _coordinates = coordinates
      Me.Box = box
    End Sub

    Public ReadOnly Property Box As BoundingBox

    Public Sub Add(item As T)
      _items.Add(New Index3d(Of T)(item, _items.Count))
    End Sub

    ''' <summary>The same items; the search needs no rebalancing.</summary>
    Public Function OptimizeTree() As Node3d(Of T)
      Return Me
    End Function

    ''' <summary>The item closest to the point (the first added wins ties), or Nothing when empty.</summary>
    Public Function NearestItem(point As Point3d) As Index3d(Of T)
      Return _items.OrderBy(Function(x) _coordinates(x.Item).DistanceTo(point)).FirstOrDefault()
    End Function

    ''' <summary>The item furthest from the point (the first added wins ties), or Nothing when empty.</summary>
    Public Function FurthestItem(point As Point3d) As Index3d(Of T)
      Return _items.OrderByDescending(Function(x) _coordinates(x.Item).DistanceTo(point)).FirstOrDefault()
    End Function
  End Class
End Namespace
