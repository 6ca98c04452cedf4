' Older cone component, hidden from the toolbar, that takes a plane, radius and height. It clamps
' the radius and height to a small positive floor and applies the same shift-and-flip of the base
' plane as the current cone component. It outputs the Cone value itself rather than a revolved
' surface.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace PrimitiveComponents
Public Class Component_Cone_OBSOLETE
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Cone [OBSOLETE]", "Cone",
               "This component is obsolete and has been replaced by another Cone component.",
               "Surface", "Primitive")
  End Sub
  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddPlaneParameter("Base", "B", "Base plane of cone", GH_ParamAccess.item)
    pManager.AddNumberParameter("Radius", "R", "Radius at cone base", GH_ParamAccess.item, 0.5)
    pManager.AddNumberParameter("Length", "L", "Length override", GH_ParamAccess.item, 1.0)
  End Sub
  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddSurfaceParameter("Cone", "C", "The 3D cone", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim base_plane As Plane = Plane.Unset
    Dim r As Double = Double.NaN
    Dim h As Double = Double.NaN

    If DA.GetData(0, base_plane) AndAlso
       DA.GetData(1, r) AndAlso
       DA.GetData(2, h) AndAlso
       Rhino.RhinoMath.IsValidDouble(r) AndAlso
       Rhino.RhinoMath.IsValidDouble(h) Then

      ' The radius is not made absolute first, so r = -2 is raised to the floor rather than turned
      ' into 2.
      r = Math.Max(r, 4.94E-322)
      ' Only heights inside the floor are replaced, and always with the positive floor; h = -3
      ' stays -3.
      If Math.Abs(h) < 4.94E-322 Then h = 4.94E-322

      base_plane.Translate(base_plane.ZAxis * h)
      base_plane.Flip()
      Dim cone As New Cone(base_plane, h, r)
      ' The Cone struct itself is written to the surface output, with no ToRevSurface conversion.
      DA.SetData(0, cone)
    End If
  End Sub

  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{22E61C07-C02F-4c53-B567-C821A164FD92}")
    End Get
  End Property
  Protected Overrides ReadOnly Property Icon As Bitmap
    Get
      Return Nothing
    End Get
  End Property
  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.hidden
    End Get
  End Property
End Class
End Namespace
