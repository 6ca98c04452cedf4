' Stand-in for RhinoCommon (host of Surface Components): Brep.CreateFromBox from eight corners (bottom four, then top four), a solid of six planar faces.
Namespace Rhino.Geometry
  Partial Public Class Brep
    Public Shared Function CreateFromBox(corners As IEnumerable(Of Point3d)) As Brep
      If corners Is Nothing Then Return Nothing
      Dim c As Point3d() = corners.ToArray()
      If c.Length <> 8 Then Return Nothing
      Dim quads As Integer()() = {New Integer() {0, 3, 2, 1}, New Integer() {4, 5, 6, 7}, New Integer() {0, 1, 5, 4}, New Integer() {1, 2, 6, 5}, New Integer() {2, 3, 7, 6}, New Integer() {3, 0, 4, 7}}
      Dim polys As New List(Of Point3d())
      For Each q As Integer() In quads
        polys.Add({c(q(0)), c(q(1)), c(q(2)), c(q(3))})
      Next
      ' Wound so the faces point out, whichever way round the corners go.
      If BspCsg.Volume(polys) < 0 Then
        For Each p As Point3d() In polys
          Array.Reverse(p)
        Next
      End If
      Return BrepOpsCore.FromPolygons(polys)
    End Function
  End Class
End Namespace
