' Stand-in for Grasshopper (host of Surface Components): parameters, their wires, and how they collect data.
Imports System.Windows.Forms
Imports Grasshopper.Kernel.Data
Imports Grasshopper.Kernel.Types

Namespace Grasshopper.Kernel
  Public Enum GH_ParamKind
    unknown = 0
    input = 1
    output = 2
    floating = 3
  End Enum

  Public Interface IGH_Param
    Inherits IGH_ActiveObject
    Property Kind As GH_ParamKind
    Property Owner As IGH_Component
    Property Access As GH_ParamAccess
    Property [Optional] As Boolean
    Property MutableNickName As Boolean
    ReadOnly Property Type As Type
    ReadOnly Property TypeName As String
    ReadOnly Property Sources As IList(Of IGH_Param)
    ReadOnly Property Recipients As IList(Of IGH_Param)
    ReadOnly Property SourceCount As Integer
    Sub AddSource(source As IGH_Param)
    Sub RemoveSource(source As IGH_Param)
    Sub RemoveAllSources()
    ReadOnly Property VolatileData As IGH_Structure
    ReadOnly Property VolatileDataCount As Integer
    ''' <summary>Puts one item into the volatile data, cast to the parameter's type.</summary>
    Function AddVolatileData(path As GH_Path, data As Object) As Boolean
  End Interface

  ''' <summary>A parameter holding a tree of T, filled from its sources.</summary>
  Public MustInherit Class GH_Param(Of T As {Class, IGH_Goo})
    Inherits GH_ActiveObject
    Implements IGH_Param, GH_ParamRecipients

    Protected m_data As New GH_Structure(Of T)
    Private ReadOnly _sources As New List(Of IGH_Param)
    Private ReadOnly _recipients As New List(Of IGH_Param)

    Protected Sub New(tag As GH_InstanceDescription)
      MyBase.New(tag)
      MutableNickName = True
    End Sub

    Protected Sub New(tag As GH_InstanceDescription, access As GH_ParamAccess)
      Me.New(tag)
      Me.Access = access
    End Sub

    Public Property Kind As GH_ParamKind Implements IGH_Param.Kind
    Public Property Owner As IGH_Component Implements IGH_Param.Owner
    Public Property Access As GH_ParamAccess Implements IGH_Param.Access
    Public Property [Optional] As Boolean Implements IGH_Param.Optional
    Public Property MutableNickName As Boolean Implements IGH_Param.MutableNickName

    Public ReadOnly Property Type As Type Implements IGH_Param.Type
      Get
        Return GetType(T)
      End Get
    End Property

    Public Overridable ReadOnly Property TypeName As String Implements IGH_Param.TypeName
      Get
        Return GetType(T).Name
      End Get
    End Property

    Public ReadOnly Property Sources As IList(Of IGH_Param) Implements IGH_Param.Sources
      Get
        Return _sources.AsReadOnly()
      End Get
    End Property

    Public ReadOnly Property Recipients As IList(Of IGH_Param) Implements IGH_Param.Recipients
      Get
        Return _recipients.AsReadOnly()
      End Get
    End Property

    Public ReadOnly Property SourceCount As Integer Implements IGH_Param.SourceCount
      Get
        Return _sources.Count
      End Get
    End Property

    ''' <summary>Wires source into this parameter.</summary>
    Public Sub AddSource(source As IGH_Param) Implements IGH_Param.AddSource
      If source Is Nothing OrElse _sources.Contains(source) Then Return
      _sources.Add(source)
      Dim other As GH_ParamRecipients = TryCast(source, GH_ParamRecipients)
      If other IsNot Nothing Then other.AddRecipient(Me)
    End Sub

    Public Sub RemoveSource(source As IGH_Param) Implements IGH_Param.RemoveSource
      If _sources.Remove(source) Then
        Dim other As GH_ParamRecipients = TryCast(source, GH_ParamRecipients)
        If other IsNot Nothing Then other.RemoveRecipient(Me)
      End If
    End Sub

    Public Sub RemoveAllSources() Implements IGH_Param.RemoveAllSources
      For Each s As IGH_Param In _sources.ToArray()
        RemoveSource(s)
      Next
    End Sub

    Friend Sub AddRecipient(recipient As IGH_Param) Implements GH_ParamRecipients.AddRecipient
      If Not _recipients.Contains(recipient) Then _recipients.Add(recipient)
    End Sub

    Friend Sub RemoveRecipient(recipient As IGH_Param) Implements GH_ParamRecipients.RemoveRecipient
      _recipients.Remove(recipient)
    End Sub

    Public ReadOnly Property VolatileData As IGH_Structure Implements IGH_Param.VolatileData
      Get
        Return m_data
      End Get
    End Property

    Public ReadOnly Property VolatileDataCount As Integer Implements IGH_Param.VolatileDataCount
      Get
        Return m_data.DataCount
      End Get
    End Property

    Public Overrides Sub ClearData()
      MyBase.ClearData()
      m_data.Clear()
    End Sub

    ''' <summary>Copies the sources' data, cast to T, under their paths; with no sources, the parameter's own data.</summary>
    Public Overrides Sub CollectData()
      ClearData()
      If _sources.Count = 0 Then
        CollectVolatileData_Custom()
        Return
      End If
      For Each source As IGH_Param In _sources
        Dim tree As IGH_Structure = source.VolatileData
        For i As Integer = 0 To tree.PathCount - 1
          Dim branch As List(Of T) = m_data.EnsurePath(tree.Paths(i))
          For Each item As Object In tree.get_Branch(i)
            branch.Add(ConvertItem(item))
          Next
        Next
      Next
    End Sub

    Protected Overridable Sub CollectVolatileData_Custom()
    End Sub

    Public Overrides Sub ComputeData()
    End Sub

    Public Function AddVolatileData(path As GH_Path, data As Object) As Boolean Implements IGH_Param.AddVolatileData
      Dim item As T = ConvertItem(data)
      m_data.Append(item, path)
      Return item IsNot Nothing OrElse data Is Nothing
    End Function

    ''' <summary>Casts any value or goo to T: itself when it is a T, else through T's CastFrom, else through the goo's CastTo.</summary>
    Protected Overridable Function ConvertItem(data As Object) As T
      If data Is Nothing Then Return Nothing
      If TypeOf data Is T Then Return DirectCast(data, T)
      Dim result As T = InstantiateT()
      If result IsNot Nothing AndAlso result.CastFrom(data) Then Return result
      Dim goo As IGH_Goo = TryCast(data, IGH_Goo)
      Dim target As T = Nothing
      If goo IsNot Nothing AndAlso goo.CastTo(target) AndAlso target IsNot Nothing Then Return target
      AddRuntimeMessage(GH_RuntimeMessageLevel.Error, String.Format("Data conversion failed from {0} to {1}", If(goo Is Nothing, data.GetType().Name, goo.TypeName), TypeName))
      Return Nothing
    End Function

    Protected Overridable Function InstantiateT() As T
      If GetType(T).IsAbstract OrElse GetType(T).IsInterface Then Return Nothing
      Return DirectCast(Activator.CreateInstance(GetType(T)), T)
    End Function
  End Class

  ''' <summary>Lets a parameter of any item type record who reads from it.</summary>
  Friend Interface GH_ParamRecipients
    Sub AddRecipient(recipient As IGH_Param)
    Sub RemoveRecipient(recipient As IGH_Param)
  End Interface

  ''' <summary>A parameter that also keeps data of its own, used when nothing is wired in.</summary>
  ''' <summary>A parameter whose persistent data can be set from typed text.</summary>
  Friend Interface IGH_TextAssignable
    Function AssignFromText(text As String) As Boolean
  End Interface

  Public MustInherit Class GH_PersistentParam(Of T As {Class, IGH_Goo})
    Inherits GH_Param(Of T)
    Implements IGH_TextAssignable

    Private ReadOnly _persistent As New GH_Structure(Of T)

    Protected Sub New(tag As GH_InstanceDescription)
      MyBase.New(tag)
    End Sub

    Public ReadOnly Property PersistentData As GH_Structure(Of T)
      Get
        Return _persistent
      End Get
    End Property

    Public ReadOnly Property PersistentDataCount As Integer
      Get
        Return _persistent.DataCount
      End Get
    End Property

    ''' <summary>Replaces the persistent data with the given values, each cast to T.</summary>
    Public Sub SetPersistentData(ParamArray values As Object())
      _persistent.Clear()
      For Each value As Object In values
        SetPersistentValue(value)
      Next
    End Sub

    ''' <summary>Sets the persistent data to the value that the text converts to; False, and nothing changed, when it does not convert.</summary>
    Friend Function AssignFromText(text As String) As Boolean Implements IGH_TextAssignable.AssignFromText
      Dim value As T = InstantiateT()
      If value Is Nothing OrElse Not value.CastFrom(text) Then Return False
      _persistent.Clear()
      _persistent.Append(value)
      Return True
    End Function

    ''' <summary>Adds one value, cast to T, to the persistent data.</summary>
    Public Sub SetPersistentValue(value As Object)
      _persistent.Append(ConvertItem(value))
    End Sub

    Protected Overrides Sub CollectVolatileData_Custom()
      For i As Integer = 0 To _persistent.PathCount - 1
        Dim branch As List(Of T) = m_data.EnsurePath(_persistent.Paths(i))
        For Each item As T In _persistent.Branch(i)
          branch.Add(If(item Is Nothing, Nothing, DirectCast(item.Duplicate(), T)))
        Next
      Next
    End Sub

    ''' <summary>The host asks the user in Rhino; there is no Rhino command line here, so the base prompts cancel.</summary>
    Protected Overridable Function Prompt_Singular(ByRef value As T) As GH_GetterResult
      Return GH_GetterResult.cancel
    End Function

    Protected Overridable Function Prompt_Plural(ByRef values As List(Of T)) As GH_GetterResult
      Return GH_GetterResult.cancel
    End Function

    ''' <summary>Runs the single-value prompt, as its menu item does, and stores what it gives.</summary>
    Public Function SetPersistentFromPrompt() As GH_GetterResult
      Dim value As T = Nothing
      Dim result As GH_GetterResult = Prompt_Singular(value)
      If result = GH_GetterResult.success Then
        _persistent.Clear()
        _persistent.Append(value)
        ExpireSolution(True)
      End If
      Return result
    End Function

    ''' <summary>Runs the many-value prompt, as its menu item does, and stores what it gives.</summary>
    Public Function SetPersistentFromPluralPrompt() As GH_GetterResult
      Dim values As New List(Of T)
      Dim result As GH_GetterResult = Prompt_Plural(values)
      If result = GH_GetterResult.success Then
        _persistent.Clear()
        _persistent.AppendRange(values)
        ExpireSolution(True)
      End If
      Return result
    End Function

    Protected Overridable Function Menu_CustomSingleValueItem() As ToolStripMenuItem
      Return Nothing
    End Function

    Protected Overridable Sub Menu_AppendPromptMore(menu As ToolStripDropDown)
    End Sub

    ''' <summary>The parameter's menu: the custom single-value item, then the prompt items.</summary>
    Public Overrides Sub AppendAdditionalMenuItems(menu As ToolStripDropDown)
      Dim custom As ToolStripMenuItem = Menu_CustomSingleValueItem()
      If custom IsNot Nothing Then menu.Items.Add(custom)
      Menu_AppendPromptMore(menu)
    End Sub
  End Class
End Namespace
