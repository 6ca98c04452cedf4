' Calculates the two principal osculating circles of a surface at one {uv} parameter, taking the
' point and both circles from a single CurvatureAt result. Parameters outside the domain warn but
' are still evaluated. Where a circle is not valid, that output instead gets a 10-unit line
' through the surface point along the matching principal direction. Each curve output therefore
' carries either a Circle or a Line.
Imports System

Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace AnalysisComponents
  Public Class Component_SurfaceOsculatingCircles
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Osculating Circles", "Osc", "Calculate the principal osculating circles of a surface at a {uv} coordinate.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
      pManager.AddPointParameter("Point", "uv", "{uv} coordinate to evaluate", GH_ParamAccess.item)
      pManager.HideParameter(1)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("Point", "P", "Surface point at {uv} coordinate", GH_ParamAccess.item)
      pManager.AddCurveParameter("First circle", "C1", "First osculating circle", GH_ParamAccess.item)
      pManager.AddCurveParameter("Second circle", "C2", "Second osculating circle", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

      Dim _surface As Surface = Nothing
      Dim _uv As Point3d = Point3d.Unset
      If DA.GetData(0, _surface) AndAlso DA.GetData(1, _uv) Then
        ' The 0.00001 tolerance on each bound means values just past the domain edge, such as v =
        ' -0.000005 on a 0 to 1 domain, do not warn.
        Dim warnUMin As Boolean = _uv.X < _surface.Domain(0).Min - 0.00001
        Dim warnUMax As Boolean = _uv.X > _surface.Domain(0).Max + 0.00001
        Dim warnVMin As Boolean = _uv.Y < _surface.Domain(1).Min - 0.00001
        Dim warnVMax As Boolean = _uv.Y > _surface.Domain(1).Max + 0.00001
        If warnUMin Or warnUMax Or warnVMin Or warnVMax Then AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Domain excludes {uv} parameter. Curvature results may be unpredictable.")

        Dim _result = _surface.CurvatureAt(_uv.X, _uv.Y)
        ' Without a curvature result there is neither a point nor any directions to fall back on,
        ' so nothing is output.
        If _result Is Nothing Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Surface curvature could not be determined")
          Return
        End If

        ' The point is set before the circles, so it is output even when neither circle is valid.
        DA.SetData(0, _result.Point)

        Dim c1 = _result.OsculatingCircle(0)
        Dim c2 = _result.OsculatingCircle(1)

        ' Example: with the point at (0,0,0) and direction (0,2,0), the unitized direction (0,1,0)
        ' times 5 gives a line from (0,-5,0) to (0,5,0). The line is 10 units long whatever the
        ' original direction's length.
        If Not c1.IsValid Then
          Dim dir As Vector3d = _result.Direction(0)
          dir.Unitize()
          DA.SetData(1, New Line(_result.Point - (dir * 5.0), _result.Point + (dir * 5.0)))
        Else
          DA.SetData(1, c1)
        End If

        ' The same fallback applies to the second principal direction, index 1 of the curvature
        ' result.
        If Not c2.IsValid Then
          Dim dir As Vector3d = _result.Direction(1)
          dir.Unitize()
          DA.SetData(2, New Line(_result.Point - (dir * 5.0), _result.Point + (dir * 5.0)))
        Else
          DA.SetData(2, c2)
        End If

      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        ' The flags are combined with Or, so the component is placed in the senary section and
        ' also carries the obscure flag.
        Return GH_Exposure.senary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{B799B7C0-76DF-4bdb-B3CC-401B1D021AA5}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.OsculatingCircles_24x24
      End Get
    End Property
  End Class
End Namespace
