' Revolves a profile curve around an axis line through an angle interval given in radians, which
' defaults to a full turn, using RevSurface.Create. The result stays a RevSurface only when the
' profile is planar and lies in a plane containing the axis. Otherwise it is converted to NURBS
' before becoming a Brep with its kinky faces split.
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace SurfaceComponents

  Public Class Component_RevSurface
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Revolution", "RevSrf", "Create a surface of revolution.", "Surface", "Freeform")
    End Sub
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
      pManager.AddCurveParameter("Curve", "P", "Profile curve", GH_ParamAccess.item)
      pManager.AddLineParameter("Axis", "A", "Revolution axis", GH_ParamAccess.item)
      pManager.AddIntervalParameter("Domain", "D", "Angle domain (in radians)", GH_ParamAccess.item, New Interval(0, Math.PI * 2.0))
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
      pManager.AddBrepParameter("Surface", "S", "Brep representing the revolution result.", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim ln As Line = Line.Unset
      Dim pCv As Rhino.Geometry.Curve = Nothing
      Dim dom As Interval = Interval.Unset
      If (Not DA.GetData(0, pCv)) Then Return
      If (Not DA.GetData(1, ln)) Then Return
      If (Not DA.GetData(2, dom)) Then Return
      If (Not ln.IsValid) OrElse (Not dom.IsValid) Then Return

      ' Domain T0 and T1 are the start and end angles; the default of 0 to 2π gives a full
      ' revolution.
      Dim pRs As Surface = RevSurface.Create(pCv, ln, dom.T0, dom.T1)
      If (Not pRs Is Nothing) Then
        Dim convert_to_nurbs As Boolean = False
        If (pCv.IsPlanar()) Then
          ' 2015 12 18 New check on plane of rotation
          Dim plane As New Plane(ln.From, ln.To, pCv.PointAtStart)
          Const check_test_pc As Integer = 100
          ' Samples 101 points at 0%, 1% and so on up to 100% of the curve length, and takes the
          ' first one farther than 0.01 from the finite axis segment; if none qualifies, the
          ' start-point plane is kept.
          For i As Integer = 0 To check_test_pc
            Dim pt As Point3d = pCv.PointAtNormalizedLength(0.01 * i)
            Dim tol As Double = 0.01
            If (ln.DistanceTo(pt, True) > tol) Then
              plane = New Plane(ln.From, ln.To, pt)
              Exit For
            End If
          Next
          ' A planar profile whose plane does not contain the axis, such as one lying
          ' perpendicular to it, leads to a NURBS conversion.
          If (Not pCv.IsInPlane(plane)) Then
            convert_to_nurbs = True
          End If
        Else
          convert_to_nurbs = True
        End If
        If (convert_to_nurbs) Then pRs = pRs.ToNurbsSurface()
        Dim surface_brep As Brep = pRs.ToBrep()
        surface_brep.Faces.SplitKinkyFaces(Rhino.RhinoMath.Clamp(Me.DocumentAngleTolerance, Rhino.RhinoMath.ToRadians(0.1), Rhino.RhinoMath.ToRadians(2)))
        DA.SetData(0, surface_brep)

      End If

    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.senary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{CDEE962F-4202-456b-A1B4-F3ED9AA0DC29}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Revolve_24x24
      End Get
    End Property

  End Class

End Namespace
