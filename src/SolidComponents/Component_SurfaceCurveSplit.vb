Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect
Imports System.Collections.Generic

Namespace SolidComponents
''' <summary>
''' Use a set of curves to split a surface
''' </summary>
Public Class Component_SurfaceCurveSplit
  Inherits GH_Component

#Region "Component Construction"
  ''' <summary>
  ''' Initializes a new instance of the Component_SurfaceCurveSplit class.
  ''' </summary>
  Public Sub New()
    MyBase.New("Surface Split", "SrfSplit", "Split a surface with a bunch of curves.", "Intersect", "Physical")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddSurfaceParameter("Surface", "S", "Base surface", GH_ParamAccess.item)
    pManager.AddCurveParameter("Curves", "C", "Splitting curves", GH_ParamAccess.list)
    pManager.Param(1).Optional = True
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddSurfaceParameter("Fragments", "F", "Splitting fragments", GH_ParamAccess.list)
  End Sub
#End Region

#Region "Input and output"
  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    '// Get surface input
    Dim surf As GH_Surface = Nothing
    If Not DA.GetData(0, surf) Then Return

    '// Get curves input
    Dim in_curves As New List(Of Curve)
    ' An empty or missing curve list outputs the surface unchanged as the only fragment.
    If DA.GetDataList(1, in_curves) Then
      If in_curves Is Nothing OrElse in_curves.Count = 0 Then
        '// If item is invalid of there are no curves, then assign it as is
        DA.SetDataList(0, {surf})
        Return
      End If
    Else
      '// If curves are inexistent, then assign surface as is
      DA.SetDataList(0, {surf})
      Return
    End If

    '// If there are no curves, then set output ad is
    If in_curves.Count = 0 Then
      DA.SetDataList(0, {surf})
      Return
    End If

    '// Interpolation tolerance
    Dim interp_tolerance As Double = 0.1 * DocumentTolerance()

    '// Create a list from all trimming curves
    Dim splitters As New List(Of Curve)
    Dim plane As Plane = Plane.WorldXY
    ' The plane is filled only for a planar face, and WorldXY is otherwise never used because the
    ' projection is skipped.
    Dim is_planar As Boolean = surf.Face.TryGetPlane(plane)
    For Each curve As Curve In in_curves
      If curve IsNot Nothing Then
        '// Cast curve on surface (or project to plane)
        If is_planar Then curve = Rhino.Geometry.Curve.ProjectToPlane(curve, plane)

        '// Transform curve so that it lies on surface
        Dim proj() As Curve = curve.PullToBrepFace(surf.Face, 10 * interp_tolerance)

        '// If transformation fails, try intersection approach
        '// Solve intersection using tolerance of 100 times than the interpolation tolerance
        If proj Is Nothing OrElse proj.Length = 0 Then
          ' The overlap curves replace proj through the by-reference argument, and the
          ' intersection points are discarded.
          Intersection.CurveBrep(curve, surf.Value, 100 * interp_tolerance, proj, Nothing)
        End If

        '// Add trimmers to list
        If proj IsNot Nothing Then
          splitters.AddRange(proj)
        End If
      End If
    Next

    '// Check number of splitting curves
    If splitters.Count = 0 Then
      DA.SetDataList(0, {surf})
      Return
    End If

    '// Trim surface
    Dim cut_brep As Brep = surf.Face.Split(splitters, interp_tolerance)
    ' A null split result ends the solve with an error and no output.
    If cut_brep Is Nothing Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Splitting returned no results")
      Return
    End If

    '// If trimming did occur, then clean up result
    Dim ans As New List(Of GH_Brep)
    For i As Integer = 0 To cut_brep.Faces.Count - 1
      ' Each face becomes its own single-face brep, and False leaves out any meshes.
      ans.Add(New GH_Brep(cut_brep.Faces(i).DuplicateFace(False)))
    Next
    DA.SetDataList(0, ans)
  End Sub
#End Region

#Region "Component Properties"
  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      ' The obscure flag keeps the component off the toolbar panel, so it is found through search.
      Return GH_Exposure.secondary Or GH_Exposure.obscure
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As System.Guid
    Get
      Return New Guid("{7DB14002-C09C-4d7b-9F80-E4E2B00DFA1D}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.SurfaceSplit_24x24
    End Get
  End Property
#End Region
End Class
End Namespace
