Imports System.Drawing

Imports Grasshopper
Imports Grasshopper.GUI
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types
Imports Grasshopper.Kernel.Undo.Actions

Imports Grasshopper.Kernel

Imports Rhino
Imports Rhino.Geometry
Imports Rhino.Geometry.Intersect
Imports Rhino.Display
Imports Rhino.DocObjects

Namespace AnalysisComponents
''' <summary>
''' The topology component gives the topological information of a brep and previews it.
''' </summary>
Public Class Component_BRepTopology : Inherits GH_Component
#Region "Component Construction"
  ''' <summary>
  ''' Component Constructor
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub New()
    MyBase.New("Brep Topology", "Topology", _
               "Get and display the topology of a brep.", _
               "Surface", "Analysis")
    ' The preview is off until the user turns it on.
    Me.Hidden = True
  End Sub

  ''' <summary>
  ''' Assign the input parameters.
  ''' </summary>
  ''' <param name="pManager"></param>
  ''' <remarks></remarks>
  Protected Overrides Sub RegisterInputParams(ByVal pManager As GH_InputParamManager)
    pManager.AddBrepParameter("Brep", "B", "Base Brep", GH_ParamAccess.item)
    ' The input brep's own preview is hidden so it does not cover the coloured faces.
    pManager.HideParameter(0)
  End Sub

  ''' <summary>
  ''' Register output parameters.
  ''' </summary>
  ''' <param name="pManager"></param>
  ''' <remarks></remarks>
  Protected Overrides Sub RegisterOutputParams(ByVal pManager As GH_OutputParamManager)
    pManager.AddIntegerParameter("Face|Face Adjacency", "FF", "For each face lists all faces that surround it.", GH_ParamAccess.tree)
    pManager.AddIntegerParameter("Face|Edge Adjacency", "FE", "For each face lists all edges that surround it.", GH_ParamAccess.tree)
    pManager.AddIntegerParameter("Edge|Face Adjacency", "EF", "for each edge lists all faces that surround it.", GH_ParamAccess.tree)
  End Sub
#End Region

  Private Class BrepTopologyDisplay : Implements IDisposable, IGH_PreviewObject
#Region "Internal Members"
    Public Sub New(ByVal brep As Brep)
      If (brep Is Nothing) Then Throw New ArgumentNullException("brep")
      _brep = brep
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      _brep = Nothing
      If (Not (_faces) Is Nothing) Then
        For Each geometry As CommonObject In _faces
          If geometry IsNot Nothing Then geometry.Dispose()
        Next
        Me._faces.Clear()
        Me._faces = Nothing
      End If
      If (Not (_edges) Is Nothing) Then
        For Each geometry As CommonObject In _edges
          geometry.Dispose()
        Next
        Me._edges.Clear()
        Me._edges = Nothing
      End If
      If (Not (_mesh) Is Nothing) Then
        _mesh.Dispose()
        _mesh = Nothing
      End If
      _edgePoints = Nothing
      _facePoints = Nothing

      _faceColours = Nothing
      _edgeColours = Nothing
    End Sub

    Private Sub CacheData()
      ' The cache is filled lazily, and only once, through ClippingBox. After Dispose, _brep is
      ' Nothing, so nothing is rebuilt.
      If ((_mesh Is Nothing) AndAlso (Not (_brep) Is Nothing)) Then
        _mesh = New Mesh
        _edges = New List(Of Curve)
        _faces = New List(Of Mesh)
        _vertices = New List(Of Point3d)
        _edgePoints = New List(Of Point3d)
        _facePoints = New List(Of Point3d)

        _faceColours = New List(Of Color)
        _edgeColours = New List(Of Color)

        ' Pre-Calculate the bounding box.
        _boundingBox = _brep.GetBoundingBox(True)

        ' Perform sub-divding and create objects.
        CreateVertexData(_brep)
        CreateEdgeData(_brep)
        CreateFaceData(_brep)
      End If
    End Sub

    Private Sub CreateVertexData(ByVal brep As Brep)
      _vertices.AddRange(brep.DuplicateVertices)
    End Sub

    Private Sub CreateFaceData(ByVal brep As Brep)
      ' First of all preview the wholes via a mesh and isocurves.
      Dim joinedMeshParams As MeshingParameters = MeshingParameters.Minimal
      joinedMeshParams.JaggedSeams = False
      joinedMeshParams.GridMinCount = 100
      joinedMeshParams.GridMaxCount = 10000
      joinedMeshParams.RefineGrid = True
      joinedMeshParams.SimplePlanes = True
      ' The tolerance scales with the model: a 200-unit diagonal gives 2 units.
      joinedMeshParams.MinimumTolerance = 0.01 * _boundingBox.Diagonal.Length

      ' Create Mesh
      Dim wholes As Mesh() = Mesh.CreateFromBrep(brep, joinedMeshParams)
      If Not (wholes Is Nothing) Then
        _mesh.Append(wholes)
        ' The joined mesh is only used by IsVisible for ray tests against the whole brep.
        _mesh.Weld(Math.PI)

        ' Now create the Mesh and Curves for the individuals faces.
        ' For each face create an individual mesh colored uniquely. 
        ' Create list of matched colours. Index with same as face.
        Dim trimColourIndex As Int32 = 0
        Dim untrimColourIndex As Int32 = 0
        For Each face As BrepFace In brep.Faces
          ' Select the color and increment the index.
          Dim color As Color = Color.White
          If (face.IsSurface) Then
            ' Untrimmed faces cycle through their own 12-colour palette, and trimmed faces cycle
            ' through another. For example, the 13th untrimmed face takes m_untrimmed(0) again.
            color = m_untrimmed(untrimColourIndex)
            untrimColourIndex += 1
            If (untrimColourIndex >= m_untrimmed.Length) Then untrimColourIndex = 0
          Else
            color = m_trimmed(trimColourIndex)
            trimColourIndex += 1
            If (trimColourIndex >= m_trimmed.Length) Then trimColourIndex = 0
          End If
          _faceColours.Add(color)

          ' Create the Mesh.
          Dim faceMeshes As Mesh() = Mesh.CreateFromBrep(face.DuplicateFace(False), joinedMeshParams)
          ' A Nothing entry keeps _faces aligned by index with brep.Faces and _faceColours.
          If (faceMeshes Is Nothing) OrElse (faceMeshes.Length = 0) Then
            _faces.Add(Nothing)
          Else
            faceMeshes(0).VertexColors.CreateMonotoneMesh(color)
            _faces.Add(faceMeshes(0))
          End If
        Next face

        ' Clean up the Joined Mesh params.
        joinedMeshParams.Dispose()
      End If

    End Sub

    Private Sub CreateEdgeData(ByVal brep As Brep)

      ' We render the edges as curves.
      For Each edge As BrepEdge In brep.Edges
        Dim crv As Curve = edge.DuplicateCurve
        _edges.Add(crv)
        _edgeColours.Add(Color.Black)
        _edgePoints.Add(CurveMidPoint(crv))
      Next

    End Sub

    ''' <summary>
    ''' Get the midpoint of the furtherist point on a curve from the start.
    ''' </summary>
    ''' <param name="crv"></param>
    ''' <returns></returns>
    Private Function CurveMidPoint(ByVal crv As Curve) As Point3d

      ' Just use a classic midpoint for line work.
      If (crv.SpanCount = 1) AndAlso (crv.Degree < 3) Then
        Return crv.PointAtNormalizedLength(0.5)
      End If

      ' Now we have a non-linear curve.
      Dim elementCount As Int32 = Math.Max(8, (crv.SpanCount * crv.Degree * 5))
      Dim startPoint As Point3d = crv.PointAtStart
      Dim endPoint As Point3d = crv.PointAtEnd

      ' Start from the midpoint.
      Dim midT As Double = crv.Domain.Mid
      Dim furthest As Double = Double.MinValue

      For i = 0 To elementCount
        Dim t As Double = crv.Domain.ParameterAt(CDbl(i) / CDbl(elementCount))
        Dim p As Point3d = crv.PointAt(t)
        Dim dx1 = ((p.X - startPoint.X) * (p.X - startPoint.X)) + ((p.Y - startPoint.Y) * (p.Y - startPoint.Y)) + ((p.Z - startPoint.Z) * (p.Z - startPoint.Z))
        Dim dx2 = ((p.X - endPoint.X) * (p.X - endPoint.X)) + ((p.Y - endPoint.Y) * (p.Y - endPoint.Y)) + ((p.Z - endPoint.Z) * (p.Z - endPoint.Z))
        Dim dST = (dx1 ^ 0.5) + (dx2 ^ 0.5)
        If (dST > furthest) Then
          furthest = dST
          midT = t
        End If
      Next i

      ' Check we now have the point in the middle.
      Return crv.PointAt(midT)
    End Function

    Private Function FaceMidPoint(ByVal brep As Brep, ByVal face As BrepFace, ByVal mesh As Mesh) As Point3d

      ' Get the curves on the face.
      Dim indexes As Int32() = face.AdjacentEdges
      Dim curves(indexes.Length - 1) As Curve
      For i = 0 To indexes.Length - 1
        curves(i) = brep.Edges(indexes(i))
      Next
      curves = Curve.JoinCurves(curves, GH_Component.DocumentTolerance)

      ' Create a tree from the face summits.
      Dim tree As New Grasshopper.Kernel.Geometry.SpatialTrees.Node3d(Of Point3d)( _
          New Grasshopper.Kernel.Geometry.SpatialTrees.Coordinates3d(Of Point3d) _
          (AddressOf Grasshopper.Kernel.Geometry.SpatialTrees.TreeDelegates.Point3dCoordinates), _
          face.GetBoundingBox(True), 50)

      ' Divide each curves and add it to the tree if that representation.
      For Each curve As Curve In curves

        Dim pitch As Double = Math.Min(curve.GetLength * 0.2, 0.005 * _boundingBox.Diagonal.Length)

        ' Equal lengths don't cluster together like the default.
        Dim points() As Point3d = Nothing
        curve.DivideByLength(pitch, True, points)
        tree.AddRange(points)

      Next curve

      ' Improve the tree structure.
      tree = tree.OptimizeTree()

      ' Using monte carlows approach.

      ' We know more-r-less the area of the face.
      ' Sample such that _aver iteration have 2 points within the delta proximity to the edge.
      ' Sample 2000 times, then get the distance of the morphological average to 
      ' the closets edge. Select the highest of the 2000, this is
      ' likely to be the best candidate.
      Dim rand As New Random(2)

      ' Now we can determine where the face midpoint is by averaging the negative of the distance.
      Dim max As Double = Double.MinValue
      Dim midPoint As Point3d = Point3d.Origin
      For i = 0 To Math.Min(500, (mesh.Faces.Count * 2))
        ' Generate three unit points.
        Dim faceIdx As Int32 = rand.Next(mesh.Faces.Count)
        Dim randomFace As MeshFace = mesh.Faces(faceIdx)
        Dim point0 As Point3d
        Dim point1 As Point3d
        Dim point2 As Point3d
        If (randomFace.IsQuad) Then
          ' Randomly choose between two possibland triangles for the face.
          If (rand.NextDouble < 0.5) Then
            point0 = mesh.Vertices.Point3dAt(randomFace.A)
            point1 = mesh.Vertices.Point3dAt(randomFace.B)
            point2 = mesh.Vertices.Point3dAt(randomFace.C)
          Else
            point0 = mesh.Vertices.Point3dAt(randomFace.A)
            point1 = mesh.Vertices.Point3dAt(randomFace.C)
            point2 = mesh.Vertices.Point3dAt(randomFace.D)
          End If
        Else
          point0 = mesh.Vertices.Point3dAt(randomFace.A)
          point1 = mesh.Vertices.Point3dAt(randomFace.B)
          point2 = mesh.Vertices.Point3dAt(randomFace.C)
        End If

        ' Generate two random degrees.
        Dim t As Double = rand.NextDouble
        Dim u As Double = rand.NextDouble
        Dim pointNear As Point3d = (t * point0) + ((1.0 - t) * point1)
        pointNear = (u * pointNear) + ((1.0 - u) * point2)

        ' Get the nearest point from the tree.
        Dim nearestPoint As Point3d = tree.NearestItem(pointNear).Item

        ' Calculate distance.
        Dim dist As Double = nearestPoint.DistanceTo(pointNear)
        If (dist > max) Then
          max = dist
          midPoint = pointNear
        End If
      Next i

      ' We have found the 'best' point.
      Return midPoint

    End Function

    Private Function Distance(ByVal vertex As Point3f, ByVal trims As IEnumerable(Of Curve)) As Double
      Dim d As Double = Double.MaxValue
      For Each trim As Curve In trims
        Dim t As Double = 0
        If (trim.ClosestPoint(vertex, t)) Then
          Dim point As Point3d = trim.PointAt(t)
          Dim dist As Double = point.DistanceTo(vertex)
          d = Math.Min(d, dist)
        End If
      Next
      Return d
    End Function

    Private _brep As Brep
    Private _boundingBox As BoundingBox
    Private _mesh As Mesh
    Private _vertices As List(Of Point3d)
    Private _edges As List(Of Curve)
    Private _faces As List(Of Mesh)
    Private _edgePoints As List(Of Point3d)
    Private _facePoints As List(Of Point3d)

    ' Edge Colours list must be synchronised.
    Private _edgeColours As List(Of Color)
    ' Face Colours list must be synchronised with faces.
    Private _faceColours As List(Of Color)

    ' Colours may change depending on version. These represent the
    ' normal RHino 5 palette for surfaces.
    Private Shared m_trimmed As Color() = { _
            Color.FromArgb(212, 0, 0), _
            Color.FromArgb(233, 169, 0), _
            Color.FromArgb(255, 124, 44), _
            Color.FromArgb(255, 112, 103), _
            Color.FromArgb(255, 206, 103), _
            Color.FromArgb(236, 27, 102), _
            Color.FromArgb(201, 0, 39), _
            Color.FromArgb(246, 43, 0), _
            Color.FromArgb(202, 114, 0), _
            Color.FromArgb(255, 221, 0), _
            Color.FromArgb(255, 233, 91), _
            Color.FromArgb(255, 165, 183) _
        }
    Private Shared m_untrimmed As Color() = { _
            Color.FromArgb(123, 129, 255), _
            Color.FromArgb(39, 47, 228), _
            Color.FromArgb(39, 156, 228), _
            Color.FromArgb(3, 111, 178), _
            Color.FromArgb(91, 193, 255), _
            Color.FromArgb(91, 242, 255), _
            Color.FromArgb(0, 206, 224), _
            Color.FromArgb(47, 0, 224), _
            Color.FromArgb(147, 135, 255), _
            Color.FromArgb(0, 146, 255), _
            Color.FromArgb(0, 227, 236), _
            Color.FromArgb(159, 190, 255) _
        }
#End Region

#Region "IGH_PreviewObject Interface"
    ReadOnly Property ClippingBox() As BoundingBox Implements IGH_PreviewObject.ClippingBox
      Get
        CacheData()
        Return _boundingBox
      End Get
    End Property

    Property Hidden() As Boolean Implements IGH_PreviewObject.Hidden
      Get
        ' Visibility is controlled by the component, so this object always reports visible and
        ' ignores the setter.
        Return False
      End Get
      Set(ByVal Value As Boolean)

      End Set
    End Property

    ReadOnly Property IsPreviewCapable() As Boolean Implements IGH_PreviewObject.IsPreviewCapable
      Get
        Return True
      End Get
    End Property

    Sub DrawViewportWires(ByVal args As IGH_PreviewArgs) Implements IGH_PreviewObject.DrawViewportWires
      ' An identity transform is pushed so the preview ignores any model transform. Finally always
      ' pops it, keeping the display stack balanced.
      args.Display.PushModelTransform(Transform.Identity)
      Try
        DrawBoundingCircle(args)
        DrawVertices(args)
        DrawEdges(args)
      Finally
        args.Display.PopModelTransform()
      End Try
    End Sub

    Sub DrawViewportMeshes(ByVal args As IGH_PreviewArgs) Implements IGH_PreviewObject.DrawViewportMeshes
      ' _faces is filled by CacheData, which the ClippingBox getter runs.
      args.Display.PushModelTransform(Transform.Identity)
      Try
        ' Draw every face with it's own colour. Handle trimmed and untrimmed faces.
        For i = 0 To _faces.Count - 1
          ' Unwelded faces null out the mesh and add default edge maps instances.
          If Not (_faces(i) Is Nothing) Then
            args.Display.DrawMeshFalseColors(_faces(i))
          End If
        Next
      Finally
        args.Display.PopModelTransform()
      End Try
    End Sub


#End Region

#Region "DrawViewportWires"
    ''' <summary>
    ''' When in perspective mode draw text from a circular frustum plane so that it's parallel to the near plane of the 
    ''' frustum and always the same size.
    ''' </summary>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub DrawBoundingCircle(ByVal args As IGH_PreviewArgs)
      ' Skip if the viewport we are dealing with is not a perspective viewport.
      Dim nearPlane As Plane
      ' With no near plane, the circles from the previous draw are kept as they are.
      If Not (args.Viewport.GetFrustumNearPlane(nearPlane)) Then Return

      ' This RhinoViewport is a frustum with a near and far plane. Cast the boundingbox corners to the near plane and
      'get the largest distance to define a boundary for the circle.
      Dim pts(7) As Point3d
      Dim center As Point3d
      ' Each bounding-box corner is projected onto the near plane, and the screen point that comes
      ' back is discarded. The circle is centred on the average of the eight projections, and its
      ' radius reaches the farthest one.
      PointToNearPlane(args.Viewport, _boundingBox.Corner(True, True, True), Point2d.Origin, pts(0))
      PointToNearPlane(args.Viewport, _boundingBox.Corner(False, True, True), Point2d.Origin, pts(1))
      PointToNearPlane(args.Viewport, _boundingBox.Corner(False, False, True), Point2d.Origin, pts(2))
      PointToNearPlane(args.Viewport, _boundingBox.Corner(True, False, True), Point2d.Origin, pts(3))

      PointToNearPlane(args.Viewport, _boundingBox.Corner(True, True, False), Point2d.Origin, pts(4))
      PointToNearPlane(args.Viewport, _boundingBox.Corner(False, True, False), Point2d.Origin, pts(5))
      PointToNearPlane(args.Viewport, _boundingBox.Corner(False, False, False), Point2d.Origin, pts(6))
      PointToNearPlane(args.Viewport, _boundingBox.Corner(True, False, False), Point2d.Origin, pts(7))
      For i = 0 To 7
        center += pts(i)
      Next
      center.X /= 8
      center.Y /= 8
      center.Z /= 8

      Dim radius As Double = 0
      For i = 0 To 7
        radius = Math.Max(radius, center.DistanceTo(pts(i)))
      Next

      ' Define the circle.
      nearPlane.Origin = center
      ' Leader lines end on a circle 3% larger than the projected box, and edge tags sit on one
      ' 10% larger. For example, a radius of 100 gives 103 and 110. DrawVertices and DrawEdges
      ' read these circles, so this method must run before them.
      m_lineBoundary = New Circle(nearPlane, radius * 1.03)
      m_tagBoundary = New Circle(nearPlane, radius * 1.1)
    End Sub

    Private Sub DrawVertices(ByVal args As IGH_PreviewArgs)
      Dim screenPt As New Point2d
      Dim point As New Point3d
      Dim nearPoint As New Point3d
      For i = 0 To _vertices.Count - 1
        Dim vertex = _vertices(i)
        ' Project only if we are visible.
        If (IsVisible(vertex, args.Viewport, screenPt, point)) Then

          ' Project this end onto the near plane.
          PointToNearPlane(args.Viewport, vertex, Point2d.Origin, nearPoint)
          Dim d As Double
          args.Viewport.GetWorldToScreenScale(nearPoint, d)
          ' GetWorldToScreenScale gives pixels per world unit, so 2 / d holds the marker at about
          ' 2 pixels at any zoom. For example, at 40 pixels per unit the radius is 0.05.
          Dim radius As Double = 2.0 / d

          ' Not sure about this. Looks Weird.
          Dim plane As Plane = m_lineBoundary.Plane
          plane.Origin = nearPoint
          Dim circle As Circle = New Circle(plane, radius)
          args.Display.DrawCircle(circle, Color.Black, 3)
        End If
      Next
    End Sub

    ''' <summary>
    ''' The rendering can be controled by only changing the display parts.
    ''' </summary>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub DrawEdges(ByVal args As IGH_PreviewArgs)
      Dim screenPoint As New Point2d
      Dim frustumPoint As New Point3d
      Dim nearPoint As New Point3d
      For i = 0 To _edges.Count - 1
        ' Draw the edge.
        args.Display.DrawCurve(_edges(i), _edgeColours(i), 3)

        ' If the midpoint is visible then we can apply a tag.
        If (IsVisible(_edgePoints(i), args.Viewport, screenPoint, frustumPoint)) Then

          ' Project the midpoint onto the near plane.
          PointToNearPlane(args.Viewport, _edgePoints(i), Point2d.Origin, nearPoint)

          ' Draw a line between the circumfrance of the near plane and the midpoint of the edge.
          Dim worldPt As Point3d = m_lineBoundary.ClosestPoint(nearPoint)
          args.Display.DrawLine(nearPoint, worldPt, Color.Black, 2)

          ' We pin a box to the window, maybe square is better.
          ' Place a marker at the boudary point.
          worldPt = m_tagBoundary.ClosestPoint(worldPt)
          Dim plane As Plane = m_tagBoundary.Plane
          Dim translate As Vector3d
          ' In perspective, the tag is moved 0.01 units along the line from the camera through the
          ' boundary point. In parallel views it moves against the plane normal.
          If (args.Viewport.IsPerspectiveProjection) Then
            translate = args.Viewport.CameraLocation - worldPt
            translate.Unitize()
            translate = -0.01 * translate
          Else
            translate = -0.01 * plane.ZAxis
          End If
          plane.Origin = worldPt + translate

          ' The label is the edge index, which matches the edge branch numbers of the EF output.
          ' Text height is 5% of the tag circle radius.
          RenderString(args, plane, i.ToString, (m_tagBoundary.Radius * 0.05), Color.Black)

        End If
      Next
    End Sub

    Private Function PointToNearPlane(ByVal viewport As RhinoViewport, ByVal point As Point3d, ByRef screenPoint As Point2d, ByRef nearPoint As Point3d) As Boolean
      screenPoint = viewport.WorldToClient(point)
      Dim line As Line = viewport.ClientToWorld(screenPoint)
      nearPoint = line.To
      Return True
    End Function

    Private Sub RenderString(ByVal args As IGH_PreviewArgs, ByVal plane As Plane, ByVal text As String, ByVal size As Double, ByVal colour As Color)
      ' The text is measured on WorldXY, then its origin is shifted by half the width and half the
      ' height so it centres on the given point. The plane is a structure passed by value, so the
      ' caller's copy is unchanged.
      Dim textInfo As New Text3d(text, Plane.WorldXY, size)
      Dim boundingBox As BoundingBox = textInfo.BoundingBox
      Dim w As Double = boundingBox.Max.X - boundingBox.Min.X
      Dim h As Double = boundingBox.Max.Y - boundingBox.Min.Y
      plane.Origin = plane.PointAt(-0.5 * w, -0.5 * h)
      textInfo.TextPlane = plane
      ' Draw the text.
      args.Display.Draw3dText(textInfo, colour)
      textInfo.Dispose()
    End Sub

    Private m_lineBoundary As Circle
    Private m_tagBoundary As Circle

    Private Function IsVisible(ByVal point As Point3d, ByVal viewport As RhinoViewport, ByRef screenPoint As Point2d, ByRef frustumPoint As Point3d) As Boolean
      ' If the Orignal is null then we must be rendering a C-Mesh.
      If (_mesh Is Nothing) Then Return True

      ' Intersect the middle of the screen from the point.
      screenPoint = viewport.WorldToClient(point)
      Dim line As Line = viewport.ClientToWorld(screenPoint)

      ' We render if we actually intersect.
      frustumPoint = line.To
      ' The ray starts at the frustum point and runs against the line direction, toward the
      ' projected point.
      Dim iRay As Ray3d = New Ray3d(frustumPoint, -line.Direction)
      Dim iLength As Double = Intersection.MeshRay(_mesh, iRay)
      ' Make sure that a collision actually took place
      If Not RhinoMath.IsValidDouble(iLength) Then Return True
      ' Exclude backward intersections, may happen when the camera is inside a mesh'
      If iLength <= 0 Then Return True
      Dim hitPoint As Point3d = iRay.PointAt(iLength)
      Dim worldDistance As Double = frustumPoint.DistanceTo(point)
      ' The point is hidden only when the mesh hit lies more than 0.1 model units nearer than the
      ' point. For example, with the point 50 units away and a hit at 30 units, it returns False.
      ' The slack stops a surface from hiding its own edges and vertices.
      If ((frustumPoint.DistanceTo(hitPoint) < (worldDistance - 0.1))) Then
        Return False
      End If
      Return True
    End Function

#End Region

  End Class

#Region "Component Options"

  Private _DrawInPerspectiveOnly As Boolean
  Private ReadOnly m_preview As List(Of BrepTopologyDisplay) = New List(Of BrepTopologyDisplay)()

  Public Overrides ReadOnly Property Exposure() As GH_Exposure
    Get
      Return GH_Exposure.secondary Or GH_Exposure.obscure
    End Get
  End Property

  Public Overrides ReadOnly Property ComponentGuid() As System.Guid
    Get
      Return New Guid("{866EE39D-9EBF-4E1D-B209-324C56825605}")
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon() As System.Drawing.Bitmap
    Get
      Return My.Resources.BrepTopology_24x24
    End Get
  End Property

  Public Overrides ReadOnly Property ClippingBox() As BoundingBox
    Get
      Dim rgBox As BoundingBox = BoundingBox.Empty
      ' Reading each item's ClippingBox is what builds its cached preview geometry.
      If (Not Me.Hidden) Then
        ' We must handle multiple items.
        For Each item As BrepTopologyDisplay In m_preview
          rgBox.Union(item.ClippingBox)
        Next
      End If
      Return rgBox
    End Get
  End Property

  Public Overrides Sub DrawViewportWires(ByVal args As IGH_PreviewArgs)
    If (Not DrawInPerspectiveOnly OrElse args.Viewport.IsPerspectiveProjection) Then
      For Each item As BrepTopologyDisplay In m_preview
        item.DrawViewportWires(args)
      Next
    End If
  End Sub

  Public Overrides Sub DrawViewportMeshes(ByVal args As IGH_PreviewArgs)
    If (Not DrawInPerspectiveOnly OrElse args.Viewport.IsPerspectiveProjection) Then
      For Each item As BrepTopologyDisplay In Me.m_preview
        item.DrawViewportMeshes(args)
      Next
    End If
  End Sub


  '<summary>
  '  Show preview only in perspective viewports.
  '</summary>
  Private Property DrawInPerspectiveOnly() As Boolean
    Get
      Return _DrawInPerspectiveOnly
    End Get
    Set(ByVal value As Boolean)
      _DrawInPerspectiveOnly = value
    End Set
  End Property

  Protected Overrides Sub AppendAdditionalComponentMenuItems( _
    ByVal menu As System.Windows.Forms.ToolStripDropDown)

    Dim perspectiveOnlyItem As System.Windows.Forms.ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem( _
     menu, _
     "Perspective only", _
     AddressOf Menu_PerspectiveOnlyClicked, _
     True, _
     DrawInPerspectiveOnly)
    perspectiveOnlyItem.ToolTipText = _
     "Only draw the topology preview in Perspective viewports"

    GH_DocumentObject.Menu_MoveItem(perspectiveOnlyItem, New String() {"Preview"})
  End Sub

  Private Sub Menu_PerspectiveOnlyClicked(ByVal sender As Object, ByVal e As EventArgs)
    ' The undo record is made before the toggle so undo restores the earlier value.
    RecordUndoEvent("Perspective Only")
    Me.DrawInPerspectiveOnly = (Not DrawInPerspectiveOnly)
    ' The redraw is needed because changing this flag does not trigger a new solution.
    Instances.ActiveRhinoDoc.Views.Redraw()
  End Sub

  Public Overrides Function Write(ByVal writer As GH_IO.Serialization.GH_IWriter) As Boolean
    If (Not MyBase.Write(writer)) Then Return False

    Dim flag As Boolean = False
    For Each item As GH_IO.Types.GH_Item In writer.Items
      If (item.Name = "Hidden") Then
        flag = True
        Exit For
      End If
    Next
    ' The flag is only written if the base class has not already written it, so the key is never
    ' stored twice.
    If (Not flag) Then
      writer.SetBoolean("Hidden", Hidden)
    End If
    writer.SetBoolean("PerspectiveOnly", DrawInPerspectiveOnly)
    Return True
  End Function

  Public Overrides Function Read(ByVal reader As GH_IO.Serialization.GH_IReader) As Boolean
    ' Files saved without the key fall back to False.
    DrawInPerspectiveOnly = False
    If (reader.ItemExists("PerspectiveOnly")) Then
      DrawInPerspectiveOnly = reader.GetBoolean("PerspectiveOnly")
    End If
    Return MyBase.Read(reader)
  End Function
#End Region

#Region "Component Functions"

  Protected Overrides Sub BeforeSolveInstance()
    ' Previews from the last solution are disposed before new ones are added, leaving one display
    ' per brep that solves.
    For Each item As BrepTopologyDisplay In m_preview
      item.Dispose()
    Next
    m_preview.Clear()
  End Sub

  Protected Overrides Sub SolveInstance(ByVal DA As Grasshopper.Kernel.IGH_DataAccess)
    ' Input Data
    Dim brep As Brep = Nothing
    ' When no brep arrives, no outputs are set and no preview is made.
    If (DA.GetData(0, brep)) Then
      ' Create the Face Face Adjacency.
      Dim path As GH_Path = DA.ParameterTargetPath(0)
      Dim faceFaceAdjacency As GH_Structure(Of GH_Integer) = New GH_Structure(Of GH_Integer)
      Dim faceEdgeAdjacency As GH_Structure(Of GH_Integer) = New GH_Structure(Of GH_Integer)
      Dim edgeFaceAdjacency As GH_Structure(Of GH_Integer) = New GH_Structure(Of GH_Integer)

      ' Preview display.
      Dim preview As BrepTopologyDisplay = New BrepTopologyDisplay(brep)
      Me.m_preview.Add(preview)

      ' Create data.
      Dim indexes As HashSet(Of Int32) = New HashSet(Of Int32)
      For i As Int32 = 0 To brep.Faces.Count - 1
        Dim face As BrepFace = brep.Faces(i)
        ' Face branches are the input path with the face index appended. FF and FE share these
        ' paths, and EF uses the same scheme with edge indices.
        Dim branch As GH_Path = path.AppendElement(i)

        ' Face face and face edge adjacency.
        indexes.Clear()
        For Each index As Int32 In face.AdjacentFaces
          If Not (indexes.Contains(index)) Then
            indexes.Add(index)
            faceFaceAdjacency.Append(New GH_Integer(index), branch)
          End If
        Next
        indexes.Clear()
        For Each index As Int32 In face.AdjacentEdges
          If Not (indexes.Contains(index)) Then
            indexes.Add(index)
            faceEdgeAdjacency.Append(New GH_Integer(index), branch)
          End If
        Next

      Next i
      For i As Int32 = 0 To brep.Edges.Count - 1
        Dim edge As BrepEdge = brep.Edges(i)
        Dim branch As GH_Path = path.AppendElement(i)

        ' Edge face adjacency.
        indexes.Clear()
        For Each index As Int32 In edge.AdjacentFaces
          If Not (indexes.Contains(index)) Then
            indexes.Add(index)
            edgeFaceAdjacency.Append(New GH_Integer(index), branch)
          End If
        Next
      Next i

      ' Set the data.
      DA.SetDataTree(0, faceFaceAdjacency)
      DA.SetDataTree(1, faceEdgeAdjacency)
      DA.SetDataTree(2, edgeFaceAdjacency)
    End If

  End Sub

#End Region

End Class
End Namespace
