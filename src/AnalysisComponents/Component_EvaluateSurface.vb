' Evaluates one {uv} parameter on a surface and outputs the point, the normal, the unit U and V
' derivative directions, and a frame. The surface arrives as a Brep, and only its first face is
' evaluated, with the uv input's X and Y used as the u and v parameters. Each output is set only
' when its value is valid, so a bad value leaves that output empty without stopping the others.
' The frame sits at output index 4, which the upgrader relies on when it rewires frame recipients.
Imports System
Imports Grasshopper.Kernel
Imports Rhino.Geometry


Namespace AnalysisComponents
  Public Class Component_EvaluateSurface
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Evaluate Surface", "EvalSrf", "Evaluate local surface properties at a {uv} coordinate.", "Surface", "Analysis")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
      pManager.AddPointParameter("Point", "uv", "{uv} coordinate to evaluate", GH_ParamAccess.item)
      ' Hides the viewport preview of the uv input, since its X and Y are surface parameters
      ' rather than model coordinates.
      pManager.HideParameter(1)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("Point", "P", "Point at {uv}", GH_ParamAccess.item)
      pManager.AddVectorParameter("Normal", "N", "Normal at {uv}", GH_ParamAccess.item)
      pManager.AddVectorParameter("U direction", "U", "U direction at {uv}", GH_ParamAccess.item)
      pManager.AddVectorParameter("V direction", "V", "V direction at {uv}", GH_ParamAccess.item)
      pManager.AddPlaneParameter("Frame", "F", "Frame at {uv}", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)

      Dim srf As Brep = Nothing
      Dim UV As Point3d = Point3d.Unset
      If DA.GetData(0, srf) AndAlso DA.GetData(1, UV) Then

        'normal evaluation
        Dim nrmUV As Vector3d = srf.Faces(0).NormalAt(UV.X, UV.Y)

        'pt and derivatives evaluation
        Dim ptDerivatives() As Vector3d = Nothing
        Dim ptUV As Point3d
        ' With a derivative count of 1, the array holds the first partial derivatives: index 0
        ' along u and index 1 along v. If evaluation fails, the solve ends with an error and no
        ' output is set, not even the normal computed above.
        If Not srf.Faces(0).Evaluate(UV.X, UV.Y, 1, ptUV, ptDerivatives) Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("Surface could not be evaluated at ({0:R},{1:R})", UV.X, UV.Y))
          Return
        End If
        Dim udirUV As Vector3d = ptDerivatives(0)
        Dim vdirUV As Vector3d = ptDerivatives(1)
        ' Unitizing keeps only the direction of each derivative, so a partial of (0,4,0) becomes
        ' (0,1,0).
        udirUV.Unitize()
        vdirUV.Unitize()

        'plane evaluation
        Dim frmUV As Plane
        ' If FrameAt fails, the fallback plane is built from the evaluated point and the normal.
        If Not srf.Faces(0).FrameAt(UV.X, UV.Y, frmUV) Then _
         frmUV = New Plane(ptUV, nrmUV)

        ' Return values
        If ptUV.IsValid Then DA.SetData(0, ptUV)
        If nrmUV.IsValid Then DA.SetData(1, nrmUV)
        If udirUV.IsValid Then DA.SetData(2, udirUV)
        If vdirUV.IsValid Then DA.SetData(3, vdirUV)
        If frmUV.IsValid Then DA.SetData(4, frmUV)

      End If
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.senary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{353B206E-BDE5-4F02-A913-B3B8A977D4B9}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.EvalSurface_24x24
      End Get
    End Property
  End Class
End Namespace
