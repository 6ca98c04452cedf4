' Computes, for every vertex of a shape mesh, how much energy reaches it from a set of ray
' directions, with the shape and any extra meshes acting as blockers. SolveInstance merges the
' blockers through Component_Occlusion.CreateMasterMesh and turns each light direction into a unit
' vector pointing back toward its source. It then casts one ray per vertex and direction. Each
' unblocked ray adds its energy, optionally scaled by a Lambert factor, and the per-vertex sums
' are output along with their minimum and maximum as a range.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect

Namespace ShadingComponents
  Public Class Component_Exposure
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the Component_Exposure class.
    ''' </summary>
    Public Sub New()
      MyBase.New("Exposure", "Exposure", "Solve mesh exposure for a collection of energy rays and obstructions.", "Mesh", "Util")
    End Sub

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.OcclusionAdvanced_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{A78E3FBC-D199-4bd9-8DF0-FC4C2743EB31}")
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.quinary
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddMeshParameter("Shape", "S", "Mesh for exposure solution", GH_ParamAccess.item)
      pManager.AddMeshParameter("Obstructions", "O", "Optional additional obstructing geometry", GH_ParamAccess.list)
      pManager.AddVectorParameter("Rays", "R", "Light ray directions", GH_ParamAccess.list)
      pManager.AddNumberParameter("Energy", "E", "Optional Energy values for each ray", GH_ParamAccess.list)
      pManager.AddBooleanParameter("Lambert", "L", "If true, Lambertian shading will be applied,", GH_ParamAccess.item, False)
      pManager(1).Optional = True
      pManager(3).Optional = True
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddNumberParameter("Exposure", "E", "Combined exposure for every individual mesh vertex.", GH_ParamAccess.list)
      pManager.AddIntervalParameter("Range", "R", "Exposure Range for the entire mesh.", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)

      'Input mesh
      Dim m As Rhino.Geometry.Mesh = Nothing
      ' Without a shape only the range output is set, to 0 to 0; the exposure list is left unset.
      Call DA.GetData(0, m) : If (m Is Nothing) Then DA.SetData(1, New Interval(0.0, 0.0)) : Return

      'Obstructions
      Dim obs As New List(Of Mesh)
      ' The shape goes into the list before the optional obstructions are fetched into it, and the
      ' whole list is then merged into one mesh for ray testing.
      obs.Add(m)
      Call DA.GetDataList(1, obs)

      'Master Mesh
      Dim mesh As Mesh = Component_Occlusion.CreateMasterMesh(obs)

      'Use Lambert option
      Dim lambert As Boolean = False
      Call DA.GetData(4, lambert)

      'Vectors
      Dim vex As New List(Of Vector3d)
      Call DA.GetDataList(2, vex)
      If (vex.Count = 0) Then DA.SetData(1, New Interval(0.0, 0.0)) : Return

      'Exposure
      Dim nrg As New List(Of Double)
      Call DA.GetDataList(3, nrg)
      If (nrg.Count <> 0) Then
        ' Energies must pair one to one with rays. On a mismatch an error is reported and the list
        ' is emptied, so the fallback below weights every ray 1.0: for example, 3 rays with 2
        ' energies gives weights 1, 1, 1.
        If (nrg.Count <> vex.Count) Then
          Call AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "You need to supply the same number of exposure values and rays")
          nrg.Clear()
        End If
      End If

      If (nrg.Count = 0) Then
        For i As Integer = 0 To vex.Count - 1
          nrg.Add(1.0)
        Next
      End If

      'Unitize
      For i As Integer = 0 To vex.Count - 1
        Dim v As Vector3d = vex.Item(i)
        ' Invalid directions become zero vectors, which the vertex loop skips. Valid ones are
        ' flipped to point from the surface toward the light, so a light direction of (0, 0, -5)
        ' becomes (0, 0, 1).
        If (v.IsValid = False) Then
          v = Vector3d.Zero
        Else
          v.Reverse() : v.Unitize()
        End If
        vex.Item(i) = v
      Next

      Dim exp As New List(Of Double)
      Dim min_sum As Double = Double.MaxValue
      Dim max_sum As Double = Double.MinValue
      Dim tol As Double = GH_Component.DocumentTolerance()

      For i As Integer = 0 To m.Vertices.Count - 1
        Dim vex_sum As Double = 0.0
        Dim pt As Point3d = m.Vertices.Point3dAt(i)
        Dim n As New Vector3d(m.Normals.Item(i))
        For j As Integer = 0 To vex.Count - 1
          Dim v As Vector3d = vex.Item(j)
          If (v.IsZero = False) Then
            ' The origin is lifted off the vertex along its normal by the document tolerance so
            ' the faces at the vertex are not hit at distance zero.
            Dim r As New Ray3d(pt + (n * tol), v)
            Dim d As Double = Intersection.MeshRay(mesh, r)
            ' MeshRay returns a negative value when nothing is hit, so only unobstructed
            ' directions contribute.
            If (d < 0.0) Then
              Dim lamb_fac As Double = 1.0
              If (lambert = True) Then
                ' For a unit-length normal this is the cosine of the angle to the ray: a ray 60
                ' degrees off the normal gives 0.5, and a ray from behind gives a negative factor
                ' that subtracts energy.
                lamb_fac = v * n
              End If
              vex_sum = vex_sum + (lamb_fac * nrg.Item(j))
            End If
          End If
        Next
        exp.Add(vex_sum)
        min_sum = Math.Min(min_sum, vex_sum)
        max_sum = Math.Max(max_sum, vex_sum)
      Next

      DA.SetDataList(0, exp)
      ' min_sum stays at Double.MaxValue only when the shape has no vertices. The range then falls back
      ' to 0 to 0.
      If (min_sum = Double.MaxValue) Then
        DA.SetData(1, New Interval(0.0, 0.0))
      Else
        DA.SetData(1, New Interval(min_sum, max_sum))
      End If

    End Sub

  End Class
End Namespace
