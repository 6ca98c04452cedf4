Imports System.Windows.Forms
Imports Grasshopper.Kernel
Imports Rhino.Geometry
Imports SurfaceComponents.AnalysisComponents
Imports SurfaceComponents.SolidComponents
Imports SurfaceComponents.SurfaceComponents
Imports Xunit

''' <summary>The host's solve rules seen through the plug-in's components: errors, list outputs per iteration, input-parameter menus, boxes as Breps.</summary>
Public Class SolveRulesTests
  Private Shared Function Paths(param As IGH_Param) As String()
    Return param.VolatileData.Paths.Select(Function(p) p.ToString()).ToArray()
  End Function

  ''' <summary>Contour on a point and Box Corners on an unset box throw, Patch on one point fails: each shows an Error on itself and gives nothing; a later component still solves.</summary>
  <Fact>
  Public Sub ExceptionInSolveStaysOnItsComponent()
    Dim host As New Host()
    Dim patch = host.Place(Of Component_Patch)()
    host.Feed(patch, 1, New Point3d(1, 2, 3))
    Dim contour = host.Place(Of Component_Contour1)()
    host.Feed(contour, 0, New Point3d(1, 2, 3))
    host.Feed(contour, 3, 1.0)
    Dim unset = host.Place(Of Component_BoxCorners)()
    host.Feed(unset, 0, Box.Unset)
    Dim corners = host.Place(Of Component_BoxCorners)()
    host.Feed(corners, 0, New Box(New BoundingBox(New Point3d(1, 2, 3), New Point3d(4, 5, 6))))
    host.Solve()
    For Each failed As GH_Component In {patch, contour, unset}
      Assert.NotEmpty(failed.RuntimeMessages(GH_RuntimeMessageLevel.Error).Single())
      Assert.Empty(Host.Output(failed, 0))
    Next
    Assert.Equal("Shape must be a Mesh or a Brep", contour.RuntimeMessages(GH_RuntimeMessageLevel.Error).Single())
    Assert.Equal(New Point3d(1, 2, 3), Host.Output(Of Point3d)(corners, 0).Single())
  End Sub

  ''' <summary>Deconstruct Brep on two boxes in one list: each box's faces, edges and vertices in their own branch, {0;0} and {0;1}.</summary>
  <Fact>
  Public Sub ListOutputsGetABranchPerIteration()
    Dim host As New Host()
    Dim deconstruct = host.Place(Of Component_DeconstructBrep)()
    host.Feed(deconstruct, 0, Brep.CreateFromBox(New BoundingBox(New Point3d(0, 0, 0), New Point3d(1, 1, 1))), Brep.CreateFromBox(New BoundingBox(New Point3d(5, 0, 0), New Point3d(7, 2, 2))))
    host.Solve()
    Dim counts = {6, 12, 8}
    For i As Integer = 0 To 2
      Dim data = deconstruct.Params.Output(i).VolatileData
      Assert.Equal({"{0;0}", "{0;1}"}, Paths(deconstruct.Params.Output(i)))
      Assert.Equal(counts(i), data.get_Branch(0).Count)
      Assert.Equal(counts(i), data.get_Branch(1).Count)
    Next
  End Sub

  ''' <summary>Loft's own Options input: its menu editor set to Straight and Closed, Enter re-solves the Loft into three flat strips.</summary>
  <Fact>
  Public Sub MenuOnInputParameterResolves()
    Dim host As New Host()
    Dim loft = host.Place(Of Component_LoftSurface)()
    host.Feed(loft, 0, New LineCurve(New Point3d(0, 0, 0), New Point3d(10, 0, 0)), New LineCurve(New Point3d(0, 5, 5), New Point3d(10, 5, 5)), New LineCurve(New Point3d(0, 10, 0), New Point3d(10, 10, 0)))
    host.Solve()
    Using menu As New ContextMenuStrip()
      DirectCast(loft.Params.Input(1), Param_LoftOptions).AppendMenuItems(menu)
      Dim ui = DirectCast(DirectCast(DirectCast(menu.Items(0), ToolStripMenuItem).DropDown.Items(0), ToolStripControlHost).Control, LoftOptionsUI)
      HostTests.Find(Of ComboBox)(ui, "cmbType").SelectedIndex = 4
      HostTests.Find(Of CheckBox)(ui, "chkClosed").Checked = True
      HostTests.PressKey(HostTests.Find(Of NumericUpDown)(ui, "numFit"), Keys.Enter)
    End Using
    Dim area = AreaMassProperties.Compute(Host.Output(Of Brep)(loft, 0).Single()).Area
    Assert.InRange(area, 0.98 * 10 * (2 * Math.Sqrt(50) + 10), 1.02 * 10 * (2 * Math.Sqrt(50) + 10))
  End Sub

  ''' <summary>Shape In Brep with the Brep [0,10]^3 and three boxes, inside, crossing and far: 0, 1, 2.</summary>
  <Fact>
  Public Sub BoxCastsToBrep()
    Dim host As New Host()
    Dim shapeIn = host.Place(Of Component_IsShapeInBrep)()
    host.Feed(shapeIn, 0, Brep.CreateFromBox(New BoundingBox(New Point3d(0, 0, 0), New Point3d(10, 10, 10))))
    host.Feed(shapeIn, 1, New Box(New BoundingBox(New Point3d(2, 2, 2), New Point3d(4, 4, 4))), New Box(New BoundingBox(New Point3d(8, 8, 8), New Point3d(12, 12, 12))), New Box(New BoundingBox(New Point3d(20, 20, 20), New Point3d(22, 22, 22))))
    host.Solve()
    Assert.Equal({0, 1, 2}, Host.Output(Of Integer)(shapeIn, 0))
  End Sub
End Class
