' Merges pairs of neighbouring triangles of an input mesh into quads where the angle and
' diagonal-ratio thresholds allow, and reports how many merges took place. SolveInstance works on
' a copy and measures the change in face count.
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace MeshComponents
  Public Class Component_MeshQuadrangulate
    Inherits GH_Component

#Region " Constructor "
    Public Sub New()
      MyBase.New("Quadrangulate", "Quad", "Quadrangulate as many triangles as possible in a mesh", "Mesh", "Util")
    End Sub
#End Region

#Region " Ovverides "
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MeshQuadrangulate_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.obscure Or GH_Exposure.tertiary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{9266A2BB-918F-4675-9C91-F67D0DD33EAC}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh to quadrangulate", GH_ParamAccess.item)
      pManager.AddNumberParameter("Angle", "A", "Angle threshold. Triangles that exceed this kink-angle will not be merged.", GH_ParamAccess.item, 0.03490658503988659)
      pManager.AddNumberParameter("Ratio", "R", "Ratio threshold. Quads that have a ratio (shortest diagonal/longest diagonal) that exceed the threshold, will not be considered.", GH_ParamAccess.item, 0.875)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Quadrangulated mesh (not all triangles are guaranteed to be converted).", GH_ParamAccess.item)
      pManager.AddIntegerParameter("Count", "N", "Number of triangles that were quadrangulated", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim mesh As Mesh = Nothing
      If Not DA.GetData(0, mesh) Then Return

      Dim angle As Double = 0.0
      If Not DA.GetData(1, angle) Then Return

      Dim ratio As Double = 0.0
      If Not DA.GetData(2, ratio) Then Return

      ' Counted before duplicating; the copy starts with the same face count.
      Dim A0 As Integer = mesh.Faces.Count
      ' The conversion edits faces in place, so it runs on a duplicate and the incoming mesh is
      ' left as it was.
      mesh = mesh.DuplicateMesh()
      mesh.Faces.ConvertTrianglesToQuads(angle, ratio)
      Dim A1 As Integer = mesh.Faces.Count
      ' Each merge replaces two triangles with one quad, so the face count drops by one per merge:
      ' 10 triangles with 3 merges leave 7 faces and N = 3.
      Dim N As Integer = A0 - A1

      DA.SetData(0, mesh)
      DA.SetData(1, N)
    End Sub
#End Region

  End Class
End Namespace
