' Builds a brep bounded by two, three or four edge curves, and the last two inputs are optional.
' The supplied curves are gathered in input order, skipping any missing optional one, and handed
' to the edge-surface routine. A successful result has its faces split at kinks before output,
' while a failed one leaves the output empty.
Option Explicit On

Imports Rhino
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry

Namespace SurfaceComponents
  Public Class Component_EdgeSurface
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Edge Surface", "EdgeSrf", "Create a surface from two, three or four edge curves.", "Surface", "Freeform")
    End Sub
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddCurveParameter("Curve A", "A", "First curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Curve B", "B", "Second curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Curve C", "C", "Optional Third curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Curve D", "D", "Optional Fourth curve", GH_ParamAccess.item)

      pManager(2).Optional = True
      pManager(3).Optional = True
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddBrepParameter("Surface", "S", "Brep representing the edge-surface", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim iCrvA As Curve = Nothing
      Dim iCrvB As Curve = Nothing
      Dim iCrvC As Curve = Nothing
      Dim iCrvD As Curve = Nothing

      If Not DA.GetData(0, iCrvA) Then Return
      If Not DA.GetData(1, iCrvB) Then Return
      DA.GetData(2, iCrvC)
      DA.GetData(3, iCrvD)

      Dim iCrvList As New List(Of Curve)
      iCrvList.Add(iCrvA)
      iCrvList.Add(iCrvB)
      ' Absent curves are skipped rather than kept as gaps, so supplying D without C still gives a
      ' valid three-curve list.
      If iCrvC IsNot Nothing Then iCrvList.Add(iCrvC)
      If iCrvD IsNot Nothing Then iCrvList.Add(iCrvD)

      Dim iSrf As Brep = Brep.CreateEdgeSurface(iCrvList)
      If iSrf IsNot Nothing Then
        ' The document angle tolerance is held between 0.1 and 2 degrees, converted to radians. A
        ' 5° setting is used as 2°, and a 1° setting is used unchanged.
        Dim anglepar As Double = RhinoMath.Clamp(GH_Component.DocumentAngleTolerance, RhinoMath.ToRadians(0.1), RhinoMath.ToRadians(2.0))
        ' Faces with tangent breaks sharper than this angle are divided into separate faces.
        iSrf.Faces.SplitKinkyFaces(anglepar)

        DA.SetData(0, iSrf)
      End If

    End Sub
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{36132830-E2EF-4476-8EA1-6A43922344F0}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.EdgeSurface_24x24
      End Get
    End Property
  End Class
End Namespace
