' Extrudes a point, curve, surface or brep along a vector as a Grasshopper component.
' SolveInstance reads one geometry item and one vector, rejects invalid vectors, and passes both
' to the goo-level Extrude. That method converts the input and dispatches it to a typed overload.
' Points become lines, curves become extruded surfaces turned into breps with their kinks split,
' and surfaces and breps go to Component_ExtrudeLinear.Extrude_Brep. A Nothing result from any
' stage reaches the output together with an error message.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Namespace SurfaceComponents

  Public Class Component_Extrude
    Inherits GH_Component

    Public Sub New()
      MyBase.New("Extrude", "Extr", "Extrude points, curves and surfaces along a vector.", "Surface", "Freeform")
    End Sub

    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddGeometryParameter("Base", "B", "Profile surface", GH_ParamAccess.item)
      pManager.AddVectorParameter("Direction", "D", "Extrusion direction", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddGeometryParameter("Extrusion", "E", "Extrusion result", GH_ParamAccess.item)
    End Sub

    Protected Overrides Sub SolveInstance(ByVal access As IGH_DataAccess)
      Dim goo As IGH_GeometricGoo = Nothing
      Dim vec As Vector3d = Vector3d.Unset

      If Not access.GetData(0, goo) Then Return
      If Not access.GetData(1, vec) Then Return
      ' An unset vector, like the default above, fails IsValid, so the component stops with no
      ' output and no message.
      If Not vec.IsValid Then Return

      Dim result As IGH_GeometricGoo = Extrude(goo, vec)
      ' Nothing covers both a too-short vector and a type that no conversion accepts; the error is
      ' raised and Nothing is still written to the output.
      If result Is Nothing Then
        AddRuntimeMessage(GH_RuntimeMessageLevel.Error, $"Cannot extrude {goo.TypeName} geometry.")
      End If
      access.SetData(0, result)
    End Sub

    Public Function Extrude(base As IGH_GeometricGoo, dir As Vector3d) As IGH_GeometricGoo
      ' Vectors shorter than the document tolerance give no result; with a tolerance of 0.01, the
      ' vector (0,0,0.005) has length 0.005 and returns Nothing.
      If dir.Length < DocumentTolerance() Then Return Nothing

      Dim bp = TryCast(base, GH_Point)
      ' A point extrudes to the straight line from the point to the point moved by dir.
      If bp IsNot Nothing Then Return GH_Convert.ToGeometricGoo(Extrude(bp.Value, dir))

      ' Cast to GH_Conversion, i = 0 and 1 are the Primary and Secondary passes, so every type is
      ' tried with primary conversion before any secondary one; within a pass, curves come before
      ' surfaces and surfaces before breps.
      For i = 0 To 1
        Dim curve As Curve = Nothing
        If GH_Convert.ToCurve(base, curve, CType(i, GH_Conversion)) Then Return GH_Convert.ToGeometricGoo(Extrude(curve, dir))

        Dim srf As GH_Surface = Nothing
        Dim brep As Rhino.Geometry.Brep = Nothing
        ' GH_Surface.Value is a Brep, so surfaces also go to the brep overload.
        If GH_Convert.ToGHSurface(base, CType(i, GH_Conversion), srf) Then Return GH_Convert.ToGeometricGoo(Extrude(srf.Value, dir))
        If GH_Convert.ToBrep(base, brep, CType(i, GH_Conversion)) Then Return GH_Convert.ToGeometricGoo(Extrude(brep, dir))
      Next

      Return Nothing
    End Function
    Public Function Extrude(base As Point3d, dir As Vector3d) As Line?
      Return New Line(base, base + dir)
    End Function

    Public Function Extrude(base As Curve, dir As Vector3d) As GeometryBase
      ' Surface.CreateExtrusion returns Nothing when the curve can't be extruded, and the caller
      ' reports that as an error.
      Dim srf = Surface.CreateExtrusion(base, dir)
      If srf Is Nothing Then Return Nothing

      Dim res As Rhino.Geometry.Brep = srf.ToBrep()
      If res IsNot Nothing Then
        ' The document angle tolerance is clamped to between 0.1 and 2 degrees, in radians, before
        ' faces are split at kinks: 1 degree is kept, 5 degrees becomes 2, and 0.01 becomes 0.1.
        res.Faces.SplitKinkyFaces(RhinoMath.Clamp(DocumentAngleTolerance(), RhinoMath.ToRadians(0.1), RhinoMath.ToRadians(2.0)))
      End If

      Return res
    End Function

    Public Function Extrude(brep As Rhino.Geometry.Brep, dir As Vector3d) As GeometryBase
      ' Brep extrusion is delegated to Component_ExtrudeLinear, and its result, including Nothing,
      ' is returned as is.
      Dim res = Component_ExtrudeLinear.Extrude_Brep(brep, dir)
      If res IsNot Nothing Then Return res

      Return Nothing
    End Function

    Private Shared Function CreateExtrusion(outer As Curve, inner As IEnumerable(Of Curve), dir As Vector3d, solid As Boolean) As Extrusion
      If Not outer.IsValid Then Return Nothing

      Dim tp = outer.PointAtStart
      Dim tdir = outer.TangentAtStart
      Dim tpl As Plane
      If outer.IsLinear() Then
        tpl = New Plane(tp, tdir, Vector3d.CrossProduct(dir, tdir))
        If tpl.IsValid = False Then Return Nothing
      ElseIf outer.TryGetPlane(tpl) = False Then
        Return Nothing
      End If

      ' Calculate transformations
      Dim result As New Extrusion()
      If result.SetPathAndUp(tp, tp + dir, tdir) = False Then Return Nothing

      Dim p1, p2 As Transform
      If result.GetProfileTransformation(0.0).TryGetInverse(p1) = False Then Return Nothing
      If result.GetProfileTransformation(1.0).TryGetInverse(p2) = False Then Return Nothing

      Dim pathPlane = result.GetPathPlane(0.0)
      outer = Curve.ProjectToPlane(outer, pathPlane)
      If outer Is Nothing Then Return Nothing

      If outer.Transform(p1) = False Then Return Nothing
      If outer.IsValid() = False Then Return Nothing
      If result.SetOuterProfile(outer, solid) = False Then Return Nothing

      For Each crv As Curve In inner
        Dim dup = Curve.ProjectToPlane(crv, pathPlane)
        If dup Is Nothing Then Return Nothing
        If dup.Transform(p1) = False Then Return Nothing
        If dup.IsValid() = False Then Return Nothing
        If result.AddInnerProfile(dup) = False Then Return Nothing
      Next

      Dim cos = (tpl.Normal * dir)
      If Math.Abs(cos) < 0.1 Then Return Nothing

      Dim vec = If(cos < 0, -tpl.Normal, tpl.Normal)
      result.MiterPlaneNormalAtStart = (p1 * vec)
      result.MiterPlaneNormalAtEnd = (p2 * vec)
      Return CType(result.Transpose(True), Extrusion)
    End Function

    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        ' Saved definitions find this component by this GUID, so it must not change.
        Return New Guid("{962034E9-CC27-4394-AFC4-5C16E3447CF9}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap

      Get
        Return My.Resources.Resources.ExtrudeStraight_24x24
      End Get

    End Property
  End Class
End Namespace
