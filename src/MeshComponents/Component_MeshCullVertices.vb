' Two components remove vertices from a mesh: one takes vertex indices, the other chooses vertices
' with a repeating boolean pattern. Both read a mesh, a list and a Shrink flag, then pass the
' chosen indices and the flag to the vertex list's Remove method on a duplicate of the mesh. Faces
' built on removed vertices are affected through that call; by its input description, Shrink lets
' such quads become triangles where possible. A missing mesh or list stops the solve with no
' output.
Imports System
Imports System.Collections.Generic
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry


Namespace MeshComponents
  ''' <summary>
  ''' Removes the vertices whose indices are supplied directly, using the same Remove call as the
  ''' culling component that follows.
  ''' </summary>
  Public Class Component_MeshDeleteVertices
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Delete Vertices", "DeleteV", _
               "Delete vertices from a mesh", "Mesh", "Util")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MeshVertexDelete_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{23D715F7-4BC6-4e69-B76D-7C04CA2EBF5F}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh for vertex deletion", GH_ParamAccess.item)
      pManager.AddIntegerParameter("Indices", "I", "List of all vertex indices to delete", GH_ParamAccess.list)
      ' Shrink has a default of True, so the input is optional and GetData still succeeds when it
      ' is left unconnected.
      pManager.AddBooleanParameter("Shrink", "S", "Shrink quads, if true, quads will become triangles if possible", GH_ParamAccess.item, True)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh with all indexed vertices removed", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
      Dim m As Mesh = Nothing
      If Not DA.GetData(0, m) Then Exit Sub
      Dim cull As New List(Of Integer)
      If Not DA.GetDataList(1, cull) Then Exit Sub
      Dim shrink As Boolean
      ' Because of the registered default, this check normally passes even when nothing is wired
      ' into Shrink.
      If Not DA.GetData(2, shrink) Then Exit Sub


      ' The duplicate keeps the original vertex order, so the supplied indices still refer to the
      ' same vertices.
      m = m.DuplicateMesh()
      ' The shrink flag goes unchanged into Remove, which handles faces that used the deleted
      ' vertices.
      m.Vertices.Remove(cull, shrink)
      DA.SetData(0, m)


    End Sub
  End Class

  ''' <summary>
  ''' Picks vertices by repeating the boolean pattern over the vertex list, then removes them
  ''' exactly as the index-based component does.
  ''' </summary>
  Public Class Component_MeshCullVertices
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Cull Vertices", "CullV", _
               "Cull vertices from a mesh", "Mesh", "Util")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MeshVertexCull_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{9D50BF9B-46BC-403a-9EC9-1052F51DD6B6}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh for vertex culling", GH_ParamAccess.item)
      pManager.AddBooleanParameter("Pattern", "P", "Vertex culling pattern", GH_ParamAccess.list)
      pManager.AddBooleanParameter("Shrink", "S", "Shrink quads, if true, quads will become triangles if possible", GH_ParamAccess.item, True)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh with all indicated vertices removed", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
      Dim m As Mesh = Nothing
      If Not DA.GetData(0, m) Then Exit Sub

      Dim pattern As New List(Of Boolean)
      If Not DA.GetDataList(1, pattern) Then Exit Sub
      Dim shrink As Boolean
      If Not DA.GetData(2, shrink) Then Exit Sub

      'cull vertices
      Dim cull As New List(Of Integer)
      ' As in face culling, idx starts at -1 and wraps to 0 past the end of the pattern. For
      ' example, the pattern {False, False, True} over 7 vertices culls vertices 2 and 5.
      Dim idx As Integer = -1
      For i As Integer = 0 To m.Vertices.Count - 1
        idx += 1
        If (idx >= pattern.Count) Then
          idx = 0
        End If
        If (pattern(idx)) Then
          cull.Add(i)
        End If
      Next
      ' The index list is built from the input mesh before it is duplicated; this works because
      ' the duplicate keeps the same vertex numbering.
      m = m.DuplicateMesh()
      m.Vertices.Remove(cull, shrink)
      DA.SetData(0, m)
    End Sub
  End Class

End Namespace
