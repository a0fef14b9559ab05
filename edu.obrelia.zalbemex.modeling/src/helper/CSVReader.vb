Imports System.IO

Namespace helper
Public Class CSVReader

    ''' <param name="mFile">File to read</param>
    ''' <param name="mTablename">DataTable name of the dataSet to write</param>
    Public Function read(ByVal mFile As String, ByVal mTablename As String,ByVal delimiter As String) As DataSet
        Dim dataBuffer As New DataSet
        Dim sr As New StreamReader(mFile)
        'Read the first line(Header)
        Dim headerLine As String = sr.ReadLine
        ' Each character of delimiter is a separate separator. An empty file leaves headerLine
        ' Nothing, and this line throws.
        Dim headerLineSplit() As String = headerLine.Split(delimiter.ToCharArray)

        Dim tmpIndex As Integer = 0
        dataBuffer.Tables.Add(mTablename) 'Add new dataTable to the returned dataSet

        'Validate Header and add to new dataTable
        For Each value As String In headerLineSplit
            Dim validadated As Boolean = False
            Dim tmpValue As String = ""
            tmpIndex = 0
            ' Duplicate header names get a numeric suffix: a,a,a becomes a, a_1, a_2. The suffix
            ' is added before the characters below are stripped.
            While validadated = False
                Dim tmpValue2 As String = value & tmpValue
                tmpValue2 = tmpValue2.Replace("#", "")
                tmpValue2 = tmpValue2.Replace("'", "")
                tmpValue2 = tmpValue2.Replace("&", "")
                tmpValue2 = tmpValue2.Replace(Chr(34), "")
                tmpValue2 = tmpValue2.Replace(vbCr, "")
                tmpValue2 = tmpValue2.Replace(vbLf, "")

                If Not dataBuffer.Tables(mTablename).Columns.Contains(tmpValue2) Then
                    'There is not this columns! Then we add it
                    dataBuffer.Tables(mTablename).Columns.Add(tmpValue2)
                    validadated = True
                Else
                    tmpIndex += 1
                    tmpValue = "_" & tmpIndex.ToString
                End If
            End While
        Next

        'Read the rest of the file, whose lines end in CRLF, CR or LF
        Dim valuesLines() As String = sr.ReadToEnd.Split(New String() {vbCrLf, vbCr, vbLf}, StringSplitOptions.None)

        'Add new data
        For Each valueLine As String In valuesLines

            Dim valueLine2() As String = valueLine.ToString.Replace(Chr(34), "").Replace(vbCr, "").Replace(vbLf, "").Split(delimiter.ToCharArray)
            ' Reading stops at the first line with one field or none, including the empty piece
            ' after a final line end. Any later lines are ignored.
            If (valueLine2.Count <= 1) Then Exit For
            ' A line with more fields than columns makes Rows.Add throw. Fewer fields leave the
            ' remaining columns empty.
            dataBuffer.Tables(mTablename).Rows.Add(valueLine2)

        Next

        sr.Close()
        sr.Dispose()


        Return dataBuffer
    End Function

End Class
End Namespace
