' Paints a copy of a mesh from a set of coloured spray points, using a mode held on the component
' and chosen from its context menu. SolveInstance checks that points and colours pair up and
' handles zero or one point directly. Otherwise it fills the mesh with white and dispatches on
' SprayModeAlgorithm to a nearest-point, furthest-point or inverse-distance blend routine. Setting
' SprayModeAlgorithm also updates the label shown on the component. The mode is saved and restored
' with the document as an integer.
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Parameters

Imports Rhino.Geometry

Imports System.Windows.Forms
Imports Grasshopper.GUI
Imports Grasshopper.Kernel.Geometry.SpatialTrees

Namespace MeshComponents
Public Class Component_MeshColourSpray
  Inherits GH_Component

#Region "Component Construction"
  Public Sub New()
    MyBase.New("Mesh Spray", "MSpray", "Assign colours to a mesh based on spray points.",
               "Mesh", "Primitive")
    ' Assigning through the property rather than the field sets the component label at creation.
    Me.SprayModeAlgorithm = SprayMode.BlendSquare
  End Sub

  Protected Overrides Sub RegisterInputParams(pManager As GH_Component.GH_InputParamManager)
    pManager.AddMeshParameter("Mesh", "M", "Base mesh", GH_ParamAccess.item)
    pManager.AddPointParameter("Points", "P", "Spray points", GH_ParamAccess.list)
    pManager.AddColourParameter("Colours", "C", "Colours of spray points", GH_ParamAccess.list)
  End Sub

  Protected Overrides Sub RegisterOutputParams(pManager As GH_Component.GH_OutputParamManager)
    pManager.AddMeshParameter("Mesh", "M", "Sprayed mesh", GH_ParamAccess.item)
  End Sub

  Public Overrides ReadOnly Property ComponentGuid As Guid
    Get
      Return New Guid("{EDCF10E1-02A0-48A4-AE2D-70C50D903DC8}")
    End Get
  End Property

  Public Overrides ReadOnly Property Exposure() As GH_Exposure
    Get
      Return GH_Exposure.primary Or GH_Exposure.obscure
    End Get
  End Property

  Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
    Get
      Return My.Resources.SprayMesh_24x24
    End Get
  End Property

  Protected Overrides Sub SolveInstance(access As IGH_DataAccess)
    Dim mesh As Mesh = Nothing : Dim points As New List(Of Point3d) : Dim colours As New List(Of Drawing.Color)
    If Not access.GetData(0, mesh) Then Return
    If Not access.GetDataList(1, points) Then Return
    If Not access.GetDataList(2, colours) Then Return

    ' Points and colours are matched by position, so colour j belongs to point j.
    If points.Count <> colours.Count Then
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, "You must supply equal numbers of points and colours")
      Return
    End If

    If points.Count = 0 Then
      ' With no points the input mesh is returned as it is, without a duplicate.
      access.SetData(0, mesh)
      Return
    End If

    mesh = mesh.DuplicateMesh()
    If points.Count = 1 Then
      ' A single point gives every vertex its colour whatever the mode, so no distance work is
      ' needed.
      mesh.VertexColors.CreateMonotoneMesh(colours(0))
      access.SetData(0, mesh)
      Return
    End If


    ' White is the colour a vertex keeps if the selected mode writes nothing to it.
    mesh.VertexColors.CreateMonotoneMesh(Drawing.Color.White)

    Select Case SprayModeAlgorithm
      Case SprayMode.Nearest : SprayNearest(mesh, points, colours)
      Case SprayMode.Furthest : SprayFurthest(mesh, points, colours)
      Case SprayMode.Group : SprayGroup(mesh, points, colours)
      Case SprayMode.BlendLinear : SprayBlend(mesh, points, colours, 1.0)
      Case SprayMode.BlendSquare : SprayBlend(mesh, points, colours, 2.0)
      Case SprayMode.BlendRoot : SprayBlend(mesh, points, colours, 0.5)
    End Select

    access.SetData(0, mesh)
  End Sub

  Private Shared Sub SprayNearest(mesh As Mesh, points As List(Of Point3d), colours As List(Of Drawing.Color))
    Dim box As New BoundingBox(points)

    Dim tree As New Node3d(Of Point3d)(AddressOf TreeDelegates.Point3dCoordinates, box)
    For i As Integer = 0 To points.Count - 1
      tree.Add(points(i))
    Next
    ' The optimized tree is reassigned, and that is the tree queried below.
    tree = tree.OptimizeTree

    For i As Integer = 0 To mesh.Vertices.Count - 1
      Dim pt As Point3d = mesh.Vertices.Point3dAt(i)
      Dim item As Index3d(Of Point3d) = tree.NearestItem(pt)
      ' GlobalIndex is used as the colour index, which relies on it matching the order in which
      ' the points were added to the tree.
      mesh.VertexColors(i) = colours(item.GlobalIndex)
    Next
  End Sub

  Private Shared Sub SprayFurthest(mesh As Mesh, points As List(Of Point3d), colours As List(Of Drawing.Color))
    Dim box As New BoundingBox(points)

    Dim tree As New Node3d(Of Point3d)(AddressOf TreeDelegates.Point3dCoordinates, box)
    For i As Integer = 0 To points.Count - 1
      tree.Add(points(i))
    Next
    tree = tree.OptimizeTree

    For i As Integer = 0 To mesh.Vertices.Count - 1
      Dim pt As Point3d = mesh.Vertices.Point3dAt(i)
      ' This works like the nearest lookup but takes the spray point farthest from the vertex.
      Dim item As Index3d(Of Point3d) = tree.FurthestItem(pt)
      mesh.VertexColors(i) = colours(item.GlobalIndex)
    Next
  End Sub

  Private Shared Sub SprayGroup(mesh As Mesh, points As List(Of Point3d), colours As List(Of Drawing.Color))
  End Sub

#Region "Blending Algorithms"
  ''' <summary>
  ''' Each point's weight is 1/dist^decay. With decay 2, a point at distance 1 outweighs one at
  ''' distance 2 four times over; with decay 0.5 that ratio flattens to about 1.41.
  ''' </summary>
  Private Sub SprayBlend(mesh As Mesh, points As List(Of Point3d), colours As List(Of Drawing.Color), decay As Double)
    For i As Integer = 0 To mesh.Vertices.Count - 1
      Dim pt As Point3d = mesh.Vertices.Point3dAt(i)
      ' weights is filled in point order so that weights(j) lines up with colours(j) in
      ' BlendColours.
      Dim weights As New List(Of Double)(points.Count)

      ' Calculate distance weights
      For j As Integer = 0 To points.Count - 1
        Dim dist As Double = pt.DistanceTo(points(j))
        ' A vertex lying on a spray point would divide by zero. It takes that point's colour
        ' outright and the jump skips blending.
        If dist < 1.0E-64 Then
          mesh.VertexColors(i) = colours(j)
          GoTo ContinuePointLoop
        End If

        Dim weight As Double = 1.0 / (dist ^ decay)
        weights.Add(weight)
      Next

      ' Apply blending
      mesh.VertexColors(i) = BlendColours(colours, weights)

ContinuePointLoop:
    Next
  End Sub

  ''' <summary>
  ''' Computes the weighted mean of each channel. Example: red 255 with weight 1 and black with
  ''' weight 0.25 gives 255 × 1/1.25 = 204 red.
  ''' </summary>
  Private Function BlendColours(colours As List(Of Drawing.Color), weights As List(Of Double)) As Drawing.Color
    ' Get average components
    Dim r As Double = 0.0 : Dim g As Double = 0.0 : Dim b As Double = 0.0 : Dim a As Double = 0.0
    Dim total As Double = 0.0
    For i As Integer = 0 To colours.Count - 1
      Dim c As Drawing.Color = colours(i)
      Dim w As Double = weights(i)

      r += c.R * w
      g += c.G * w
      b += c.B * w
      a += c.A * w

      total += w
    Next
    ' Dividing by the weight total makes the weights sum to one, so each channel stays within the
    ' range of the input colours.
    Dim norm As Double = 1.0 / total
    r *= norm
    g *= norm
    b *= norm
    a *= norm

    ' Build composite colour
    Dim ri As Integer = CInt(r)
    Dim gi As Integer = CInt(g)
    Dim bi As Integer = CInt(b)
    Dim ai As Integer = CInt(a)
    GH_GraphicsUtil.LimitIntegers(ri, gi, bi)
    GH_GraphicsUtil.LimitInteger(ai)
    Return Drawing.Color.FromArgb(ai, ri, gi, bi)
  End Function
#End Region

  Private m_mode As SprayMode = SprayMode.BlendSquare
  ''' <summary>
  ''' These values are not consecutive, and they are what Write stores. Changing them would misread
  ''' modes saved in existing files.
  ''' </summary>
  Public Enum SprayMode As Integer
    Nearest = &H0
    Furthest = &H1
    Group = &H5
    BlendLinear = &HA
    BlendSquare = &HB
    BlendRoot = &HC
  End Enum
  Public Property SprayModeAlgorithm As SprayMode
    Get
      Return Me.m_mode
    End Get
    Set(value As SprayMode)
      Me.m_mode = value
      Select Case Me.m_mode
        Case SprayMode.Nearest : Me.Message = "Nearest"
        Case SprayMode.Furthest : Me.Message = "Furthest"
        Case SprayMode.Group : Me.Message = "Group"
        Case SprayMode.BlendLinear : Me.Message = "Linear"
        Case SprayMode.BlendSquare : Me.Message = "Square"
        Case SprayMode.BlendRoot : Me.Message = "Root"
        ' Any other integer, for example one read from a file, leaves the label blank.
        Case Else : Me.Message = String.Empty
      End Select
    End Set
  End Property
#End Region

#Region "Menu Handlers"
  ''' <summary>
  ''' Each item is checked when its mode is the current one, and clicking it calls the matching
  ''' handler below.
  ''' </summary>
  Protected Overrides Sub AppendAdditionalComponentMenuItems(menu As ToolStripDropDown)
    MyBase.AppendAdditionalComponentMenuItems(menu)

    Dim m1 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "Nearest", AddressOf Menu_NearestClicked, True, Me.SprayModeAlgorithm = SprayMode.Nearest)
    Dim m2 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "Furthest", AddressOf Menu_FurthestClicked, True, Me.SprayModeAlgorithm = SprayMode.Furthest)
    Dim m5 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "Blend (linear)", AddressOf Menu_BlendLinearClicked, True, Me.SprayModeAlgorithm = SprayMode.BlendLinear)
    Dim m6 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "Blend (square)", AddressOf Menu_BlendSquareClicked, True, Me.SprayModeAlgorithm = SprayMode.BlendSquare)
    Dim m7 As ToolStripMenuItem = GH_DocumentObject.Menu_AppendItem(menu, "Blend (root)", AddressOf Menu_BlendRootClicked, True, Me.SprayModeAlgorithm = SprayMode.BlendRoot)

    m1.ToolTipText = "Vertices inherit their colour from the nearest spray point"
    m2.ToolTipText = "Vertices inherit their colour from the furthest spray point"
    m5.ToolTipText = "Vertices are affected by all spray points in an inverse linear fashion"
    m6.ToolTipText = "Vertices are affected by all spray points in an inverse square fashion"
    m7.ToolTipText = "Vertices are affected by all spray points in an inverse square-root fashion"
  End Sub

  Private Sub Menu_NearestClicked(sender As Object, e As EventArgs)
    ' Picking the current mode again does nothing, which avoids an empty undo record and a
    ' needless recompute.
    If Me.SprayModeAlgorithm = SprayMode.Nearest Then Return
    ' The undo event is recorded before the change, so undoing restores the previous mode.
    RecordUndoEvent("Spray Nearest")

    Me.SprayModeAlgorithm = SprayMode.Nearest
    ' Expiring the solution reruns SolveInstance with the new mode.
    ExpireSolution(True)
  End Sub

  Private Sub Menu_FurthestClicked(sender As Object, e As EventArgs)
    If Me.SprayModeAlgorithm = SprayMode.Furthest Then Return
    RecordUndoEvent("Spray Furthest")

    Me.SprayModeAlgorithm = SprayMode.Furthest
    ExpireSolution(True)
  End Sub

  Private Sub Menu_GroupClicked(sender As Object, e As EventArgs)
    If Me.SprayModeAlgorithm = SprayMode.Group Then Return
    RecordUndoEvent("Spray Group")

    Me.SprayModeAlgorithm = SprayMode.Group
    ExpireSolution(True)
  End Sub

  Private Sub Menu_BlendLinearClicked(sender As Object, e As EventArgs)
    If Me.SprayModeAlgorithm = SprayMode.BlendLinear Then Return
    RecordUndoEvent("Blend Linear")

    Me.SprayModeAlgorithm = SprayMode.BlendLinear
    ExpireSolution(True)
  End Sub

  Private Sub Menu_BlendSquareClicked(sender As Object, e As EventArgs)
    If Me.SprayModeAlgorithm = SprayMode.BlendSquare Then Return
    RecordUndoEvent("Blend Square")

    Me.SprayModeAlgorithm = SprayMode.BlendSquare
    ExpireSolution(True)
  End Sub

  Private Sub Menu_BlendRootClicked(sender As Object, e As EventArgs)
    If Me.SprayModeAlgorithm = SprayMode.BlendRoot Then Return
    RecordUndoEvent("Blend Root")

    Me.SprayModeAlgorithm = SprayMode.BlendRoot
    ExpireSolution(True)
  End Sub
#End Region

#Region "I/O"
  Public Overrides Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
    ' The mode is stored as its enum integer value, ahead of the base component data.
    writer.SetInt32("SprayMode", CInt(Me.SprayModeAlgorithm))
    Return MyBase.Write(writer)
  End Function

  Public Overrides Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
    ' BlendLinear is the value kept when the file holds no SprayMode entry.
    Dim mode As Integer = SprayMode.BlendLinear
    reader.TryGetInt32("SprayMode", mode)
    ' Going through the property restores the component label as well as the mode.
    Me.SprayModeAlgorithm = CType(mode, SprayMode)
    Return MyBase.Read(reader)
  End Function
#End Region
End Class
End Namespace
