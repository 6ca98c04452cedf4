' Computes the Gaussian and mean curvature of a surface at one {uv} parameter, plus a frame there.
' A parameter outside the surface domain only raises a warning, and evaluation still runs. If
' curvature cannot be determined, the solve ends with an error and no outputs.
Imports System

Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace AnalysisComponents

  Public Class Component_SurfaceCurvature
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Surface Curvature", "Curvature", "Evaluate the surface curvature at a {uv} coordinate.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
      pManager.AddPointParameter("Point", "uv", "{uv} coordinate to evaluate", GH_ParamAccess.item)
      pManager.HideParameter(1)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPlaneParameter("Frame", "F", "Surface frame at {uv} coordinate", GH_ParamAccess.item)
      pManager.AddNumberParameter("Gaussian", "G", "Gaussian curvature", GH_ParamAccess.item)
      pManager.AddNumberParameter("Mean", "M", "Mean curvature", GH_ParamAccess.item)
      ' Hides the frame output's preview.
      pManager.HideParameter(0)
    End Sub
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

      Dim _surface As Surface = Nothing
      Dim _uv As Point3d = Point3d.Unset
      If DA.GetData(0, _surface) AndAlso DA.GetData(1, _uv) Then
        ' Each domain bound gets a 0.00001 tolerance. With a u domain of 0 to 1, u = 1.000005
        ' passes silently, while u = 1.0001 raises the warning.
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
        ' The return value of FrameAt is ignored; validity is checked on the plane instead. The
        ' plane starts as Plane.Unset, so a plane left untouched fails the check.
        _surface.FrameAt(_uv.X, _uv.Y, _frame)
        ' The fallback frame uses the curvature point as origin and the curvature normal as its Z
        ' axis.
        If Not _frame.IsValid Then _frame = New Plane(_result.Point, _result.Normal)

        DA.SetData(0, _frame)
        DA.SetData(1, _result.Gaussian)
        ' Gaussian and mean values are passed through as CurvatureAt reports them, with no
        ' rescaling.
        DA.SetData(2, _result.Mean)
      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.senary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{4139F3A3-CF93-4fc0-B5E0-18A3ACD0B003}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.Curvature_24x24
      End Get
    End Property

  End Class

End Namespace
