' Builds a NURBS surface through two crossing families of curves using
' NurbsSurface.CreateNetworkSurface. SolveInstance reads both curve lists and a continuity level,
' requires at least two curves in each direction, and clamps the continuity into 0 to 3 before
' building.
Imports System
Imports System.Collections.Generic
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace SurfaceComponents
  Public Class Component_NetworkSurface
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Network Surface", "NetSurf", "Create a surface from curve networks", "Surface", "Freeform")
    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.NetworkSurface_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As System.Guid
      Get
        Return New Guid("{71506FA8-9BF0-432D-B897-B2E0C5AC316C}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddCurveParameter("Curves U", "U", "Curves in U direction", GH_ParamAccess.list)
      pManager.AddCurveParameter("Curves V", "V", "Curves in V direction", GH_ParamAccess.list)
      pManager.AddIntegerParameter("Continuity", "C", "Surface continuity (0=loose, 1=position, 2=tangency, 3=curvature)", GH_ParamAccess.item, 2)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Network surface", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal DA As IGH_DataAccess)
      Dim U As New List(Of Curve)()
      Dim V As New List(Of Curve)()
      Dim C As Integer = 2

      If Not DA.GetDataList(0, U) Then
        Return
      End If

      If Not DA.GetDataList(1, V) Then
        Return
      End If

      If Not DA.GetData(2, C) Then
        Return
      End If

      ' Fewer than two curves in either list stops the component with an error and no output.
      If U.Count < 2 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "At least two curves are needed in the U direction")
        Return
      End If

      If V.Count < 2 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "At least two curves are needed in the V direction")
        Return
      End If

      ' Out-of-range continuity raises an error, but the value is clamped and solving goes on: -1
      ' becomes 0 and 5 becomes 3.
      If C < 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Invalid continuity, must be larger than zero")
        C = 0
      End If

      If C > 3 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Invalid continuity, must be less than or equal to three")
        C = 3
      End If


      ' The document tolerance serves as both the edge and the interior tolerance below, along
      ' with the document angle tolerance.
      Dim dtol As Double = GH_Component.DocumentTolerance()
      Dim atol As Double = GH_Component.DocumentAngleTolerance()
      Dim stat As Integer = 0
      ' The same continuity C is applied at the start and end of both directions; if creation
      ' fails, srf is Nothing and is passed to the output as it is.
      Dim srf As NurbsSurface = NurbsSurface.CreateNetworkSurface(U, C, C, V, C, C, dtol, dtol, atol, stat)
      DA.SetData(0, srf)
    End Sub

  End Class
End Namespace
