' Extracts the control points, weights and Greville parameters of a surface's NURBS form, together
' with the point count in each direction. The points go into one flat list with U as the outer
' loop, so the three lists stay aligned index for index. The U and V counts let downstream
' components rebuild the grid.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace AnalysisComponents
  Public Class Component_SurfacePoints
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Surface Points", "SrfPt", "Get the control-points of a Nurbs Surface", "Surface", "Analysis")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{15128198-399D-4d6c-9586-1F65DB3CE7BF}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.SurfacePoints_24x24
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Surface for control-point extraction", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddPointParameter("Points", "P", "Control point locations", GH_ParamAccess.list)
      pManager.AddNumberParameter("Weights", "W", "Control point weights", GH_ParamAccess.list)
      pManager.AddPointParameter("Greville", "G", "Greville uv points", GH_ParamAccess.list)
      pManager.AddIntegerParameter("U Count", "U", "Number of points along U direction", GH_ParamAccess.item)
      pManager.AddIntegerParameter("V Count", "V", "Number of points along V direction", GH_ParamAccess.item)
      ' Greville points are uv parameter values stored as points with a Z of 0, so their preview
      ' is hidden because it would not sit on the model geometry.
      pManager.HideParameter(2)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim sf As Rhino.Geometry.Surface = Nothing
      If Not DA.GetData(0, sf) OrElse sf Is Nothing Then Return

      Dim ns As Rhino.Geometry.NurbsSurface = sf.ToNurbsSurface
      If ns Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Surface does not have a Nurbs representation")
        Return
      End If

      Dim points As New List(Of GH_Point)
      Dim weights As New List(Of GH_Number)
      Dim grevilles As New List(Of GH_Point)

      Dim u As Integer = ns.Points.CountU
      Dim v As Integer = ns.Points.CountV
      ' The index in the flat lists is i times the V count plus j: on a 4 by 3 grid, control point
      ' (2, 1) lands at index 7.
      For i As Integer = 0 To u - 1
        For j As Integer = 0 To v - 1
          Dim cp As Rhino.Geometry.ControlPoint = ns.Points.GetControlPoint(i, j)
          Dim griv As Rhino.Geometry.Point2d = ns.Points.GetGrevillePoint(i, j)

          points.Add(New GH_Point(cp.Location))
          weights.Add(New GH_Number(cp.Weight))
          grevilles.Add(New GH_Point(New Rhino.Geometry.Point3d(griv.X, griv.Y, 0)))
        Next
      Next

      DA.SetDataList(0, points)
      DA.SetDataList(1, weights)
      DA.SetDataList(2, grevilles)
      DA.SetData(3, u)
      DA.SetData(4, v)
    End Sub

  End Class
End Namespace
