' Builds a sphere as a brep of quad NURBS patches centred on a base plane's origin. SolveInstance
' reads the plane and radius, outputs nothing if either is missing or invalid, and makes the
' radius positive with a tiny floor. It then hands a Sphere to Brep.CreateQuadSphere and outputs
' the resulting brep.
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace PrimitiveComponents
Public Class Component_QuadSphere
  Inherits GH_Component

  Public Sub New()
    MyBase.New("Quad Sphere", "QSph",
               "Create a spherical brep made from quad nurbs patches.",
               "Surface", "Primitive")
  End Sub
  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddPlaneParameter("Base", "B", "Base plane", GH_ParamAccess.item, Plane.WorldXY)
    pManager.AddNumberParameter("Radius", "R", "Sphere radius", GH_ParamAccess.item, 1.0)
  End Sub
  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddBrepParameter("Sphere", "S", "Resulting quad sphere", GH_ParamAccess.item)
  End Sub

  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim base_plane As Plane = Plane.Unset
    Dim radius As Double = Double.NaN
    ' The plane input defaults to WorldXY, but a connected invalid plane still stops the solve at
    ' the IsValid check.
    If DA.GetData(0, base_plane) AndAlso
       DA.GetData(1, radius) AndAlso
       base_plane.IsValid AndAlso
       Rhino.RhinoMath.IsValidDouble(radius) Then

      ' Sign is dropped and zero is floored: R = -3 gives 3 and R = 0 gives SqrtEpsilon, so the
      ' Sphere passed on has a positive radius.
      radius = Math.Max(Math.Abs(radius), Rhino.RhinoMath.SqrtEpsilon)
      Dim sphere As New Sphere(base_plane, radius)
      Dim brep As Brep = Brep.CreateQuadSphere(sphere)
      DA.SetData(0, brep)
    End If
  End Sub

  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.tertiary Or GH_Exposure.obscure
    End Get
  End Property
  Public Overrides ReadOnly Property ComponentGuid() As Guid
    Get
      Return New Guid("{361790D6-9D66-4808-8C5A-8DE9C218C227}")
    End Get
  End Property
  Protected Overrides ReadOnly Property Icon As Bitmap
    Get
      Return My.Resources.SphereQuad_24x24
    End Get
  End Property
End Class
End Namespace
