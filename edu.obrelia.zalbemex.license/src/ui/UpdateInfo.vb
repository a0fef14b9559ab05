Namespace ui
''' <summary>
''' Shows what a new release brings and asks whether to install it: Yes or No is the dialog result.
''' </summary>
Public Class UpdateInfo
    Inherits Form

    Public Sub New(ByVal message As String)
        Text = "Update"
        ClientSize = New Size(480, 300)
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 40}
        buttons.Controls.Add(New Button With {.Text = "No", .DialogResult = DialogResult.No})
        buttons.Controls.Add(New Button With {.Text = "Yes", .DialogResult = DialogResult.Yes})
        Controls.Add(New TextBox With {.Text = message & vbNewLine & vbNewLine & "Install the update now?", .Multiline = True,
                                       .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill})
        Controls.Add(buttons)
    End Sub
End Class
End Namespace
