' Holds three intersection components that pass Grasshopper inputs straight to RhinoCommon
' intersection and split routines and return their results. Mesh | Mesh yields the polylines where
' two meshes cross, Mesh | Curve yields the points and face indices where a curve crosses a mesh,
' and Mesh Split cuts a mesh by a list of other meshes. The mesh-to-mesh and split components
' scale the document tolerance by the same RhinoCommon coefficient before calling in. The curve
' component uses the document tolerances only to reduce the curve to a polyline.
Imports Rhino
Imports Rhino.Collections
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Parameters

Namespace MeshComponents
Public Class Component_MeshMeshIntersect
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Mesh | Mesh", "MMX", "Mesh Mesh intersection", "Intersect", "Physical")
  End Sub

  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{21B6A605-9568-4bf8-ACC1-631565D609D7}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.MeshMeshIntersect_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
    pManager.AddMeshParameter("Mesh A", "A", "First mesh", GH_ParamAccess.item)
    pManager.AddMeshParameter("Mesh B", "B", "Second mesh", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
    pManager.AddCurveParameter("Intersections", "X", "Intersection polylines", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim mesh_a As Mesh = Nothing
    Dim mesh_b As Mesh = Nothing
    ' Success is judged by the null test below rather than by what GetData returns, so a missing
    ' input leaves the output empty.
    DA.GetData(0, mesh_a)
    DA.GetData(1, mesh_b)
    If mesh_a IsNot Nothing AndAlso mesh_b IsNot Nothing Then
      ' The document's absolute tolerance is scaled by RhinoCommon's coefficient for mesh
      ' intersections, and the scaled value drives the accurate intersection.
      Dim tolerance As Double = GH_Component.DocumentTolerance()
      tolerance *= Intersection.MeshIntersectionsTolerancesCoefficient
      Dim polylines As Polyline() = Intersection.MeshMeshAccurate(mesh_a, mesh_b, tolerance)
      DA.SetDataList(0, polylines)
    End If
  End Sub

End Class

Public Class Component_MeshCurveIntersect
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Mesh | Curve", "MCX", "Mesh Curve intersection", "Intersect", "Physical")
  End Sub

  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{19632848-4B95-4e5e-9E86-B79B47987A46}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.MeshCurveIntersect_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
    pManager.AddMeshParameter("Mesh", "M", "Mesh to intersect", GH_ParamAccess.item)
    pManager.AddCurveParameter("Curve", "C", "Curve to intersect with", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
    pManager.AddPointParameter("Points", "X", "Intersection points", GH_ParamAccess.list)
    pManager.AddIntegerParameter("Faces", "F", "Intersection face index for each point", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim mesh As Mesh = Nothing
    Dim cur As Curve = Nothing
    DA.GetData(0, mesh)
    DA.GetData(1, cur)
    If mesh IsNot Nothing AndAlso cur IsNot Nothing Then
      Dim crv As PolylineCurve
      Dim pl As Polyline = Nothing
      ' A curve that already is a polyline is used exactly; anything else is sampled into one,
      ' because the intersection routine takes a PolylineCurve.
      If cur.TryGetPolyline(pl) Then
        crv = New PolylineCurve(pl)
      Else
        ' Sampling uses the curve's span count as the main segment count with up to 100
        ' subdivisions each, the document angle tolerance, and the document tolerance for chord
        ' ratio and distance, and it keeps the start point.
        crv = cur.ToPolyline(cur.SpanCount, 100, GH_Component.DocumentAngleTolerance(), GH_Component.DocumentTolerance(), 0.0, GH_Component.DocumentTolerance(), 0.0, 0.0, True)
      End If
      If crv Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve could not be converted to a polyline")
        Return
      End If
      Dim face_indices As Integer() = Nothing
      ' face_indices is filled by the call and lines up with the returned points, so
      ' face_indices(i) is the face hit at points(i).
      Dim points As Point3d() = Intersection.MeshPolyline(mesh, crv, face_indices)
      DA.SetDataList(0, points)
      DA.SetDataList(1, face_indices)
    End If
  End Sub
End Class

Public Class Component_MeshMeshSplit
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Mesh Split", "MSplit", "Mesh Mesh split", "Intersect", "Shape")
  End Sub

  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{AFBF2FE0-4965-48d2-8470-9E991540093B}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
    Get
      Return My.Resources.MeshSplit_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary Or GH_Exposure.obscure
    End Get
  End Property

  Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
    pManager.AddMeshParameter("Mesh", "M", "Mesh to split", GH_ParamAccess.item)
    pManager.AddMeshParameter("Splitters", "S", "Meshes to split with", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
    pManager.AddMeshParameter("Result", "R", "Result of mesh split", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim mesh As Mesh = Nothing
    Dim splitters As New List(Of Mesh)()
    DA.GetData(0, mesh)
    DA.GetDataList(1, splitters)
    If mesh IsNot Nothing Then
      ' With no splitters the input mesh is passed through unchanged as a one-item list.
      If splitters.Count = 0 Then
        DA.SetDataList(0, New Mesh() {mesh})
        Return
      End If

      Dim tol As Double = GH_Component.DocumentTolerance()
      tol *= Intersection.MeshIntersectionsTolerancesCoefficient
      ' Split runs without splitting at coplanar areas, with no text log or progress reporting,
      ' and with no way to cancel.
      Dim result As Mesh() = mesh.[Split](splitters, tol, False, Nothing, System.Threading.CancellationToken.None, Nothing)
      DA.SetDataList(0, result)
    End If
  End Sub
End Class
End Namespace
