' Stand-in for Grasshopper (host of Surface Components): document objects, components and their parameter servers.
Imports System.Drawing
Imports System.Windows.Forms
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Namespace Grasshopper.Kernel
  <Flags>
  Public Enum GH_Exposure
    hidden = -1
    primary = 2
    secondary = 4
    tertiary = 8
    quarternary = 16
    quinary = 32
    senary = 64
    septenary = 128
    obscure = 65536
  End Enum

  Public Enum GH_ParamAccess
    item = 0
    list = 1
    tree = 2
  End Enum

  Public Enum GH_ParameterSide
    Input = 0
    Output = 1
  End Enum

  Public Enum GH_RuntimeMessageLevel
    Blank = 0
    Remark = 1
    Warning = 10
    [Error] = 20
  End Enum

  Public Enum GH_GetterResult
    success = 0
    cancel = 1
    accept = 2
  End Enum

  Public Enum GH_LibraryLicense
    unset = 0
    free = 1
    supplied = 2
    commercial = 3
  End Enum

  Public Class GH_InstanceDescription
    Public Sub New(name As String, nickname As String, description As String, category As String, subCategory As String)
      Me.Name = name
      Me.NickName = nickname
      Me.Description = description
      Me.Category = category
      Me.SubCategory = subCategory
    End Sub
    Public Property Name As String
    Public Property NickName As String
    Public Property Description As String
    Public Property Category As String
    Public Property SubCategory As String
  End Class

  Public Interface IGH_DocumentObject
    Property Name As String
    Property NickName As String
    Property Description As String
    Property Category As String
    Property SubCategory As String
    ReadOnly Property ComponentGuid As Guid
    ReadOnly Property InstanceGuid As Guid
    Sub NewInstanceGuid()
    ReadOnly Property Exposure As GH_Exposure
    ReadOnly Property Icon_24x24 As Bitmap
    Function OnPingDocument() As GH_Document
    Sub ExpireSolution(recompute As Boolean)
  End Interface

  Public Interface IGH_ActiveObject
    Inherits IGH_DocumentObject
    Sub AddRuntimeMessage(level As GH_RuntimeMessageLevel, text As String)
    Function RuntimeMessages(level As GH_RuntimeMessageLevel) As IList(Of String)
    ReadOnly Property RuntimeMessageLevel As GH_RuntimeMessageLevel
    Sub ClearData()
    Sub CollectData()
    Sub ComputeData()
  End Interface

  Public Interface IGH_Component
    Inherits IGH_ActiveObject
    ReadOnly Property Params As GH_ComponentParamServer
    Property Message As String
  End Interface

  ''' <summary>Base of every object that can sit in a document.</summary>
  Public MustInherit Class GH_DocumentObject
    Implements IGH_DocumentObject

    Private _instanceGuid As Guid = Guid.NewGuid()
    Friend _document As GH_Document

    Protected Sub New(tag As GH_InstanceDescription)
      Name = tag.Name
      NickName = tag.NickName
      Description = tag.Description
      Category = tag.Category
      SubCategory = tag.SubCategory
    End Sub

    Public Property Name As String Implements IGH_DocumentObject.Name
    Public Property NickName As String Implements IGH_DocumentObject.NickName
    Public Property Description As String Implements IGH_DocumentObject.Description
    Public Property Category As String Implements IGH_DocumentObject.Category
    Public Property SubCategory As String Implements IGH_DocumentObject.SubCategory

    Public MustOverride ReadOnly Property ComponentGuid As Guid Implements IGH_DocumentObject.ComponentGuid

    Public ReadOnly Property InstanceGuid As Guid Implements IGH_DocumentObject.InstanceGuid
      Get
        Return _instanceGuid
      End Get
    End Property

    Public Sub NewInstanceGuid() Implements IGH_DocumentObject.NewInstanceGuid
      _instanceGuid = Guid.NewGuid()
    End Sub

    Public Overridable ReadOnly Property Exposure As GH_Exposure Implements IGH_DocumentObject.Exposure
      Get
        Return GH_Exposure.primary
      End Get
    End Property

    Public Overridable ReadOnly Property Keywords As IEnumerable(Of String)
      Get
        Return New String() {}
      End Get
    End Property

    Protected Overridable ReadOnly Property Icon As Bitmap
      Get
        Return Nothing
      End Get
    End Property

    Public ReadOnly Property Icon_24x24 As Bitmap Implements IGH_DocumentObject.Icon_24x24
      Get
        Return Icon
      End Get
    End Property

    ''' <summary>The object's document; a parameter registered on a component reaches its owner's.</summary>
    Public Function OnPingDocument() As GH_Document Implements IGH_DocumentObject.OnPingDocument
      Dim param As IGH_Param = TryCast(Me, IGH_Param)
      If _document Is Nothing AndAlso param IsNot Nothing AndAlso param.Owner IsNot Nothing Then Return param.Owner.OnPingDocument()
      Return _document
    End Function

    ''' <summary>Marks the object expired; with recompute, its document solves again.</summary>
    Public Overridable Sub ExpireSolution(recompute As Boolean) Implements IGH_DocumentObject.ExpireSolution
      ' No expired state is kept and no downstream object is expired here; with recompute the
      ' whole document is solved again at once, unlike Grasshopper, which expires this object and
      ' its recipients before solving.
      Dim document As GH_Document = OnPingDocument()
      If recompute AndAlso document IsNot Nothing Then document.NewSolution(False)
    End Sub

    ''' <summary>Records this object's present state in its document's undo records, under the given name.</summary>
    Public Sub RecordUndoEvent(name As String)
      If _document Is Nothing Then Return
      Dim state As New GH_IO.Serialization.GH_Chunk()
      Write(state)
      _document.AddUndoRecord(New GH_Document.GH_UndoRecord(name, Me, state))
    End Sub

    ''' <summary>
    ''' Only an Enabled flag, always true, goes into the archive, so an undo record made by
    ''' RecordUndoEvent holds no names or instance id, unlike Grasshopper, whose document objects
    ''' also write these.
    ''' </summary>
    Public Overridable Function Write(writer As GH_IO.Serialization.GH_IWriter) As Boolean
      writer.SetBoolean("Enabled", True)
      Return True
    End Function

    Public Overridable Function Read(reader As GH_IO.Serialization.GH_IReader) As Boolean
      ' Nothing is read back and true is returned, unlike Grasshopper, which restores the names
      ' and instance id that it writes.
      Return True
    End Function

    ''' <summary>Builds the object's context menu, as the canvas does on a right click.</summary>
    Public Overridable Function AppendMenuItems(menu As ToolStripDropDown) As Boolean
      ' Only the items from AppendAdditionalMenuItems go into the menu, unlike Grasshopper, which
      ' also adds its own standard items to an object's context menu.
      AppendAdditionalMenuItems(menu)
      Return True
    End Function

    Public Overridable Sub AppendAdditionalMenuItems(menu As ToolStripDropDown)
    End Sub

    Public Shared Function Menu_AppendItem(menu As ToolStrip, text As String) As ToolStripMenuItem
      Return Menu_AppendItem(menu, text, Nothing, True, False)
    End Function

    Public Shared Function Menu_AppendItem(menu As ToolStrip, text As String, click As EventHandler) As ToolStripMenuItem
      Return Menu_AppendItem(menu, text, click, True, False)
    End Function

    Public Shared Function Menu_AppendItem(menu As ToolStrip, text As String, click As EventHandler, enabled As Boolean, checked As Boolean) As ToolStripMenuItem
      Dim item As New ToolStripMenuItem(text)
      If click IsNot Nothing Then AddHandler item.Click, click
      item.Enabled = enabled
      item.Checked = checked
      menu.Items.Add(item)
      Return item
    End Function

    Public Shared Function Menu_AppendSeparator(menu As ToolStrip) As ToolStripSeparator
      Dim separator As New ToolStripSeparator()
      menu.Items.Add(separator)
      Return separator
    End Function

    ''' <summary>Moves an item to just after the first item whose text is one of the given names.</summary>
    Public Shared Function Menu_MoveItem(item As ToolStripItem, ParamArray insertAfter As String()) As Boolean
      Dim owner As ToolStrip = item.Owner
      If owner Is Nothing Then Return False
      For i As Integer = 0 To owner.Items.Count - 1
        If Array.IndexOf(insertAfter, owner.Items(i).Text) >= 0 Then
          owner.Items.Remove(item)
          owner.Items.Insert(Math.Min(i + 1, owner.Items.Count), item)
          Return True
        End If
      Next
      Return False
    End Function

    ''' <summary>Hosts a Windows Forms control in the menu.</summary>
    Public Shared Function Menu_AppendCustomItem(menu As ToolStripDropDown, control As Control, keydown As GUI.GH_MenuCustomControl.KeyDownEventHandler, enabled As Boolean, width As Integer, fill As Boolean) As GUI.GH_MenuCustomControl
      Return New GUI.GH_MenuCustomControl(menu, control, keydown, enabled, width, fill)
    End Function
  End Class

  ''' <summary>An object that takes part in a solution and keeps runtime messages.</summary>
  Public MustInherit Class GH_ActiveObject
    Inherits GH_DocumentObject
    Implements IGH_ActiveObject

    Private ReadOnly _messages As New List(Of KeyValuePair(Of GH_RuntimeMessageLevel, String))

    Protected Sub New(tag As GH_InstanceDescription)
      MyBase.New(tag)
    End Sub

    Public Sub AddRuntimeMessage(level As GH_RuntimeMessageLevel, text As String) Implements IGH_ActiveObject.AddRuntimeMessage
      _messages.Add(New KeyValuePair(Of GH_RuntimeMessageLevel, String)(level, text))
    End Sub

    Public Function RuntimeMessages(level As GH_RuntimeMessageLevel) As IList(Of String) Implements IGH_ActiveObject.RuntimeMessages
      Return _messages.Where(Function(m) m.Key = level).Select(Function(m) m.Value).ToList()
    End Function

    Public ReadOnly Property RuntimeMessageLevel As GH_RuntimeMessageLevel Implements IGH_ActiveObject.RuntimeMessageLevel
      Get
        Dim level As GH_RuntimeMessageLevel = GH_RuntimeMessageLevel.Blank
        For Each m In _messages
          If m.Key > level Then level = m.Key
        Next
        Return level
      End Get
    End Property

    Public Overridable Sub ClearData() Implements IGH_ActiveObject.ClearData
      _messages.Clear()
    End Sub

    Public MustOverride Sub CollectData() Implements IGH_ActiveObject.CollectData
    Public MustOverride Sub ComputeData() Implements IGH_ActiveObject.ComputeData
  End Class
End Namespace
