' Lofts a brep through a list of section curves under user-supplied loft options. Null curves are
' removed, zero-length first or last curves become loft end points, and the remaining curves must
' all be open or all be closed. When the options ask for seam adjustment, each curve is aligned in
' place to the one before it. The loft method chosen by the fit option then runs, multiple result
' pieces are joined, and kinky faces are split before output.
Option Explicit On

Imports Rhino
Imports Rhino.Geometry.Collections
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports System.Collections.Generic
Imports System.Drawing
Imports Grasshopper.Kernel.Types

Namespace SurfaceComponents
  Public Class Component_LoftSurface
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Loft", "Loft", "Create a lofted surface through a set of section curves.", "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_InputParamManager)

      ' Giving the options parameter a default LoftOptions value lets the component solve with
      ' nothing connected to that input.
      Dim lp As New Param_LoftOptions
      lp.SetPersistentData(New LoftOptions)

      pManager.AddCurveParameter("Curves", "C", "Section curves", GH_ParamAccess.list)
      pManager.AddParameter(lp, "Options", "O", "Loft options", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As Grasshopper.Kernel.GH_Component.GH_OutputParamManager)
      pManager.AddBrepParameter("Loft", "L", "Resulting Loft surfaces", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal access As Grasshopper.Kernel.IGH_DataAccess)

      '//Collect input data
      Dim iLoftOptions As LoftOptions = Nothing
      If Not access.GetData(1, iLoftOptions) Then Return

      If Not iLoftOptions.IsValid Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, iLoftOptions.IsValidWhyNot)
        Return
      End If

      Dim iCurves As New List(Of Curve)
      If Not access.GetDataList(0, iCurves) Then Return

      '//Remove all null curves
      For i As Integer = iCurves.Count - 1 To 0 Step -1
        If iCurves(i) Is Nothing Then
          iCurves.RemoveAt(i)
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Null profile curve was removed")
        ElseIf Not iCurves(i).IsValid Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Invalid profile curve in loft, this may cause problems.")
        End If
      Next

      If iCurves.Count = 0 Then Return

      '//Remove zero-length curves from the adjustment list
      Dim iStartpoint As Point3d = Point3d.Unset
      Dim iEndpoint As Point3d = Point3d.Unset
      ' A degenerate first or last section becomes a point that the loft starts or ends at.
      ' Zero-length curves in the interior are left in place.
      If iCurves.Count > 0 AndAlso iCurves(0).GetLength < 1.0E-32 Then
        iStartpoint = iCurves(0).PointAtStart
        iCurves.RemoveAt(0)
      End If
      If iCurves.Count > 0 AndAlso iCurves(iCurves.Count - 1).GetLength < 1.0E-32 Then
        iEndpoint = iCurves(iCurves.Count - 1).PointAtStart
        iCurves.RemoveAt(iCurves.Count - 1)
      End If

      If iCurves.Count = 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "You need at least one non-zero-length curve for a loft.")
        Return
      End If

      '//Check if all curves are either open or closed
      Dim iIsClosedLoft As Boolean = iCurves(0).IsClosed
      For Each c As Curve In iCurves
        If iIsClosedLoft <> c.IsClosed Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Loft only works if all curves are open, or all curves are closed.")
          Return
        End If
      Next

      '//Get useful information from the loft Options
      If iLoftOptions.AdjustSeams Then
        ' Alignment is chained: each curve is matched to the start point and start tangent of the
        ' curve before it, after that curve was itself adjusted. Curves are changed in place
        ' within the list.
        Dim iPreviousPt As Point3d = iCurves(0).PointAtStart
        Dim iPreviousVec As Vector3d = iCurves(0).TangentAtStart
        For i As Integer = 1 To iCurves.Count - 1
          Dim c As Curve = iCurves(i)
          If iIsClosedLoft Then
            Dim t As Double
            c.ClosestPoint(iPreviousPt, t)
            Dim iPt As Point3d = c.PointAt(t)
            Dim iVec As Vector3d = c.TangentAt(t)
            ' The seam is moved only when it lies more than one percent of the curve length from
            ' the closest point. For a circle of length 100, a seam within 1 unit is left alone.
            If c.PointAtStart.DistanceTo(iPt) > (c.GetLength * 0.01) Then
              c.ChangeClosedCurveSeam(t)
            End If
            ' With a 90° tolerance, IsParallelTo returns a negative value when the tangents point
            ' in opposite directions, so the curve is reversed to run the same way as its
            ' predecessor.
            If iPreviousVec.IsParallelTo(iVec, Math.PI * 0.5) < 0 Then
              c.Reverse()
              iVec.Reverse()
            End If
          Else
            Dim iSDist As Double = c.PointAtStart.DistanceTo(iPreviousPt)
            Dim iEDist As Double = c.PointAtEnd.DistanceTo(iPreviousPt)
            ' An open curve is flipped when its end lies nearer the previous start than its own
            ' start, so all sections start on the same side.
            If iSDist > iEDist Then
              c.Reverse()
            End If
          End If
          iPreviousPt = c.PointAtStart
          iPreviousVec = c.TangentAtStart
        Next
      End If

      Dim iResults() As Brep = Nothing
      Select Case iLoftOptions.LoftFit
        Case LoftSimplify.None
          iResults = Brep.CreateFromLoft(iCurves, iStartpoint, iEndpoint, iLoftOptions.LoftType, iLoftOptions.ClosedLoft, GH_Component.DocumentAngleTolerance)
        Case LoftSimplify.Rebuild
          iResults = Brep.CreateFromLoftRebuild(iCurves, iStartpoint, iEndpoint, iLoftOptions.LoftType, iLoftOptions.ClosedLoft, GH_Component.DocumentAngleTolerance, iLoftOptions.RebuildCount)
        Case LoftSimplify.Refit
          iResults = Brep.CreateFromLoftRefit(iCurves, iStartpoint, iEndpoint, iLoftOptions.LoftType, iLoftOptions.ClosedLoft, GH_Component.DocumentAngleTolerance, iLoftOptions.RefitTolerance)
      End Select

      If iResults Is Nothing OrElse iResults.Length <= 0 Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Loft could not be constructed.")
        Return
      End If

      Dim srf As Brep
      If iResults.Length = 1 Then
        srf = iResults(0)

      Else
        ' Several loft pieces are joined with a fixed 0.00001 tolerance, and only the first joined
        ' brep is output. If joining yields nothing, srf stays unset and the solve ends below.
        Dim joined As Brep() = Brep.JoinBreps(iResults, 0.00001)
        If joined IsNot Nothing AndAlso joined.Length > 0 Then srf = joined(0)
      End If

      If srf Is Nothing Then Return

      Dim anglepar As Double = RhinoMath.Clamp(GH_Component.DocumentAngleTolerance, RhinoMath.ToRadians(0.1), RhinoMath.ToRadians(2.0))
      srf.Faces.SplitKinkyFaces(anglepar)

      access.SetData(0, srf)

    End Sub

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{A7A41D0A-2188-4f7a-82CC-1A2C4E4EC850}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As Bitmap
      Get
        Return My.Resources.Resources.Loft_24x24
      End Get
    End Property
  End Class
End Namespace
