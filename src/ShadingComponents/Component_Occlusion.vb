' Counts, for each sample point, how many view directions are blocked by a set of obstruction
' meshes, and records for each sample which directions were blocked. SolveInstance merges the
' obstructions with CreateMasterMesh, reverses and unitizes the rays, then casts one ray per
' sample and direction. CreateMasterMesh is shared with Component_Exposure.
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace ShadingComponents
  Public Class Component_Occlusion
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Occlusion", "Occ", "Solve occlusion for a collection of view rays and obstructions.", "Mesh", "Util")
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.OcclusionSimple_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{1583BD7E-4AB7-4439-B922-D6F8CD63C399}")
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.quinary
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddPointParameter("Samples", "S", "Sample points for occlusion testing", GH_ParamAccess.list)
      pManager.AddMeshParameter("Obstructions", "O", "Obstructing geometry", GH_ParamAccess.list)
      pManager.AddVectorParameter("Rays", "R", "View rays", GH_ParamAccess.list)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddIntegerParameter("Hits", "H", "Number of occluded rays per sample.", GH_ParamAccess.list)
      pManager.AddBooleanParameter("Occlusion", "O", "Occlusion topology for every individual sample.", GH_ParamAccess.tree)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

      'Obstructions
      Dim obs As New List(Of Mesh)
      Call DA.GetDataList(1, obs)
      ' Each required input that arrives empty ends the solve with no outputs set.
      If (obs.Count = 0) Then Return
      Dim mesh As Mesh = CreateMasterMesh(obs)

      'Samples
      Dim pts As New List(Of Point3d)
      Call DA.GetDataList(0, pts)
      If (pts.Count = 0) Then Return

      'Rays
      Dim vex As New List(Of Vector3d)
      Call DA.GetDataList(2, vex)
      If (vex.Count = 0) Then Return

      'Unitize
      For i As Integer = 0 To vex.Count - 1
        Dim v As Vector3d = vex.Item(i)
        ' Unlike Component_Exposure, invalid vectors are not zeroed first; zero vectors are
        ' recorded below as not occluded without casting.
        v.Reverse() : v.Unitize()
        vex.Item(i) = v
      Next

      Dim hits As New List(Of Integer)
      Dim tree As New GH_Structure(Of GH_Boolean)
      Dim tol As Double = GH_Component.DocumentTolerance()

      For i As Integer = 0 To pts.Count - 1
        Dim interim As New List(Of GH_Boolean)
        ' Each sample owns a branch at the parameter's target path plus its index, so branch i
        ' matches sample i.
        Dim path As GH_Path = DA.ParameterTargetPath(1).AppendElement(i)

        If (pts.Item(i).IsValid = False) Then
          hits.Add(0)
          ' An invalid sample still gets a zero hit count and an empty branch, keeping hits and
          ' branches aligned with the samples.
          tree.EnsurePath(path)
        Else
          Dim ec As Integer = 0
          For j As Integer = 0 To vex.Count - 1
            If (vex.Item(j).IsZero = True) Then
              interim.Add(New GH_Boolean(False))
            Else
              ' The origin is offset along the ray itself rather than along a normal, since a
              ' sample point has no normal.
              Dim r As New Ray3d(pts.Item(i) + (vex.Item(j) * tol), vex.Item(j))
              Dim d As Double = Intersection.MeshRay(mesh, r)
              ' A non-negative distance means a hit: with 3 rays and one blocked, the sample gets
              ' a hit count of 1 and a branch holding one True and two False.
              If (d < 0.0) Then
                interim.Add(New GH_Boolean(False))
              Else
                interim.Add(New GH_Boolean(True))
                ec = ec + 1
              End If
            End If
          Next
          hits.Add(ec)
          tree.AppendRange(interim, path)
        End If
      Next

      DA.SetDataList(0, hits)
      DA.SetDataTree(1, tree)

    End Sub

    ''' <summary>
    ''' A single input mesh is returned unchanged. Otherwise Nothing entries are removed from the
    ''' caller's own list and the rest are appended into a new mesh. The result is Nothing for a
    ''' null or empty list, a lone Nothing, or a merge with no vertices.
    ''' </summary>
    Friend Shared Function CreateMasterMesh(ByVal data As List(Of Mesh)) As Mesh
      If (data Is Nothing) Then Return Nothing
      If (data.Count = 0) Then Return Nothing
      If (data.Count = 1) Then
        If (data.Item(0) Is Nothing) Then Return Nothing
        Return data.Item(0)
      End If

      data.RemoveAll(AddressOf Match)
      Dim m As New Mesh
      m.Append(data)
      If (m.Vertices.Count = 0) Then Return Nothing

      Return m
    End Function

    Private Shared Function Match(ByVal obj As Mesh) As Boolean
      Return (obj Is Nothing)
    End Function

  End Class
End Namespace
