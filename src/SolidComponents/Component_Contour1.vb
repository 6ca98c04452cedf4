' Slices a Brep, surface or mesh with a stack of parallel planes a fixed distance apart and
' outputs the section curves as a tree with one branch per plane. SolveInstance first walks the
' start plane backwards until it lies below the shape's bounding box. It then steps forward,
' passing each plane to the shared Contour dispatcher, until IsSectionPlane reports that the plane
' is past the box. One MeshIntersectionCache lives for each solve and is handed to every mesh
' slice.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect
Imports System
Imports System.Collections.Generic
Imports System.Linq

Namespace SolidComponents
  Public Class Component_Contour1
    Inherits GH_Component
    Public Sub New()
      MyBase.New("Contour", "Contour",
        "Create a set of Brep or Mesh contours",
        "Intersect", "Mathematical")
    End Sub

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
      Get
        Return My.Resources.Contour_24x24
      End Get
    End Property

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.secondary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{3B112FB6-3EBA-42d2-BA75-0F903C18FAAB}")
      End Get
    End Property

    Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
      pManager.AddGeometryParameter("Shape", "S", "Brep or Mesh to contour",
        GH_ParamAccess.item)
      pManager.AddPointParameter("Point", "P", "Contour start point",
        GH_ParamAccess.item, Rhino.Geometry.Point3d.Origin)
      pManager.AddVectorParameter("Direction", "N", "Contour normal direction",
        GH_ParamAccess.item, Rhino.Geometry.Vector3d.ZAxis)
      pManager.AddNumberParameter("Distance", "D", "Distance between contours",
        GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
      pManager.AddCurveParameter("Contours", "C", "Resulting contours (grouped by section)",
        GH_ParamAccess.tree)
    End Sub

    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
      Dim shape As IGH_GeometricGoo = Nothing
      Dim start As Point3d = Point3d.Unset
      Dim normal As Vector3d = Vector3d.Unset
      Dim distance As Double = Double.NaN

      If Not DA.GetData(0, shape) Then Return
      If Not DA.GetData(1, start) Then Return
      If Not DA.GetData(2, normal) Then Return
      If Not DA.GetData(3, distance) Then Return
      If Not start.IsValid Then Return
      If Not normal.IsValid Then Return
      If Not RhinoMath.IsValidDouble(distance) Then Return

      If normal.IsTiny() Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Normal direction vector cannot be zero-length")
        Return
      End If

      If Math.Abs(distance) < DocumentTolerance() Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error,
                      "Contour distance must be larger than the document absolute tolerance")
        Return
      End If

      ' A negative distance becomes a positive step along the reversed normal; the planes land at
      ' the same positions and only their normals flip.
      If distance < 0.0 Then
        distance = Math.Abs(distance)
        normal.Reverse()
      End If

      normal.Unitize()
      Dim bbox = shape.Boundingbox

      Dim output As New GH_Structure(Of GH_Curve)()
      ' The iteration index replaces the first element of the target path, so target {0} on
      ' iteration 3 gives {3}; each section then adds its own index: {3;0}, {3;1}, and so on.
      Dim pth As GH_Path = DA.ParameterTargetPath(0)
      pth = pth.AppendElement(DA.Iteration)
      pth = pth.CullFirstElement()

      ' Make sure start point is outside brep
      Dim plane As Plane = New Plane(start, normal)

      ' Steps backwards until the box lies wholly on the plane's positive side. Each pass tests
      ' the plane built on the previous pass, so the plane stays on the lattice through the given
      ' start. For example, start z=5, step 2 and box z 0..10 stops at z=-1. A start already below
      ' the box exits at once.
      For i As Integer = 0 To Integer.MaxValue
        Dim bTooLow As Boolean = IsSectionPlane(plane, bbox) = PlaneSection.TooLow
        If bTooLow Then Exit For
        plane = New Plane((start - (((i * distance) * normal))), normal)
      Next

      ' From here every contour height is the original start plus a whole multiple of distance.
      start = plane.Origin

      Using intersection_cache As New MeshIntersectionCache()
        Dim bAddedAny As Boolean = False
        Dim iPathIndex As Integer = (-1)
        For i As Integer = 0 To Integer.MaxValue
          ' The escape key is polled only on every 64th plane; pressing it aborts the whole
          ' solution with no output.
          If i Mod 64 = 0 AndAlso GH_Document.IsEscapeKeyDown Then
            Dim doc = OnPingDocument()
            If doc Is Nothing Then Exit Sub
            doc.RequestAbortSolution()
            Exit Sub
          End If

          plane = New Plane((start + (((i * distance) * normal))), normal)
          Dim plane_fit = IsSectionPlane(plane, bbox)
          Dim bTooHigh As Boolean = plane_fit = PlaneSection.TooHigh
          If bTooHigh Then Exit For

          Dim contours = Contour(shape, plane, intersection_cache)
          If contours Is Nothing Then contours = New List(Of GH_Curve)()
          ' Empty sections before the first hit get no branch, so branch 0 is the first plane that
          ' cuts the shape; after that every plane takes an index, keeping gaps aligned with the
          ' plane spacing.
          If (contours.Count <> 0) OrElse bAddedAny Then
            iPathIndex = iPathIndex + 1
            output.AppendRange(contours, pth.AppendElement(iPathIndex))
            bAddedAny = True
          End If
        Next

        ' Drops null or empty branches from the end only, stopping at the last non-empty one, so
        ' trailing misses go and interior gaps stay.
        For i As Integer = (output.PathCount - 1) To 0 Step (-1)
          If (output.Branches(i) Is Nothing) Then
            output.RemovePath(output.Path(i))
          ElseIf (output.Branches(i).Count = 0) Then
            output.RemovePath(output.Path(i))
          Else
            Exit For
          End If
        Next
      End Using
      DA.SetDataTree(0, output)
    End Sub

    ''' <summary>
    ''' A null shape or an invalid plane returns Nothing, which callers turn into an empty list.
    ''' Other geometry is tried as a Brep first, then as a mesh, and anything that converts to
    ''' neither throws.
    ''' </summary>
    Public Shared Function Contour(ByVal shape As IGH_GeometricGoo,
                                   ByVal plane As Plane,
                                   ByVal cache As MeshIntersectionCache) As List(Of GH_Curve)
      If shape Is Nothing Then Return Nothing
      If Not plane.IsValid Then Return Nothing

      If TypeOf (shape) Is GH_Brep Then
        Return Contour(CType(shape, GH_Brep).Value, plane)
      ElseIf TypeOf (shape) Is GH_Surface Then
        Return Contour(CType(shape, GH_Surface).Value, plane)
      ElseIf TypeOf (shape) Is GH_Mesh Then
        Return Contour(CType(shape, GH_Mesh).Value, plane, cache)
      End If

      Dim brep As Brep = Nothing
      If GH_Convert.ToBrep(shape, brep, GH_Conversion.Both) Then
        Return Contour(brep, plane)
      End If

      Dim mesh As Mesh = Nothing
      If GH_Convert.ToMesh(shape, mesh, GH_Conversion.Both) Then
        If Not mesh.IsValid Then Return Nothing
        Return Contour(mesh, plane, cache)
      End If

      Throw New InvalidOperationException("Shape must be a Mesh or a Brep")
    End Function

    Private Shared Function Contour(ByVal brep As Brep, ByVal plane As Plane) As List(Of GH_Curve)
      Dim curves As Curve() = Nothing
      Dim points As Point3d() = Nothing
      ' Uses the active document's absolute tolerance, discards the intersection points, and joins
      ' the curve pieces into as few curves as possible.
      Intersection.BrepPlane(brep, plane, RhinoDoc.ActiveDoc.ModelAbsoluteTolerance, curves, points)
      If curves Is Nothing Then Return Nothing

      curves = Curve.JoinCurves(curves)
      Dim output As New List(Of GH_Curve)()
      For Each curve As Curve In curves
        output.Add(New GH_Curve(curve))
      Next
      Return output
    End Function

    Private Shared Function Contour(ByVal mesh As Mesh,
                                    ByVal plane As Plane,
                                    ByVal cache As MeshIntersectionCache) As List(Of GH_Curve)
      ' Each returned polyline becomes one PolylineCurve.
      Dim polylines As Polyline() = Intersection.MeshPlane(mesh, cache, plane, RhinoDoc.ActiveDoc.ModelAbsoluteTolerance)
      If polylines Is Nothing Then Return Nothing

      Dim output As New List(Of GH_Curve)()
      For i As Integer = 0 To polylines.Length - 1
        output.Add(New GH_Curve(New PolylineCurve(polylines(i))))
      Next
      Return output
    End Function

    ''' <summary>
    ''' Uses the signs of the eight box corners' distances: corners on both sides give Valid, all
    ''' positive gives TooLow and all negative gives TooHigh. Corners exactly on the plane count for
    ''' neither side, so a box lying flat in the plane is Valid. For example, plane z=0 with box z
    ''' 2..4 is TooLow.
    ''' </summary>
    Public Shared Function IsSectionPlane(ByVal plane As Plane, ByVal box As BoundingBox) As PlaneSection
      Dim has_positive As Boolean = False
      Dim has_negative As Boolean = False
      For Each p As Point3d In box.GetCorners()
        Dim distance As Double = plane.DistanceTo(p)
        If distance < 0.0 Then
          has_negative = True
        ElseIf distance > 0.0 Then
          has_positive = True
        End If
      Next
      If has_negative Then
        If has_positive Then
          Return PlaneSection.Valid
        Else
          Return PlaneSection.TooHigh
        End If
      Else
        If has_positive Then Return PlaneSection.TooLow
        Return PlaneSection.Valid
      End If
    End Function
  End Class

End Namespace
