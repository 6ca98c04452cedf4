' Provides a variable-parameter base for Grasshopper mass-property components, plus an upgrader
' that swaps an older component for a newer one. A template server holds fixed arrays of input and
' output params. The generic component copies every template as its initial params, and passes
' each variable-parameter callback to that server along with its own live Params. Insertion only
' happens where an optional template lies between the templates matched by the neighbouring live
' params, so added params keep template order. Removal is only allowed for params whose matching
' template is optional.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports Grasshopper
Imports Grasshopper.GUI
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Data
Imports Rhino.Geometry

Namespace AnalysisComponents

''' <summary>
''' Keeps the template lists that decide which params may be added or removed; it holds no
''' per-component state, so one instance can serve every component that returns it.
''' </summary>
Friend Class GH_ComponentVariableParamServer
    Public Sub New(inputs As IGH_Param(), outputs As IGH_Param())
        _Input = inputs
        _Output = outputs
    End Sub

    Public ReadOnly Property Input() As IGH_Param()
        Get
            Return _Input
        End Get
    End Property
    Public ReadOnly Property Output() As IGH_Param()
        Get
            Return _Output
        End Get
    End Property

    ''' <summary>
    ''' Matches by Name rather than by reference, because live params are duplicates of the
    ''' templates with their own instance ids; returns -1 when no name matches.
    ''' </summary>
    Public Shared Function IndexOf(list As IList(Of IGH_Param), value As IGH_Param) As Integer
        For i As Integer = 0 To list.Count - 1
            If value.Name = list(i).Name Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' A new instance guid is given after duplicating, so each copy is distinct from its template
    ''' and from other copies.
    ''' </summary>
    Public Function CreateTwinParam(param As IGH_Param) As IGH_Param
        Dim twinParam As IGH_Param = GH_ComponentParamServer.CreateDuplicate(param)
        twinParam.NewInstanceGuid()
        Return twinParam
    End Function

    ''' <summary>
    ''' Finds the window of templates lying strictly between the templates that match the live
    ''' params on either side of index, and returns the first optional template in it, or Nothing.
    ''' </summary>
    Public Function GetTemplateParameter(server As GH_ComponentParamServer, side As GH_ParameterSide, index As Integer) As IGH_Param
        Dim pool As IList(Of IGH_Param) = If(side = GH_ParameterSide.Input, Input, Output)
        If pool Is Nothing Then
            Return Nothing
        End If

        Dim current As IList(Of IGH_Param) = If(side = GH_ParameterSide.Input, server.Input, server.Output)
        ' With no live params, these defaults make the window cover the whole pool.
        Dim idx1 As Integer = -1
        Dim idx2 As Integer = pool.Count
        If current.Count > 0 Then
            ' Example: pool A, B(optional), C(optional), D with live A, D and index 1 gives idx1 0
            ' and idx2 3, so B is chosen; index 0 searches before A and index 2 searches after D.
            If index <= 0 Then
                idx2 = IndexOf(pool, current(0))
            ElseIf index >= current.Count Then
                idx1 = IndexOf(pool, current(current.Count - 1))
            Else
                idx1 = IndexOf(pool, current(index - 1))
                idx2 = IndexOf(pool, current(index))
            End If
        End If

        Dim bestCandidate As IGH_Param = Nothing
        ' An unmatched left neighbour stays at -1 and opens the window at the start; an unmatched
        ' right neighbour gives -1 and leaves the window empty.
        idx1 = Math.Max(-1, idx1)
        idx2 = Math.Min(idx2, pool.Count)
        For i As Integer = idx1 + 1 To idx2 - 1
            Dim p As IGH_Param = pool(i)
            If p.Optional Then
                ' Only optional params are ever assigned, so after the first one is found it is
                ' never replaced.
                If bestCandidate Is Nothing OrElse Not bestCandidate.Optional Then
                    bestCandidate = p
                End If
            End If
        Next

        Return bestCandidate
    End Function

    Public Function CanInsertParameter(server As GH_ComponentParamServer, side As GH_ParameterSide, index As Integer) As Boolean
        Return GetTemplateParameter(server, side, index) IsNot Nothing
    End Function

    Public Function CanRemoveParameter(server As GH_ComponentParamServer, side As GH_ParameterSide, index As Integer) As Boolean
        Dim Parameters As IList(Of IGH_Param) = If(side = GH_ParameterSide.Input, Input, Output)
        If Parameters Is Nothing Then
            Return False
        End If

        Dim Params As IList(Of IGH_Param) = If(side = GH_ParameterSide.Input, server.Input, server.Output)
        ' index must be a valid position in the live list; a live param with no template of the
        ' same name cannot be removed.
        Dim idx As Integer = IndexOf(Parameters, Params(index))
        Return idx >= 0 AndAlso Parameters(idx).Optional
    End Function

    Public Function CreateParameter(server As GH_ComponentParamServer, side As GH_ParameterSide, index As Integer) As IGH_Param
        Dim template As IGH_Param = GetTemplateParameter(server, side, index)
        If template Is Nothing Then
            Return Nothing
        End If
        Dim twinParam As IGH_Param = CreateTwinParam(template)
        If twinParam Is Nothing Then
            Return Nothing
        End If
        ' Set NickName to Name in Params if canvasfullnames in Params On
        If twinParam.MutableNickName AndAlso CentralSettings.CanvasFullNames Then
            twinParam.NickName = twinParam.Name
        End If
        Return twinParam
    End Function

    Public Function DestroyParameter(server As GH_ComponentParamServer, side As GH_ParameterSide, index As Integer) As Boolean
        ' Performs no cleanup itself; it only reports whether removal is allowed.
        Return CanRemoveParameter(server, side, index)
    End Function

    Public Sub VariableParameterMaintenance(server As GH_ComponentParamServer)
    End Sub

    Private _Input As IGH_Param()
    Private _Output As IGH_Param()
End Class

''' <summary>
''' Derived components supply the template server, and every variable-parameter callback is routed
''' through it.
''' </summary>
Public MustInherit Class MassPropertiesComponent(Of T)
    Inherits GH_TaskCapableComponent(Of T)
    Implements IGH_VariableParameterComponent
     Protected Sub New(name As String, nickname As String, description As String, category As String, subCategory As String)
        MyBase.New(name, nickname, description, category, subCategory)
    End Sub
    Protected Overrides Sub RegisterInputParams(pManager As GH_InputParamManager)
        ' Copies are registered so that the shared template params are never attached to a
        ' component themselves.
        For Each p As IGH_Param In VariableParams.Input
            pManager.[AddParameter](VariableParams.CreateTwinParam(p))
        Next
    End Sub

    Protected Overrides Sub RegisterOutputParams(pManager As GH_OutputParamManager)
        For Each p As IGH_Param In VariableParams.Output
            pManager.[AddParameter](VariableParams.CreateTwinParam(p))
        Next
    End Sub

    Friend MustOverride ReadOnly Property VariableParams() As GH_ComponentVariableParamServer

    Public Function CanInsertParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanInsertParameter
        ' The component's own Params is passed as the live list that the template pool is compared
        ' against.
        Return VariableParams.CanInsertParameter(Params, side, index)
    End Function

    Public Function CanRemoveParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.CanRemoveParameter
        Return VariableParams.CanRemoveParameter(Params, side, index)
    End Function

    Public Function CreateParameter(side As GH_ParameterSide, index As Integer) As IGH_Param Implements IGH_VariableParameterComponent.CreateParameter
        Return VariableParams.CreateParameter(Params, side, index)
    End Function

    Public Function DestroyParameter(side As GH_ParameterSide, index As Integer) As Boolean Implements IGH_VariableParameterComponent.DestroyParameter
        Return VariableParams.DestroyParameter(Params, side, index)
    End Function

    Public Sub VariableParameterMaintenance() Implements IGH_VariableParameterComponent.VariableParameterMaintenance
        VariableParams.VariableParameterMaintenance(Params)
    End Sub
End Class

''' <summary>
''' Replaces one component type with another when a document is opened, rewiring the geometry input
''' and selected outputs by position.
''' </summary>
Public Class AreaMomentsPropertiesUpgrader
    Implements IGH_UpgradeObject
    Public ReadOnly Property Version As Date Implements IGH_UpgradeObject.Version
        Get
            Return New Date(2024, 1, 23, 12, 2, 0)
        End Get
    End Property

    ''' <summary>
    ''' These two fixed ids identify the component type being replaced and the one that replaces it.
    ''' </summary>
    Public ReadOnly Property UpgradeFrom As Guid Implements IGH_UpgradeObject.UpgradeFrom
        Get
            Return New Guid("{C98C1666-5F29-4bb8-AAFD-BB5A708E8A95}")
        End Get
    End Property
    Public ReadOnly Property UpgradeTo As Guid Implements IGH_UpgradeObject.UpgradeTo
        Get
            Return New Guid("{1EB7B856-EC7D-40B6-A76C-F216A11DF37C}")
        End Get
    End Property
    Function Upgrade(target As IGH_DocumentObject, document As GH_Document) As IGH_DocumentObject Implements IGH_UpgradeObject.Upgrade
        Dim component As IGH_Component = TryCast(target, IGH_Component)
        ' A target that is not a component is not upgraded.
        If component Is Nothing Then Return Nothing

        ' Wires are copied into lists before the swap, so they are still at hand when reattached
        ' to the new params. Only old outputs 0, 1, 2, 4 and 6 are read.
        Dim geometrySources As New List(Of IGH_Param)(component.Params.Input(0).Sources)
        Dim areaRecipients As New List(Of IGH_Param)(component.Params.Output(0).Recipients)
        Dim centroidRecipients As New List(Of IGH_Param)(component.Params.Output(1).Recipients)
        Dim inertiaRecipients As New List(Of IGH_Param)(component.Params.Output(2).Recipients)
        Dim secondaryRecipients As New List(Of IGH_Param)(component.Params.Output(4).Recipients)
        Dim gyrationRecipients As New List(Of IGH_Param)(component.Params.Output(6).Recipients)

        '' Swap upgrade component component with the new componnent
        Dim upgraded = GH_UpgradeUtil.SwapComponents(component, UpgradeTo, False)
        ' If the swap fails, the upgrade returns Nothing and no wires are migrated.
        If upgraded Is Nothing Then Return Nothing

        '' migrate input sources and recipients using stored data
        GH_UpgradeUtil.MigrateSources(geometrySources, upgraded.Params.Input(0))
        GH_UpgradeUtil.MigrateRecipients(areaRecipients, upgraded.Params.Output(0))
        GH_UpgradeUtil.MigrateRecipients(centroidRecipients, upgraded.Params.Output(1))
        GH_UpgradeUtil.MigrateRecipients(inertiaRecipients, upgraded.Params.Output(2))
        ' Old output 4 maps to new output 3, and old output 6 maps to new output 4; the first
        ' three outputs keep their positions.
        GH_UpgradeUtil.MigrateRecipients(secondaryRecipients, upgraded.Params.Output(3))
        GH_UpgradeUtil.MigrateRecipients(gyrationRecipients, upgraded.Params.Output(4))

        Return upgraded
    End Function
End Class
End Namespace
