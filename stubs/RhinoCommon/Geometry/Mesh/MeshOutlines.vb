' Stand-in for RhinoCommon (host of Surface Components): the outlines of a mesh seen along a plane's normal, the union (by Clipper2) of its faces projected onto the plane.
Imports Clipper2Lib

Namespace Rhino.Geometry
  Partial Public Class Mesh
    ''' <summary>Closed polylines in the plane around the mesh's shadow: outer outlines run counter-clockwise about the plane's normal, holes clockwise.</summary>
    Public Function GetOutlines(plane As Plane) As Polyline()
      Dim subject As New PathsD()
      For Each tri In AllTriangles()
        Dim path As New PathD()
        For Each p As Point3d In tri.Item2
          Dim u, v As Double
          plane.ClosestParameter(p, u, v)
          path.Add(New PointD(u, v))
        Next
        If Clipper.Area(path) < 0 Then path.Reverse()
        If Clipper.Area(path) > 0 Then subject.Add(path)
      Next
      Dim result As New List(Of Polyline)
      For Each path As PathD In Clipper.Union(subject, New PathsD(), FillRule.NonZero, 8)
        Dim pl As New Polyline()
        For Each q As PointD In path
          pl.Add(plane.PointAt(q.x, q.y))
        Next
        If pl.Count < 3 Then Continue For
        pl.Add(pl(0))
        result.Add(pl)
      Next
      Return result.ToArray()
    End Function
  End Class
End Namespace
