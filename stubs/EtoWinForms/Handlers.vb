' Stand-in for the Eto platform that Rhino hands to Eto.Forms (host of Surface Components): the handlers of the panels, the dialog, the table that a StackLayout builds, buttons and hosted Windows Forms controls.
' Ignored, kept only as values: window icons, menus, toolbars, window styles, display modes, fonts, button images and mnemonics; dialog buttons beyond Default and Abort.
Imports SWF = System.Windows.Forms

Namespace EtoWinForms
  ''' <summary>A control with one content control, filling it inside its padding.</summary>
  Public MustInherit Class PanelHandlerBase(Of TControl As SWF.Control, TWidget As Eto.Forms.Panel, TCallback As Eto.Forms.Panel.ICallback)
    Inherits ControlHandler(Of TControl, TWidget, TCallback)
    Implements Eto.Forms.Panel.IHandler

    Private _content As Eto.Forms.Control

    Public Property Content As Eto.Forms.Control Implements Eto.Forms.Panel.IHandler.Content
      Get
        Return _content
      End Get
      Set(value As Eto.Forms.Control)
        Dim old As SWF.Control = Platform.ToNative(_content)
        If old IsNot Nothing Then Control.Controls.Remove(old)
        _content = value
        Dim child As SWF.Control = Platform.ToNative(value)
        If child IsNot Nothing Then
          child.Dock = SWF.DockStyle.Fill
          Control.Controls.Add(child)
        End If
      End Set
    End Property

    Public Overrides ReadOnly Property VisualControls As IEnumerable(Of Eto.Forms.Control)
      Get
        Return If(_content Is Nothing, New Eto.Forms.Control() {}, New Eto.Forms.Control() {_content})
      End Get
    End Property

    Public Property Padding As Eto.Drawing.Padding Implements Eto.Forms.Panel.IHandler.Padding
      Get
        Return Platform.ToEto(Control.Padding)
      End Get
      Set(value As Eto.Drawing.Padding)
        Control.Padding = Platform.ToNative(value)
      End Set
    End Property

    Public Property MinimumSize As Eto.Drawing.Size Implements Eto.Forms.Panel.IHandler.MinimumSize
      Get
        Return Platform.ToEto(Control.MinimumSize)
      End Get
      Set(value As Eto.Drawing.Size)
        Control.MinimumSize = Platform.ToNative(value)
      End Set
    End Property

    Public Property ClientSize As Eto.Drawing.Size Implements Eto.Forms.Container.IHandler.ClientSize
      Get
        Return Platform.ToEto(Control.ClientSize)
      End Get
      Set(value As Eto.Drawing.Size)
        Control.ClientSize = Platform.ToNative(value)
      End Set
    End Property

    Public ReadOnly Property RecurseToChildren As Boolean Implements Eto.Forms.Container.IHandler.RecurseToChildren
      Get
        Return True
      End Get
    End Property
  End Class

  ''' <summary>A plain panel (the base of StackLayout), sized to its content.</summary>
  Public Class PanelHandler
    Inherits PanelHandlerBase(Of SWF.Panel, Eto.Forms.Panel, Eto.Forms.Panel.ICallback)

    Protected Overrides Function CreateControl() As SWF.Panel
      Return New SWF.Panel With {.AutoSize = True, .AutoSizeMode = SWF.AutoSizeMode.GrowAndShrink}
    End Function
  End Class

  ''' <summary>A modal dialog: a Windows Forms form shown with ShowDialog, sized to its content.</summary>
  Public Class DialogHandler
    Inherits PanelHandlerBase(Of SWF.Form, Eto.Forms.Dialog, Eto.Forms.Dialog.ICallback)
    Implements Eto.Forms.Dialog.IHandler

    Private _defaultButton As Eto.Forms.Button
    Private _abortButton As Eto.Forms.Button
    Private _toolBar As Eto.Forms.ToolBar
    Private _menu As Eto.Forms.MenuBar
    Private _icon As Eto.Drawing.Icon
    Private _style As Eto.Forms.WindowStyle = Eto.Forms.WindowStyle.Default
    Private _movable As Boolean

    Protected Overrides Function CreateControl() As SWF.Form
      Dim form As New SWF.Form With {.AutoSize = True, .AutoSizeMode = SWF.AutoSizeMode.GrowAndShrink, .FormBorderStyle = SWF.FormBorderStyle.FixedDialog,
                                     .MaximizeBox = False, .MinimizeBox = False, .ShowInTaskbar = False, .StartPosition = SWF.FormStartPosition.CenterScreen}
      AddHandler form.FormClosed, Sub(sender As Object, e As SWF.FormClosedEventArgs) Callback.OnClosed(Widget, EventArgs.Empty)
      Return form
    End Function

    Public Property DisplayMode As Eto.Forms.DialogDisplayMode Implements Eto.Forms.Dialog.IHandler.DisplayMode

    Public Sub ShowModal() Implements Eto.Forms.Dialog.IHandler.ShowModal
      Control.ShowDialog()
    End Sub

    ''' <summary>
    ''' This stub shows the dialog synchronously, so the caller is blocked until the dialog closes
    ''' and then gets a task that has already completed. Eto's Windows Forms platform instead queues
    ''' the modal show and returns at once with a task that completes only when the dialog closes,
    ''' so awaiting code runs in a different order here.
    ''' </summary>
    Public Function ShowModalAsync() As Threading.Tasks.Task Implements Eto.Forms.Dialog.IHandler.ShowModalAsync
      ShowModal()
      Return Threading.Tasks.Task.FromResult(True)
    End Function

    ''' <summary>Enter clicks the default button.</summary>
    Public Property DefaultButton As Eto.Forms.Button Implements Eto.Forms.Dialog.IHandler.DefaultButton
      Get
        Return _defaultButton
      End Get
      Set(value As Eto.Forms.Button)
        _defaultButton = value
        Control.AcceptButton = TryCast(Platform.ToNative(value), SWF.IButtonControl)
      End Set
    End Property

    ''' <summary>Escape clicks the abort button.</summary>
    Public Property AbortButton As Eto.Forms.Button Implements Eto.Forms.Dialog.IHandler.AbortButton
      Get
        Return _abortButton
      End Get
      Set(value As Eto.Forms.Button)
        _abortButton = value
        Control.CancelButton = TryCast(Platform.ToNative(value), SWF.IButtonControl)
      End Set
    End Property

    Public Sub InsertDialogButton(positive As Boolean, index As Integer, item As Eto.Forms.Button) Implements Eto.Forms.Dialog.IHandler.InsertDialogButton
    End Sub

    Public Sub RemoveDialogButton(positive As Boolean, index As Integer, item As Eto.Forms.Button) Implements Eto.Forms.Dialog.IHandler.RemoveDialogButton
    End Sub

    Public Sub Close() Implements Eto.Forms.Window.IHandler.Close
      Control.Close()
    End Sub

    Public Property Title As String Implements Eto.Forms.Window.IHandler.Title
      Get
        Return Control.Text
      End Get
      Set(value As String)
        Control.Text = value
      End Set
    End Property

    Public Property WindowLocation As Eto.Drawing.Point Implements Eto.Forms.Window.IHandler.Location
      Get
        Return New Eto.Drawing.Point(Control.Left, Control.Top)
      End Get
      Set(value As Eto.Drawing.Point)
        Control.Location = New System.Drawing.Point(value.X, value.Y)
      End Set
    End Property

    Public Property Bounds As Eto.Drawing.Rectangle Implements Eto.Forms.Window.IHandler.Bounds
      Get
        Return New Eto.Drawing.Rectangle(Control.Left, Control.Top, Control.Width, Control.Height)
      End Get
      Set(value As Eto.Drawing.Rectangle)
        Control.Bounds = New System.Drawing.Rectangle(value.X, value.Y, value.Width, value.Height)
      End Set
    End Property

    Public ReadOnly Property RestoreBounds As Eto.Drawing.Rectangle Implements Eto.Forms.Window.IHandler.RestoreBounds
      Get
        Dim r As System.Drawing.Rectangle = Control.RestoreBounds
        Return New Eto.Drawing.Rectangle(r.X, r.Y, r.Width, r.Height)
      End Get
    End Property

    Public Property Opacity As Double Implements Eto.Forms.Window.IHandler.Opacity
      Get
        Return Control.Opacity
      End Get
      Set(value As Double)
        Control.Opacity = value
      End Set
    End Property

    ''' <summary>
    ''' This stub always gives null, so any caller that reads the window's screen, for example to
    ''' get its bounds or scale, must handle a missing screen. Eto's Windows Forms platform returns
    ''' the screen the form is on.
    ''' </summary>
    Public ReadOnly Property Screen As Eto.Forms.Screen Implements Eto.Forms.Window.IHandler.Screen
      Get
        Return Nothing
      End Get
    End Property

    Public Property ToolBar As Eto.Forms.ToolBar Implements Eto.Forms.Window.IHandler.ToolBar
      Get
        Return _toolBar
      End Get
      Set(value As Eto.Forms.ToolBar)
        _toolBar = value
      End Set
    End Property

    Public Property Menu As Eto.Forms.MenuBar Implements Eto.Forms.Window.IHandler.Menu
      Get
        Return _menu
      End Get
      Set(value As Eto.Forms.MenuBar)
        _menu = value
      End Set
    End Property

    Public Property Icon As Eto.Drawing.Icon Implements Eto.Forms.Window.IHandler.Icon
      Get
        Return _icon
      End Get
      Set(value As Eto.Drawing.Icon)
        _icon = value
      End Set
    End Property

    Public Property Resizable As Boolean Implements Eto.Forms.Window.IHandler.Resizable
      Get
        Return Control.FormBorderStyle = SWF.FormBorderStyle.Sizable
      End Get
      Set(value As Boolean)
        Control.FormBorderStyle = If(value, SWF.FormBorderStyle.Sizable, SWF.FormBorderStyle.FixedDialog)
      End Set
    End Property

    Public Property Maximizable As Boolean Implements Eto.Forms.Window.IHandler.Maximizable
      Get
        Return Control.MaximizeBox
      End Get
      Set(value As Boolean)
        Control.MaximizeBox = value
      End Set
    End Property

    Public Property Minimizable As Boolean Implements Eto.Forms.Window.IHandler.Minimizable
      Get
        Return Control.MinimizeBox
      End Get
      Set(value As Boolean)
        Control.MinimizeBox = value
      End Set
    End Property

    Public Property Closeable As Boolean Implements Eto.Forms.Window.IHandler.Closeable
      Get
        Return Control.ControlBox
      End Get
      Set(value As Boolean)
        Control.ControlBox = value
      End Set
    End Property

    Public Property ShowInTaskbar As Boolean Implements Eto.Forms.Window.IHandler.ShowInTaskbar
      Get
        Return Control.ShowInTaskbar
      End Get
      Set(value As Boolean)
        Control.ShowInTaskbar = value
      End Set
    End Property

    Public Property Topmost As Boolean Implements Eto.Forms.Window.IHandler.Topmost
      Get
        Return Control.TopMost
      End Get
      Set(value As Boolean)
        Control.TopMost = value
      End Set
    End Property

    Public Property WindowState As Eto.Forms.WindowState Implements Eto.Forms.Window.IHandler.WindowState
      Get
        Select Case Control.WindowState
          Case SWF.FormWindowState.Maximized : Return Eto.Forms.WindowState.Maximized
          Case SWF.FormWindowState.Minimized : Return Eto.Forms.WindowState.Minimized
        End Select
        Return Eto.Forms.WindowState.Normal
      End Get
      Set(value As Eto.Forms.WindowState)
        Select Case value
          Case Eto.Forms.WindowState.Maximized : Control.WindowState = SWF.FormWindowState.Maximized
          Case Eto.Forms.WindowState.Minimized : Control.WindowState = SWF.FormWindowState.Minimized
          Case Else : Control.WindowState = SWF.FormWindowState.Normal
        End Select
      End Set
    End Property

    Public Property WindowStyle As Eto.Forms.WindowStyle Implements Eto.Forms.Window.IHandler.WindowStyle
      Get
        Return _style
      End Get
      Set(value As Eto.Forms.WindowStyle)
        _style = value
      End Set
    End Property

    Public Sub BringToFront() Implements Eto.Forms.Window.IHandler.BringToFront
      Control.BringToFront()
    End Sub

    Public Sub SendToBack() Implements Eto.Forms.Window.IHandler.SendToBack
      Control.SendToBack()
    End Sub

    Public Sub SetOwner(owner As Eto.Forms.Window) Implements Eto.Forms.Window.IHandler.SetOwner
      Control.Owner = TryCast(Platform.ToNative(owner), SWF.Form)
    End Sub

    ''' <summary>
    ''' This stub fixes the value at 1, whatever the display scaling, so sizes converted with it
    ''' never get scaled. Eto's Windows Forms platform reports the window's DPI scale, which is
    ''' above 1 on scaled displays.
    ''' </summary>
    Public ReadOnly Property LogicalPixelSize As Single Implements Eto.Forms.Window.IHandler.LogicalPixelSize
      Get
        Return 1.0F
      End Get
    End Property

    Public Property MovableByWindowBackground As Boolean Implements Eto.Forms.Window.IHandler.MovableByWindowBackground
      Get
        Return _movable
      End Get
      Set(value As Boolean)
        _movable = value
      End Set
    End Property

    Public Property AutoSize As Boolean Implements Eto.Forms.Window.IHandler.AutoSize
      Get
        Return Control.AutoSize
      End Get
      Set(value As Boolean)
        Control.AutoSize = value
      End Set
    End Property
  End Class

  ''' <summary>A grid of cells (what a StackLayout builds): scaled columns and rows share the spare room, the others take their content's size.</summary>
  Public Class TableLayoutHandler
    Inherits ControlHandler(Of SWF.TableLayoutPanel, Eto.Forms.TableLayout, Eto.Forms.TableLayout.ICallback)
    Implements Eto.Forms.TableLayout.IHandler

    Private _spacing As Eto.Drawing.Size
    Private ReadOnly _cells As New Dictionary(Of SWF.Control, Eto.Forms.Control)

    Protected Overrides Function CreateControl() As SWF.TableLayoutPanel
      Return New SWF.TableLayoutPanel With {.AutoSize = True, .AutoSizeMode = SWF.AutoSizeMode.GrowAndShrink}
    End Function

    Public Overloads Sub CreateControl(columns As Integer, rows As Integer) Implements Eto.Forms.TableLayout.IHandler.CreateControl
      Control.ColumnCount = columns
      Control.RowCount = rows
      For i As Integer = 0 To columns - 1
        Control.ColumnStyles.Add(New SWF.ColumnStyle(SWF.SizeType.AutoSize))
      Next
      For i As Integer = 0 To rows - 1
        Control.RowStyles.Add(New SWF.RowStyle(SWF.SizeType.AutoSize))
      Next
    End Sub

    Public Function GetColumnScale(column As Integer) As Boolean Implements Eto.Forms.TableLayout.IHandler.GetColumnScale
      Return Control.ColumnStyles(column).SizeType = SWF.SizeType.Percent
    End Function

    Public Sub SetColumnScale(column As Integer, scale As Boolean) Implements Eto.Forms.TableLayout.IHandler.SetColumnScale
      Control.ColumnStyles(column) = If(scale, New SWF.ColumnStyle(SWF.SizeType.Percent, 100), New SWF.ColumnStyle(SWF.SizeType.AutoSize))
    End Sub

    Public Function GetRowScale(row As Integer) As Boolean Implements Eto.Forms.TableLayout.IHandler.GetRowScale
      Return Control.RowStyles(row).SizeType = SWF.SizeType.Percent
    End Function

    Public Sub SetRowScale(row As Integer, scale As Boolean) Implements Eto.Forms.TableLayout.IHandler.SetRowScale
      Control.RowStyles(row) = If(scale, New SWF.RowStyle(SWF.SizeType.Percent, 100), New SWF.RowStyle(SWF.SizeType.AutoSize))
    End Sub

    ''' <summary>The gap between cells, as a margin before every cell but the first in its row and column.</summary>
    Public Property Spacing As Eto.Drawing.Size Implements Eto.Forms.TableLayout.IHandler.Spacing
      Get
        Return _spacing
      End Get
      Set(value As Eto.Drawing.Size)
        _spacing = value
        For Each child As SWF.Control In Control.Controls
          SetMargin(child)
        Next
      End Set
    End Property

    Private Sub SetMargin(child As SWF.Control)
      Dim cell As SWF.TableLayoutPanelCellPosition = Control.GetCellPosition(child)
      child.Margin = New SWF.Padding(If(cell.Column > 0, _spacing.Width, 0), If(cell.Row > 0, _spacing.Height, 0), 0, 0)
    End Sub

    Public Property Padding As Eto.Drawing.Padding Implements Eto.Forms.TableLayout.IHandler.Padding
      Get
        Return Platform.ToEto(Control.Padding)
      End Get
      Set(value As Eto.Drawing.Padding)
        Control.Padding = Platform.ToNative(value)
      End Set
    End Property

    Public Property ClientSize As Eto.Drawing.Size Implements Eto.Forms.Container.IHandler.ClientSize
      Get
        Return Platform.ToEto(Control.ClientSize)
      End Get
      Set(value As Eto.Drawing.Size)
        Control.ClientSize = Platform.ToNative(value)
      End Set
    End Property

    Public ReadOnly Property RecurseToChildren As Boolean Implements Eto.Forms.Container.IHandler.RecurseToChildren
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property VisualControls As IEnumerable(Of Eto.Forms.Control)
      Get
        Return _cells.Values.ToList()
      End Get
    End Property

    Public Sub Update() Implements Eto.Forms.TableLayout.IHandler.Update
      Control.PerformLayout()
    End Sub

    ''' <summary>Puts a control in a cell, filling it.</summary>
    Public Sub Add(child As Eto.Forms.Control, x As Integer, y As Integer) Implements Eto.Forms.Layout.IPositionalLayoutHandler.Add
      Dim native As SWF.Control = Platform.ToNative(child)
      If native Is Nothing Then Return
      native.Dock = SWF.DockStyle.Fill
      Control.Controls.Add(native, x, y)
      _cells(native) = child
      SetMargin(native)
    End Sub

    Public Sub Move(child As Eto.Forms.Control, x As Integer, y As Integer) Implements Eto.Forms.Layout.IPositionalLayoutHandler.Move
      Dim native As SWF.Control = Platform.ToNative(child)
      Control.SetCellPosition(native, New SWF.TableLayoutPanelCellPosition(x, y))
      SetMargin(native)
    End Sub

    Public Sub Remove(child As Eto.Forms.Control) Implements Eto.Forms.Layout.IPositionalLayoutHandler.Remove
      Dim native As SWF.Control = Platform.ToNative(child)
      Control.Controls.Remove(native)
      _cells.Remove(native)
    End Sub
  End Class

  ''' <summary>A push button whose click runs the Eto button's Click handlers.</summary>
  Public Class ButtonHandler
    Inherits ControlHandler(Of SWF.Button, Eto.Forms.Button, Eto.Forms.Button.ICallback)
    Implements Eto.Forms.Button.IHandler

    Private _image As Eto.Drawing.Image
    Private _imagePosition As Eto.Forms.ButtonImagePosition
    Private _imageNextToText As Boolean
    Private _font As Eto.Drawing.Font
    Private _textColor As Eto.Drawing.Color

    Protected Overrides Function CreateControl() As SWF.Button
      Dim button As New SWF.Button With {.UseMnemonic = False}
      AddHandler button.Click, Sub(sender As Object, e As EventArgs) Callback.OnClick(Widget, EventArgs.Empty)
      Return button
    End Function

    Public Property Text As String Implements Eto.Forms.TextControl.IHandler.Text, Eto.Forms.IMnemonicControl.Text
      Get
        Return Control.Text
      End Get
      Set(value As String)
        Control.Text = value
      End Set
    End Property

    Public Property TextColor As Eto.Drawing.Color Implements Eto.Forms.TextControl.IHandler.TextColor
      Get
        Return _textColor
      End Get
      Set(value As Eto.Drawing.Color)
        _textColor = value
        Control.ForeColor = System.Drawing.Color.FromArgb(value.ToArgb())
      End Set
    End Property

    Public Property Font As Eto.Drawing.Font Implements Eto.Forms.CommonControl.IHandler.Font
      Get
        Return _font
      End Get
      Set(value As Eto.Drawing.Font)
        _font = value
      End Set
    End Property

    Public Property UseMnemonic As Boolean Implements Eto.Forms.IMnemonicControl.UseMnemonic
      Get
        Return Control.UseMnemonic
      End Get
      Set(value As Boolean)
        Control.UseMnemonic = value
      End Set
    End Property

    Public Property AlwaysShowMnemonic As Boolean Implements Eto.Forms.IMnemonicControl.AlwaysShowMnemonic

    Public Property Image As Eto.Drawing.Image Implements Eto.Forms.Button.IHandler.Image
      Get
        Return _image
      End Get
      Set(value As Eto.Drawing.Image)
        _image = value
      End Set
    End Property

    Public Property ImagePosition As Eto.Forms.ButtonImagePosition Implements Eto.Forms.Button.IHandler.ImagePosition
      Get
        Return _imagePosition
      End Get
      Set(value As Eto.Forms.ButtonImagePosition)
        _imagePosition = value
      End Set
    End Property

    Public Property ImageNextToText As Boolean Implements Eto.Forms.Button.IHandler.ImageNextToText
      Get
        Return _imageNextToText
      End Get
      Set(value As Boolean)
        _imageNextToText = value
      End Set
    End Property

    Public Property MinimumSize As Eto.Drawing.Size Implements Eto.Forms.Button.IHandler.MinimumSize
      Get
        Return Platform.ToEto(Control.MinimumSize)
      End Get
      Set(value As Eto.Drawing.Size)
        Control.MinimumSize = Platform.ToNative(value)
      End Set
    End Property
  End Class

  ''' <summary>Hosts a Windows Forms control given to NativeControlHost as an Eto control.</summary>
  Public Class NativeControlHostHandler
    Inherits ControlHandler(Of SWF.Control, Eto.Forms.NativeControlHost, Eto.Forms.Control.ICallback)
    Implements Eto.Forms.NativeControlHost.IHandler

    Protected Overrides Function CreateControl() As SWF.Control
      Return New SWF.Panel()
    End Function

    Public Sub Create(nativeControl As Object) Implements Eto.Forms.NativeControlHost.IHandler.Create
      Dim native As SWF.Control = TryCast(nativeControl, SWF.Control)
      If native IsNot Nothing Then Control = native
    End Sub
  End Class
End Namespace
