' Turns each mesh face into a closed boundary polyline, with each ngon treated as one polygon
' instead of its separate faces. It first collects every face that belongs to an ngon, then
' outlines each remaining triangle or quad, and finally outlines each ngon from its boundary
' vertices. Plain faces come first in the output, followed by ngons, so once ngons are present an
' output index no longer matches a face index.
Imports System
Imports System.Collections.Generic
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace MeshComponents
  Public Class Component_MeshFaceBoundaries
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Face Boundaries", "FaceB", _
               "Convert all mesh faces to polylines", _
               "Mesh", "Analysis")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MeshFaceBoundaries_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{0B4AC802-FC4A-4201-9C66-0078B837C1EB}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh for face boundary extraction", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddCurveParameter("Boundaries", "B", "Boundary polylines for each mesh face", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
      Dim m As Mesh = Nothing
      If Not DA.GetData(0, m) Then Exit Sub

      ' Faces owned by an ngon are gathered here so that the face loop can skip them, leaving the
      ' ngon outline to stand for them.
      Dim ngonFaces As HashSet(Of Integer) = New HashSet(Of Integer)()
      For Each ngon In m.Ngons
        For Each faceId In ngon.FaceIndexList()
          ' Face indices come from FaceIndexList as unsigned values and are converted so they can
          ' be compared with the Integer loop index.
          ngonFaces.Add(Convert.ToInt32(faceId))
        Next
      Next

      Dim lines As New List(Of GH_Curve)


      For i As Integer = 0 To m.Faces.Count - 1
        If (ngonFaces.Contains(i)) Then
          Continue For
        End If

        Dim face As MeshFace = m.Faces(i)
        Dim p1 As Point3d = m.Vertices.Point3dAt(face.A)
        Dim p2 As Point3d = m.Vertices.Point3dAt(face.B)
        Dim p3 As Point3d = m.Vertices.Point3dAt(face.C)
        ' D is read for triangles as well, but it is only added to the polyline when the face is a
        ' quad.
        Dim p4 As Point3d = m.Vertices.Point3dAt(face.D)

        ' A capacity of 5 covers three corners, an optional fourth corner and the repeated start
        ' point that closes the loop.
        Dim p As New Polyline(5) From { _
                                       p1, _
                                       p2, _
                                       p3}
        If face.IsQuad Then
          p.Add(p4)
        End If
        ' Repeating the first point closes the polyline. A triangle ends up with 4 points and a
        ' quad with 5.
        p.Add(p1)
        lines.Add(New GH_Curve(New PolylineCurve(p)))
      Next

      For Each ngon In m.Ngons
        Dim p As Polyline = New Polyline()
        ' ngon(i) returns the mesh vertex index of the i-th boundary corner, taken in boundary
        ' order.
        For i As Integer = 0 To ngon.BoundaryVertexCount - 1
          p.Add(m.Vertices.Point3dAt(ngon(i)))
        Next
        ' An ngon with fewer than three boundary points cannot form a closed outline, so it adds
        ' nothing to the output.
        If p.Count > 2 Then
          p.Add(p(0))
          lines.Add(New GH_Curve(New PolylineCurve(p)))
        End If
      Next

      DA.SetDataList(0, lines)
    End Sub
  End Class
End Namespace
