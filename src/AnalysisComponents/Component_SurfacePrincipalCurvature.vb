' Evaluates the principal curvatures at one {uv} parameter on a surface and outputs a frame, the
' two curvature values and their unit directions. It uses the same domain warning, curvature
' evaluation and frame fallback as the surface curvature component. It then reads index 0 and
' index 1 of the result's Kappa and Direction arrays for the first and second outputs.
Imports System

Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace AnalysisComponents

  Public Class Component_SurfacePrincipalCurvature
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Principal Curvature", "Curvature", "Evaluate the principal curvature of a surface at a {uv} coordinate.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
      pManager.AddPointParameter("Point", "uv", "{uv} coordinate to evaluate", GH_ParamAccess.item)
      pManager.HideParameter(1)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPlaneParameter("Frame", "F", "Surface frame at (uv) coordinate", GH_ParamAccess.item)
      pManager.AddNumberParameter("Maximum", "C¹", "Maximum (absolute) principal curvature", GH_ParamAccess.item)
      pManager.AddNumberParameter("Minimum", "C²", "Minimum (absolute) principal curvature", GH_ParamAccess.item)
      pManager.AddVectorParameter("Max direction", "K¹", "Principal curvature direction corresponding to C¹.", GH_ParamAccess.item)
      pManager.AddVectorParameter("Min direction", "K²", "Principal curvature direction corresponding to C².", GH_ParamAccess.item)
      pManager.HideParameter(0)
    End Sub
    Protected Overrides Sub SolveInstance(access As IGH_DataAccess)

      Dim _surface As Surface = Nothing
      Dim _uv As Point3d = Point3d.Unset
      If access.GetData(0, _surface) AndAlso access.GetData(1, _uv) Then
        ' The 0.00001 tolerance lets parameters a hair outside the domain through without a
        ' warning; larger excursions still evaluate but warn.
        Dim warnUMin As Boolean = _uv.X < _surface.Domain(0).Min - 0.00001
        Dim warnUMax As Boolean = _uv.X > _surface.Domain(0).Max + 0.00001
        Dim warnVMin As Boolean = _uv.Y < _surface.Domain(1).Min - 0.00001
        Dim warnVMax As Boolean = _uv.Y > _surface.Domain(1).Max + 0.00001
        If warnUMin Or warnUMax Or warnVMin Or warnVMax Then AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Domain excludes {uv} parameter. Curvature results may be unpredictable.")

        Dim _result = _surface.CurvatureAt(_uv.X, _uv.Y)
        If _result Is Nothing Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Surface curvature could not be determined")
          Return
        End If

        Dim _frame = Plane.Unset
        ' The plane starts as Plane.Unset, so if FrameAt leaves it untouched the validity check
        ' below replaces it with a plane from the curvature point and normal.
        _surface.FrameAt(_uv.X, _uv.Y, _frame)
        If Not _frame.IsValid Then _frame = New Plane(_result.Point, _result.Normal)

        access.SetData(0, _frame)
        ' Index 0 goes to C¹ and index 1 to C² with no comparison here. Which value is larger in
        ' absolute terms therefore depends on the order CurvatureAt returns them.
        access.SetData(1, _result.Kappa(0))
        access.SetData(2, _result.Kappa(1))

        ' The directions use the same indices as the Kappa values above, so K¹ stays paired with
        ' C¹ and K² with C².
        Dim k1 As Vector3d = _result.Direction(0)
        Dim k2 As Vector3d = _result.Direction(1)
        ' Unitizing gives the direction outputs length 1; for example, (3,4,0) becomes
        ' (0.6,0.8,0).
        k1.Unitize()
        k2.Unitize()
        access.SetData(3, k1)
        access.SetData(4, k2)

      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.senary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{404F75AC-5594-4c48-AD8A-7D0F472BBF8A}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.PrincipalCurvatures_24x24
      End Get
    End Property

  End Class

End Namespace
