Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports Rhino
Imports Rhino.Geometry

Namespace SurfaceComponents

  ''' <summary>
  ''' Represents a Grasshopper component that extrudes curves and surfaces to a point.
  ''' </summary>
  Public Class Component_ExtrudeToPoint
    Inherits GH_Component

    ''' <summary>
    ''' Initializes a new instance of the Component_ExtrudeToPoint class.
    ''' </summary>
    Public Sub New()
      MyBase.New("Extrude Point", "Extr", "Extrude curves and surfaces to a point.", "Surface", "Freeform")
    End Sub

    ''' <summary>
    ''' Registers the input parameters for the component.
    ''' </summary>
    ''' <param name="pManager">The input parameter manager.</param>
    Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_Component.GH_InputParamManager)
      pManager.AddGeometryParameter("Base", "B", "Profile curve or surface", GH_ParamAccess.item)
      pManager.AddPointParameter("Point", "P", "Extrusion tip", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' Registers the output parameters for the component.
    ''' </summary>
    ''' <param name="pManager">The output parameter manager.</param>
    Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_Component.GH_OutputParamManager)
      pManager.AddBrepParameter("Extrusion", "E", "Extrusion result", GH_ParamAccess.item)
    End Sub

    ''' <summary>
    ''' Solves the instance of the component.
    ''' </summary>
    ''' <param name="iData">The input data access object.</param>
    Protected Overrides Sub SolveInstance(ByVal iData As IGH_DataAccess)
      Dim geo As IGH_GeometricGoo = Nothing

      Dim pt As Point3d = Point3d.Unset
      ' A missing or invalid tip point leaves the output empty and adds no message.
      If Not iData.GetData(0, geo) Then Return
      If Not iData.GetData(1, pt) Then Return
      If Not pt.IsValid Then Return

      Dim crv As Curve = Nothing
      ' Conversion order is primary curve, primary brep, secondary curve, then secondary brep.
      ' Input that converts both ways is always treated as a curve.
      If GH_Convert.ToCurve_Primary(geo, crv) Then
        Dim srf = Surface.CreateExtrusionToPoint(crv, pt)
        If srf Is Nothing Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Curve could not be extruded.")
          Return
        End If

        Dim res As Rhino.Geometry.Brep = srf.ToBrep()
        If res IsNot Nothing Then
          ' Same clamp as the other extrusions: the document angle tolerance is limited to 0.1°–2°
          ' before kinky faces are split.
          res.Faces.SplitKinkyFaces(RhinoMath.Clamp(DocumentAngleTolerance(), RhinoMath.ToRadians(0.1), RhinoMath.ToRadians(2.0)))
        End If
        iData.SetData(0, res)
        Return
      End If

      Dim brep As Rhino.Geometry.Brep = Nothing
      If GH_Convert.ToBrep_Primary(geo, brep) Then
        ' A brep is not extruded as a whole. Only its naked edges are swept to the tip and joined
        ' back on.
        brep = ExtrudeBrep(brep, pt)
        If brep Is Nothing Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "Brep could not be extruded.")
          Return
        End If

        iData.SetData(0, brep)
        Return
      End If

      crv = Nothing
      If GH_Convert.ToCurve_Secondary(geo, crv) Then
        Dim srf = Surface.CreateExtrusionToPoint(crv, pt)
        If srf Is Nothing Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, $"{geo.TypeName} could not be extruded.")
          Return
        End If

        Dim res As Rhino.Geometry.Brep = srf.ToBrep()
        If res IsNot Nothing Then
          res.Faces.SplitKinkyFaces(RhinoMath.Clamp(DocumentAngleTolerance(), RhinoMath.ToRadians(0.1), RhinoMath.ToRadians(2.0)))
        End If
        iData.SetData(0, res)
        Return
      End If

      brep = Nothing
      If GH_Convert.ToBrep_Secondary(geo, brep) Then
        brep = ExtrudeBrep(brep, pt)
        If brep Is Nothing Then
          AddRuntimeMessage(GH_RuntimeMessageLevel.Error, $"{geo.TypeName} could not be extruded.")
          Return
        End If

        iData.SetData(0, brep)
        Return
      End If

      ' Unsupported input only raises a warning, not an error.
      MyBase.AddRuntimeMessage(GH_RuntimeMessageLevel.Warning, $"Cannot extrude {geo.TypeName} geometry.")
    End Sub

    ''' <summary>
    ''' Extrudes the naked edges of a brep to a tip point and joins the result with the brep.
    ''' </summary>
    ''' <param name="brp">The brep to extrude.</param>
    ''' <param name="tip">The point to extrude to.</param>
    ''' <returns>The joined brep, or the original brep if it has no naked edges or joining failed.</returns>
    Public Shared Function ExtrudeBrep(brp As Rhino.Geometry.Brep, tip As Point3d) As Rhino.Geometry.Brep
      Dim crvs As New List(Of Curve)()
      For i As Integer = 0 To brp.Edges.Count - 1
        ' An edge with a single trim belongs to one face only, so it is a naked edge.
        If brp.Edges(i).TrimCount = 1 Then
          crvs.Add(brp.Edges(i).DuplicateCurve)
        End If
      Next

      ' A closed brep has no naked edges and is returned unchanged.
      If crvs.Count = 0 Then Return brp

      Dim srfs As New List(Of Rhino.Geometry.Brep)()
      srfs.Add(brp)

      For i As Integer = 0 To crvs.Count - 1
        Dim edgeSurf = Surface.CreateExtrusionToPoint(crvs(i), tip)
        ' An edge that cannot be extruded is skipped, and the join continues without that piece.
        If edgeSurf IsNot Nothing Then
          Dim addsurf As Rhino.Geometry.Brep = edgeSurf.ToBrep()
          addsurf.Faces.SplitKinkyFaces(RhinoMath.Clamp(DocumentAngleTolerance(), RhinoMath.ToRadians(0.1), RhinoMath.ToRadians(2.0)))
          srfs.Add(addsurf)
        End If
      Next

      ' The join uses a fixed tolerance of 0.0001, independent of the document tolerance.
      Dim wall As Rhino.Geometry.Brep() = Rhino.Geometry.Brep.JoinBreps(srfs, 0.0001)
      If wall Is Nothing Then Return brp

      ' Only the first joined piece is returned. Any further disjoint pieces are dropped.
      Return wall(0)
    End Function

    ''' <summary>
    ''' Gets the exposure level of the component.
    ''' </summary>
    Public Overrides ReadOnly Property Exposure() As GH_Exposure
      Get
        Return GH_Exposure.tertiary Or GH_Exposure.obscure
      End Get
    End Property

    ''' <summary>
    ''' Gets the ComponentGuid of the component.
    ''' </summary>
    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        ' Saved definitions find this component by this id, so it must never change.
        Return New Guid("{BE6636B2-2F1A-4d42-897B-FDEF429B6F17}")
      End Get
    End Property

    ''' <summary>
    ''' Gets the Icon of the component.
    ''' </summary>
    Protected Overrides ReadOnly Property Icon() As Drawing.Bitmap
      Get
        Return My.Resources.Resources.ExtrudeToPoint_24x24
      End Get
    End Property
  End Class

End Namespace
