' Reverses a mesh's vertex normals, face normals or face orientation, each chosen by its own
' Boolean input, with all three on by default. SolveInstance copies the mesh and applies
' RhinoCommon's Mesh.Flip to the copy.
Imports Rhino
Imports Rhino.Display
Imports Rhino.Geometry
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Namespace MeshComponents
Public Class GH_MeshFlip
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Flip Mesh", "FlipM", "Flip the normal vectors of a mesh", "Mesh", "Util")
  End Sub

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.MeshFlip_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{47FBC929-E88A-4A13-882E-DAD84763256D}")
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary Or GH_Exposure.obscure
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
    pManager.AddMeshParameter("Mesh", "M", "Mesh to flip", GH_ParamAccess.item)
    pManager.AddBooleanParameter("Vertex Normals", "Vn", "Flip all vertex normals", GH_ParamAccess.item, True)
    pManager.AddBooleanParameter("Face Normals", "Fn", "Flip all face normals", GH_ParamAccess.item, True)
    pManager.AddBooleanParameter("Face Orientation", "Fo", "Reverse all face orientations", GH_ParamAccess.item, True)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
    pManager.AddMeshParameter("Result", "R", "Flipped mesh", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(access As IGH_DataAccess)
    Dim mesh As Mesh = Nothing
    Dim vnorm As Boolean
    Dim fnorm As Boolean
    Dim forient As Boolean
    ' All four inputs must be read; if any read fails, nothing is output.
    If access.GetData(0, mesh) AndAlso access.GetData(1, vnorm) AndAlso access.GetData(2, fnorm) AndAlso access.GetData(3, forient) Then
      ' Flipping a duplicate keeps the incoming mesh, which other components may share, unchanged.
      mesh = mesh.DuplicateMesh()
      ' The arguments follow Flip's order of vertex normals, face normals, face orientation, so
      ' each Boolean input maps to one of the three reversals.
      mesh.Flip(vnorm, fnorm, forient)
      access.SetData(0, mesh)
    End If
  End Sub
End Class
End Namespace
