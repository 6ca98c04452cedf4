' Colours a copy of a mesh by walking its vertices in index order and cycling through the supplied
' colour list. The pattern repeats whenever there are more vertices than colours. An invalid mesh
' or an empty colour list produces no output.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters
Imports Grasshopper.Kernel.Types

Namespace MeshComponents
Public Class Component_MeshColour
  Inherits GH_Component

#Region "Component Construction"
  Public Sub New()
    MyBase.New("Mesh Colours", "MCol", "Assign a repeating colour pattern to a mesh object.",
               "Mesh", "Primitive")
  End Sub

  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
    pManager.AddMeshParameter("Mesh", "M", "Mesh to colour", GH_ParamAccess.item)
    pManager.AddColourParameter("Colours", "C", "Colour pattern", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
    pManager.AddMeshParameter("Mesh", "M", "Coloured mesh", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
    ' Get data
    Dim sm As Rhino.Geometry.Mesh = Nothing : Dim cols As New List(Of GH_Colour)
    If Not DA.GetData(0, sm) Then Return
    If Not DA.GetDataList(1, cols) Then Return

    ' Check data
    If Not sm.IsValid Then Return
    If cols.Count < 1 Then Return

    ' Process data
    Dim nm As Rhino.Geometry.Mesh = sm.DuplicateMesh()
    ' Existing colours are cleared so that Add builds exactly one entry per vertex, in the same
    ' order as the vertices.
    nm.VertexColors.Clear()
    For i As Integer = 0 To sm.Vertices.Count - 1
      ' Wraps the vertex index into the range of the list; with three colours, vertex 4 takes
      ' colour 1.
      Dim iCol As Integer = GH_MathUtil.WrapInteger(i, cols.Count)
      Dim c As GH_Colour = cols(iCol)
      nm.VertexColors.Add(c.Value)
    Next i

    ' Set data
    DA.SetData(0, nm)
  End Sub

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{D2CEDF38-1149-4adc-8DBF-B06571CB5106}")
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure() As GH_Exposure
    Get
      Return GH_Exposure.primary
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.MeshColour_24x24
    End Get
  End Property
#End Region

End Class
End Namespace
