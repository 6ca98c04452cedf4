' Two components remove faces from a mesh: one picks faces with a repeating boolean pattern, the
' other takes face indices directly. Each one reads a mesh and a list, works out which face
' indices to drop, deletes those faces from a duplicate of the input mesh, and outputs that
' duplicate. If either input fails to arrive, SolveInstance exits early and the component produces
' no output.
Imports System
Imports System.Collections.Generic
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry


Namespace MeshComponents
  ''' <summary>
  ''' Chooses faces by laying the boolean pattern over the face list and repeating it until every
  ''' face has a value.
  ''' </summary>
  Public Class Component_MeshCullFaces
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Cull Faces", "CullF", _
               "Cull faces from a mesh", "Mesh", "Util")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MeshFaceCull_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        ' Saved definitions refer to the component by this Guid, so it has to stay fixed.
        Return New Guid("{57EDD208-760A-4f0f-87E6-CA1BBD74133B}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh for face culling", GH_ParamAccess.item)
      ' The pattern is collected as a whole list so that it can be repeated across all faces in a
      ' single solve.
      pManager.AddBooleanParameter("Pattern", "P", "Face culling pattern", GH_ParamAccess.list)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh with all indicated faces removed", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
      Dim m As Mesh = Nothing
      If Not DA.GetData(0, m) Then Exit Sub
      Dim pattern As New List(Of Boolean)
      If Not DA.GetDataList(1, pattern) Then Exit Sub

      'cull faces
      Dim cull As New List(Of Integer)
      ' idx starts at -1 so that the first increment lands on 0. It wraps back to 0 once it passes
      ' the end of the pattern. For example, the pattern {True, False} over 5 faces culls faces 0,
      ' 2 and 4.
      Dim idx As Integer = -1
      For i As Integer = 0 To m.Faces.Count - 1
        idx += 1
        If (idx >= pattern.Count) Then
          idx = 0
        End If
        ' A True value marks face i for removal, so the cull list grows in ascending face order.
        If (pattern(idx)) Then
          cull.Add(i)
        End If
      Next

      ' Deleting from a duplicate leaves the incoming mesh unchanged for any other component that
      ' shares it.
      m = m.DuplicateMesh()
      m.Faces.DeleteFaces(cull)
      DA.SetData(0, m)
    End Sub
  End Class

  ''' <summary>
  ''' Differs from the culling component only in how faces are chosen: the caller supplies face
  ''' indices instead of a pattern.
  ''' </summary>
  Public Class Component_MeshDeleteFaces
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Delete Faces", "DeleteF", _
               "Delete faces from a mesh", "Mesh", "Util")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MeshFaceDelete_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{D0F1311B-8287-4484-B2EA-1475C6770926}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh for face deletion", GH_ParamAccess.item)
      pManager.AddIntegerParameter("Indices", "I", "List of all face indices to delete", GH_ParamAccess.list)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh with all indexed faces removed", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
      Dim m As Mesh = Nothing
      If Not DA.GetData(0, m) Then Exit Sub
      Dim cull As New List(Of Integer)
      ' Indices go to DeleteFaces exactly as received, in their given order.
      If Not DA.GetDataList(1, cull) Then Exit Sub


      ' The input mesh is duplicated here too, so the deletion never touches the mesh that was
      ' passed in.
      m = m.DuplicateMesh()
      m.Faces.DeleteFaces(cull)
      DA.SetData(0, m)
    End Sub
  End Class
End Namespace
