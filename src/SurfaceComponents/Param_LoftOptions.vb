Imports Grasshopper.GUI
Imports Grasshopper.Kernel
Imports Grasshopper.Kernel.Types
Imports System.Drawing
Imports System.Windows.Forms

Namespace SurfaceComponents
  ''' <summary>
  ''' Param_LoftOptions provides a LoftOptions container with user interface to set loft settings.
  ''' </summary>
  Public Class Param_LoftOptions
    Inherits GH_PersistentParam(Of LoftOptions)

    ''' <summary>
    ''' Copies of the persistent values taken when the menu opens, so that Escape can restore them.
    ''' </summary>
    Private _oldOptions As List(Of LoftOptions)

    ''' <summary>
    ''' Initializes a new instance of the <see cref="Param_LoftOptions" /> class.
    ''' </summary>
    Public Sub New()
      MyBase.New(New GH_InstanceDescription("Loft Options", "Loft", "Contains a collection of lofting options", "Surface", "Util"))
    End Sub

    ''' <summary>
    ''' Gets the Exposition flags.
    ''' </summary>
    Public Overrides ReadOnly Property Exposure As GH_Exposure
      Get
        Return GH_Exposure.hidden
      End Get
    End Property

    ''' <summary>
    ''' No prompt is shown; setting one value stores default loft options.
    ''' </summary>
    Protected Overrides Function Prompt_Singular(ByRef value As LoftOptions) As GH_GetterResult
      value = New LoftOptions
      Return GH_GetterResult.success
    End Function

    Protected Overrides Function Prompt_Plural(ByRef values As List(Of LoftOptions)) As GH_GetterResult
      ' Setting multiple values from the prompt is not supported.
      Return GH_GetterResult.cancel
    End Function

    ''' <summary>
    ''' Creates the menu item that hosts the loft options editor.
    ''' </summary>
    ''' <returns>
    ''' Returns a menu that contains all the items to display when a user "right-clicks".
    ''' </returns>
    Protected Overrides Function Menu_CustomSingleValueItem() As ToolStripMenuItem
      Dim mi As New ToolStripMenuItem("Loft options")
      Dim acc As New LoftOptionsUI
      ' The editor starts from the stored value only when there is exactly one. Otherwise it shows
      ' the defaults.
      If (MyBase.PersistentDataCount = 1) Then
        acc.SetArgs(MyBase.PersistentData.DataItem(0))
      Else
        acc.SetArgs(New LoftOptions)
      End If

      _oldOptions = Nothing
      _oldOptions = New List(Of LoftOptions)
      For Each item As LoftOptions In MyBase.PersistentData
        ' Duplicates keep the snapshot independent of later edits to the stored instances.
        _oldOptions.Add(item.DuplicateLoftOptions())
      Next

      Menu_AppendCustomItem(mi.DropDown, acc, New GH_MenuCustomControl.KeyDownEventHandler(AddressOf Menu_LoftOptionsKeyDown), True, 150, True)
      AddHandler mi.DropDownClosed, New EventHandler(AddressOf Menu_LoftOptionsClosed)
      Return mi
    End Function

    ''' <summary>
    ''' Suppresses the additional prompt menu items.
    ''' </summary>
    Protected Overrides Sub Menu_AppendPromptMore(menu As ToolStripDropDown)
      'Do nothing
    End Sub

    Protected Sub Menu_LoftOptionsKeyDown(ByVal sender As GH_MenuCustomControl, ByVal e As KeyEventArgs)
      Select Case (e.KeyCode)
        Case (Keys.Enter)
          ' Enter replaces all persistent values with the single edited value and recomputes.
          Call MyBase.PersistentData.Clear()
          Call MyBase.PersistentData.Append(DirectCast(sender.Control, LoftOptionsUI).GetArgs())
          Call Me.ExpireSolution(True)
        Case Keys.Cancel, Keys.Escape
          ' Escape restores the snapshot. If there is no snapshot, the parameter is left empty.
          Call MyBase.PersistentData.Clear()
          If (_oldOptions IsNot Nothing) Then
            Call MyBase.PersistentData.AppendRange(_oldOptions)
          End If
          Call Me.ExpireSolution(True)
      End Select
    End Sub

    Protected Sub Menu_LoftOptionsClosed(sender As Object, e As EventArgs)
      ' The snapshot covers a single menu session only.
      _oldOptions.Clear()
    End Sub

    Public Overrides ReadOnly Property ComponentGuid() As Guid
      Get
        Return New Guid("{A8DA9901-F5FB-49ec-9CD1-DFA7B788263E}")
      End Get
    End Property

    Protected Overrides ReadOnly Property Icon As System.Drawing.Bitmap
      Get
        Return My.Resources.Parameter_LoftOptions_24x24
      End Get
    End Property

  End Class
End Namespace
