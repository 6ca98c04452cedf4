' Splits one input mesh into four parallel lists: vertex points, faces, vertex colours and
' normals. SolveInstance does all the work in one pass once the mesh is read. Each output slot
' index it writes matches the order in which RegisterOutputParams registers the outputs.
Imports System
Imports System.Collections.Generic
Imports Rhino
Imports Rhino.Geometry
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace MeshComponents
Public Class Component_DeconstructMesh
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Deconstruct Mesh", "DeMesh", "Deconstruct a mesh into its component parts.", "Mesh", "Analysis")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
    pManager.AddMeshParameter("Mesh", "M", "Base mesh", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
    pManager.AddPointParameter("Vertices", "V", "Mesh vertices", GH_ParamAccess.list)
    pManager.Register_MeshFaceParam("Faces", "F", "Mesh faces", GH_ParamAccess.list)
    pManager.AddColourParameter("Colours", "C", "Mesh vertex colours", GH_ParamAccess.list)
    pManager.AddVectorParameter("Normals", "N", "Mesh normals", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim mesh As Mesh = Nothing
    ' Nothing is written when no mesh arrives, so every output stays empty.
    If DA.GetData(0, mesh) Then
      Dim points As New List(Of GH_Point)(mesh.Vertices.Count)
      ' Vertices are copied to a Point3d array first and then wrapped one by one, with the list
      ' sized up front from the vertex count.
      Dim pts() As Point3d = mesh.Vertices.ToPoint3dArray()
      For i As Integer = 0 To pts.Length - 1
        points.Add(New GH_Point(pts(i)))
      Next
      DA.SetDataList(0, points)

      Dim faces As New List(Of GH_MeshFace)(mesh.Faces.Count)
      For i As Integer = 0 To mesh.Faces.Count - 1
        faces.Add(New GH_MeshFace(mesh.Faces.GetFace(i)))
      Next
      DA.SetDataList(1, faces)

      ' Colours are only written when the mesh carries them, so an uncoloured mesh gives an empty
      ' Colours output.
      If mesh.VertexColors.Count > 0 Then
        Dim colours As New List(Of GH_Colour)(mesh.VertexColors.Count)
        For i As Integer = 0 To mesh.VertexColors.Count - 1
          colours.Add(New GH_Colour(mesh.VertexColors(i)))
        Next
        DA.SetDataList(2, colours)
      End If

      ' Normals are computed on the mesh itself when none are stored, so the Normals output is
      ' still filled for such meshes.
      If mesh.Normals.Count = 0 Then
        mesh.Normals.ComputeNormals()
      End If
      Dim normals As New List(Of GH_Vector)(mesh.Normals.Count)
      For n As Integer = 0 To mesh.Normals.Count - 1
        normals.Add(New GH_Vector(CType(mesh.Normals(n), Vector3d)))
      Next n
      DA.SetDataList(3, normals)
    End If
  End Sub

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.primary
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{BA2D8F57-0738-42b4-B5A5-FE4D853517EB}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.MeshComponents_24x24
    End Get
  End Property
End Class
End Namespace
