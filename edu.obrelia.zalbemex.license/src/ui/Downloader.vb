Namespace ui
''' <summary>
''' Downloads the update installer from UPDATE_SERVER with a progress bar, then starts it. start()
''' begins the download; the dialog closes when it ends.
''' </summary>
Public Class Downloader
    Inherits Form

    Private ReadOnly progress As New ProgressBar With {.Dock = DockStyle.Fill}
    Private ReadOnly client As New System.Net.WebClient()
    Private ReadOnly installer As String = IO.Path.Combine(IO.Path.GetTempPath(), "freecorp_setup.exe")

    Public Sub New()
        Text = "Downloading the update"
        ClientSize = New Size(400, 30)
        Controls.Add(progress)
        AddHandler client.DownloadProgressChanged, Sub(s, e) progress.Value = e.ProgressPercentage
        AddHandler client.DownloadFileCompleted, AddressOf downloaded
    End Sub

    Public Sub start()
        client.DownloadFileAsync(New Uri(My.Resources.UPDATE_SERVER), installer)
    End Sub

    Private Sub downloaded(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        If e.Error Is Nothing Then
            Process.Start(installer)
        Else
            MessageBox.Show("The update could not be downloaded: " & e.Error.Message)
        End If
        Close()
    End Sub
End Class
End Namespace
