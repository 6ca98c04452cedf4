' Builds a conical surface and its tip point from a base plane, radius and height. SolveInstance
' reads and validates all three inputs and outputs nothing if any fails. It then forces the radius
' positive, moves the plane up by the height and flips it before building the cone, so the base
' circle lies on the input plane.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace PrimitiveComponents
Public Class Component_Cone
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Cone", "Cone",
               "Create a conical surface",
               "Surface", "Primitive")
  End Sub


  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddPlaneParameter("Base", "B", "Base plane", GH_ParamAccess.item, Plane.WorldXY)
    pManager.AddNumberParameter("Radius", "R", "Radius at cone base", GH_ParamAccess.item, 0.5)
    pManager.AddNumberParameter("Length", "L", "Cone height", GH_ParamAccess.item, 1.0)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddSurfaceParameter("Cone", "C", "Resulting cone", GH_ParamAccess.item)
    pManager.AddPointParameter("Tip", "T", "Tip of cone", GH_ParamAccess.item)
    ' Hides the preview of the Tip output at index 1, so by default only the cone surface draws.
    pManager.HideParameter(1)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim base_plane As Plane = Plane.Unset
    Dim base_radius As Double = Double.NaN
    Dim height As Double = Double.NaN

    If DA.GetData(0, base_plane) AndAlso
       DA.GetData(1, base_radius) AndAlso
       DA.GetData(2, height) AndAlso
       base_plane.IsValid AndAlso
       Rhino.RhinoMath.IsValidDouble(base_radius) AndAlso
       Rhino.RhinoMath.IsValidDouble(height) Then

      ' The sign of the radius is dropped and zero is floored: R = -2 gives 2, and R = 0 gives
      ' SqrtEpsilon.
      Dim radius As Double = Math.Max(Math.Abs(base_radius), Rhino.RhinoMath.SqrtEpsilon)

      ' Use tip at top of cone (more intuitive to users)...
      Dim h As Double = height

      ' ...but the underlying Cone class uses the circle (bottom of cone)
      ' as the origin and the tip as the height.
      base_plane.Translate(base_plane.ZAxis * h)
      ' With WorldXY and L = 1, the origin moves to z = 1 and the flipped Z points down, so a
      ' circle one unit along the new axis lands back on z = 0. A negative L puts the tip below
      ' the plane.
      base_plane.Flip()
      Dim cone As New Cone(base_plane, h, radius)

      DA.SetData(0, cone.ToRevSurface())
      ' The tip is the cone plane's origin, which after the shift is the base origin plus L along
      ' the input Z axis.
      DA.SetData(1, cone.Plane.Origin)

    End If
  End Sub


  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary Or GH_Exposure.obscure
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{03E331ED-C4D1-4a23-AFA2-F57B87D2043C}")
    End Get
  End Property
  Protected Overrides ReadOnly Property Icon As Bitmap
    Get
      Return My.Resources.ConeAR_24x24
    End Get
  End Property
End Class
End Namespace
