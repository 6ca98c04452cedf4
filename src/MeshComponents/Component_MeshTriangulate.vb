Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace MeshComponents
  ''' <summary>
  ''' Splits each quad into two triangles and reports how many quads were split.
  ''' </summary>
  Public Class Component_MeshTriangulate
    Inherits GH_Component

#Region " Constructor "
    ''' <summary>
    ''' The last two arguments place the component under the Mesh tab, in the Util panel.
    ''' </summary>
    Public Sub New()
      MyBase.New("Triangulate", "Tri", "Triangulate all quads in a mesh", "Mesh", "Util")
    End Sub
#End Region

#Region " Ovverides "
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.MeshTriangulate_24x24
      End Get
    End Property
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.obscure Or GH_Exposure.tertiary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        ' Grasshopper matches saved definitions to components by this GUID, so changing it stops
        ' existing files from finding this component.
        Return New Guid("{3FBA11D5-B30A-4146-8D80-D591E7A0A287}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh to triangulate", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddMeshParameter("Mesh", "M", "Mesh with only triangle faces", GH_ParamAccess.item)
      pManager.AddIntegerParameter("Count", "N", "Number of quads that were triangulated", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim mesh As Mesh = Nothing
      ' When no mesh arrives, the method returns before setting either output.
      If Not DA.GetData(0, mesh) Then Return

      ' The face count is taken before conversion so that the difference afterwards gives the
      ' number of quads split.
      Dim A0 As Integer = mesh.Faces.Count
      ' Conversion runs on a duplicate, so the mesh object received as input is not modified.
      mesh = mesh.DuplicateMesh()
      ' Each quad becomes two triangles, so the face count grows by one per quad: 10 faces with 4
      ' quads become 14, and N is 4.
      mesh.Faces.ConvertQuadsToTriangles()
      Dim A1 As Integer = mesh.Faces.Count
      ' Triangles already present add nothing, so a mesh with no quads yields 0.
      Dim N As Integer = A1 - A0

      ' Output indices follow the order of registration: 0 is the mesh, 1 the count.
      DA.SetData(0, mesh)
      DA.SetData(1, N)
    End Sub
#End Region

  End Class
End Namespace
