' Finds the point on a mesh nearest to a search point and reports it three ways: as a 3D location,
' as the index of the face it lies on, and as a GH_MeshPoint that the Mesh Eval component can take
' as its parameter input. SolveInstance reads the point and the mesh, asks RhinoCommon for a
' MeshPoint and splits that result across the three outputs.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.DocObjects
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace MeshComponents
Public Class Component_MeshClosestPoint
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Mesh Closest Point", "MeshCP", "Finds the closest point on a mesh", "Mesh", "Analysis")
  End Sub

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.MeshClosestPoint_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{A559FEE2-4B76-4370-8042-C7440CD75049}")
    End Get
  End Property

  Public Overrides ReadOnly Property Keywords As IEnumerable(Of String)
    Get
      Return {"CP", "Nearest"}
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
    pManager.AddPointParameter("Point", "P", "Point to search from", GH_ParamAccess.item)
    pManager.AddMeshParameter("Mesh", "M", "Mesh to search for closest point", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
    pManager.AddPointParameter("Point", "P", "Location on mesh closest to search point", GH_ParamAccess.item)
    pManager.AddIntegerParameter("Index", "I", "Face index of closest point", GH_ParamAccess.item)
    Dim mppm As New GH_MeshPointParameter()
    pManager.AddParameter(mppm, "Parameter", "P", "Mesh parameter for closest point", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim point As Point3d = Point3d.Origin
    Dim mesh As Mesh = Nothing
    ' AndAlso means the mesh is only read once the point has been read; if either read fails, the
    ' outputs stay empty.
    If DA.GetData(0, point) AndAlso DA.GetData(1, mesh) Then
      ' A maximum distance of zero places no upper bound on the search, so Nothing here means the
      ' solve failed rather than that the mesh was too far away.
      Dim mp As MeshPoint = mesh.ClosestMeshPoint(point, 0.0)
      If mp Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Closest point could not be solved")
        Return
      End If
      DA.SetData(0, mp.Point)
      DA.SetData(1, mp.FaceIndex)
      DA.SetData(2, New GH_MeshPoint(mp))
    End If
  End Sub
End Class
End Namespace
