' Sweeps section curves between two rails, with an optional same-height mode. It requires both
' rails to be open or both closed, and rebases any rail whose domain does not start at 0 onto a
' duplicate, so the input curves stay untouched. It then tries Brep.CreateFromSweep. If that
' yields nothing, SweepTwoRail is tried up to five times with growing tolerances, then with a
' rebuild, then with a refit. Kinky faces are split only on fallback results.
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper.Kernel
Imports Rhino.Geometry

Namespace SurfaceComponents
  Public Class Component_Sweep2
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Sweep2", "Swp2", "Create a sweep surface with two rail curves.", "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddCurveParameter("Rail 1", "R¹", "First rail curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Rail 2", "R²", "Second rail curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Sections", "S", "Section curves", GH_ParamAccess.list)
      pManager.AddBooleanParameter("Same Height", "H", "Create a sweep with same-height properties.", GH_ParamAccess.item, False)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddBrepParameter("Brep", "S", "Resulting Brep", GH_ParamAccess.list)
    End Sub

    Protected Overrides ReadOnly Property Icon() As Bitmap
      Get
        Return My.Resources.Sweep2_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.quinary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{75164624-395A-4d24-B60B-6BF91CAB0194}")
      End Get
    End Property

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim rail1 As Curve = Nothing
      Dim rail2 As Curve = Nothing
      Dim sections As New List(Of Curve)
      Dim same_height As Boolean = False

      If Not DA.GetData(0, rail1) Then Return
      If Not DA.GetData(1, rail2) Then Return
      If Not DA.GetDataList(2, sections) Then Return
      If Not DA.GetData(3, same_height) Then Return
      If sections.Count = 0 Then Return
      ' Mixing an open rail with a closed one stops the solution with a warning.
      If rail1.IsClosed <> rail2.IsClosed Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Rails must both be open or both be closed")
        Return
      End If

      ' Works on a copy whose domain starts at 0 and keeps the same length. For example, a domain
      ' of 5 to 15 becomes 0 to 10.
      If rail1.Domain.Min <> 0 Then
        rail1 = rail1.DuplicateCurve()
        rail1.Domain = New Rhino.Geometry.Interval(0, rail1.Domain.Length)
      End If
      If rail2.Domain.Min <> 0 Then
        rail2 = rail2.DuplicateCurve()
        rail2.Domain = New Rhino.Geometry.Interval(0, rail2.Domain.Length)
      End If

      Dim brep_array() As Brep = Brep.CreateFromSweep(rail1, rail2, sections, Point3d.Unset, Point3d.Unset, rail1.IsClosed, GH_Component.DocumentTolerance, SweepRebuild.None, 0, 0.0, same_height)
      If brep_array IsNot Nothing AndAlso brep_array.Length > 0 Then
        DA.SetDataList(0, brep_array)
      Else
        Dim sw2 As New SweepTwoRail()
        sw2.ClosedSweep = rail1.IsClosed
        ' Both tolerances start at a tenth of the document values and are loosened step by step in
        ' the loop below.
        sw2.SweepTolerance = 0.1 * GH_Component.DocumentTolerance
        sw2.AngleToleranceRadians = 0.1 * GH_Component.DocumentAngleTolerance
        sw2.MaintainHeight = same_height

        ' Each failed attempt doubles both tolerances. Across the five tries the sweep tolerance
        ' runs 0.1, 0.2, 0.4, 0.8 and 1.6 times the document tolerance.
        For i = 1 To 5
          brep_array = sw2.PerformSweep(rail1, rail2, sections)
          If brep_array IsNot Nothing AndAlso brep_array.Length > 0 Then Exit For
          sw2.SweepTolerance = sw2.SweepTolerance * 2.0
          sw2.AngleToleranceRadians = sw2.AngleToleranceRadians * 2.0
        Next
        If brep_array Is Nothing OrElse brep_array.Length = 0 Then
          ' The rebuild point count is the sum of both rails' span counts. For example, rails with
          ' 4 and 6 spans give 10.
          brep_array = sw2.PerformSweepRebuild(rail1, rail2, sections, rail1.SpanCount + rail2.SpanCount)
        End If
        If brep_array Is Nothing OrElse brep_array.Length = 0 Then
          brep_array = sw2.PerformSweepRefit(rail1, rail2, sections, GH_Component.DocumentTolerance)
        End If

        If brep_array Is Nothing OrElse brep_array.Length = 0 Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Sweep could not be created")
        Else
          For Each b In brep_array
            ' The angle used for splitting is clamped between 0.1° and 2° in radians.
            b.Faces.SplitKinkyFaces(RhinoMath.Clamp(GH_Component.DocumentAngleTolerance, RhinoMath.ToRadians(0.1), RhinoMath.ToRadians(2.0)))
          Next
          DA.SetDataList(0, brep_array)
        End If
      End If
    End Sub
  End Class
End Namespace
