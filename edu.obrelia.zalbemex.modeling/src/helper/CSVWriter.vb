Imports System.IO

Namespace helper
''' <summary>
''' For now, this class is used to generate one table dataset to *.csv
''' </summary>
Public Class CSVWriter

    Sub New()
    End Sub

    ''' <summary>
    ''' A value holding a comma, a quote or a line break is quoted, with its quotes doubled. The
    ''' comma after the last value of a line is dropped.
    ''' </summary>
    Public Sub Write(ByVal mFile As String, ByVal mDataset As DataSet, ByVal mTablename As String)
        ' An existing file at mFile is overwritten.
        Dim sw As New StreamWriter(mFile)
        Try
        'Write header
        Dim stmp As String = ""

        For Each col As DataColumn In mDataset.Tables(mTablename).Columns
            stmp = stmp & quote(col.ColumnName) + ","
        Next
        sw.WriteLine(stmp.Remove(stmp.Length - 1))

        For Each iRow As DataRow In mDataset.Tables(mTablename).Rows
            stmp = ""
            For Each col As DataColumn In mDataset.Tables(mTablename).Columns
                stmp = stmp & quote(iRow.Item(col).ToString) + ","
            Next
            sw.WriteLine(stmp.Remove(stmp.Length - 1))
        Next

        Finally
        sw.Close()
        sw.Dispose()
        End Try
    End Sub

    Private Function quote(ByVal value As String) As String
        If value.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) < 0 Then Return value
        Return """" & value.Replace("""", """""") & """"
    End Function

End Class
End Namespace
