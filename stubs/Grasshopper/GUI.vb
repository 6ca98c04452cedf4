' Stand-in for Grasshopper (host of Surface Components): the canvas helpers that the plug-in calls: menu-hosted controls, colour and text helpers, gradients.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Grasshopper.GUI
  ''' <summary>A Windows Forms control hosted in a menu; key presses in it go to the handler.</summary>
  Public Class GH_MenuCustomControl
    Public Delegate Sub KeyDownEventHandler(sender As GH_MenuCustomControl, e As KeyEventArgs)

    Private ReadOnly _control As Control
    Private ReadOnly _host As ToolStripControlHost

    Public Sub New(menu As ToolStripDropDown, control As Control, keydown As KeyDownEventHandler, enabled As Boolean, width As Integer, fill As Boolean)
      _control = control
      If fill Then control.Width = width
      control.Enabled = enabled
      _host = New ControlItem(control)
      If keydown IsNot Nothing Then HookKeys(control, keydown)
      menu.Items.Add(_host)
      AddHandler control.SizeChanged, Sub(sender As Object, e As EventArgs) menu.PerformLayout()
    End Sub

    ''' <summary>A menu item as big as its control.</summary>
    Private Class ControlItem
      Inherits ToolStripControlHost
      Public Sub New(control As Control)
        MyBase.New(control)
      End Sub
      Public Overrides Function GetPreferredSize(constrainingSize As Size) As Size
        Return Control.Size + Padding.Size
      End Function
    End Class

    ''' <summary>A key pressed in the control or any control inside it goes to the handler.</summary>
    Private Sub HookKeys(target As Control, keydown As KeyDownEventHandler)
      AddHandler target.KeyDown, Sub(sender As Object, e As KeyEventArgs) keydown(Me, e)
      For Each child As Control In target.Controls
        HookKeys(child, keydown)
      Next
    End Sub

    Public ReadOnly Property Control As Control
      Get
        Return _control
      End Get
    End Property

    Public ReadOnly Property Item As ToolStripControlHost
      Get
        Return _host
      End Get
    End Property
  End Class

  Public NotInheritable Class GH_WindowsControlUtil
    Private Sub New()
    End Sub

    ''' <summary>Turns off compatible (GDI+) text rendering on the controls that have the switch, all the way down.</summary>
    Public Shared Sub FixTextRenderingDefault(controls As Control.ControlCollection)
      For Each c As Control In controls
        Dim button As ButtonBase = TryCast(c, ButtonBase)
        If button IsNot Nothing Then button.UseCompatibleTextRendering = False
        Dim label As Label = TryCast(c, Label)
        If label IsNot Nothing Then label.UseCompatibleTextRendering = False
        FixTextRenderingDefault(c.Controls)
      Next
    End Sub
  End Class

  Public NotInheritable Class GH_GraphicsUtil
    Private Sub New()
    End Sub

    ''' <summary>Clamps a colour channel to 0..255.</summary>
    Public Shared Sub LimitInteger(ByRef value As Integer)
      value = Math.Max(0, Math.Min(255, value))
    End Sub

    Public Shared Sub LimitIntegers(ByRef a As Integer, ByRef b As Integer, ByRef c As Integer)
      LimitInteger(a)
      LimitInteger(b)
      LimitInteger(c)
    End Sub
  End Class
End Namespace

Namespace Grasshopper.GUI.Gradient
  ''' <summary>Colour grips along a number line; a grip may have different colours on its two sides.</summary>
  Public Class GH_Gradient
    Private Class Grip
      Public Parameter As Double
      Public Left As Color
      Public Right As Color
    End Class

    Private ReadOnly _grips As New List(Of Grip)

    Public Sub AddGrip(t As Double, colour As Color)
      AddGrip(t, colour, colour)
    End Sub

    Public Sub AddGrip(t As Double, left As Color, right As Color)
      _grips.Add(New Grip With {.Parameter = t, .Left = left, .Right = right})
      _grips.Sort(Function(a, b) a.Parameter.CompareTo(b.Parameter))
    End Sub

    Public ReadOnly Property GripCount As Integer
      Get
        Return _grips.Count
      End Get
    End Property

    ''' <summary>The colour at t, blended linearly between the grips around it.</summary>
    Public Function ColourAt(t As Double) As Color
      If _grips.Count = 0 Then Return Color.Black
      If t <= _grips(0).Parameter Then Return _grips(0).Left
      For i As Integer = 1 To _grips.Count - 1
        Dim a As Grip = _grips(i - 1)
        Dim b As Grip = _grips(i)
        If t <= b.Parameter Then
          If t = b.Parameter Then Return b.Left
          Dim f As Double = (t - a.Parameter) / (b.Parameter - a.Parameter)
          Return Color.FromArgb(Blend(a.Right.A, b.Left.A, f), Blend(a.Right.R, b.Left.R, f), Blend(a.Right.G, b.Left.G, f), Blend(a.Right.B, b.Left.B, f))
        End If
      Next
      Return _grips(_grips.Count - 1).Right
    End Function

    Private Shared Function Blend(a As Integer, b As Integer, f As Double) As Integer
      Return CInt(Math.Round(a + (b - a) * f))
    End Function
  End Class
End Namespace

Namespace Grasshopper.Kernel
  Public NotInheritable Class GH_MathUtil
    Private Sub New()
    End Sub

    ''' <summary>Wraps an index into 0..count-1, negative indices from the end.</summary>
    Public Shared Function WrapInteger(value As Integer, count As Integer) As Integer
      Dim r As Integer = value Mod count
      Return If(r < 0, r + count, r)
    End Function
  End Class

  Public NotInheritable Class GH_Format
    Private Sub New()
    End Sub

    ''' <summary>The symbol of the document's model units.</summary>
    Public Shared Function RhinoUnitSymbol() As String
      Return Rhino.RhinoDoc.ActiveDoc.ModelUnitSymbol
    End Function
  End Class

  ''' <summary>The ids of the built-in goo types: the GUIDs of their .NET types.</summary>
  Public NotInheritable Class GH_TypeLib
    Private Sub New()
    End Sub
    Public Shared ReadOnly id_gh_point As Guid = GetType(Types.GH_Point).GUID
    Public Shared ReadOnly id_gh_line As Guid = GetType(Types.GH_Line).GUID
    Public Shared ReadOnly id_gh_circle As Guid = GetType(Types.GH_Circle).GUID
    Public Shared ReadOnly id_gh_curve As Guid = GetType(Types.GH_Curve).GUID
    Public Shared ReadOnly id_gh_box As Guid = GetType(Types.GH_Box).GUID
    Public Shared ReadOnly id_gh_surface As Guid = GetType(Types.GH_Surface).GUID
    Public Shared ReadOnly id_gh_brep As Guid = GetType(Types.GH_Brep).GUID
    Public Shared ReadOnly id_gh_mesh As Guid = GetType(Types.GH_Mesh).GUID
    Public Shared ReadOnly id_gh_arc As Guid = TypeId("GH_Arc")
    Public Shared ReadOnly id_gh_extrusion As Guid = TypeId("GH_Extrusion")
    Public Shared ReadOnly id_gh_subd As Guid = TypeId("GH_SubD")

    ''' <summary>The GUID of the goo type of that name in this assembly; for a type the stand-in lacks, a GUID made from the name that no type has.</summary>
    Private Shared Function TypeId(name As String) As Guid
      Dim t As Type = GetType(GH_TypeLib).Assembly.GetType("Grasshopper.Kernel.Types." & name)
      If t IsNot Nothing Then Return t.GUID
      Using md5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
        Return New Guid(md5.ComputeHash(System.Text.Encoding.UTF8.GetBytes(name)))
      End Using
    End Function
  End Class
End Namespace
