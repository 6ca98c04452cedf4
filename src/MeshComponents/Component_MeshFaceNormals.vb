' Outputs a center point and a normal vector for every mesh face. The center is the plain average
' of the face's three or four corners. Normals come from the mesh's face normal list, which is
' recomputed first whenever its count does not match the face count. Both lists are filled in face
' order, so their entries pair up by index.
Imports System
Imports System.Collections.Generic
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry


Namespace MeshComponents
  Public Class Component_MeshFaceNormals
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Face Normals", "FaceN", _
               "Extract the normals and center points of all faces in a mesh", _
               "Mesh", "Analysis")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MeshFaceNormal_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{CB4CA22C-3419-4962-A078-AD4FF7F1F929}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh for normal and center point extraction", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("Centers", "C", "Center-points of all faces", GH_ParamAccess.list)
      pManager.AddVectorParameter("Normals", "N", "Normal vectors for all faces", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
      Dim m As Mesh = Nothing
      If Not DA.GetData(0, m) Then Exit Sub

      Dim centers As New List(Of GH_Point)
      Dim normals As New List(Of GH_Vector)

      For i As Integer = 0 To m.Faces.Count - 1
        Dim face As MeshFace = m.Faces(i)

        ' Triangles average three corners, while every other face is handled as a quad that
        ' averages all four.
        If (face.IsTriangle) Then
          Dim p1 As Point3d = m.Vertices.Point3dAt(face.A)
          Dim p2 As Point3d = m.Vertices.Point3dAt(face.B)
          Dim p3 As Point3d = m.Vertices.Point3dAt(face.C)
          ' Triangle centroid example: the corners (0,0,0), (3,0,0) and (0,3,0) give the center
          ' (1,1,0).
          Dim x As Double = (p1.X + p2.X + p3.X) / 3
          Dim y As Double = (p1.Y + p2.Y + p3.Y) / 3
          Dim z As Double = (p1.Z + p2.Z + p3.Z) / 3
          centers.Add(New GH_Point(New Point3d(x, y, z)))
        Else
          Dim p1 As Point3d = m.Vertices.Point3dAt(face.A)
          Dim p2 As Point3d = m.Vertices.Point3dAt(face.B)
          Dim p3 As Point3d = m.Vertices.Point3dAt(face.C)
          Dim p4 As Point3d = m.Vertices.Point3dAt(face.D)
          ' For a quad the center is the vertex average, not an area-weighted centroid. For
          ' example, the square (0,0), (2,0), (2,2), (0,2) gives (1,1).
          Dim x As Double = (p1.X + p2.X + p3.X + p4.X) / 4
          Dim y As Double = (p1.Y + p2.Y + p3.Y + p4.Y) / 4
          Dim z As Double = (p1.Z + p2.Z + p3.Z + p4.Z) / 4
          centers.Add(New GH_Point(New Point3d(x, y, z)))
        End If
      Next

      'make sure we have face normals
      If (m.FaceNormals.Count <> m.Faces.Count) Then
        m.FaceNormals.ComputeFaceNormals()
      End If

      'retrieve the face normals
      For i As Integer = 0 To m.FaceNormals.Count - 1
        normals.Add(New GH_Vector(m.FaceNormals(i)))
      Next

      DA.SetDataList(0, centers)
      DA.SetDataList(1, normals)
    End Sub
  End Class
End Namespace
