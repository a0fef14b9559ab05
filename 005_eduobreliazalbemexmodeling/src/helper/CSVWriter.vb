Imports System.IO

Namespace helper
''' <summary>
''' For now, this class is used to generate one table dataset to *.csv
''' </summary>
Public Class CSVWriter

    Sub New()
    End Sub

    ''' <summary>
    ''' Values are written without quoting, so a comma inside a value shifts the columns. TrimEnd
    ''' removes only whitespace, so every line keeps a trailing comma.
    ''' </summary>
    Public Sub Write(ByVal mFile As String, ByVal mDataset As DataSet, ByVal mTablename As String)
        ' An existing file at mFile is overwritten.
        Dim sw As New StreamWriter(mFile)
        'Write header
        Dim stmp As String = ""

        For Each col As DataColumn In mDataset.Tables(mTablename).Columns
            stmp = stmp & col.ColumnName + ","
        Next
        sw.WriteLine(stmp.TrimEnd)

        For Each iRow As DataRow In mDataset.Tables(mTablename).Rows
            stmp = ""
            For Each col As DataColumn In mDataset.Tables(mTablename).Columns
                stmp = stmp & iRow.Item(col).ToString + ","
            Next
            sw.WriteLine(stmp.TrimEnd)
        Next

        sw.Close()
        sw.Dispose()
    End Sub

End Class
End Namespace
