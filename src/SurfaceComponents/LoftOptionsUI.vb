' A panel for editing loft settings that keeps its own working LoftOptions in m_args. SetArgs
' copies the caller's options and pushes each value into the check boxes, combo boxes and numeric
' field. Each control's change handler then writes the user's edits straight back into m_args, and
' GetArgs hands out that same instance. The numeric field is shared: it holds a rebuild count or a
' refit tolerance depending on the simplify mode, so the handlers must keep the label, decimals
' and target field in step with that mode.
Imports Grasshopper.GUI
Imports Rhino.Geometry

Namespace SurfaceComponents
Public Class LoftOptionsUI

    ''' <summary>
    ''' Starts as a default instance so the change handlers have something to write into even before
    ''' SetArgs is called.
    ''' </summary>
    Protected m_args As New LoftOptions()

    Private Sub LoftOptionsUI_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        GH_WindowsControlUtil.FixTextRenderingDefault(Me.Controls)
    End Sub

    Public Sub SetArgs(args As LoftOptions)
        ' The copy is taken before any control is touched, because each assignment below fires a
        ' change handler that writes into m_args. The caller's object is never modified.
        m_args = New LoftOptions(args)
        chkAlign.Checked = args.AdjustSeams
        chkClosed.Checked = args.ClosedLoft
        ' The combo order differs from the enum order: Straight is index 4 and Developable is
        ' index 5. This mapping must stay the exact inverse of cmbType_SelectedIndexChanged.
        Select Case args.LoftType
            Case LoftType.Normal : cmbType.SelectedIndex = 0
            Case LoftType.Loose : cmbType.SelectedIndex = 1
            Case LoftType.Tight : cmbType.SelectedIndex = 2
            Case LoftType.Uniform : cmbType.SelectedIndex = 3
            Case LoftType.Developable : cmbType.SelectedIndex = 5
            Case LoftType.Straight
                cmbType.SelectedIndex = 4
        End Select
        Select Case args.LoftFit
            Case LoftSimplify.None
                cmbSimplify.SelectedIndex = 0
                lblFit.Text = "Unset"
                lblFit.Enabled = False
                numFit.Enabled = False
            Case LoftSimplify.Rebuild
                ' The simplify index is set before numFit.Value, so the ValueChanged event raised
                ' by the value assignment is routed to RebuildCount rather than ignored.
                cmbSimplify.SelectedIndex = 1
                lblFit.Text = "Count"
                lblFit.Enabled = True
                numFit.Enabled = True
                numFit.DecimalPlaces = 0
                numFit.Value = args.RebuildCount
            Case LoftSimplify.Refit
                cmbSimplify.SelectedIndex = 2
                lblFit.Text = "Tolerance"
                lblFit.Enabled = True
                numFit.Enabled = True
                numFit.DecimalPlaces = 4
                numFit.Value = Convert.ToDecimal(args.RefitTolerance)
        End Select
    End Sub
    ''' <summary>
    ''' Returns the live working instance, not a copy, so any later edit in the panel also changes
    ''' the object the caller holds.
    ''' </summary>
    Public Function GetArgs() As LoftOptions
        Return m_args
    End Function

    Private Sub chkClosed_CheckedChanged(sender As Object, e As EventArgs) Handles chkClosed.CheckedChanged
        m_args.ClosedLoft = chkClosed.Checked
    End Sub

    Private Sub chkAlign_CheckedChanged(sender As Object, e As EventArgs) Handles chkAlign.CheckedChanged
        m_args.AdjustSeams = chkAlign.Checked
    End Sub

    Private Sub cmbType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbType.SelectedIndexChanged
        Select Case cmbType.SelectedIndex
            Case 0
                m_args.LoftType = LoftType.Normal
            Case 1
                m_args.LoftType = LoftType.Loose
            Case 2
                m_args.LoftType = LoftType.Tight
            Case 3
                m_args.LoftType = LoftType.Uniform
            Case 4
                m_args.LoftType = LoftType.Straight
            Case 5
                m_args.LoftType = LoftType.Developable
        End Select
    End Sub

    Private Sub cmbSimplify_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSimplify.SelectedIndexChanged
        Select Case cmbSimplify.SelectedIndex
            Case 0
                m_args.LoftFit = LoftSimplify.None
                numFit.Enabled = False
                lblFit.Enabled = False
                ' Resetting to 0 raises ValueChanged, but with index 0 that handler matches no
                ' case, so neither stored fit value is overwritten.
                numFit.Value = 0
                lblFit.Text = "Unset"
            Case 1
                m_args.LoftFit = LoftSimplify.Rebuild
                numFit.Enabled = True
                lblFit.Enabled = True
                numFit.Value = m_args.RebuildCount
                numFit.DecimalPlaces = 0
                lblFit.Text = "Count"
            Case 2
                m_args.LoftFit = LoftSimplify.Refit
                numFit.Enabled = True
                lblFit.Enabled = True
                numFit.DecimalPlaces = 4
                numFit.Value = Convert.ToDecimal(m_args.RefitTolerance)
                lblFit.Text = "Tolerance"
        End Select
    End Sub

    ''' <summary>
    ''' Routes the shared field to the setting that matches the current simplify mode. Index 0 (no
    ''' simplify) stores nothing.
    ''' </summary>
    Private Sub numFit_ValueChanged(sender As Object, e As EventArgs) Handles numFit.ValueChanged
        Select Case cmbSimplify.SelectedIndex
            Case 1
                ' Rebuild counts below 2 are raised to 2. For example, typing 1 sets the control
                ' back to 2. That re-entrant ValueChanged event then takes the Else branch and
                ' stores 2 again.
                If numFit.Value < 2 Then
                    numFit.Value = 2
                    m_args.RebuildCount = 2
                Else
                    m_args.RebuildCount = Convert.ToInt32(numFit.Value)
                End If
            Case 2
                m_args.RefitTolerance = Convert.ToDouble(numFit.Value)
        End Select
    End Sub

    ''' <summary>
    ''' Each child control forwards its focus event as the panel's own GotFocus, with Me as sender,
    ''' so listeners only need to watch the panel.
    ''' </summary>
    Private Sub chkClosed_GotFocus(sender As Object, e As EventArgs) Handles chkClosed.GotFocus
        InvokeGotFocus(Me, e)
    End Sub
    Private Sub chkAlign_GotFocus(sender As Object, e As EventArgs) Handles chkAlign.GotFocus
        InvokeGotFocus(Me, e)
    End Sub
    Private Sub cmbType_GotFocus(sender As Object, e As EventArgs) Handles cmbType.GotFocus
        InvokeGotFocus(Me, e)
    End Sub
    Private Sub cmbSimplify_GotFocus(sender As Object, e As EventArgs) Handles cmbSimplify.GotFocus
        InvokeGotFocus(Me, e)
    End Sub
    Private Sub numFit_GotFocus(sender As Object, e As EventArgs) Handles numFit.GotFocus
        InvokeGotFocus(Me, e)
    End Sub

End Class
End Namespace
