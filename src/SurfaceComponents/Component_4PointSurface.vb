' Builds a surface from three or four corner points on separate inputs, and the fourth input is
' optional. When a valid fourth point arrives, the output is a ruled NURBS surface stretched
' between the edge A–B and the edge D–C. Otherwise a three-sided brep is made through A, B and C
' within the document tolerance. A missing or invalid corner among the first three ends the solve
' with no output.
Option Explicit On

Imports System
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports System.Drawing
Imports Rhino.Geometry

Namespace SurfaceComponents
  Public Class Component_4PointSurface
    Inherits GH_Component
    Public Sub New()
      MyBase.New("4Point Surface", "Srf4Pt", "Create a surface connecting three or four corner points.", "Surface", "Freeform")
    End Sub
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddPointParameter("Corner A", "A", "First corner", GH_ParamAccess.item)
      pManager.AddPointParameter("Corner B", "B", "Second corner", GH_ParamAccess.item)
      pManager.AddPointParameter("Corner C", "C", "Third corner", GH_ParamAccess.item)
      pManager.AddPointParameter("Corner D", "D", "Optional fourth corner", GH_ParamAccess.item)

      pManager(3).Optional = True
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Resulting surface", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(iData As IGH_DataAccess)
      ' Starting every point at Point3d.Unset means an unconnected optional D stays invalid, and
      ' that is what selects the triangular branch below.
      Dim iA As New Point3d(Point3d.Unset)
      Dim iB As New Point3d(Point3d.Unset)
      Dim iC As New Point3d(Point3d.Unset)
      Dim iD As New Point3d(Point3d.Unset)
      If Not iData.GetData(0, iA) Then Return
      If Not iData.GetData(1, iB) Then Return
      If Not iData.GetData(2, iC) Then Return
      iData.GetData(3, iD)

      If Not iA.IsValid Then Return
      If Not iB.IsValid Then Return
      If Not iC.IsValid Then Return

      If iD.IsValid Then
        Dim iL1 As New LineCurve(iA, iB)
        ' The second rail runs from D to C so that both rails point the same way as A to B. With
        ' corners given in perimeter order A, B, C, D, this gives an untwisted surface.
        Dim iL2 As New LineCurve(iD, iC)
        Dim iSrf As NurbsSurface = NurbsSurface.CreateRuledSurface(iL1, iL2)
        iData.SetData(0, iSrf)

      Else
        Dim iBrep As Brep = Brep.CreateFromCornerPoints(iA, iB, iC, GH_Component.DocumentTolerance)
        iData.SetData(0, iBrep)

      End If
    End Sub
    Public Overrides ReadOnly Property Exposure() As Grasshopper.Kernel.GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{C77A8B3B-C569-4d81-9B59-1C27299A1C45}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.SrfCorners_24x24
      End Get
    End Property
  End Class
End Namespace
