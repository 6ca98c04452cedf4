' Builds a rail-revolved surface with NurbsSurface.CreateRailRevolvedSurface from a profile curve,
' a rail curve and an axis line; the Scale input is passed straight through and sets whether the
' profile height is scaled. The resulting NURBS surface is converted to a Brep, and its kinky
' faces are split before output. Missing or invalid inputs, or a null surface, end the solution
' with no output and no message.
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace SurfaceComponents

  Public Class Component_RevRailSurface
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Rail Revolution", "RailRev", "Create a surface of revolution using a sweep rail.", "Surface", "Freeform")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddCurveParameter("Curve", "P", "Profile curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Rail", "R", "Rail curve", GH_ParamAccess.item)
      pManager.AddLineParameter("Axis", "A", "Revolution axis", GH_ParamAccess.item)
      ' Scale is optional and defaults to False, so the component runs with only the profile, rail
      ' and axis connected.
      pManager.AddBooleanParameter("Scale", "S", "Scale height of profile curve", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBrepParameter("Surface", "S", "Brep representing the Rail-Revolve result.", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim ln As Line = Line.Unset
      Dim pProfile As Rhino.Geometry.Curve = Nothing
      Dim pRailCurve As Rhino.Geometry.Curve = Nothing
      Dim scale_curve As Boolean = False
      If (Not DA.GetData(0, pProfile)) Then Return
      If (Not DA.GetData(1, pRailCurve)) Then Return
      If (Not DA.GetData(2, ln)) Then Return
      If (Not DA.GetData(3, scale_curve)) Then Return
      ' Validity is checked before the call, so an unset axis line or an invalid curve never
      ' reaches the surface construction.
      If (Not (pProfile).IsValid) OrElse (Not (pRailCurve).IsValid) OrElse (Not ln.IsValid) Then Return
      Dim pRs As NurbsSurface = NurbsSurface.CreateRailRevolvedSurface(pProfile, pRailCurve, ln, scale_curve)
      If (Not pRs Is Nothing) Then
        Dim surface_brep As Brep = pRs.ToBrep()
        ' Kink splitting uses the document angle tolerance held between 0.1 and 2 degrees, so
        ' creases sharper than that become separate faces.
        surface_brep.Faces.SplitKinkyFaces(Rhino.RhinoMath.Clamp(Me.DocumentAngleTolerance, Rhino.RhinoMath.ToRadians(0.1), Rhino.RhinoMath.ToRadians(2)))
        DA.SetData(0, surface_brep)
      End If

    End Sub
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.RailRevolve_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.senary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{D8D68C35-F869-486d-ADF3-69EE3CC2D501}")
      End Get
    End Property



  End Class

End Namespace
