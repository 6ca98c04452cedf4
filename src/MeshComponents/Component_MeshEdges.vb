' Sorts a mesh's topology edges by how many faces meet at each one and outputs them as three line
' lists: one face, two faces, or three or more. Edges that lie inside an ngon are skipped, so an
' ngon counts as a single face and its internal edges show up in no output. An edge with no
' connected faces adds a warning and goes into none of the lists.
Imports System
Imports System.Collections.Generic
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace MeshComponents

  Public Class Component_MeshEdges
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Mesh Edges", "MEdges", _
               "Get all the edges of a mesh", _
               "Mesh", "Analysis")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MeshEdges_24x24
      End Get
    End Property

    ''' <summary>
    ''' Primary exposure places this component in the first group of its panel section.
    ''' </summary>
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{2B9BF01D-5FE5-464c-B0B3-B469EB5F2EFB}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh for edge extraction", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddLineParameter("Naked Edges", "E1", "Edges with valence 1 (a single adjacent face)", GH_ParamAccess.list)
      pManager.AddLineParameter("Interior Edges", "E2", "Edges with valence 2 (two adjacent faces)", GH_ParamAccess.list)
      pManager.AddLineParameter("Non-Manifold Edges", "E3", "Edges with valence 3 or higher", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As Kernel.IGH_DataAccess)
      Dim m As Mesh = Nothing

      If Not DA.GetData(0, m) Then Exit Sub

      Dim naked As New List(Of GH_Line)
      Dim interiorValence2 As New List(Of GH_Line)
      Dim interiorValenceMany As New List(Of GH_Line)

      ' Edges are visited in topology-edge index order, so each output list keeps that order.
      For i As Integer = 0 To m.TopologyEdges.Count - 1
        ' Edges interior to an ngon are skipped before they are classified, so they cannot count
        ' as interior edges.
        If (m.TopologyEdges.IsNgonInterior(i)) Then
          Continue For
        End If
        Dim line As Line = m.TopologyEdges.EdgeLine(i)
        ' The number of connected faces is the valence that decides which output list receives the
        ' edge.
        Dim faces As Integer() = m.TopologyEdges.GetConnectedFaces(i)
        Select Case faces.Length
          Case 0
            ' A warning is added for each isolated edge found, and that edge is left out of every
            ' list.
            AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "An isolated edge was found in this mesh")
          Case 1
            naked.Add(New GH_Line(line))
          Case 2
            interiorValence2.Add(New GH_Line(line))
          ' Any edge shared by three or more faces lands here as non-manifold.
          Case Else
            interiorValenceMany.Add(New GH_Line(line))
        End Select
      Next

      ' Outputs are set in the same order as registered: naked, interior, then non-manifold.
      DA.SetDataList(0, naked)
      DA.SetDataList(1, interiorValence2)
      DA.SetDataList(2, interiorValenceMany)
    End Sub
  End Class

End Namespace
