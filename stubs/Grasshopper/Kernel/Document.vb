' Stand-in for Grasshopper (host of Surface Components): the document, the component server that finds types in loaded plug-ins, and upgrades.
Imports System.Reflection
Imports Grasshopper.Kernel.Types

Namespace Grasshopper.Kernel
  ''' <summary>A definition: objects, wired through their parameters, solved upstream first.</summary>
  Public Class GH_Document
    Private ReadOnly _objects As New List(Of IGH_DocumentObject)

    Public ReadOnly Property Objects As IList(Of IGH_DocumentObject)
      Get
        Return _objects.AsReadOnly()
      End Get
    End Property

    Public ReadOnly Property ObjectCount As Integer
      Get
        Return _objects.Count
      End Get
    End Property

    ''' <summary>The host reads the keyboard here; the stand-in has none, so no key is ever down.</summary>
    Public Shared Function IsEscapeKeyDown() As Boolean
      Return False
    End Function

    Public Function AddObject(obj As IGH_DocumentObject, update As Boolean) As Boolean
      Return AddObject(obj, update, _objects.Count)
    End Function

    Public Function AddObject(obj As IGH_DocumentObject, update As Boolean, index As Integer) As Boolean
      If _objects.Contains(obj) Then Return False
      _objects.Insert(Math.Min(index, _objects.Count), obj)
      Dim docObject As GH_DocumentObject = TryCast(obj, GH_DocumentObject)
      If docObject IsNot Nothing Then docObject._document = Me
      If update Then NewSolution(False)
      Return True
    End Function

    ''' <summary>Takes an object out and cuts every wire into or out of its parameters.</summary>
    Public Function RemoveObject(obj As IGH_DocumentObject, update As Boolean) As Boolean
      If Not _objects.Remove(obj) Then Return False
      For Each p As IGH_Param In ParamsOf(obj)
        p.RemoveAllSources()
        For Each r As IGH_Param In p.Recipients.ToArray()
          r.RemoveSource(p)
        Next
      Next
      Dim docObject As GH_DocumentObject = TryCast(obj, GH_DocumentObject)
      If docObject IsNot Nothing Then docObject._document = Nothing
      If update Then NewSolution(False)
      Return True
    End Function

    Private Shared Function ParamsOf(obj As IGH_DocumentObject) As IEnumerable(Of IGH_Param)
      Dim component As IGH_Component = TryCast(obj, IGH_Component)
      If component IsNot Nothing Then Return component.Params.Input.Concat(component.Params.Output)
      Dim param As IGH_Param = TryCast(obj, IGH_Param)
      If param IsNot Nothing Then Return New IGH_Param() {param}
      Return New IGH_Param() {}
    End Function

    Public Function FindObject(instanceId As Guid) As IGH_DocumentObject
      Return _objects.FirstOrDefault(Function(o) o.InstanceGuid = instanceId)
    End Function

    Private _abortRequested As Boolean

    ''' <summary>Asks the running solution to stop: no object after the one solving now is solved.</summary>
    Public Sub RequestAbortSolution()
      _abortRequested = True
    End Sub

    ''' <summary>Whether the last solution was stopped by RequestAbortSolution.</summary>
    Public ReadOnly Property AbortRequested As Boolean
      Get
        Return _abortRequested
      End Get
    End Property

    ''' <summary>Solves every active object, each after the objects its inputs are wired to.</summary>
    Public Sub NewSolution(expireAllObjects As Boolean)
      _abortRequested = False
      Dim done As New HashSet(Of IGH_DocumentObject)
      For Each obj As IGH_DocumentObject In _objects.ToArray()
        Solve(obj, done)
      Next
    End Sub

    ''' <summary>One undo record: its name, the object it belongs to and that object's state before the change.</summary>
    Public Class GH_UndoRecord
      Public Sub New(name As String, target As IGH_DocumentObject, state As GH_IO.Serialization.GH_Chunk)
        Me.Name = name
        Me.Target = target
        Me.State = state
      End Sub
      Public ReadOnly Property Name As String
      Public ReadOnly Property Target As IGH_DocumentObject
      Public ReadOnly Property State As GH_IO.Serialization.GH_Chunk
    End Class

    Private ReadOnly _undo As New List(Of GH_UndoRecord)

    ''' <summary>The undo records, oldest first.</summary>
    Public ReadOnly Property UndoRecords As IList(Of GH_UndoRecord)
      Get
        Return _undo.AsReadOnly()
      End Get
    End Property

    Friend Sub AddUndoRecord(record As GH_UndoRecord)
      _undo.Add(record)
    End Sub

    Private Sub Solve(obj As IGH_DocumentObject, done As HashSet(Of IGH_DocumentObject))
      If _abortRequested OrElse Not done.Add(obj) Then Return
      For Each p As IGH_Param In ParamsOf(obj)
        If p.Kind = GH_ParamKind.output Then Continue For
        For Each s As IGH_Param In p.Sources
          Dim upstream As IGH_DocumentObject = If(s.Owner, DirectCast(s, IGH_DocumentObject))
          If _objects.Contains(upstream) Then Solve(upstream, done)
        Next
      Next
      Dim active As IGH_ActiveObject = TryCast(obj, IGH_ActiveObject)
      If active Is Nothing Then Return
      If _abortRequested Then Return
      active.ClearData()
      active.CollectData()
      active.ComputeData()
    End Sub

    ''' <summary>Runs each upgrader of the loaded plug-ins on the objects it upgrades, as the host's upgrade command does.</summary>
    Public Function UpgradeObjects() As List(Of IGH_DocumentObject)
      Dim upgraded As New List(Of IGH_DocumentObject)
      For Each obj As IGH_DocumentObject In _objects.ToArray()
        Dim upgrader As IGH_UpgradeObject = Instances.ComponentServer.FindUpgrader(obj.ComponentGuid)
        If upgrader Is Nothing Then Continue For
        Dim result As IGH_DocumentObject = upgrader.Upgrade(obj, Me)
        If result IsNot Nothing Then upgraded.Add(result)
      Next
      If upgraded.Count > 0 Then NewSolution(False)
      Return upgraded
    End Function
  End Class

  Public Interface IGH_UpgradeObject
    ReadOnly Property Version As Date
    ReadOnly Property UpgradeFrom As Guid
    ReadOnly Property UpgradeTo As Guid
    Function Upgrade(target As IGH_DocumentObject, document As GH_Document) As IGH_DocumentObject
  End Interface

  Public NotInheritable Class GH_UpgradeUtil
    Private Sub New()
    End Sub

    ''' <summary>Swaps the components and moves the wires by parameter index.</summary>
    Public Shared Function SwapComponents(oldComponent As IGH_Component, newId As Guid) As IGH_Component
      Return SwapComponents(oldComponent, newId, True)
    End Function

    ''' <summary>
    ''' Puts a new component of the given id where the old one is in its document; with migrateWires the
    ''' wires move by parameter index. Nothing when the id is unknown or the old one is in no document.
    ''' </summary>
    Public Shared Function SwapComponents(oldComponent As IGH_Component, newId As Guid, migrateWires As Boolean) As IGH_Component
      Dim document As GH_Document = oldComponent.OnPingDocument()
      If document Is Nothing Then Return Nothing
      Dim newComponent As IGH_Component = TryCast(Instances.ComponentServer.EmitObject(newId), IGH_Component)
      If newComponent Is Nothing Then Return Nothing
      Dim index As Integer = document.Objects.IndexOf(oldComponent)
      Dim oldInputs As New List(Of IGH_Param)(oldComponent.Params.Input)
      Dim oldOutputs As New List(Of IGH_Param)(oldComponent.Params.Output)
      Dim sources = oldInputs.Select(Function(p) p.Sources.ToList()).ToList()
      Dim recipients = oldOutputs.Select(Function(p) p.Recipients.ToList()).ToList()
      document.RemoveObject(oldComponent, False)
      document.AddObject(newComponent, False, index)
      If migrateWires Then
        For i As Integer = 0 To Math.Min(sources.Count, newComponent.Params.Input.Count) - 1
          MigrateSources(sources(i), newComponent.Params.Input(i))
        Next
        For i As Integer = 0 To Math.Min(recipients.Count, newComponent.Params.Output.Count) - 1
          MigrateRecipients(recipients(i), newComponent.Params.Output(i))
        Next
      End If
      Return newComponent
    End Function

    Public Shared Sub MigrateSources(sources As IEnumerable(Of IGH_Param), target As IGH_Param)
      For Each s As IGH_Param In sources
        target.AddSource(s)
      Next
    End Sub

    Public Shared Sub MigrateRecipients(recipients As IEnumerable(Of IGH_Param), source As IGH_Param)
      For Each r As IGH_Param In recipients
        r.AddSource(source)
      Next
    End Sub
  End Class

  ''' <summary>What a plug-in says of itself.</summary>
  Public MustInherit Class GH_AssemblyInfo
    Public Overridable ReadOnly Property Name As String
      Get
        Return String.Empty
      End Get
    End Property
    Public Overridable ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return Nothing
      End Get
    End Property
    Public Overridable ReadOnly Property Description As String
      Get
        Return String.Empty
      End Get
    End Property
    Public Overridable ReadOnly Property License As GH_LibraryLicense
      Get
        Return GH_LibraryLicense.unset
      End Get
    End Property
    Public Overridable ReadOnly Property Version As String
      Get
        Return String.Empty
      End Get
    End Property
    Public Overridable ReadOnly Property Id As Guid
      Get
        Return Guid.Empty
      End Get
    End Property
    Public Overridable ReadOnly Property AuthorName As String
      Get
        Return String.Empty
      End Get
    End Property
    Public Overridable ReadOnly Property AuthorContact As String
      Get
        Return String.Empty
      End Get
    End Property
  End Class

  ''' <summary>Loads plug-ins as the host does and makes their objects by id.</summary>
  Public Class GH_ComponentServer
    Private ReadOnly _types As New Dictionary(Of Guid, Type)
    Private ReadOnly _upgraders As New Dictionary(Of Guid, IGH_UpgradeObject)
    Private ReadOnly _libraries As New List(Of GH_AssemblyInfo)
    Private ReadOnly _loaded As New Dictionary(Of Assembly, GH_AssemblyInfo)

    Public ReadOnly Property Libraries As IList(Of GH_AssemblyInfo)
      Get
        Return _libraries.AsReadOnly()
      End Get
    End Property

    Public ReadOnly Property ObjectProxies As IEnumerable(Of Type)
      Get
        Return _types.Values
      End Get
    End Property

    ''' <summary>Reads (once) the assembly's GH_AssemblyInfo, its public document object types with a parameterless constructor, and its upgraders.</summary>
    Public Function LoadAssembly(assembly As Assembly) As GH_AssemblyInfo
      Dim info As GH_AssemblyInfo = Nothing
      If _loaded.ContainsKey(assembly) Then Return _loaded(assembly)
      For Each t As Type In assembly.GetExportedTypes()
        If t.IsAbstract OrElse t.IsGenericTypeDefinition OrElse t.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
        If GetType(GH_AssemblyInfo).IsAssignableFrom(t) Then
          info = DirectCast(Activator.CreateInstance(t), GH_AssemblyInfo)
          _libraries.Add(info)
        ElseIf GetType(GH_DocumentObject).IsAssignableFrom(t) Then
          Dim obj As IGH_DocumentObject = DirectCast(Activator.CreateInstance(t), IGH_DocumentObject)
          _types(obj.ComponentGuid) = t
        ElseIf GetType(IGH_UpgradeObject).IsAssignableFrom(t) Then
          Dim upgrader As IGH_UpgradeObject = DirectCast(Activator.CreateInstance(t), IGH_UpgradeObject)
          _upgraders(upgrader.UpgradeFrom) = upgrader
        End If
      Next
      _loaded(assembly) = info
      Return info
    End Function

    Public Function EmitObject(id As Guid) As IGH_DocumentObject
      Dim t As Type = Nothing
      If Not _types.TryGetValue(id, t) Then Return Nothing
      Return DirectCast(Activator.CreateInstance(t), IGH_DocumentObject)
    End Function

    Public Function FindUpgrader(oldId As Guid) As IGH_UpgradeObject
      Dim upgrader As IGH_UpgradeObject = Nothing
      _upgraders.TryGetValue(oldId, upgrader)
      Return upgrader
    End Function
  End Class
End Namespace
