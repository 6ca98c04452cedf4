' Tests whether a surface is planar and reports its plane, with an option to judge trimmed
' surfaces only by the part inside their trims. A trimmed face that fails the face's own planarity
' test, with Interior on, gets a second test. Points are gathered along trim-aware iso-curves in
' both directions, a plane is fitted to them, and the fit deviation is compared with the document
' tolerance. Any reported plane is moved so that its origin is nearest the centre of the brep's
' bounding box.
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports System.Collections.Generic

Namespace AnalysisComponents
  Public Class Component_SurfaceIsPlanar
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Is Planar", "Planar", "Test whether a surface is planar", "Surface", "Analysis")
    End Sub

    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{D4BC9653-C770-4bee-A31D-D120CBB75B39}")
      End Get
    End Property
    Protected Overrides ReadOnly Property Icon As Drawing.Bitmap
      Get
        Return My.Resources.PlanarSurface_24x24
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddSurfaceParameter("Surface", "S", "Surface to test for planarity", GH_ParamAccess.item)
      pManager.AddBooleanParameter("Interior", "I", "Limit planarity test to the interior of trimmed surfaces", GH_ParamAccess.item, True)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddBooleanParameter("Planar", "F", "Planarity flag of surface", GH_ParamAccess.item)
      pManager.AddPlaneParameter("Plane", "P", "Surface plane", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(access As IGH_DataAccess)
      Dim brep_original As Brep = Nothing
      If Not access.GetData(0, brep_original) Then Return

      Dim interior As Boolean = True
      If Not access.GetData(1, interior) Then Return

      Dim face As BrepFace = brep_original.Faces(0)
      Dim is_planar As Boolean = face.IsPlanar(GH_Component.DocumentTolerance)
      Dim srf_plane As Plane = Plane.WorldXY
      Dim bounding_box As BoundingBox = brep_original.GetBoundingBox(True)

      ' The interior sampling path runs only for a trimmed face that failed the first test with
      ' Interior on. In every other case the face is asked for its plane directly, with the
      ' bounding-box diagonal as tolerance, so a loose plane can still be found for curved faces.
      If is_planar OrElse Not interior OrElse face.IsSurface Then
        If Not face.TryGetPlane(srf_plane, bounding_box.Diagonal.Length) Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Surface plane could not be found at all.")
          srf_plane = Plane.Unset
        End If
      Else
        ' srf_plane is replaced by reference with the fitted plane, or with Plane.Unset when
        ' fitting fails.
        Dim deviation = MeasureInteriorDeviation(face, srf_plane)
        If Double.IsNaN(deviation) Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, "Could not find an approximate plane for this surface.")
          is_planar = False
          srf_plane = Plane.Unset
        Else
          ' A deviation up to the tolerance counts as planar, so this path can report true for a
          ' face that failed the first test.
          is_planar = deviation <= GH_Component.DocumentTolerance()
        End If
      End If

      access.SetData(0, is_planar)
      ' Plane.Unset is not valid, so the plane output stays empty when no plane was found, while
      ' the planarity flag is still written.
      If srf_plane.IsValid Then
        srf_plane.Origin = srf_plane.ClosestPoint(bounding_box.Center)
        access.SetData(1, srf_plane)
      End If
    End Sub

    ''' <summary>
    ''' Returns the fit deviation of the sampled interior points, or NaN when no plane fits; the
    ''' caller treats NaN as not planar and warns.
    ''' </summary>
    Private Shared Function MeasureInteriorDeviation(face As BrepFace, ByRef fit_plane As Rhino.Geometry.Plane) As Double
      Dim points As New List(Of Point3d)()
      AppendInteriorPoints(face, 0, points)
      AppendInteriorPoints(face, 1, points)

      'Fit a plane and return the deviation
      Dim deviation As Double
      If Plane.FitPlaneToPoints(points, fit_plane, deviation) = PlaneFitResult.Failure Then
        fit_plane = Plane.Unset
        Return Double.NaN
      End If
      Return deviation
    End Function

    Private Shared Sub AppendInteriorPoints(face As BrepFace, direction As Integer, points As List(Of Point3d))
      Dim MaxSamples As Integer = 10

      Dim panels = face.GetSpanVector(direction)
      ' Samples per span grow with degree but are capped at 10: a cubic direction gets 9, while a
      ' quintic would get 15 and is held to 10.
      Dim samples As Integer = Math.Min(MaxSamples, face.Degree(direction) * 3)

      'Get a family of isoparameters in the direction we are measuring
      Dim isoparameters As New List(Of Double)()
      For i As Integer = 0 To panels.Length - 2
        Dim spanStart = panels(i)
        Dim spanEnd = panels(i + 1)
        For j As Integer = 0 To samples - 1
          ' t runs from 0 up to but not including 1, so with 3 samples a span from 0 to 1 yields
          ' 0, 1/3 and 2/3. The end of the last span is never sampled.
          Dim t = j / samples
          isoparameters.Add(spanStart + t * (spanEnd - spanStart))
        Next
      Next

      'If we are working with a trim-aware surface, we have to be slightly more
      'clever about the parameters we use.
      For Each t As Double In isoparameters
        AppendTrimAwareIsoCurvePoints(face, direction, t, points)
      Next
    End Sub

    Private Shared Sub AppendTrimAwareIsoCurvePoints(face As BrepFace, direction As Integer, parameter As Double, points As List(Of Point3d))
      'We are measuring along the surface, so use the iso-curve perpendicular
      'to the family of iso-curves we are using to get planar points.
      Dim crvs = face.TrimAwareIsoCurve(1 - direction, parameter)

      ' 1 - direction turns 0 into 1 and 1 into 0. A trim-aware iso-curve can come back as several
      ' pieces where trims cut it, and each piece is sampled separately.
      If crvs IsNot Nothing Then
        For Each crv In crvs
          Dim sample_points As Point3d() = Nothing
          ' Each piece is divided into span count times degree segments with both ends kept, so a
          ' single-span cubic is cut into 3 segments.
          crv.DivideByCount(crv.SpanCount * crv.Degree, True, sample_points)
          points.AddRange(sample_points)
        Next
      End If
    End Sub

  End Class
End Namespace
