Imports Grasshopper.Kernel
Imports Xunit

''' <summary>
''' The assembly is inspected twice: once through Grasshopper's own component server, and once by
''' reflection over its exported types. The two counts are then checked against each other.
''' </summary>
Public Class LoadingTests
  ''' <summary>The host's load: every public component type constructs, registers its parameters, and has a unique id.</summary>
  <Fact>
  Public Sub EveryComponentLoadsWithUniqueId()
    Dim server As New GH_ComponentServer()
    ' A fresh server loads the plug-in assembly. The info it returns carries the plug-in's name
    ' and a 24-pixel-wide icon.
    Dim info As GH_AssemblyInfo = server.LoadAssembly(GetType(SurfaceComponentsInfo).Assembly)
    Assert.Equal("Surface Components", info.Name)
    Assert.Equal(24, info.Icon.Width)
    Dim ids As New HashSet(Of Guid)
    Dim count As Integer = 0
    For Each t As Type In GetType(SurfaceComponentsInfo).Assembly.GetExportedTypes()
      ' Only concrete document objects with a parameterless constructor are created here, because
      ' Activator.CreateInstance needs one. Abstract bases and other exported types are skipped.
      If t.IsAbstract OrElse Not GetType(GH_DocumentObject).IsAssignableFrom(t) OrElse t.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
      Dim obj = DirectCast(Activator.CreateInstance(t), IGH_DocumentObject)
      ' HashSet.Add returns False on a duplicate, so the second type that claims a Guid fails with
      ' its own name.
      Assert.True(ids.Add(obj.ComponentGuid), t.Name & " repeats an id")
      If obj.Icon_24x24 IsNot Nothing Then Assert.Equal(24, obj.Icon_24x24.Width)
      Dim component = TryCast(obj, IGH_Component)
      If component IsNot Nothing Then
        ' Only components must register at least one input or output; bare parameter objects are
        ' exempt.
        Assert.True(component.Params.Input.Count + component.Params.Output.Count > 0, t.Name & " registers no parameters")
        count += 1
      End If
    Next
    Assert.True(count > 0)
    ' The number of distinct ids found by reflection must equal the number of proxies the server
    ' registered.
    Assert.Equal(ids.Count, server.ObjectProxies.Count())
  End Sub

  ''' <summary>Every icon the plug-in's resources name is there as a 24x24 bitmap.</summary>
  <Fact>
  Public Sub EveryResourceIconIsABitmap()
    Dim resources As Type = GetType(SurfaceComponentsInfo).Assembly.GetType("SurfaceComponents.My.Resources.Resources")
    Dim icons = resources.GetProperties(Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).Where(Function(p) p.PropertyType Is GetType(System.Drawing.Bitmap)).ToList()
    ' The expected count is fixed, so adding or removing a bitmap resource means changing this
    ' number.
    Assert.Equal(153, icons.Count)
    For Each p In icons
      Dim icon = DirectCast(p.GetValue(Nothing), System.Drawing.Bitmap)
      Assert.True(icon IsNot Nothing AndAlso icon.Width = 24 AndAlso icon.Height = 24, p.Name)
    Next
  End Sub
End Class
