Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports SurfaceComponents.SurfaceComponents
Imports LoftSimplify = SurfaceComponents.SurfaceComponents.LoftSimplify
Imports Xunit

''' <summary>The host's features run through the plug-in's own classes: upgrades, variable outputs, saved state, menus, previews, init codes, loft options.</summary>
Public Class HostTests
  Private Shared Function Find(Of T As Control)(parent As Control, name As String) As T
    Return DirectCast(parent.Controls.Find(name, True)(0), T)
  End Function

  ''' <summary>A key pressed in a control, as Windows Forms raises it.</summary>
  Private Shared Sub PressKey(target As Control, key As Keys)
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
