Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Rhino.Display
Imports Rhino.Geometry
Imports SurfaceComponents.SurfaceComponents
Imports SurfaceComponents.AnalysisComponents
Imports SurfaceComponents.MeshComponents
Imports SurfaceComponents.PrimitiveComponents
Imports SurfaceComponents.SolidComponents
Imports LoftSimplify = SurfaceComponents.SurfaceComponents.LoftSimplify
Imports Xunit

''' <summary>The host's features run through the plug-in's own classes: upgrades, variable outputs, saved state, menus, previews, init codes, loft options.</summary>
Public Class HostTests
  Friend Shared Function Find(Of T As Control)(parent As Control, name As String) As T
    Return DirectCast(parent.Controls.Find(name, True)(0), T)
  End Function

  ''' <summary>A key pressed in a control, as Windows Forms raises it.</summary>
  Friend Shared Sub PressKey(target As Control, key As Keys)
    GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(target, New Object() {New KeyEventArgs(key)})
  End Sub

  ''' <summary>The host's upgrade: the plug-in is loaded, then each object's upgrader runs and the document solves.</summary>
  Private Shared Function Upgrade(host As Host) As List(Of IGH_DocumentObject)
    Grasshopper.Instances.ComponentServer.LoadAssembly(GetType(SurfaceComponentsInfo).Assembly)
    Return host.Document.UpgradeObjects()
  End Function

  ''' <summary>A parameter like the output, wired to read from it.</summary>
  Private Shared Function Recipient(host As Host, output As IGH_Param) As IGH_Param
    Dim r As IGH_Param = GH_ComponentParamServer.CreateDuplicate(output)
    host.Document.AddObject(r, False)
    r.AddSource(output)
    Return r
  End Function

  Private Shared Function Box(param As IGH_Param, index As Integer) As BoundingBox
    Return DirectCast(param.VolatileData.AllData(True)(index), Grasshopper.Kernel.Types.IGH_GeometricGoo).Boundingbox
  End Function

  ''' <summary>
  ''' Writes the component's state into a chunk and reads it into a new one of the same type, as saving and opening a
  ''' file does; the new one goes into the document wired to the same sources as the original.
  ''' </summary>
  Friend Shared Function RoundTrip(Of T As {GH_Component, New})(host As Host, original As T) As T
    Dim chunk As New GH_IO.Serialization.GH_Chunk()
    Assert.True(original.Write(chunk))
    Dim copy As New T()
    Assert.True(copy.Read(chunk))
    host.Document.AddObject(copy, False)
    For i As Integer = 0 To original.Params.Input.Count - 1
      For Each source As IGH_Param In original.Params.Input(i).Sources
        copy.Params.Input(i).AddSource(source)
      Next
    Next
    Return copy
  End Function

  ''' <summary>Builds the object's context menu as a right click does: the checked state of the item of that text (Nothing when there is none), clicking it when asked.</summary>
  Friend Shared Function Menu(obj As GH_DocumentObject, text As String, Optional click As Boolean = False) As Boolean?
    Using strip As New ContextMenuStrip()
      obj.AppendMenuItems(strip)
      Dim item = strip.Items.OfType(Of ToolStripMenuItem)().FirstOrDefault(Function(i) i.Text = text)
      If item Is Nothing Then Return Nothing
      Dim checked As Boolean = item.Checked
      If click Then item.PerformClick()
      Return checked
    End Using
  End Function

  ''' <summary>The component's preview, meshes then wires, into a new recording pipeline seen from a perspective camera.</summary>
  Private Shared Function Preview(component As IGH_PreviewObject) As DisplayPipeline
    Dim display As New DisplayPipeline()
    Dim args As New GH_PreviewArgs(display, New RhinoViewport(New Point3d(30, -40, 50), New Point3d(0, 0, 0), True))
    component.DrawViewportMeshes(args)
    component.DrawViewportWires(args)
    Return display
  End Function

  ''' <summary>Both old pipe components become the new ones in their place, with their sources and recipients, and solve.</summary>
  <Fact>
  Public Sub PipeUpgradersSwapComponentsAndKeepWires()
    Dim host As New Host()
    Dim rail As New LineCurve(New Point3d(0, 0, 0), New Point3d(10, 0, 0))
    Dim old = host.Place(Of Component_PipeSurface_OBSOLETE)()
    Dim railSource = host.Feed(old, 0, rail)
    Dim radius = host.Feed(old, 1, 2.0)
    Dim pipes = Recipient(host, old.Params.Output(0))
    Dim oldEx = host.Place(Of Component_PipeSurfaceEx_OBSOLETE)()
    host.Feed(oldEx, 0, rail)
    host.Feed(oldEx, 1, 0.0, 10.0)
    Dim radii = host.Feed(oldEx, 2, 1.0, 3.0)
    Dim pipesEx = Recipient(host, oldEx.Params.Output(0))

    Dim upgraded = Upgrade(host)
    Dim pipe = Assert.IsType(Of Component_PipeSurface)(upgraded(0))
    Dim pipeEx = Assert.IsType(Of Component_PipeSurfaceEx)(upgraded(1))
    Assert.DoesNotContain(old, host.Document.Objects)
    Assert.Same(railSource, pipe.Params.Input(0).Sources.Single())
    Assert.Same(radius, pipe.Params.Input(1).Sources.Single())
    Assert.Same(pipe.Params.Output(0), pipes.Sources.Single())
    Assert.Same(radii, pipeEx.Params.Input(2).Sources.Single())
    Assert.Same(pipeEx.Params.Output(0), pipesEx.Sources.Single())
    Assert.Equal(2.0, Box(pipes, 0).Max.Z, 2)
    Assert.Equal(3.0, Box(pipesEx, 0).Max.Z, 2)
  End Sub

  ''' <summary>Reverse Surface: its arrows (on by default) draw three per sample into the pipeline at points inside the clipping box; the checked menu item turns them off and re-solves; a component restored from what it wrote has them off and solves the same.</summary>
  <Fact>
  Public Sub ReverseSurfaceArrowsPreviewToggleAndSave()
    Dim host As New Host()
    Dim reverse = host.Place(Of Component_ReverseSurface)()
    host.Feed(reverse, 0, New PlaneSurface(Plane.WorldXY, New Interval(0, 4), New Interval(0, 2)))
    host.Feed(reverse, 3, True)
    host.Solve()
    Dim display = Preview(reverse)
    Assert.Equal(27, display.Calls.Count)
    Dim clip = reverse.ClippingBox
    Assert.Equal(New Point3d(4, 2, 0), clip.Max)
    Assert.All(display.Calls, Sub(c) Assert.True(clip.Contains(DirectCast(c.Geometry, Line).From)))
    Assert.All(display.Calls.Where(Function(c) c.Colour.B = 255), Sub(c) Assert.Equal(-1.0, DirectCast(c.Geometry, Line).Direction.Z, 6))

    Assert.True(Menu(reverse, "Show Arrows", click:=True))
    Assert.Empty(Preview(reverse).Calls)
    Assert.False(Menu(reverse, "Show Arrows"))
    Dim restored = RoundTrip(host, reverse)
    host.Solve()
    Assert.False(Menu(restored, "Show Arrows"))
    Assert.Empty(Preview(restored).Calls)
    Assert.Equal(Box(reverse.Params.Output(0), 0), Box(restored.Params.Output(0), 0))
  End Sub

  ''' <summary>Evaluate Surface [obsolete]: one read from a file without the flag uses legacy frames and keeps that through Write and Read; its "Correct frame" item switches it, records an undo and re-solves.</summary>
  <Fact>
  Public Sub EvaluateSurfaceObsoleteCorrectFrameMenuAndSave()
    Dim host As New Host()
    Dim legacy = host.Place(Of Component_EvaluateSurface_OBSOLETE)()
    legacy.Read(New GH_IO.Serialization.GH_Chunk())
    host.Feed(legacy, 0, New PlaneSurface(Plane.WorldXY, New Interval(0, 4), New Interval(0, 2)))
    host.Feed(legacy, 1, New Point3d(1, 2, 0))
    Dim restored = RoundTrip(host, legacy)
    host.Solve()
    Assert.Equal("Legacy Frame", restored.Message)
    Assert.Equal(New Point3d(1, 2, 0), Host.Output(Of Point3d)(restored, 0).Single())
    Assert.Equal(Host.Output(Of Plane)(legacy, 2).Single(), Host.Output(Of Plane)(restored, 2).Single())

    Assert.False(Menu(legacy, "Correct frame", click:=True))
    Assert.True(legacy.CorrectFrame)
    Assert.Null(legacy.Message)
    Assert.Equal("Correct Frame", host.Document.UndoRecords.Last().Name)
    Assert.Null(Menu(legacy, "Correct frame"))
    Assert.True(RoundTrip(host, legacy).CorrectFrame)
  End Sub

  ''' <summary>The Evaluate Surface upgrader puts the new component in place; the old Frame recipient moves to the new Frame output, index 4.</summary>
  <Fact>
  Public Sub EvaluateSurfaceUpgraderMovesFrameWire()
    Dim host As New Host()
    Dim old = host.Place(Of Component_EvaluateSurface_OBSOLETE)()
    Dim surface = host.Feed(old, 0, New PlaneSurface(New Plane(New Point3d(0, 0, 5), Vector3d.ZAxis), New Interval(0, 4), New Interval(0, 2)))
    Dim uv = host.Feed(old, 1, New Point3d(1, 2, 0))
    Dim points = Recipient(host, old.Params.Output(0))
    Dim frames = Recipient(host, old.Params.Output(2))
    Dim evaluate = Assert.IsType(Of Component_EvaluateSurface)(Upgrade(host).Single())
    Assert.Same(surface, evaluate.Params.Input(0).Sources.Single())
    Assert.Same(uv, evaluate.Params.Input(1).Sources.Single())
    Assert.Same(evaluate.Params.Output(0), points.Sources.Single())
    Assert.Same(evaluate.Params.Output(4), frames.Sources.Single())
    Assert.Equal(New Point3d(1, 2, 5), DirectCast(frames.VolatileData.AllData(True).Single().ScriptVariable(), Plane).Origin)
  End Sub

  ''' <summary>Both Offset Surface components take their distance from the init code; text that is no number leaves it as it was.</summary>
  <Fact>
  Public Sub OffsetSurfaceInitCodeSetsDistance()
    Dim host As New Host()
    Dim offset = host.Place(Of Component_OffsetSurface)()
    Dim loose = host.Place(Of Component_OffsetSurfaceLoose)()
    For Each component As IGH_Component In {offset, loose}
      DirectCast(component, IGH_InitCodeAware).SetInitCode("2.5")
      DirectCast(component, IGH_InitCodeAware).SetInitCode("far")
      host.Feed(component, 0, New PlaneSurface(Plane.WorldXY, New Interval(0, 4), New Interval(0, 2)))
    Next
    host.Solve()
    Assert.Equal(2.5, Box(offset.Params.Output(0), 0).Min.Z, 3)
    Assert.Equal(2.5, Box(loose.Params.Output(0), 0).Max.Z, 3)
  End Sub

  ''' <summary>Mesh Spray: the menu shows the spray mode checked; picking Furthest records an undo and re-solves with the far colour at each vertex; a component restored from what it wrote sprays the same.</summary>
  <Fact>
  Public Sub MeshSprayModeMenuAndSave()
    Dim host As New Host()
    Dim spray = host.Place(Of Component_MeshColourSpray)()
    host.Feed(spray, 0, Mesh.CreateFromPlane(Plane.WorldXY, New Interval(0, 10), New Interval(0, 1), 1, 1))
    host.Feed(spray, 1, New Point3d(0, 0, 0), New Point3d(10, 0, 0))
    host.Feed(spray, 2, Color.Red, Color.Blue)
    host.Solve()
    Assert.True(Menu(spray, "Blend (square)"))
    Assert.False(Menu(spray, "Furthest", click:=True))
    Assert.Equal("Spray Furthest", host.Document.UndoRecords.Last().Name)
    Assert.True(Menu(spray, "Furthest"))
    Dim restored = RoundTrip(host, spray)
    host.Solve()
    For Each component In {spray, restored}
      Dim mesh = Host.Output(Of Mesh)(component, 0).Single()
      For i As Integer = 0 To mesh.Vertices.Count - 1
        Assert.Equal(If(mesh.Vertices(i).X < 5, Color.Blue, Color.Red).ToArgb(), mesh.VertexColors(i).ToArgb())
      Next
    Next
  End Sub

  ''' <summary>A parameter holding mesh points of its own, to wire into Mesh Evaluate.</summary>
  Private Class MeshPointSource
    Inherits GH_PersistentParam(Of GH_MeshPoint)
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Mesh Point", "MP", "Mesh points", "Params", "Primitive"))
    End Sub
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{5B0E7F2A-61C4-4E0B-9C55-2D4B1E0F7A31}")
      End Get
    End Property
  End Class

  ''' <summary>GH_MeshPoint writes its face index and four weights and reads them back; Mesh Evaluate gives the same point for the restored one, the centre of the quad.</summary>
  <Fact>
  Public Sub MeshPointRoundTripEvaluatesTheSame()
    Dim original As New GH_MeshPoint() With {.Index = 0}
    For k As Integer = 0 To 3
      original(k) = 0.25
    Next
    Dim chunk As New GH_IO.Serialization.GH_Chunk()
    original.Write(chunk)
    Dim restored As New GH_MeshPoint()
    restored.Read(chunk)
    Dim host As New Host()
    Dim points As New List(Of Point3d)
    For Each mp In {original, restored}
      Dim evaluate = host.Place(Of Component_MeshEvaluate)()
      host.Feed(evaluate, 0, Mesh.CreateFromPlane(Plane.WorldXY, New Interval(0, 10), New Interval(0, 1), 1, 1))
      Dim source As New MeshPointSource()
      source.SetPersistentValue(mp)
      host.Document.AddObject(source, False)
      evaluate.Params.Input(1).AddSource(source)
      host.Solve()
      points.Add(Host.Output(Of Point3d)(evaluate, 0).Single())
    Next
    Assert.Equal(original.ToString(), restored.ToString())
    Assert.Equal(New Point3d(5, 0.5, 0), points(0))
    Assert.Equal(points(0), points(1))
  End Sub

  ''' <summary>Mesh Sphere Ex takes its face count from the init code: 3 gives six patches of 3 x 3 quads; text that is no integer changes nothing.</summary>
  <Fact>
  Public Sub MeshSphereInitCodeSetsCount()
    Dim host As New Host()
    Dim sphere = host.Place(Of Component_MeshSphere2)()
    sphere.SetInitCode("3")
    sphere.SetInitCode("many")
    host.Solve()
    Assert.Equal(54, Host.Output(Of Mesh)(sphere, 0).Single().Faces.Count)
  End Sub

  ''' <summary>Plane Through Shape: "Section Only" (off by default) records an undo and re-solves to the rectangle around where the plane cuts the shape, not around its box; a component restored from what it wrote solves the same.</summary>
  <Fact>
  Public Sub PlaneThroughShapeSectionMenuAndSave()
    Dim host As New Host()
    Dim through = host.Place(Of Component_PlaneThroughShape)()
    host.Feed(through, 0, New Plane(New Point3d(0, 0, 3), Vector3d.ZAxis))
    host.Feed(through, 1, New ArcCurve(New Circle(New Plane(Point3d.Origin, Vector3d.YAxis), 5)))
    host.Solve()
    Assert.Equal(-6.0, Box(through.Params.Output(0), 0).Min.X, 3)
    Assert.False(Menu(through, "Section Only", click:=True))
    Assert.Equal("Section Only", host.Document.UndoRecords.Last().Name)
    Assert.Equal("Section", through.Message)
    Dim restored = RoundTrip(host, through)
    host.Solve()
    Assert.True(Menu(restored, "Section Only"))
    For Each component In {through, restored}
      Assert.Equal(-5.0, Box(component.Params.Output(0), 0).Min.X, 3)
      Assert.Equal(1.0, Box(component.Params.Output(0), 0).Max.Y, 3)
    Next
  End Sub

  ''' <summary>Loft reads the options that Loft Options builds: a closed straight loft through three lines is three flat strips; Developable is refused with the reason the options give.</summary>
  <Fact>
  Public Sub LoftReadsOptionsFromLoftOptions()
    Dim host As New Host()
    Dim options = host.Place(Of Component_LoftOptions)()
    host.Feed(options, 0, True)
    host.Feed(options, 4, 3, 4)
    Dim loft = host.Place(Of Component_LoftSurface)()
    host.Feed(loft, 0, New LineCurve(New Point3d(0, 0, 0), New Point3d(10, 0, 0)), New LineCurve(New Point3d(0, 5, 5), New Point3d(10, 5, 5)), New LineCurve(New Point3d(0, 10, 0), New Point3d(10, 10, 0)))
    loft.Params.Input(1).AddSource(options.Params.Output(0))
    host.Solve()
    Dim area = AreaMassProperties.Compute(Host.Output(Of Brep)(loft, 0).Single()).Area
    Assert.InRange(area, 0.98 * 10 * (2 * Math.Sqrt(50) + 10), 1.02 * 10 * (2 * Math.Sqrt(50) + 10))
    Assert.Equal("Developable is no longer a valid loft type.", loft.RuntimeMessages(GH_RuntimeMessageLevel.Error).Single())
  End Sub

  ''' <summary>The old Sweep 2 component, saved in files before, stood in by a component of its id.</summary>
  Private Class OldSweep2
    Inherits GH_Component
    Public Sub New()
      MyBase.New("Sweep2", "Swp2", "Old two-rail sweep", "Surface", "Freeform")
    End Sub
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
      pManager.AddCurveParameter("Rail 1", "R1", "First rail curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Rail 2", "R2", "Second rail curve", GH_ParamAccess.item)
      pManager.AddCurveParameter("Sections", "S", "Section curves", GH_ParamAccess.list)
    End Sub
    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
      pManager.AddBrepParameter("Brep", "S", "Resulting Brep", GH_ParamAccess.list)
    End Sub
    Protected Overrides Sub SolveInstance(DA As IGH_DataAccess)
    End Sub
    Public Overrides ReadOnly Property ComponentGuid As Guid
      Get
        Return New Guid("{F2935F94-8E47-45df-919B-797044C1BACD}")
      End Get
    End Property
  End Class

  ''' <summary>The Sweep 2 upgrader swaps in Component_Sweep2; the swap moves each wire to the parameter of the same index, and the sweep solves between the rails.</summary>
  <Fact>
  Public Sub Sweep2UpgraderSwapsWithWires()
    Dim host As New Host()
    Dim old = host.Place(Of OldSweep2)()
    Dim rail1 = host.Feed(old, 0, New LineCurve(New Point3d(0, 0, 0), New Point3d(0, 10, 0)))
    host.Feed(old, 1, New LineCurve(New Point3d(4, 0, 0), New Point3d(4, 10, 0)))
    Dim sections = host.Feed(old, 2, New LineCurve(New Point3d(0, 0, 0), New Point3d(4, 0, 0)))
    Dim breps = Recipient(host, old.Params.Output(0))
    Dim sweep = Assert.IsType(Of Component_Sweep2)(Upgrade(host).Single())
    Assert.Same(rail1, sweep.Params.Input(0).Sources.Single())
    Assert.Same(sections, sweep.Params.Input(2).Sources.Single())
    Assert.Same(sweep.Params.Output(0), breps.Sources.Single())
    Assert.InRange(Box(breps, 0).Max.DistanceTo(New Point3d(4, 10, 0)), 0, 0.001)
  End Sub

  ''' <summary>Surface | Line: "Limit To First" keeps only the first of the two points where a line crosses a sphere, records an undo and re-solves; a component restored from what it wrote solves the same.</summary>
  <Fact>
  Public Sub SurfaceLineLimitToFirstMenuAndSave()
    Dim host As New Host()
    Dim intersect = host.Place(Of Component_SurfaceLineIntersect)()
    host.Feed(intersect, 0, New Sphere(Plane.WorldXY, 5).ToNurbsSurface())
    host.Feed(intersect, 1, New Line(New Point3d(-1, 0, 0), New Point3d(1, 0, 0)))
    host.Solve()
    Assert.Equal(2, Host.Output(intersect, 1).Count)
    Assert.False(Menu(intersect, "Limit To First", click:=True))
    Assert.Equal("Limit First", intersect.Message)
    Dim restored = RoundTrip(host, intersect)
    host.Solve()
    Assert.True(Menu(restored, "Limit To First"))
    For Each component In {intersect, restored}
      Assert.Equal(-5.0, Host.Output(Of Point3d)(component, 1).Single().X, 2)
    Next
  End Sub

  ''' <summary>
  ''' Brep Topology, with its preview on: a face mesh per face and an edge curve per edge go into the pipeline inside the clipping box,
  ''' with the model transform popped again; "Perspective only" records an undo, asks the views to redraw and then draws nothing in a
  ''' parallel view; a component restored from what it wrote keeps the flag and solves the same.
  ''' </summary>
  <Fact>
  Public Sub BrepTopologyPreviewMenuAndSave()
    Dim host As New Host()
    Dim topology = host.Place(Of Component_BRepTopology)()
    host.Feed(topology, 0, Brep.CreateFromBox(New Box(Plane.WorldXY, New Interval(0, 2), New Interval(0, 3), New Interval(0, 4))))
    host.Solve()
    topology.Hidden = False
    Dim clip = topology.ClippingBox
    Assert.Equal(New Point3d(2, 3, 4), clip.Max)
    Dim display = Preview(topology)
    Assert.Equal(6, display.Calls.Where(Function(c) c.Kind = "DrawMeshFalseColors").Count())
    Dim edges = display.Calls.Where(Function(c) c.Kind = "DrawCurve").ToList()
    Assert.Equal(12, edges.Count)
    Assert.All(display.Calls.Where(Function(c) c.Kind = "DrawMeshFalseColors" OrElse c.Kind = "DrawCurve"), Sub(c) Assert.True(clip.Contains(c.Box.Min) AndAlso clip.Contains(c.Box.Max)))
    Assert.Equal(0, display.ModelTransformDepth)

    Dim redraws As Integer = Rhino.RhinoDoc.ActiveDoc.Views.RedrawCount
    Assert.False(Menu(topology, "Perspective only", click:=True))
    Assert.Equal("Perspective Only", host.Document.UndoRecords.Last().Name)
    Assert.Equal(redraws + 1, Rhino.RhinoDoc.ActiveDoc.Views.RedrawCount)
    Dim parallel As New DisplayPipeline()
    topology.DrawViewportWires(New GH_PreviewArgs(parallel, New RhinoViewport(New Point3d(0, 0, 50), Point3d.Origin, False)))
    Assert.Empty(parallel.Calls)
    Dim restored = RoundTrip(host, topology)
    host.Solve()
    Assert.True(Menu(restored, "Perspective only"))
    Assert.False(restored.Hidden)
    Assert.Equal(Host.Output(topology, 2), Host.Output(restored, 2))
    Assert.Equal(24, Host.Output(restored, 1).Count)
  End Sub

  ''' <summary>Brep | Line: "Limit To First" keeps the first of the two points where a line crosses a box, records an undo and re-solves; a component restored from what it wrote solves the same.</summary>
  <Fact>
  Public Sub BrepLineLimitToFirstMenuAndSave()
    Dim host As New Host()
    Dim intersect = host.Place(Of Component_BRepLineIntersect)()
    host.Feed(intersect, 0, Brep.CreateFromBox(New Box(Plane.WorldXY, New Interval(0, 2), New Interval(0, 3), New Interval(0, 4))))
    host.Feed(intersect, 1, New Line(New Point3d(-1, 1.5, 2), New Point3d(1, 1.5, 2)))
    host.Solve()
    Assert.Equal(2, Host.Output(intersect, 1).Count)
    Assert.False(Menu(intersect, "Limit To First", click:=True))
    Assert.Equal("Limit First", host.Document.UndoRecords.Last().Name)
    Dim restored = RoundTrip(host, intersect)
    host.Solve()
    Assert.Equal("Limit First", restored.Message)
    For Each component In {intersect, restored}
      Assert.Equal(0.0, Host.Output(Of Point3d)(component, 1).Single().X, 3)
    Next
  End Sub

  ''' <summary>The four old mass-properties components (Area, Area Moments, Volume, Volume Moments) become the variable ones with the wires their upgraders name, and solve a 2 x 3 square and a 2 x 3 x 4 box.</summary>
  <Fact>
  Public Sub MassPropertiesUpgradersSwapInVariableComponents()
    Dim host As New Host()
    Dim square As New PlaneSurface(Plane.WorldXY, New Interval(0, 2), New Interval(0, 3))
    Dim block = Brep.CreateFromBox(New Box(Plane.WorldXY, New Interval(0, 2), New Interval(0, 3), New Interval(0, 4)))
    Dim oldArea = host.Place(Of Component_AreaProperties_OBSOLETE)()
    Dim geometry = host.Feed(oldArea, 0, square)
    Dim areas = Recipient(host, oldArea.Params.Output(0))
    Dim oldAreaMoments = host.Place(Of Component_AreaMoments_OBSOLETE)()
    host.Feed(oldAreaMoments, 0, square)
    Dim centroids = Recipient(host, oldAreaMoments.Params.Output(1))
    Dim gyrations = Recipient(host, oldAreaMoments.Params.Output(6))
    Dim oldVolumeMoments = host.Place(Of Component_VolumeMoments_OBSOLETE)()
    host.Feed(oldVolumeMoments, 0, block)
    Dim volumes = Recipient(host, oldVolumeMoments.Params.Output(0))
    Dim oldVolume = host.Place(Of Component_VolumeProperties_OBSOLETE)()
    Dim solid = host.Feed(oldVolume, 0, block)
    Dim volumeCentroids = Recipient(host, oldVolume.Params.Output(1))
    Dim upgraded = Upgrade(host)
    Dim area = Assert.IsType(Of Component_AreaProperties)(upgraded(0))
    Dim areaMoments = Assert.IsType(Of Component_AreaMoments)(upgraded(1))
    Dim volumeMoments = Assert.IsType(Of Component_VolumeMoments)(upgraded(2))
    Dim volume = Assert.IsType(Of Component_VolumeProperties)(upgraded(3))
    Assert.Same(solid, volume.Params.Input(0).Sources.Single())
    Assert.Same(volume.Params.Output(1), volumeCentroids.Sources.Single())
    Assert.Same(geometry, area.Params.Input(0).Sources.Single())
    Assert.Same(area.Params.Output(0), areas.Sources.Single())
    Assert.Same(areaMoments.Params.Output(1), centroids.Sources.Single())
    Assert.Same(areaMoments.Params.Output(4), gyrations.Sources.Single())
    Assert.Same(volumeMoments.Params.Output(0), volumes.Sources.Single())
    Assert.Equal(6.0, CDbl(areas.VolatileData.AllData(True).Single().ScriptVariable()), 2)
    Assert.InRange(DirectCast(centroids.VolatileData.AllData(True).Single().ScriptVariable(), Point3d).DistanceTo(New Point3d(1, 1.5, 0)), 0, 0.01)
    Assert.Equal(24.0, CDbl(volumes.VolatileData.AllData(True).Single().ScriptVariable()), 2)
    Assert.InRange(DirectCast(volumeCentroids.VolatileData.AllData(True).Single().ScriptVariable(), Point3d).DistanceTo(New Point3d(1, 1.5, 2)), 0, 0.01)
  End Sub

  ''' <summary>The host inserts an output as the zoomable interface does: asks, creates, registers, maintains, solves.</summary>
  Private Shared Function InsertOutput(component As GH_Component, index As Integer) As IGH_Param
    Dim variable = DirectCast(component, IGH_VariableParameterComponent)
    If Not variable.CanInsertParameter(GH_ParameterSide.Output, index) Then Return Nothing
    Dim param As IGH_Param = variable.CreateParameter(GH_ParameterSide.Output, index)
    component.Params.RegisterOutputParam(param, index)
    variable.VariableParameterMaintenance()
    component.ExpireSolution(True)
    Return param
  End Function

  ''' <summary>The host removes an output as the zoomable interface does: asks, destroys, unregisters, maintains, solves.</summary>
  Private Shared Function RemoveOutput(component As GH_Component, index As Integer) As Boolean
    Dim variable = DirectCast(component, IGH_VariableParameterComponent)
    If Not variable.CanRemoveParameter(GH_ParameterSide.Output, index) Then Return False
    Dim param As IGH_Param = component.Params.Output(index)
    If Not variable.DestroyParameter(GH_ParameterSide.Output, index) Then Return False
    component.Params.UnregisterParameter(param)
    variable.VariableParameterMaintenance()
    component.ExpireSolution(True)
    Return True
  End Function

  ''' <summary>Volume's outputs are variable: the optional "Volume (error)" goes in between Volume and Centroid and is filled, then comes out again; the Geometry input can't be removed.</summary>
  <Fact>
  Public Sub VolumeOutputsInsertAndRemove()
    Dim host As New Host()
    Dim volume = host.Place(Of Component_VolumeProperties)()
    host.Feed(volume, 0, Brep.CreateFromBox(New Box(Plane.WorldXY, New Interval(0, 2), New Interval(0, 3), New Interval(0, 4))))
    host.Solve()
    Assert.False(DirectCast(volume, IGH_VariableParameterComponent).CanInsertParameter(GH_ParameterSide.Output, 0))
    Dim errors = InsertOutput(volume, 1)
    Assert.Equal("Volume (error)", errors.Name)
    Assert.Equal({"Volume", "Volume (error)", "Centroid"}, volume.Params.Output.Select(Function(p) p.Name))
    Assert.Equal(1, errors.VolatileDataCount)
    Assert.Equal(24.0, Host.Output(Of Double)(volume, 0).Single(), 2)
    Assert.True(RemoveOutput(volume, 1))
    Assert.Equal({"Volume", "Centroid"}, volume.Params.Output.Select(Function(p) p.Name))
    Assert.False(DirectCast(volume, IGH_VariableParameterComponent).CanRemoveParameter(GH_ParameterSide.Input, 0))
  End Sub


  ''' <summary>Loft Options builds one LoftOptions per Type; rebuild wins over refit; an unknown type is an error.</summary>
  <Fact>
  Public Sub LoftOptionsComponentBuildsOptions()
    Dim host As New Host()
    Dim component = host.Place(Of Component_LoftOptions)()
    host.Feed(component, 0, True)
    host.Feed(component, 2, 10)
    host.Feed(component, 3, 0.5)
    host.Feed(component, 4, 2, 5, 7)
    host.Solve()
    Dim options = Host.Output(Of LoftOptions)(component, 0)
    Assert.Equal(New String() {" Tight Closed Loft {Rebuild: 10}", " Uniform Closed Loft {Rebuild: 10}", " Closed Loft {Rebuild: 10}"}, options.Select(Function(o) o.ToString()))
    Assert.Equal(LoftSimplify.Rebuild, options(0).LoftFit)
    Assert.Equal("Unknown Loft type provided", component.RuntimeMessages(GH_RuntimeMessageLevel.Error).Single())
  End Sub

  ''' <summary>The goo: no casts, an independent duplicate, a proxy that clamps, validity and Write/Read through GH_IO.</summary>
  <Fact>
  Public Sub LoftOptionsGooDuplicatesCastsAndRoundTrips()
    Dim options As New LoftOptions() With {.LoftType = LoftType.Loose, .LoftFit = LoftSimplify.Refit, .RefitTolerance = 0.25, .AdjustSeams = True}
    Dim twin = DirectCast(options.Duplicate(), LoftOptions)
    twin.ClosedLoft = True
    Assert.False(options.ClosedLoft)
    Dim target As Curve = Nothing
    Assert.False(options.CastTo(target))
    Assert.False(New LoftOptions().CastFrom(options))
    Dim proxy = DirectCast(options.EmitProxy(), LoftOptions.GH_LoftOptionsProxy)
    proxy.Rebuild = 1
    proxy.Method = LoftOptions.GH_LoftOptionsProxy.ProxyFitting.Rebuild
    Assert.Equal(2, options.RebuildCount)
    Assert.True(options.IsValid)
    proxy.Type = LoftOptions.GH_LoftOptionsProxy.ProxyType.Developable
    Assert.Equal("Developable is no longer a valid loft type.", options.IsValidWhyNot)
    Dim chunk As New GH_IO.Serialization.GH_Chunk()
    options.Write(chunk)
    Dim restored As New LoftOptions()
    restored.Read(chunk)
    Assert.Equal(" Developable (invalid) Loft {Rebuild: 2}", restored.ToString())
    Assert.True(restored.AdjustSeams)
    Assert.Equal(0.25, restored.RefitTolerance)
  End Sub

  ''' <summary>LoftOptionsUI shows the options it is given and edits its own copy: fitting follows the combo box, a rebuild count under 2 snaps to 2.</summary>
  <Fact>
  Public Sub LoftOptionsUIMapsControlsToOptions()
    Dim ui As New LoftOptionsUI()
    Dim given As New LoftOptions() With {.LoftType = LoftType.Straight, .LoftFit = LoftSimplify.Refit, .RefitTolerance = 0.5}
    ui.SetArgs(given)
    Assert.Equal(4, Find(Of ComboBox)(ui, "cmbType").SelectedIndex)
    Dim numFit = Find(Of NumericUpDown)(ui, "numFit")
    Assert.Equal(0.5D, numFit.Value)
    Assert.Equal("Tolerance", Find(Of Label)(ui, "lblFit").Text)
    Find(Of ComboBox)(ui, "cmbSimplify").SelectedIndex = 1
    Assert.Equal(10D, numFit.Value)
    numFit.Value = 1
    Find(Of CheckBox)(ui, "chkClosed").Checked = True
    Dim edited = ui.GetArgs()
    Assert.Equal(" Straight Closed Loft {Rebuild: 2}", edited.ToString())
    Assert.Equal(2D, numFit.Value)
    Assert.False(given.ClosedLoft)
    ui.Dispose()
  End Sub

  ''' <summary>Param_LoftOptions: the single prompt stores defaults, the plural one cancels; its menu editor stores on Enter and restores on Escape.</summary>
  <Fact>
  Public Sub LoftOptionsParameterMenuEditsPersistentData()
    Dim host As New Host()
    Dim param As New Param_LoftOptions()
    host.Document.AddObject(param, False)
    Assert.Equal(GH_GetterResult.cancel, param.SetPersistentFromPluralPrompt())
    Assert.Equal(GH_GetterResult.success, param.SetPersistentFromPrompt())
    Assert.Equal(" Loft", param.VolatileData.AllData(True).Single().ToString())

    Dim menu As New ContextMenuStrip()
    param.AppendMenuItems(menu)
    Dim item = DirectCast(menu.Items.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Loft options"), ToolStripMenuItem)
    Dim ui = DirectCast(DirectCast(item.DropDown.Items(0), ToolStripControlHost).Control, LoftOptionsUI)
    Find(Of CheckBox)(ui, "chkClosed").Checked = True
    PressKey(Find(Of NumericUpDown)(ui, "numFit"), Keys.Enter)
    Assert.Equal(" Closed Loft", param.VolatileData.AllData(True).Single().ToString())

    menu.Dispose()
    menu = New ContextMenuStrip()
    param.AppendMenuItems(menu)
    ui = DirectCast(DirectCast(DirectCast(menu.Items(0), ToolStripMenuItem).DropDown.Items(0), ToolStripControlHost).Control, LoftOptionsUI)
    Assert.True(Find(Of CheckBox)(ui, "chkClosed").Checked)
    Find(Of ComboBox)(ui, "cmbType").SelectedIndex = 2
    PressKey(ui, Keys.Escape)
    Assert.Equal(" Closed Loft", param.VolatileData.AllData(True).Single().ToString())
    menu.Dispose()
  End Sub

  ''' <summary>LoftOptionsDialog is a modal Eto dialog holding LoftOptionsUI: OK closes it with True, Cancel with False.</summary>
  <Fact>
  Public Sub LoftOptionsDialogClosesWithItsButtons()
    EtoWinForms.Platform.EnsureInitialized()
    For Each ok As Boolean In {True, False}
      Dim dialog As New LoftOptionsDialog()
      Dim form = DirectCast(dialog.ControlObject, Form)
      Dim button = If(ok, dialog.DefaultButton, dialog.AbortButton)
      AddHandler form.Shown, Sub() DirectCast(button.ControlObject, Button).PerformClick()
      Assert.Equal(ok, dialog.ShowModal())
      Assert.Same(form, dialog.UI.FindForm())
      Assert.Equal("Loft Options", form.Text)
      dialog.Dispose()
    Next
  End Sub
End Class
