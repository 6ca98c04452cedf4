' Builds a cylindrical surface from a base plane, radius and height. SolveInstance reads and
' validates all three inputs and outputs nothing if any read or check fails. It makes the radius
' positive with a tiny floor and keeps the height away from zero. It then builds a cylinder from a
' circle on the base plane and outputs it as a revolved surface.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace PrimitiveComponents
Public Class Component_Cylinder
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Cylinder", "Cyl",
               "Create a cylindrical surface.",
               "Surface", "Primitive")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddPlaneParameter("Base", "B", "Base plane", GH_ParamAccess.item, Plane.WorldXY)
    pManager.AddNumberParameter("Radius", "R", "Cylinder radius", GH_ParamAccess.item, 0.5)
    pManager.AddNumberParameter("Length", "L", "Cylinder height", GH_ParamAccess.item, 1.0)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddSurfaceParameter("Cylinder", "C", "Resulting cylinder", GH_ParamAccess.item)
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

      ' R = -2 becomes 2 and R = 0 becomes SqrtEpsilon, so the base circle always has a nonzero
      ' radius.
      Dim radius As Double = Math.Max(Math.Abs(base_radius), Rhino.RhinoMath.SqrtEpsilon)
      Dim h As Double = height
      ' Heights within ZeroTolerance of zero, tiny negatives included, become +ZeroTolerance. L =
      ' -0.5 is kept as is and runs the cylinder below the plane.
      If Math.Abs(h) < Rhino.RhinoMath.ZeroTolerance Then h = Rhino.RhinoMath.ZeroTolerance

      Dim cyl As New Cylinder(New Circle(base_plane, radius), h)
      DA.SetData(0, cyl.ToRevSurface())
    End If
  End Sub

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{0373008A-80EE-45be-887D-AB5A244AFC29}")
    End Get
  End Property
  Protected Overrides ReadOnly Property Icon As Bitmap
    Get
      Return My.Resources.Cylinder_24x24
    End Get
  End Property
End Class
End Namespace
