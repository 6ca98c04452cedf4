Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports System.Collections.Generic
Imports System.Linq


Namespace SolidComponents
''' <summary>
''' Compute the union between a set of planar closed curves (regions)
''' </summary>
Public Class Component_CurveBooleanUnion
  Inherits GH_Component

#Region "Component Construction"
  ''' <summary>
  ''' Initializes a new instance of the Component_CurveBooleanUnion class.
  ''' </summary>
  Public Sub New()
    MyBase.New("Region Union", "RUnion", "Union of a set of planar closed curves (regions)", "Intersect", "Shape")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddCurveParameter("Curves", "C", "Curves for boolean union operation", GH_ParamAccess.list)
    pManager.AddPlaneParameter("Plane", "P", "Optional plane for boolean solution", GH_ParamAccess.item)
    pManager.Param(1).Optional = True
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddCurveParameter("Result", "R", "Result outlines of boolean union", GH_ParamAccess.list)
  End Sub
#End Region

#Region "Input and output"
  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim curves As New List(Of GH_Curve)
    If Not DA.GetDataList(0, curves) Then Return

    ' Plane.Unset is not valid, so without the optional plane input the projection step is
    ' skipped.
    Dim plane As Plane = Plane.Unset
    DA.GetData(1, plane)

    Dim crvsNoPln As New List(Of Curve)
    For Each curve As GH_Curve In curves
      ' Null items are dropped here, so the later steps only see actual curves.
      If curve IsNot Nothing Then crvsNoPln.Add(curve.Value)
    Next

    '// Project curves to plane if defined
    If plane.IsValid Then
      ' Open curves are left out by the projection, so with a plane set only closed outlines reach
      ' the union.
      crvsNoPln = ProjectClosedCurves(crvsNoPln, plane)
    End If

    '// Ignore regions that probably have no area from computation.
    Dim ignored As Integer = RemoveEmptyRegions(crvsNoPln)
    If ignored = 1 Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "An empty region was ignored.")
    ElseIf ignored > 1 Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, ignored & " empty regions were ignored.")
    End If

    '// If there are less than 2 valid curves then output as is
    If crvsNoPln.Count < 2 Then
      ' Zero or one region has nothing to combine with, so the remaining curves are passed through
      ' unchanged.
      DA.SetDataList(0, crvsNoPln)
      Return
    End If

    '// Aply boolean union to curves
    Dim ans As Curve() = Rhino.Geometry.Curve.CreateBooleanUnion(crvsNoPln, DocumentTolerance())

    '// Check result
    If ans Is Nothing Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Region union set is empty.")
    End If
    DA.SetDataList(0, ans)
  End Sub
#End Region

#Region "Functional methods"
  ''' <summary>
  ''' Project all closed curves in input list to plane
  ''' </summary>
  ''' <param name="curves">List of input curves</param>
  ''' <param name="plane">Projection plane</param>
  ''' <returns>List containing projected curves</returns>
  Friend Shared Function ProjectClosedCurves(curves As List(Of Curve), plane As Plane) As List(Of Curve)
    ' A new list is returned. Curves already on the plane are reused, while others are duplicated
    ' before transforming, so the input curves are never modified.
    Dim projected As New List(Of Curve)
    Dim crv_2_pln As Transform = Transform.PlanarProjection(plane)

    For Each curve As Curve In curves
      '// Only process curves that are closed
      If Not curve.IsClosed Then Continue For

      If curve.IsPlanar Then
        '// If planar and all points are on plane, just output the original
        Dim vertices As Polyline = curve.ToNurbsCurve().Points.ControlPolygon()
        Dim tol As Double = DocumentTolerance()
        Dim allPlanar As Boolean = True
        For Each point As Point3d In vertices
          If Math.Abs(plane.DistanceTo(point)) > tol Then
            allPlanar = False
            Exit For
          End If
        Next
        If allPlanar Then
          projected.Add(curve)
          Continue For
        End If
      End If

      '// Project curve that lies off plane or not planar
      Dim proj As Curve = curve.DuplicateCurve()
      proj.Transform(crv_2_pln)
      ' A projected curve that is not valid is dropped instead of passed on.
      If proj.IsValid Then
        projected.Add(proj)
      End If
    Next
    Return projected
  End Function


  ''' <summary>
  ''' Remove invalid empty or denegerate regions from list.
  ''' </summary>
  ''' <param name="curves">List of curves where to remove.</param>
  ''' <returns>Count of removed regions.</returns>
  Friend Shared Function RemoveEmptyRegions(curves As List(Of Curve)) As Integer
    ' The list is changed in place, and the return value is the number of items removed.
    Dim removed As Integer = 0

    ' Walking backwards keeps the indices of unvisited items valid while RemoveAt shifts the later
    ' ones.
    For i As Integer = curves.Count - 1 To 0 Step -1
      '// Compute region properties
      Dim props As AreaMassProperties = If(curves(i) Is Nothing, Nothing, AreaMassProperties.Compute(Enumerable.Repeat(curves(i), 1), True, False, False, False))
      '// If area properties are non-existent or the region is completely empty (area==0), then remove curve from list
      If props Is Nothing OrElse Math.Abs(props.Area) - Math.Abs(props.AreaError) <= 0 Then
        curves.RemoveAt(i)
        removed += 1
      End If
    Next

    Return removed
  End Function
#End Region

#Region "Component Properties"
  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.secondary
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As System.Guid
    Get
      ' The GUID identifies the component in saved definitions and must stay the same.
      Return New Guid("{1222394F-0D33-4f31-9101-7281BDE89FE5}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.SimpleRegionUnion_24x24
    End Get
  End Property
#End Region
End Class
End Namespace
