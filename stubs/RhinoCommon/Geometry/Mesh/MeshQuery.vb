' Stand-in for RhinoCommon (host of Surface Components): mesh queries: closest point, evaluation at a mesh parameter, point inclusion, and the ray-triangle arithmetic they share.
' Quads are taken as the two triangles A-B-C and A-C-D.
Imports System.Drawing

Namespace Rhino.Geometry
  Partial Public Class Mesh
    ''' <summary>The ray parameter where origin + t·dir crosses triangle a-b-c, or NaN.</summary>
    Friend Shared Function RayTriangle(origin As Point3d, dir As Vector3d, a As Point3d, b As Point3d, c As Point3d) As Double
      Dim e1 As Vector3d = b - a, e2 As Vector3d = c - a
      Dim pv As Vector3d = Vector3d.CrossProduct(dir, e2)
      Dim det As Double = e1 * pv
      If Math.Abs(det) < 1.0E-300 Then Return Double.NaN
      Dim tv As Vector3d = origin - a
      Dim u As Double = (tv * pv) / det
      If u < -1.0E-12 OrElse u > 1 + 1.0E-12 Then Return Double.NaN
      Dim qv As Vector3d = Vector3d.CrossProduct(tv, e1)
      Dim v As Double = (dir * qv) / det
      If v < -1.0E-12 OrElse u + v > 1 + 1.0E-12 Then Return Double.NaN
      Return (e2 * qv) / det
    End Function

    ''' <summary>Every triangle of the mesh as three points, with its face index.</summary>
    Friend Iterator Function AllTriangles() As IEnumerable(Of Tuple(Of Integer, Point3d()))
      For i As Integer = 0 To F.Count - 1
        Dim f0 As MeshFace = F(i)
        For Each slots As Integer() In Triangles(i)
          Yield Tuple.Create(i, slots.Select(Function(s) V(Corner(f0, s))).ToArray())
        Next
      Next
    End Function

    ''' <summary>The closest point on the mesh; Nothing when the mesh has no faces or the point is further than maximumDistance (0: no limit).</summary>
    Public Function ClosestMeshPoint(testPoint As Point3d, maximumDistance As Double) As MeshPoint
      Dim best As MeshPoint = Nothing
      Dim bestD As Double = Double.MaxValue
      For i As Integer = 0 To F.Count - 1
        For Each slots As Integer() In Triangles(i)
          Dim w As Double() = Nothing
          Dim q As Point3d = BrepGeometry.ClosestOnTriangle(testPoint, V(Corner(F(i), slots(0))), V(Corner(F(i), slots(1))), V(Corner(F(i), slots(2))), w)
          Dim d As Double = q.DistanceTo(testPoint)
          If d < bestD Then
            bestD = d
            Dim t(3) As Double
            For k As Integer = 0 To 2
              t(slots(k)) += w(k)
            Next
            best = New MeshPoint With {.Mesh = Me, .FaceIndex = i, .Point = q, .T = t}
          End If
        Next
      Next
      If best Is Nothing OrElse (maximumDistance > 0 AndAlso bestD > maximumDistance) Then Return Nothing
      Return best
    End Function

    Public Function ClosestPoint(testPoint As Point3d) As Point3d
      Dim mp As MeshPoint = ClosestMeshPoint(testPoint, 0.0)
      Return If(mp Is Nothing, Point3d.Unset, mp.Point)
    End Function

    ''' <summary>The weighted sum of the face's corners.</summary>
    Public Function PointAt(faceIndex As Integer, t0 As Double, t1 As Double, t2 As Double, t3 As Double) As Point3d
      Dim f0 As MeshFace = F(faceIndex)
      Dim s As Vector3d = New Vector3d(V(f0.A)) * t0 + New Vector3d(V(f0.B)) * t1 + New Vector3d(V(f0.C)) * t2 + New Vector3d(V(f0.D)) * t3
      Return New Point3d(s)
    End Function

    ''' <summary>The weighted sum of the corners' vertex normals, unitized; the face normal when the mesh has no vertex normals.</summary>
    Public Function NormalAt(faceIndex As Integer, t0 As Double, t1 As Double, t2 As Double, t3 As Double) As Vector3d
      If N.Count <> V.Count Then Return FaceNormal(faceIndex)
      Dim f0 As MeshFace = F(faceIndex)
      Dim s As Vector3d = New Vector3d(N(f0.A)) * t0 + New Vector3d(N(f0.B)) * t1 + New Vector3d(N(f0.C)) * t2 + New Vector3d(N(f0.D)) * t3
      s.Unitize()
      Return s
    End Function

    ''' <summary>The weighted blend of the corners' vertex colours; Transparent when the mesh has none.</summary>
    Public Function ColorAt(faceIndex As Integer, t0 As Double, t1 As Double, t2 As Double, t3 As Double) As Color
      If C.Count <> V.Count Then Return Color.Transparent
      Dim f0 As MeshFace = F(faceIndex)
      Dim cs As Color() = {C(f0.A), C(f0.B), C(f0.C), C(f0.D)}
      Dim t As Double() = {t0, t1, t2, t3}
      Dim ch = Function(sel As Func(Of Color, Integer)) CInt(Math.Max(0, Math.Min(255, Math.Round(Enumerable.Range(0, 4).Sum(Function(k) sel(cs(k)) * t(k))))))
      Return Color.FromArgb(ch(Function(x) x.A), ch(Function(x) x.R), ch(Function(x) x.G), ch(Function(x) x.B))
    End Function

    ''' <summary>
    ''' A point within tolerance of the mesh is inside unless strictlyIn. Otherwise rays are cast in three skew directions and
    ''' each counts its crossings; the odd counts win the vote.
    ''' </summary>
    Public Function IsPointInside(point As Point3d, tolerance As Double, strictlyIn As Boolean) As Boolean
      Dim mp As MeshPoint = ClosestMeshPoint(point, 0.0)
      If mp Is Nothing Then Return False
      If mp.Point.DistanceTo(point) <= tolerance Then Return Not strictlyIn
      Dim dirs As Vector3d() = {New Vector3d(0.5773, 0.5774, 0.5775), New Vector3d(-0.3312, 0.8123, -0.4801), New Vector3d(0.7071, -0.1032, -0.6993)}
      Dim odd As Integer = 0
      For Each d As Vector3d In dirs
        Dim hits As New List(Of Double)
        For Each tri In AllTriangles()
          Dim t As Double = RayTriangle(point, d, tri.Item2(0), tri.Item2(1), tri.Item2(2))
          If Not Double.IsNaN(t) AndAlso t > 0 AndAlso Not hits.Any(Function(h) Math.Abs(h - t) < 1.0E-9) Then hits.Add(t)
        Next
        If hits.Count Mod 2 = 1 Then odd += 1
      Next
      Return odd >= 2
    End Function
  End Class

  Partial Public MustInherit Class GeometryBase
    Public Shared Function GeometryReferenceEquals(geometry1 As GeometryBase, geometry2 As GeometryBase) As Boolean
      Return ReferenceEquals(geometry1, geometry2)
    End Function
  End Class
End Namespace
