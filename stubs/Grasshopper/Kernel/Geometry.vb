' Stand-in for Grasshopper (host of Surface Components): the kernel's planar nodes and their convex hull.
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
End Namespace
