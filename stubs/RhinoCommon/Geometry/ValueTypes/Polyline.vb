' Stand-in for RhinoCommon (host of Surface Components): Polyline (a list of points) and Rhino.Collections.Point3dList.
Namespace Rhino.Geometry
  Public Class Polyline
    Inherits List(Of Point3d)

    Public Sub New()
    End Sub

    Public Sub New(initialCapacity As Integer)
      MyBase.New(initialCapacity)
    End Sub

    ''' <summary>At least three segments and the last point on the first (within ZeroTolerance).</summary>
    Public ReadOnly Property IsClosed As Boolean
      Get
        Return Count >= 4 AndAlso Me(0).DistanceTo(Me(Count - 1)) <= RhinoMath.ZeroTolerance
      End Get
    End Property

    Public ReadOnly Property SegmentCount As Integer
      Get
        Return Math.Max(Count - 1, 0)
      End Get
    End Property

    Public Function Transform(xform As Transform) As Boolean
      For i As Integer = 0 To Count - 1
        Dim p As Point3d = Me(i)
        p.Transform(xform)
        Me(i) = p
      Next
      Return True
    End Function

    ''' <summary>
    ''' Removes, one at a time, the vertex lying nearest to the segment joining its neighbours while
    ''' that distance is within tolerance (on a closed polyline the start vertex too). Returns the
    ''' number of vertices removed.
    ''' </summary>
    Public Function ReduceSegments(tolerance As Double) As Integer
      Dim removed As Integer = 0
      Do
        Dim closed As Boolean = IsClosed
        Dim n As Integer = If(closed, Count - 1, Count)
        If n < If(closed, 4, 3) Then Exit Do
        Dim best As Integer = -1, bestDistance As Double = tolerance
        For i As Integer = If(closed, 0, 1) To If(closed, n - 1, n - 2)
          Dim d As Double = New Line(Me((i - 1 + n) Mod n), Me((i + 1) Mod n)).DistanceTo(Me(i), True)
          If d <= bestDistance Then best = i : bestDistance = d
        Next
        If best < 0 Then Exit Do
        RemoveAt(best)
        If closed AndAlso best = 0 Then Me(Count - 1) = Me(0)
        removed += 1
      Loop
      Return removed
    End Function

    ''' <summary>
    ''' Ear-clipping triangulation of a closed polyline, flattened onto the plane of its Newell
    ''' normal. Faces index the polyline's vertices. Nothing when open or when no ear can be cut.
    ''' </summary>
    Public Function TriangulateClosedPolyline() As MeshFace()
      If Not IsClosed Then Return Nothing
      Dim n As Integer = Count - 1
      Dim normal As New Vector3d(0, 0, 0)
      For i As Integer = 0 To n - 1
        normal += Vector3d.CrossProduct(Me(i) - Point3d.Origin, Me(i + 1) - Point3d.Origin)
      Next
      Dim frame As New Plane(Me(0), normal)
      If Not frame.IsValid Then Return Nothing
      Dim u(n - 1) As Double, v(n - 1) As Double
      For i As Integer = 0 To n - 1
        frame.ClosestParameter(Me(i), u(i), v(i))
      Next
      ' Twice the signed area of triangle (a, b, c) in plane coordinates; positive when anticlockwise.
      Dim cross = Function(a As Integer, b As Integer, c As Integer) (u(b) - u(a)) * (v(c) - v(a)) - (v(b) - v(a)) * (u(c) - u(a))
      Dim ring As New List(Of Integer)(Enumerable.Range(0, n))
      Dim faces As New List(Of MeshFace)
      While ring.Count > 3
        Dim cut As Boolean = False
        For k As Integer = 0 To ring.Count - 1
          Dim a As Integer = ring((k - 1 + ring.Count) Mod ring.Count), b As Integer = ring(k), c As Integer = ring((k + 1) Mod ring.Count)
          If cross(a, b, c) <= 0 Then Continue For ' reflex or flat corner
          Dim inside As Boolean = False
          For Each p As Integer In ring
            If p <> a AndAlso p <> b AndAlso p <> c AndAlso cross(a, b, p) >= 0 AndAlso cross(b, c, p) >= 0 AndAlso cross(c, a, p) >= 0 Then
              inside = True
              Exit For
            End If
          Next
          If inside Then Continue For
          faces.Add(New MeshFace(a, b, c))
          ring.RemoveAt(k)
          cut = True
          Exit For
        Next
        If Not cut Then Return Nothing
      End While
      faces.Add(New MeshFace(ring(0), ring(1), ring(2)))
      Return faces.ToArray()
    End Function
  End Class
End Namespace

Namespace Rhino.Collections
  Public Class Point3dList
    Inherits List(Of Rhino.Geometry.Point3d)
  End Class
End Namespace
