' Shows the loft options control in a modal Eto dialog with Ok and Cancel buttons below it. Ok
' closes the dialog with True and Cancel with False, and the caller reads the chosen options
' through UI afterwards.
Namespace SurfaceComponents
Public Class LoftOptionsDialog
    Inherits Eto.Forms.Dialog(Of Boolean)

    Private uiValue As LoftOptionsUI

    Public ReadOnly Property UI As LoftOptionsUI
        Get
            Return uiValue
        End Get
    End Property

    Public Sub New()

        Title = "Loft Options"
        uiValue = New LoftOptionsUI

        Dim ok = New Eto.Forms.Button With {
          .Text = "Ok"
        }
        AddHandler ok.Click, AddressOf OnOkButtonClick

        Dim cancel = New Eto.Forms.Button With {
          .Text = "Cancel"
        }
        AddHandler cancel.Click, AddressOf OnCancelButtonClick

        ' Enter activates Ok and Escape activates Cancel, so keyboard use gives the same results
        ' as clicking.
        DefaultButton = ok
        AbortButton = cancel

        ' The leading Nothing item takes up the spare width, pushing both buttons to the right.
        Dim buttonLayout = New Eto.Forms.StackLayout(New Eto.Forms.StackLayoutItem() {Nothing, ok, cancel}) With {
            .Spacing = 2,
            .Orientation = Eto.Forms.Orientation.Horizontal
         }

        ' uiValue must be assigned above before this line runs, because UI is wrapped here for the
        ' Eto layout.
        Content = New Eto.Forms.StackLayout(New Eto.Forms.StackLayoutItem() {New Eto.Forms.NativeControlHost(UI), buttonLayout}) With {
            .Padding = 5,
            .HorizontalContentAlignment = Eto.Forms.HorizontalAlignment.Stretch
         }
    End Sub

    Private Sub OnOkButtonClick()
        Close(True)
    End Sub

    Private Sub OnCancelButtonClick()
        Close(False)
    End Sub

End Class
End Namespace
