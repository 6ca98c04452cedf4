' Builds a sum surface from two curves and outputs it as a brep. SumSurface.Create forms the
' surface by translating one curve along the other. When either input is missing or creation
' fails, nothing is output. Before output, the brep's faces are split wherever the surface has a
' kink sharper than the document angle tolerance, held between 0.1 and 2 degrees.
Option Explicit On

Imports Rhino
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace SurfaceComponents
  Public Class Component_SumSurface
    Inherits GH_Component
    Public Sub New()
      MyBase.New("Sum Surface", "SumSrf", "Create a sum surface from two edge curves.", "Surface", "Freeform")
    End Sub
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddCurveParameter("Curve A", "A", "First curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Curve B", "B", "Second curve", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddBrepParameter("Surface", "S", "BRep representing the sum-surface", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim iCrvA As Curve = Nothing
      Dim iCrvB As Curve = Nothing

      If Not DA.GetData(0, iCrvA) Then Return
      If Not DA.GetData(1, iCrvB) Then Return
      Dim iSumSrf As SumSurface = SumSurface.Create(iCrvA, iCrvB)

      If iSumSrf Is Nothing Then Return

      Dim iBrep As Brep = iSumSrf.ToBrep
      ' A document angle tolerance of 0.05° is raised to 0.1°, so the split angle never drops
      ' below that floor even in very tight documents.
      Dim anglepar As Double = RhinoMath.Clamp(GH_Component.DocumentAngleTolerance, RhinoMath.ToRadians(0.1), RhinoMath.ToRadians(2.0))
      iBrep.Faces.SplitKinkyFaces(anglepar)

      DA.SetData(0, iBrep)
    End Sub
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{5E33C760-ADCD-4235-B1DD-05CF72EB7A38}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.SumSurface_24x24
      End Get
    End Property
  End Class
End Namespace
