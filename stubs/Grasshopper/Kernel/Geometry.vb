' Stand-in for Grasshopper (host of Surface Components): the kernel's planar nodes with their convex hull, and the point search tree (a plain list searched in full).
Imports Rhino.Geometry

Namespace Grasshopper.Kernel.Geometry
  ''' <summary>A point in the plane.</summary>
  Public Class Node2
    Public Sub New(x As Double, y As Double)
      Me.x = x
      Me.y = y
    End Sub
    Public Property x As Double
    Public Property y As Double
  End Class

  Public Class Node2List
    Inherits List(Of Node2)

    Public Sub Append(node As Node2)
      Add(node)
    End Sub
  End Class

  Namespace ConvexHull
    Public NotInheritable Class Solver
      Private Sub New()
      End Sub

      ''' <summary>
      ''' The indices of the nodes on the convex hull, counter-clockwise from the lowest-leftmost (monotone chain);
      ''' nodes on a hull edge between two corners are not corners. False when fewer than three nodes span an area.
      ''' </summary>
      Public Shared Function Compute(nodes As Node2List, hull As List(Of Integer)) As Boolean
        hull.Clear()
        Dim order As List(Of Integer) = Enumerable.Range(0, nodes.Count).OrderBy(Function(i) nodes(i).x).ThenBy(Function(i) nodes(i).y).ToList()
        Dim cross = Function(o As Integer, a As Integer, b As Integer) (nodes(a).x - nodes(o).x) * (nodes(b).y - nodes(o).y) - (nodes(a).y - nodes(o).y) * (nodes(b).x - nodes(o).x)
        Dim chain As New List(Of Integer)
        For pass As Integer = 0 To 1
          Dim start As Integer = chain.Count
          For Each i As Integer In order
            While chain.Count >= start + 2 AndAlso cross(chain(chain.Count - 2), chain(chain.Count - 1), i) <= 0
              chain.RemoveAt(chain.Count - 1)
            End While
            chain.Add(i)
          Next
          chain.RemoveAt(chain.Count - 1)
          order.Reverse()
        Next
        If chain.Count < 3 Then Return False
        hull.AddRange(chain)
        Return True
      End Function
    End Class
  End Namespace

  Namespace SpatialTrees
    ''' <summary>Gives the coordinates of an item.</summary>
    Public Delegate Sub Coordinates3d(Of T)(item As T, ByRef x As Double, ByRef y As Double, ByRef z As Double)

    Public NotInheritable Class TreeDelegates
      Private Sub New()
      End Sub

      Public Shared Sub Point3dCoordinates(item As Point3d, ByRef x As Double, ByRef y As Double, ByRef z As Double)
        x = item.X
        y = item.Y
        z = item.Z
      End Sub
    End Class

    ''' <summary>An item found in a tree and the order in which it was added.</summary>
    Public Class Index3d(Of T)
      Public Sub New(item As T, globalIndex As Integer)
        Me.Item = item
        Me.GlobalIndex = globalIndex
      End Sub
      Public ReadOnly Property Item As T
      Public ReadOnly Property GlobalIndex As Integer
    End Class

    ''' <summary>Items with coordinates in a box; the nearest and furthest searches look at every item.</summary>
    Public Class Node3d(Of T)
      Private ReadOnly _coordinates As Coordinates3d(Of T)
      Private ReadOnly _items As New List(Of T)

      Public Sub New(coordinates As Coordinates3d(Of T), box As BoundingBox)
        _coordinates = coordinates
        Me.Box = box
      End Sub

      ''' <summary>The capacity of a leaf only matters to a real tree; it is ignored here.</summary>
      Public Sub New(coordinates As Coordinates3d(Of T), box As BoundingBox, capacity As Integer)
        Me.New(coordinates, box)
      End Sub

      Public ReadOnly Property Box As BoundingBox

      Public Sub Add(item As T)
        _items.Add(item)
      End Sub

      Public Sub AddRange(items As IEnumerable(Of T))
        If items IsNot Nothing Then _items.AddRange(items)
      End Sub

      ''' <summary>A list has no structure to improve.</summary>
      Public Function OptimizeTree() As Node3d(Of T)
        Return Me
      End Function

      Public Function NearestItem(point As Point3d) As Index3d(Of T)
        Return Search(point, -1)
      End Function

      Public Function FurthestItem(point As Point3d) As Index3d(Of T)
        Return Search(point, 1)
      End Function

      ''' <summary>The item whose squared distance times sign is largest; Nothing when there are no items.</summary>
      Private Function Search(point As Point3d, sign As Integer) As Index3d(Of T)
        Dim best As Integer = -1
        Dim bestValue As Double = Double.NegativeInfinity
        For i As Integer = 0 To _items.Count - 1
          Dim x, y, z As Double
          _coordinates(_items(i), x, y, z)
          Dim value As Double = sign * ((x - point.X) ^ 2 + (y - point.Y) ^ 2 + (z - point.Z) ^ 2)
          If value > bestValue Then
            bestValue = value
            best = i
          End If
        Next
        Return If(best < 0, Nothing, New Index3d(Of T)(_items(best), best))
      End Function
    End Class
  End Namespace
End Namespace
