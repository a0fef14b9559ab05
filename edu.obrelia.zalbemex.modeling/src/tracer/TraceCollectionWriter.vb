' Keeps trace entries in memory in the Items list, raises OnAdded for each one printed, and can
' format them as text lines or save and reload the whole list as XML. The file lives under the
' current case's temporary folder, located through getPath by both Serialize and Deserialize, so
' neither touches a file when the case has no file manager.
Namespace tracer
Public Class TraceCollectionWriter
    Implements TraceWriter

    Public Sub New()
        Items = New List(Of TraceMessage)
    End Sub

    Public Property Items As List(Of TraceMessage)

    Public Event OnAdded(ByVal sender As Object, ByVal e As TraceEventArg)

    Public Sub print(ByVal e As TraceMessage) Implements TraceWriter.print
        Items.Add(e)
        RaiseEvent OnAdded(Me, New TraceEventArg(e))
    End Sub

    ''' <summary>
    ''' Each line is time, " - ", event type, ": ", then the message text.
    ''' </summary>
    Public Function Export() As List(Of String)
        Dim lst As New List(Of String)
        For Each item In Items
            lst.Add(item.Time.ToString + " - " + item.EventType.ToString + ": " + item.Message)
        Next
        Return lst
    End Function

    Public Sub clear() Implements TraceWriter.clear

    End Sub

    Public Sub printDetailedInfo(ByVal info As String, ByVal time As String) Implements TraceWriter.printDetailedInfo

    End Sub

    Public Sub printInfo(ByVal info As String) Implements TraceWriter.printInfo
    End Sub

    Public Sub Serialize()
        Dim FileName As String = getPath()
        ' Skips writing when there is no path or nothing to store; otherwise the file is
        ' overwritten, not appended.
        If FileName Is Nothing OrElse (Items Is Nothing Or Items.Count = 0) Then
            Return
        End If
        Dim Writer As New System.Xml.Serialization.XmlSerializer(GetType(List(Of TraceMessage)))
        Dim file As New System.IO.StreamWriter(FileName, False)
        Writer.Serialize(file, Items)
        file.Close()
    End Sub

    Public Sub Deserialize()
        Dim FileName As String = getPath()
        ' The read replaces the list instead of merging.
        If FileName Is Nothing Then
            Return
        End If
        Dim reader As New System.Xml.Serialization.XmlSerializer(GetType(List(Of TraceMessage)))
        Using file As New System.IO.StreamReader(FileName, True)
        Dim settings As New System.Xml.XmlReaderSettings()
        ' DTDs are refused and no resolver is set, so parsing never fetches outside entities.
        settings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
        settings.XmlResolver = Nothing
        Using xmlReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(file, settings)
            Items = CType(reader.Deserialize(xmlReader), List(Of TraceMessage))
        End Using
        End Using
    End Sub

    Private Function getPath() As String
        'dig to get the path
        Dim fileManager As globalresources.InputFileManager = controller.DataController.getCorrosionCase().fileManager
        If fileManager IsNot Nothing Then
            ' The folder path is joined by plain concatenation, so it must already end with a
            ' separator.
            Return fileManager.mtempFolderPath + globalresources.NameList.TRACE + globalresources.NameList.MULTICORP_TRACE_FILE_EXT
        End If
        Return Nothing

    End Function

End Class
End Namespace
