' Makes a mesh's face orientations consistent using RhinoCommon's UnifyNormals on a copy, and
' reports how many faces it reversed.
Imports Rhino
Imports Rhino.Display
Imports Rhino.Geometry
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Namespace MeshComponents
Public Class GH_MeshUnify
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Unify Mesh", "UniM", "Unify the normals of a mesh", "Mesh", "Util")
  End Sub

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.MeshUnify_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{CA6A48F4-B681-4989-B0C1-301A2929A84C}")
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary Or GH_Exposure.obscure
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
    pManager.AddMeshParameter("Mesh", "M", "Mesh to unify", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
    pManager.AddMeshParameter("Result", "R", "Unified mesh", GH_ParamAccess.item)
    pManager.AddIntegerParameter("Count", "N", "Number of faces that were flipped", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(access As IGH_DataAccess)
    Dim mesh As Mesh = Nothing
    ' Without a mesh, neither output is set.
    If access.GetData(0, mesh) Then
      ' The copy leaves the incoming mesh, which other components may share, unaltered.
      mesh = mesh.DuplicateMesh()
      ' UnifyNormals returns the number of faces it reversed, and that number is passed on as
      ' Count.
      Dim flip_count As Integer = mesh.UnifyNormals()
      ' Normals are recomputed afterwards so that they agree with the faces' new orientation.
      mesh.Normals.ComputeNormals()
      access.SetData(0, mesh)
      access.SetData(1, flip_count)
    End If
  End Sub
End Class
End Namespace
