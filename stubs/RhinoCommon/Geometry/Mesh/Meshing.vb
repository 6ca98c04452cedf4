' Stand-in for RhinoCommon (host of Surface Components): MeshingParameters and the mesh makers (plane grids, boxes, Breps and surfaces).
' Brep faces are cut into triangles by the Brep's face tessellation (trims exact), split into sqrt(GridMinCount) divisions
' of the domain each way (GridMaxCount caps it); MaximumEdgeLength, when set, raises the divisions of curved faces until
' no edge is longer. Planar faces keep their fewest triangles whatever the settings, with the points their curved
' neighbours have along a shared edge. JaggedSeams, RefineGrid, SimplePlanes,
' GridAngle, GridAspectRatio, MinimumEdgeLength and the tolerances are kept but not honoured.
Namespace Rhino.Geometry
  Public Class MeshingParameters
    Implements IDisposable
    Public Property JaggedSeams As Boolean
    Public Property RefineGrid As Boolean = True
    Public Property SimplePlanes As Boolean
    Public Property GridAspectRatio As Double = 6.0
    Public Property GridAngle As Double = RhinoMath.ToRadians(20.0)
    Public Property GridMinCount As Integer = 16
    Public Property GridMaxCount As Integer
    Public Property MaximumEdgeLength As Double
    Public Property MinimumEdgeLength As Double = 0.0001
    Public Property Tolerance As Double
    Public Property MinimumTolerance As Double
    Public Property RelativeTolerance As Double

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

    Public Function Duplicate() As MeshingParameters
      Return DirectCast(MemberwiseClone(), MeshingParameters)
    End Function

    Public Shared ReadOnly Property [Default] As MeshingParameters
      Get
        Return New MeshingParameters()
      End Get
    End Property

    ''' <summary>Coarse: few quads, jagged seams.</summary>
    Public Shared ReadOnly Property FastRenderMesh As MeshingParameters
      Get
        Return New MeshingParameters() With {.JaggedSeams = True, .RefineGrid = False, .SimplePlanes = True, .GridMinCount = 16, .GridAngle = 0.0, .GridAspectRatio = 0.0}
      End Get
    End Property

    ''' <summary>Fine: many quads, refined.</summary>
    Public Shared ReadOnly Property QualityRenderMesh As MeshingParameters
      Get
        Return New MeshingParameters() With {.GridMinCount = 64, .GridAngle = RhinoMath.ToRadians(20.0), .GridAspectRatio = 6.0, .RefineGrid = True}
      End Get
    End Property

    Public Shared ReadOnly Property Minimal As MeshingParameters
      Get
        Return New MeshingParameters() With {.JaggedSeams = True, .RefineGrid = False, .SimplePlanes = True, .GridMinCount = 1}
      End Get
    End Property
  End Class

  Partial Public Class Mesh
    ''' <summary>A grid of xCount by yCount quads over the plane's intervals; vertices row by row along x, normals along the plane's z.</summary>
    Public Shared Function CreateFromPlane(plane As Plane, xInterval As Interval, yInterval As Interval, xCount As Integer, yCount As Integer) As Mesh
      Dim m As New Mesh()
      For j As Integer = 0 To yCount
        For i As Integer = 0 To xCount
          m.Vertices.Add(plane.PointAt(xInterval.ParameterAt(i / xCount), yInterval.ParameterAt(j / yCount)))
          m.Normals.Add(plane.ZAxis)
        Next
      Next
      For j As Integer = 0 To yCount - 1
        For i As Integer = 0 To xCount - 1
          Dim a As Integer = j * (xCount + 1) + i
          m.Faces.AddFace(a, a + 1, a + xCount + 2, a + xCount + 1)
        Next
      Next
      Return m
    End Function

    ''' <summary>
    ''' One mesh per face of the Brep, its triangles wound as the face's normal points, vertex normals from the triangles.
    ''' Every curved face is cut by one division count, the least that meets MaximumEdgeLength on all of them; the faces
    ''' are stitched (BrepTessellation.StitchedFaces), so faces that share an edge share its points (a planar cap's rim and
    ''' its wall's alike) and no triangle is left collapsed at a pole, and a vertex within a rounding distance of an earlier
    ''' one takes its place, so those points become shared vertices.
    ''' </summary>
    Public Shared Function CreateFromBrep(brep As Brep, meshingParameters As MeshingParameters) As Mesh()
      If brep Is Nothing Then Return Nothing
      Dim mp As MeshingParameters = If(meshingParameters, New MeshingParameters())
      Dim n As Integer = Math.Max(1, CInt(Math.Ceiling(Math.Sqrt(Math.Max(1, mp.GridMinCount)))))
      If mp.GridMaxCount > 0 Then n = Math.Max(1, Math.Min(n, CInt(Math.Floor(Math.Sqrt(mp.GridMaxCount)))))
      Dim divisions As Integer = n
      For Each face As BrepFace In brep.Faces
        If mp.MaximumEdgeLength <= 0 Then Exit For
        Dim m As Mesh = FaceMesh(face, divisions)
        While mp.MaximumEdgeLength > 0 AndAlso divisions < 256
          Dim longest As Double = Enumerable.Range(0, m.TopologyEdges.Count).Select(Function(e) m.TopologyEdges.EdgeLine(e).Length).DefaultIfEmpty(0).Max()
          If longest <= mp.MaximumEdgeLength Then Exit While
          Dim more As Integer = Math.Min(256, CInt(Math.Ceiling(divisions * longest / mp.MaximumEdgeLength)))
          Dim finer As Mesh = FaceMesh(face, more)
          If finer.Faces.Count = m.Faces.Count Then Exit While
          m = finer : divisions = more
        End While
      Next
      Dim result As List(Of Mesh) = BrepTessellation.StitchedFaces(brep, divisions).Select(Function(t) FaceMesh(t)).Where(Function(m) m.Faces.Count > 0).ToList()
      Dim tol As Double = RhinoMath.SqrtEpsilon * (1 + brep.GetBoundingBox(False).Diagonal.Length)
      Dim all = result.SelectMany(Function(m) Enumerable.Range(0, m.V.Count).Select(Function(i) (m, i))).OrderBy(Function(x) x.m.V(x.i).X).ToList()
      For k As Integer = 0 To all.Count - 1
        Dim p As Point3d = all(k).m.V(all(k).i)
        For j As Integer = k - 1 To 0 Step -1
          Dim q As Point3d = all(j).m.V(all(j).i)
          If p.X - q.X > 2 * tol Then Exit For
          If p.DistanceTo(q) <= tol Then all(k).m.V(all(k).i) = q : Exit For
        Next
      Next
      result.ForEach(Sub(m) m.Touch())
      Return result.ToArray()
    End Function

    Private Shared Function FaceMesh(face As BrepFace, divisions As Integer) As Mesh
      Return FaceMesh(BrepTessellation.FaceTriangles(face, divisions))
    End Function

    Private Shared Function FaceMesh(t As FaceTessellation) As Mesh
      Dim m As New Mesh()
      m.V.AddRange(t.Points)
      For Each tri As Integer() In t.Triangles
        m.F.Add(New MeshFace(tri(0), tri(1), tri(2)))
      Next
      m.Touch()
      m.CullUnusedVertices()
      m.Normals.ComputeNormals()
      Return m
    End Function

    ''' <summary>The surface's Brep meshed, its face meshes joined.</summary>
    Public Shared Function CreateFromSurface(surface As Surface, meshingParameters As MeshingParameters) As Mesh
      Dim parts As Mesh() = CreateFromBrep(surface.ToBrep(), meshingParameters)
      If parts Is Nothing OrElse parts.Length = 0 Then Return Nothing
      Dim m As New Mesh()
      m.Append(parts)
      Return m
    End Function

    ''' <summary>Each side of the box as a grid of quads facing out; the sides keep their own vertices.</summary>
    Public Shared Function CreateFromBox(box As Box, xCount As Integer, yCount As Integer, zCount As Integer) As Mesh
      Dim m As New Mesh()
      Dim counts As Integer() = {xCount, yCount, zCount}
      Dim corners As Point3d() = box.GetCorners()
      ' Sides as (origin corner, u-end corner, v-end corner, u count, v count), ordered so u x v points out.
      Dim sides As Integer()() = {({0, 3, 1, 1, 0}), ({4, 5, 7, 0, 1}), ({0, 1, 4, 0, 2}), ({1, 2, 5, 1, 2}), ({2, 3, 6, 0, 2}), ({3, 0, 7, 1, 2})}
      For Each s As Integer() In sides
        Dim o As Point3d = corners(s(0))
        Dim du As Vector3d = corners(s(1)) - o, dv As Vector3d = corners(s(2)) - o
        Dim nu As Integer = Math.Max(1, counts(s(3))), nv As Integer = Math.Max(1, counts(s(4)))
        Dim side As New Mesh()
        For j As Integer = 0 To nv
          For i As Integer = 0 To nu
            side.Vertices.Add(o + du * (i / nu) + dv * (j / nv))
          Next
        Next
        For j As Integer = 0 To nv - 1
          For i As Integer = 0 To nu - 1
            Dim a As Integer = j * (nu + 1) + i
            side.Faces.AddFace(a, a + 1, a + nu + 2, a + nu + 1)
          Next
        Next
        m.Append(side)
      Next
      m.Normals.ComputeNormals()
      Return m
    End Function
  End Class
End Namespace
