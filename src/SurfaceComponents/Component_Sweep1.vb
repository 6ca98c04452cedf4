' Sweeps one or more section curves along a single rail. SolveInstance reads the rail, sections
' and miter type, clamps the miter into 0 to 2, and drops null sections. It then tries
' Brep.CreateFromSweep with a freeform frame, local blending and no rebuild. If that yields
' nothing, it falls back to SweepOneRail: a plain sweep, then a refit, then a rebuild. Kinky faces
' are split only on results from this fallback path.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Drawing
Imports Rhino
Imports Grasshopper.Kernel
Imports Grasshopper.GUI
Imports Grasshopper.GUI.Canvas
Imports Rhino.Geometry


Namespace SurfaceComponents
  ''' <summary>
  ''' Summary of Component_Sweep1.
  ''' </summary>
  Public Class Component_Sweep1
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Sweep1", "Swp1", "Create a sweep surface with one rail curve.", "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddCurveParameter("Rail", "R", "Rail curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Sections", "S", "Section curves", GH_ParamAccess.list)
      pManager.AddIntegerParameter("Miter", "M", "Kink miter type (0=None, 1=Trim, 2=Rotate)", GH_ParamAccess.item, 1)

      Dim p As Grasshopper.Kernel.Parameters.Param_Integer
      p = TryCast(pManager(2), Grasshopper.Kernel.Parameters.Param_Integer)
      If p IsNot Nothing Then
        p.AddNamedValue("None", 0)
        p.AddNamedValue("Trim", 1)
        p.AddNamedValue("Rotate", 2)
      End If

    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddBrepParameter("Brep", "S", "Resulting Brep", GH_ParamAccess.list)
    End Sub

    Protected Overrides ReadOnly Property Icon() As Bitmap
      Get
        Return My.Resources.Sweep1_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.quinary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{BB6666E7-D0F4-41ec-A257-DF2371619F13}")
      End Get
    End Property

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim curve As Curve = Nothing
      Dim sections As New List(Of Curve)
      Dim miter As Integer = 0

      If Not DA.GetData(0, curve) Then Return
      If Not DA.GetDataList(1, sections) Then Return
      If Not DA.GetData(2, miter) Then Return
      ' An empty section list ends the solution here silently. The warning further down only
      ' covers lists that become empty after null removal.
      If sections.Count = 0 Then Return
      ' Out-of-range miters are clamped rather than rejected. For example, -1 becomes 0 (None) and
      ' 5 becomes 2 (Rotate), each with a remark.
      If miter < 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "Invalid miter type")
        miter = 0
      ElseIf miter > 2 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "Invalid miter type")
        miter = 2
      End If

      ' Walking backwards means RemoveAt never shifts an index the loop has yet to visit.
      For i = sections.Count - 1 To 0 Step -1
        If sections(i) Is Nothing Then
          sections.RemoveAt(i)
          AddRuntimeMessage(GH_RuntimeMessageLevel.Remark, "A null section was removed from the list.")
        End If
      Next
      If sections.Count = 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "At least a single section curve is required.")
        Return
      End If

      ' No sweep-to-point ends are given, and closure follows the rail.
      Dim brep_array() As Brep = Brep.CreateFromSweep(curve, sections, Point3d.Unset, Point3d.Unset, SweepFrame.Freeform, Vector3d.Unset, curve.IsClosed, SweepBlend.Local, CType(miter, SweepMiter), GH_Component.DocumentTolerance, SweepRebuild.None, 0, 0.0)
      If brep_array IsNot Nothing AndAlso brep_array.Length > 0 Then
        DA.SetDataList(0, brep_array)
      Else
        Dim sw1 As New SweepOneRail()
        sw1.ClosedSweep = curve.IsClosed
        sw1.SweepTolerance = GH_Component.DocumentTolerance
        sw1.AngleToleranceRadians = GH_Component.DocumentAngleTolerance
        sw1.MiterType = miter
        brep_array = sw1.PerformSweep(curve, sections)
        If brep_array Is Nothing OrElse brep_array.Length = 0 Then
          ' The refit uses twice the document tolerance. For example, 0.01 becomes 0.02.
          brep_array = sw1.PerformSweepRefit(curve, sections, 2 * GH_Component.DocumentTolerance)
        End If
        If brep_array Is Nothing OrElse brep_array.Length = 0 Then
          ' The rebuild point count is twice the rail's span count. For example, a rail with 3
          ' spans gives 6.
          brep_array = sw1.PerformSweepRebuild(curve, sections, curve.SpanCount * 2)
        End If
        If brep_array Is Nothing OrElse brep_array.Length = 0 Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Sweep could not be created")
        Else
          For Each b In brep_array
            ' The document angle tolerance is clamped into 0.1° to 2° in radians before splitting.
            ' A 1° tolerance passes through unchanged, while 5° is reduced to 2°.
            b.Faces.SplitKinkyFaces(RhinoMath.Clamp(GH_Component.DocumentAngleTolerance, RhinoMath.ToRadians(0.1), RhinoMath.ToRadians(2.0)))
          Next
          DA.SetDataList(0, brep_array)
        End If
      End If
    End Sub
  End Class
End Namespace
