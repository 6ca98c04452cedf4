' Fits a NURBS surface to a flat list of points, read as a grid with a given number of points in
' the u direction. The list length must divide evenly by that count to give the v count. Degrees
' are capped at 3 in each direction, and every point must be present and valid. The interpolate
' flag chooses between a surface that passes through the points and one that uses them as control
' points.
Imports Rhino.Geometry.Intersect
Imports System.Linq
Imports Rhino
Imports Rhino.Collections
Imports Rhino.Geometry
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types

Namespace SurfaceComponents
  Public Class Component_PointGridSurface
    Inherits GH_Component
    Public Sub New()
      MyBase.New("Surface From Points", "SrfGrid", "Create a nurbs surface from a grid of points.", "Surface", "Freeform")
    End Sub
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddPointParameter("Points", "P", "Grid of points", GH_ParamAccess.list)
      pManager.AddIntegerParameter("U Count", "U", "Number of points in {u} direction", GH_ParamAccess.item)
      pManager.AddBooleanParameter("Interpolate", "I", "Interpolate samples", GH_ParamAccess.item, False)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Resulting surface", GH_ParamAccess.item)
    End Sub
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim lst As New List(Of GH_Point)
      If Not DA.GetDataList(0, lst) Then Return

      Dim count As Integer
      Dim interp As Boolean = False

      count = Nothing

      If DA.GetData(1, count) Then
        If DA.GetData(2, interp) Then

          'Check the count value
          If count < 2 Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Invalid UCount value. Count must be larger than 1.")
            Return
          End If

          'Check if the list item count is consistent with the u-count value
          Dim vCount As Integer
          ' The division gives a Double that Convert.ToInt32 rounds. With 12 points and a u count
          ' of 3 the v count is 4. With 10 points it rounds to 3, and the check below catches that
          ' 3 × 3 is not 10.
          vCount = Convert.ToInt32(lst.Count / count)

          If vCount * count <> lst.Count Then
            AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "The UCount value is not valid for this amount of points.")
            Return
          End If

          'We now have the corret number of points, and 2 or higher degree in both directions
          Dim uDeg As Integer = Math.Min(3, count - 1)
          Dim vDeg As Integer = Math.Min(3, vCount - 1)
          Dim pts As New Point3dList

          For i As Integer = 0 To lst.Count - 1
            If lst(i) Is Nothing Then
              AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "A point in the grid is null. Fitting operation aborted")
              Return
            End If
            If Not lst(i).IsValid Then
              AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "A point in the grid failed to load. Fitting operation aborted")
              Return
            End If
            pts.Add(lst(i).Value)
          Next i

          Dim surf As NurbsSurface

          If interp Then
            ' The two False arguments leave the interpolated surface open in both directions.
            surf = NurbsSurface.CreateThroughPoints(pts, count, vCount, uDeg, vDeg, False, False)
          Else
            surf = NurbsSurface.CreateFromPoints(pts, count, vCount, uDeg, vDeg)
          End If

          ' The output is set even when fitting fails, alongside the error message.
          If (surf Is Nothing) Then AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Surface could not be fitted")
          DA.SetData(0, surf)

        End If
      End If
    End Sub
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{4B04A1E1-CDDF-405d-A7DB-335AAA940541}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Resources.SrfPtGrid_24x24
      End Get
    End Property
  End Class
End Namespace
