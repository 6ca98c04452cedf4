' Subtracts closed planar regions in list B from each region in list A and outputs the outlines
' that remain. SolveInstance collects both lists and can flatten them onto an optional plane. It
' then drops zero-area regions using the shared helpers on Component_CurveBooleanUnion, and cuts
' each A region by every B region in turn. Projection has to run before the area filter, because
' projecting a region onto a plane can collapse it to zero area.
Imports Grasshopper
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino.Geometry
Imports System.Collections.Generic

Namespace SolidComponents
''' <summary>
''' Compute the difference between two sets of planar closed curves (regions)
''' </summary>
Public Class Component_CurveBooleanDifference
  Inherits GH_Component

#Region "Component Construction"
  ''' <summary>
  ''' Initializes a new instance of the Component_CurveBooleanDifference class.
  ''' </summary>
  Public Sub New()
    MyBase.New("Region Difference", "RDiff", "Difference between two sets of planar closed curves (regions)", "Intersect", "Shape")
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddCurveParameter("Curves A", "A", "Curves to subtract from.", GH_ParamAccess.list)
    pManager.AddCurveParameter("Curves B", "B", "Curves to subtract.", GH_ParamAccess.list)
    pManager.AddPlaneParameter("Plane", "P", "Optional plane for boolean solution", GH_ParamAccess.item)
    ' Making the plane optional lets the solve run when P is unconnected; the projection step is
    ' then skipped.
    pManager.Param(2).Optional = True
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddCurveParameter("Result", "R", "Result outlines of boolean difference (A - B)", GH_ParamAccess.list)
  End Sub
#End Region

#Region "Input and output"
  Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    Dim crvs_01_in As New List(Of GH_Curve)
    Dim crvs_02_in As New List(Of GH_Curve)
    ' If either list input supplies no data, the solve ends without setting any output.
    If Not DA.GetDataList(0, crvs_01_in) Then Return
    If Not DA.GetDataList(1, crvs_02_in) Then Return

    Dim crvs_01 As New List(Of Curve)(crvs_01_in.Count)
    Dim crvs_02 As New List(Of Curve)(crvs_02_in.Count)
    ' Null entries are skipped, so crvs_01 can be shorter than its input and the capacity above is
    ' only a preset.
    For Each crv_gh As GH_Curve In crvs_01_in
      If crv_gh IsNot Nothing Then crvs_01.Add(crv_gh.Value)
    Next
    For Each crv_gh As GH_Curve In crvs_02_in
      If crv_gh IsNot Nothing Then crvs_02.Add(crv_gh.Value)
    Next

    '// If list B is empty, then result is equal to A
    If crvs_02.Count = 0 Then
      DA.SetDataList(0, crvs_01)
      Return
    End If

    '// Check plane input
    Dim plane As Plane = Plane.Unset
    ' If P has no value, plane stays Unset, IsValid is false and no projection happens.
    DA.GetData(2, plane)

    '// Project curves to plane if defined
    If plane.IsValid Then
      crvs_01 = Component_CurveBooleanUnion.ProjectClosedCurves(crvs_01, plane)
      crvs_02 = Component_CurveBooleanUnion.ProjectClosedCurves(crvs_02, plane)
    End If

    '// Ignore regions that probably have no area from computation.
    Dim ignored_a As Integer = Component_CurveBooleanUnion.RemoveEmptyRegions(crvs_01)
    If ignored_a = 1 Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "An empty A region was ignored.")
    ElseIf ignored_a > 1 Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, ignored_a & " empty A regions were ignored.")
    End If
    Dim ignored_b As Integer = Component_CurveBooleanUnion.RemoveEmptyRegions(crvs_02)
    If ignored_b = 1 Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "An empty B region was ignored.")
    ElseIf ignored_b > 1 Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, ignored_b & " empty B regions were ignored.")
    End If

    '// Validate curve count
    If crvs_01.Count = 0 Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "No valid curves remained after projection in Group A")
      Return
    End If
    ' At this point B can only be empty because of filtering; this branch reports an error but
    ' still outputs the surviving A regions.
    If crvs_02.Count = 0 Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "No valid curves remained after projection in Group B")
      DA.SetDataList(0, crvs_01)
      Return
    End If

    '// Aply boolean difference to curves
    Dim ans As New List(Of Curve)()
    ' Each A region is processed on its own; for 2 A regions and 3 B curves, each A region goes
    ' through 3 rounds, one per B curve.
    For a As Integer = 0 To crvs_01.Count - 1
      Dim curves As New CurveSets(crvs_01(a))
      For Each crv_b As Curve In crvs_02
        ' Pieces from every curve in the current generation are appended first, and NextGeneration
        ' is called once per B curve, so the next B curve reads Generation0 only after that call.
        For Each crv_a As Curve In curves.Generation0
          Dim pieces As Curve() = Curve.CreateBooleanDifference(crv_a, crv_b, DocumentTolerance())
          Call curves.AppendNewCurves(pieces)
        Next
        Call curves.NextGeneration()
      Next
      ' Each A region's final generation is appended in A's order, so the output groups follow the
      ' input order.
      ans.AddRange(curves.Generation0)
    Next

    DA.SetDataList(0, ans)
  End Sub
#End Region

#Region "Component Properties"
  Public Overrides ReadOnly Property Exposure As GH_Exposure
    Get
      Return GH_Exposure.secondary
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid As System.Guid
    Get
      ' This fixed GUID identifies the component in saved definitions; changing it stops existing
      ' files from finding it.
      Return New Guid("{F72C480B-7EE6-42ef-9821-C371E9203B44}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.SimpleRegionSubtraction_24x24
    End Get
  End Property
#End Region
End Class
End Namespace
