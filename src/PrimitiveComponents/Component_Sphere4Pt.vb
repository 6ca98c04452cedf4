' Fits a sphere to four points and outputs its centre, radius and surface. SolveInstance reads all
' four inputs, which have no defaults, and stops silently if any is missing or Unset. It passes
' the points as one array to Sphere.FitSphereToPoints and writes outputs only when the fitted
' sphere is valid. Otherwise it raises an error message on the component.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace PrimitiveComponents
Public Class Component_Sphere4Pt
  Inherits GH_Component


  Public Sub New()
    MyBase.New("Sphere 4Pt", "Sph4Pt",
               "Create a spherical surface from 4 points.",
               "Surface", "Primitive")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddPointParameter("Point 1", "P1", "First point", GH_ParamAccess.item)
    pManager.AddPointParameter("Point 2", "P2", "Second point (cannot be coincident with P1)", GH_ParamAccess.item)
    pManager.AddPointParameter("Point 3", "P3", "Third point (cannot be colinear with P1 & P2)", GH_ParamAccess.item)
    pManager.AddPointParameter("Point 4", "P4", "Fourth point (cannot be coplanar with P1, P2 & P3)", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddPointParameter("Center", "C", "Center of sphere", GH_ParamAccess.item)
    pManager.AddNumberParameter("Radius", "R", "Radius of sphere", GH_ParamAccess.item)
    pManager.AddSurfaceParameter("Sphere", "S", "Sphere fitted to P1~P4", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim p0 As Point3d = Point3d.Unset
    Dim p1 As Point3d = Point3d.Unset
    Dim p2 As Point3d = Point3d.Unset
    Dim p3 As Point3d = Point3d.Unset

    ' Inputs P1 to P4 are read from indices 0 to 3 into p0 to p3, so the local names are offset by
    ' one from the labels.
    If DA.GetData(0, p0) AndAlso DA.GetData(1, p1) AndAlso DA.GetData(2, p2) AndAlso DA.GetData(3, p3) AndAlso
       p0.IsValid AndAlso p1.IsValid AndAlso p2.IsValid AndAlso p3.IsValid Then

      Dim sphere As Sphere = Sphere.FitSphereToPoints({p0, p1, p2, p3})
      ' All three outputs are set together or not at all, so the centre, radius and surface always
      ' describe the same fitted sphere.
      If sphere.IsValid Then
        DA.SetData(0, sphere.Center)
        DA.SetData(1, sphere.Radius)
        ' The Sphere struct is written straight to the surface output, with no explicit
        ' conversion.
        DA.SetData(2, sphere)
      Else
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Sphere could not be fitted to points")
      End If
    End If
  End Sub

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary Or GH_Exposure.obscure
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{B083C06D-9A71-4f40-B354-1D80BBA1E858}")
    End Get
  End Property
  Protected Overrides ReadOnly Property Icon As Bitmap
    Get
      Return My.Resources.Sphere4Pt_24x24
    End Get
  End Property
End Class
End Namespace
