' Stand-in for the Eto platform that Rhino hands to Eto.Forms (host of Surface Components): Eto widgets over Windows Forms, with only the handlers the loft options dialog needs (Application, Panel, TableLayout for StackLayout, Button, NativeControlHost).
' Ignored, as nothing here uses them: drag and drop, gestures, platform commands, context menus and cursors (kept, not shown), window menus, toolbars, icons, opacity and screens.
Imports SWF = System.Windows.Forms

Namespace EtoWinForms
  ''' <summary>The platform: which handler makes each Eto widget.</summary>
  Public Class Platform
    Inherits Eto.Platform

    Public Sub New()
      Add(Of Eto.Forms.Application.IHandler)(Function() New ApplicationHandler())
      Add(Of Eto.Forms.Dialog.IHandler)(Function() New DialogHandler())
      Add(Of Eto.Forms.Panel.IHandler)(Function() New PanelHandler())
      Add(Of Eto.Forms.TableLayout.IHandler)(Function() New TableLayoutHandler())
      Add(Of Eto.Forms.Button.IHandler)(Function() New ButtonHandler())
      Add(Of Eto.Forms.NativeControlHost.IHandler)(Function() New NativeControlHostHandler())
    End Sub

    Public Overrides ReadOnly Property ID As String
      Get
        Return "WinForms"
      End Get
    End Property

    ''' <summary>Hands Eto this platform and attaches an Eto application to the running one, once, as Rhino does at start-up.</summary>
    Public Shared Sub EnsureInitialized()
      If Eto.Forms.Application.Instance IsNot Nothing Then Return
      Dim app As New Eto.Forms.Application(If(Eto.Platform.Instance, New Platform()))
      app.Attach()
    End Sub

    Friend Shared Function ToNative(control As Eto.Forms.Control) As SWF.Control
      If control Is Nothing Then Return Nothing
      Return DirectCast(control.ControlObject, SWF.Control)
    End Function

    Friend Shared Function ToNative(size As Eto.Drawing.Size) As System.Drawing.Size
      Return New System.Drawing.Size(size.Width, size.Height)
    End Function

    Friend Shared Function ToEto(size As System.Drawing.Size) As Eto.Drawing.Size
      Return New Eto.Drawing.Size(size.Width, size.Height)
    End Function

    Friend Shared Function ToNative(padding As Eto.Drawing.Padding) As SWF.Padding
      Return New SWF.Padding(padding.Left, padding.Top, padding.Right, padding.Bottom)
    End Function

    Friend Shared Function ToEto(padding As SWF.Padding) As Eto.Drawing.Padding
      Return New Eto.Drawing.Padding(padding.Left, padding.Top, padding.Right, padding.Bottom)
    End Function
  End Class

  ''' <summary>The Eto application, attached to the Windows Forms application that already runs in the host.</summary>
  Public Class ApplicationHandler
    Inherits Eto.WidgetHandler(Of Eto.Forms.Application)
    Implements Eto.Forms.Application.IHandler

    Private _context As Threading.SynchronizationContext

    Public Sub Attach(context As Object) Implements Eto.Forms.Application.IHandler.Attach
      _context = New SWF.WindowsFormsSynchronizationContext()
    End Sub

    Public Sub Run() Implements Eto.Forms.Application.IHandler.Run
      Attach(Nothing)
      SWF.Application.Run()
    End Sub

    Public Sub Quit() Implements Eto.Forms.Application.IHandler.Quit
      SWF.Application.Exit()
    End Sub

    Public ReadOnly Property QuitIsSupported As Boolean Implements Eto.Forms.Application.IHandler.QuitIsSupported
      Get
        Return True
      End Get
    End Property

    Public ReadOnly Property CommonModifier As Eto.Forms.Keys Implements Eto.Forms.Application.IHandler.CommonModifier
      Get
        Return Eto.Forms.Keys.Control
      End Get
    End Property

    Public ReadOnly Property AlternateModifier As Eto.Forms.Keys Implements Eto.Forms.Application.IHandler.AlternateModifier
      Get
        Return Eto.Forms.Keys.Alt
      End Get
    End Property

    Public Sub Open(url As String) Implements Eto.Forms.Application.IHandler.Open
      Diagnostics.Process.Start(url)
    End Sub

    Public Sub Invoke(action As Action) Implements Eto.Forms.Application.IHandler.Invoke
      ' Runs the action at once on the calling thread and never switches to the UI thread, unlike
      ' Eto's Windows Forms platform, which invokes it on the UI thread when it is called from
      ' another thread.
      action()
    End Sub

    ''' <summary>Runs the action later on the Windows Forms thread.</summary>
    Public Sub AsyncInvoke(action As Action) Implements Eto.Forms.Application.IHandler.AsyncInvoke
      If _context Is Nothing Then Attach(Nothing)
      _context.Post(Sub(state As Object) action(), Nothing)
    End Sub

    Public Property BadgeLabel As String Implements Eto.Forms.Application.IHandler.BadgeLabel

    Public Sub OnMainFormChanged() Implements Eto.Forms.Application.IHandler.OnMainFormChanged
    End Sub

    Public Sub Restart() Implements Eto.Forms.Application.IHandler.Restart
      SWF.Application.Restart()
    End Sub

    Public Sub RunIteration() Implements Eto.Forms.Application.IHandler.RunIteration
      SWF.Application.DoEvents()
    End Sub

    Public ReadOnly Property IsActive As Boolean Implements Eto.Forms.Application.IHandler.IsActive
      Get
        Return SWF.Form.ActiveForm IsNot Nothing
      End Get
    End Property

    Public Property Theme As Eto.Forms.Theme Implements Eto.Forms.Application.IHandler.Theme
  End Class

  ''' <summary>What every Eto control asks of its handler, done on the Windows Forms control.</summary>
  Public MustInherit Class ControlHandler(Of TControl As SWF.Control, TWidget As Eto.Forms.Control, TCallback As Eto.Forms.Control.ICallback)
    Inherits Eto.WidgetHandler(Of TControl, TWidget, TCallback)
    Implements Eto.Forms.Control.IHandler

    Private _contextMenu As Eto.Forms.ContextMenu
    Private _cursor As Eto.Forms.Cursor
    Private _toolTip As String

    ''' <summary>
    ''' The menu is only kept here and never attached to the native control, so it does not show,
    ''' unlike Eto's Windows Forms platform, which shows it on right-click.
    ''' </summary>
    Public Property ContextMenu As Eto.Forms.ContextMenu Implements Eto.Forms.IContextMenuHost.ContextMenu
      Get
        Return _contextMenu
      End Get
      Set(value As Eto.Forms.ContextMenu)
        _contextMenu = value
      End Set
    End Property

    Public Property BackgroundColor As Eto.Drawing.Color Implements Eto.Forms.Control.IHandler.BackgroundColor
      Get
        Return Eto.Drawing.Color.FromArgb(Control.BackColor.ToArgb())
      End Get
      Set(value As Eto.Drawing.Color)
        Control.BackColor = System.Drawing.Color.FromArgb(value.ToArgb())
      End Set
    End Property

    Public Overridable Property Size As Eto.Drawing.Size Implements Eto.Forms.Control.IHandler.Size
      Get
        Return Platform.ToEto(Control.Size)
      End Get
      Set(value As Eto.Drawing.Size)
        Control.Size = Platform.ToNative(value)
      End Set
    End Property

    Public Property Width As Integer Implements Eto.Forms.Control.IHandler.Width
      Get
        Return Control.Width
      End Get
      Set(value As Integer)
        Control.Width = value
      End Set
    End Property

    Public Property Height As Integer Implements Eto.Forms.Control.IHandler.Height
      Get
        Return Control.Height
      End Get
      Set(value As Integer)
        Control.Height = value
      End Set
    End Property

    Public Property Enabled As Boolean Implements Eto.Forms.Control.IHandler.Enabled
      Get
        Return Control.Enabled
      End Get
      Set(value As Boolean)
        Control.Enabled = value
      End Set
    End Property

    Public Property Visible As Boolean Implements Eto.Forms.Control.IHandler.Visible
      Get
        Return Control.Visible
      End Get
      Set(value As Boolean)
        Control.Visible = value
      End Set
    End Property

    Public ReadOnly Property HasFocus As Boolean Implements Eto.Forms.Control.IHandler.HasFocus
      Get
        Return Control.Focused
      End Get
    End Property

    Public Overridable ReadOnly Property Location As Eto.Drawing.Point Implements Eto.Forms.Control.IHandler.Location
      Get
        Return New Eto.Drawing.Point(Control.Left, Control.Top)
      End Get
    End Property

    ''' <summary>
    ''' The text is only stored and no tooltip appears on the native control in this stub, unlike
    ''' Eto's Windows Forms platform, which shows it when the pointer hovers over the control.
    ''' </summary>
    Public Property ToolTip As String Implements Eto.Forms.Control.IHandler.ToolTip
      Get
        Return _toolTip
      End Get
      Set(value As String)
        _toolTip = value
      End Set
    End Property

    ''' <summary>
    ''' The cursor is only stored and the native control's cursor never changes in this stub, unlike
    ''' Eto's Windows Forms platform, which applies it to the control.
    ''' </summary>
    Public Property Cursor As Eto.Forms.Cursor Implements Eto.Forms.Control.IHandler.Cursor
      Get
        Return _cursor
      End Get
      Set(value As Eto.Forms.Cursor)
        _cursor = value
      End Set
    End Property

    Public Property TabIndex As Integer Implements Eto.Forms.Control.IHandler.TabIndex
      Get
        Return Control.TabIndex
      End Get
      Set(value As Integer)
        Control.TabIndex = value
      End Set
    End Property

    Public Overridable Property TabStop As Boolean Implements Eto.Forms.Control.IHandler.TabStop
      Get
        Return Control.TabStop
      End Get
      Set(value As Boolean)
        Control.TabStop = value
      End Set
    End Property

    Public Property AllowDrop As Boolean Implements Eto.Forms.Control.IHandler.AllowDrop
      Get
        Return Control.AllowDrop
      End Get
      Set(value As Boolean)
        Control.AllowDrop = value
      End Set
    End Property

    Public ReadOnly Property IsMouseCaptured As Boolean Implements Eto.Forms.Control.IHandler.IsMouseCaptured
      Get
        Return Control.Capture
      End Get
    End Property

    Public ReadOnly Property SupportedPlatformCommands As IEnumerable(Of String) Implements Eto.Forms.Control.IHandler.SupportedPlatformCommands
      Get
        Return New String() {}
      End Get
    End Property

    Public Overridable ReadOnly Property VisualControls As IEnumerable(Of Eto.Forms.Control) Implements Eto.Forms.Control.IHandler.VisualControls
      Get
        Return New Eto.Forms.Control() {}
      End Get
    End Property

    Public Sub Invalidate(invalidateChildren As Boolean) Implements Eto.Forms.Control.IHandler.Invalidate
      Control.Invalidate(invalidateChildren)
    End Sub

    Public Sub Invalidate(rect As Eto.Drawing.Rectangle, invalidateChildren As Boolean) Implements Eto.Forms.Control.IHandler.Invalidate
      Control.Invalidate(New System.Drawing.Rectangle(rect.X, rect.Y, rect.Width, rect.Height), invalidateChildren)
    End Sub

    Public Sub SuspendLayout() Implements Eto.Forms.Control.IHandler.SuspendLayout
      Control.SuspendLayout()
    End Sub

    Public Sub ResumeLayout() Implements Eto.Forms.Control.IHandler.ResumeLayout
      Control.ResumeLayout()
    End Sub

    Public Sub Focus() Implements Eto.Forms.Control.IHandler.Focus
      Control.Focus()
    End Sub

    ''' <summary>Load notifications: Windows Forms lays out and shows the controls by itself.</summary>
    Public Sub OnPreLoad(e As EventArgs) Implements Eto.Forms.Control.IHandler.OnPreLoad
    End Sub
    Public Sub OnLoad(e As EventArgs) Implements Eto.Forms.Control.IHandler.OnLoad
    End Sub
    Public Sub OnLoadComplete(e As EventArgs) Implements Eto.Forms.Control.IHandler.OnLoadComplete
    End Sub
    Public Sub OnUnLoad(e As EventArgs) Implements Eto.Forms.Control.IHandler.OnUnLoad
    End Sub

    ''' <summary>The parent container adds the native control itself when it is given its content.</summary>
    Public Sub SetParent(oldParent As Eto.Forms.Container, newParent As Eto.Forms.Container) Implements Eto.Forms.Control.IHandler.SetParent
    End Sub

    Public Sub MapPlatformCommand(systemCommand As String, command As Eto.Forms.Command) Implements Eto.Forms.Control.IHandler.MapPlatformCommand
    End Sub

    Public Function PointFromScreen(point As Eto.Drawing.PointF) As Eto.Drawing.PointF Implements Eto.Forms.Control.IHandler.PointFromScreen
      Dim p As System.Drawing.Point = Control.PointToClient(New System.Drawing.Point(CInt(point.X), CInt(point.Y)))
      Return New Eto.Drawing.PointF(p.X, p.Y)
    End Function

    Public Function PointToScreen(point As Eto.Drawing.PointF) As Eto.Drawing.PointF Implements Eto.Forms.Control.IHandler.PointToScreen
      Dim p As System.Drawing.Point = Control.PointToScreen(New System.Drawing.Point(CInt(point.X), CInt(point.Y)))
      Return New Eto.Drawing.PointF(p.X, p.Y)
    End Function

    ''' <summary>
    ''' Does nothing in this stub, unlike Eto's Windows Forms platform, which starts a drag-and-drop
    ''' operation with the given data.
    ''' </summary>
    Public Sub DoDragDrop(data As Eto.Forms.DataObject, allowedEffects As Eto.Forms.DragEffects, image As Eto.Drawing.Image, cursorOffset As Eto.Drawing.PointF) Implements Eto.Forms.Control.IHandler.DoDragDrop
    End Sub

    Public Function GetNativeParentWindow() As Eto.Forms.Window Implements Eto.Forms.Control.IHandler.GetNativeParentWindow
      ' Always Nothing in this stub, unlike Eto's Windows Forms platform, which gives the Eto
      ' window that wraps the form holding the control.
      Return Nothing
    End Function

    Public Function GetPreferredSize(availableSize As Eto.Drawing.SizeF) As Eto.Drawing.SizeF Implements Eto.Forms.Control.IHandler.GetPreferredSize
      Dim s As System.Drawing.Size = Control.GetPreferredSize(New System.Drawing.Size(CInt(Math.Min(availableSize.Width, Integer.MaxValue)), CInt(Math.Min(availableSize.Height, Integer.MaxValue))))
      Return New Eto.Drawing.SizeF(s.Width, s.Height)
    End Function

    Public Sub UpdateLayout() Implements Eto.Forms.Control.IHandler.UpdateLayout
      Control.PerformLayout()
    End Sub

    Public Function CaptureMouse() As Boolean Implements Eto.Forms.Control.IHandler.CaptureMouse
      Control.Capture = True
      Return Control.Capture
    End Function

    Public Sub ReleaseMouseCapture() Implements Eto.Forms.Control.IHandler.ReleaseMouseCapture
      Control.Capture = False
    End Sub

    Public Sub AddGesture(gesture As Eto.Forms.Gesture) Implements Eto.Forms.Control.IHandler.AddGesture
    End Sub
    Public Sub ClearGestures() Implements Eto.Forms.Control.IHandler.ClearGestures
    End Sub
    Public Sub RemoveGesture(gesture As Eto.Forms.Gesture) Implements Eto.Forms.Control.IHandler.RemoveGesture
    End Sub

    ''' <summary>Events the widget's code subscribes to are raised by Eto itself or by this handler's control; none needs wiring here.</summary>
    Public Overrides Sub AttachEvent(id As String)
    End Sub
  End Class
End Namespace
