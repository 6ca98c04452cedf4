Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Xunit

Public Class BrepTests
  Private Shared Function UnitBox(Optional x0 As Double = 0) As Box
    Return New Box(Plane.WorldXY, New Interval(x0, x0 + 1), New Interval(0, 1), New Interval(0, 1))
  End Function

  <Fact>
  Public Sub ScratchCore()
    Dim b As Brep = Brep.CreateFromBox(UnitBox())
    Assert.Equal(6, b.Faces.Count)
    Assert.Equal(12, b.Edges.Count)
    Assert.Equal(8, b.Vertices.Count)
    Assert.True(b.IsSolid)
    Assert.Equal(BrepSolidOrientation.Outward, b.SolidOrientation)
    Dim faces As New List(Of Brep)
    For Each f As BrepFace In b.Faces
      faces.Add(f.DuplicateFace(False))
    Next
    faces(2).Flip()
    Dim j = Brep.JoinBreps(faces, 0.01)
    Assert.Single(j)
    Assert.True(j(0).IsSolid)
    Assert.Equal(BrepSolidOrientation.Outward, j(0).SolidOrientation)
    Dim p = Brep.CreatePlanarBreps(b.Faces(0).OuterLoop.To3dCurve())
    Assert.Single(p)
    Assert.Single(p(0).Edges)
    Dim bb = j(0).GetBoundingBox(True)
    Assert.Equal(1.0, bb.Max.Z, 9)
  End Sub
End Class
