Namespace ui
''' <summary>
''' Shows the terms and conditions of the registration.
''' </summary>
Public Class RegisterAgreement
    Inherits Form

    Public Sub New()
        Text = "Terms & Conditions"
        ClientSize = New Size(500, 400)
        Controls.Add(New TextBox With {.Text = My.Resources.TERMS_AND_CONDITIONS, .Multiline = True, .ReadOnly = True,
                                       .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill})
    End Sub
End Class
End Namespace
