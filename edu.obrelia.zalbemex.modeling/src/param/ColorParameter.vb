' Pushes a colour parameter's value, held as a string, into the model's XML description.
' modifyContent writes that value into the "defaultValue" attribute of the parameter's bound XML
' node. It holds a lock on the document while doing so. getValue hands back the string form, and
' nothing is written to Excel.
Imports edu.obrelia.zalbemex.modeling.basemodel

Namespace param
<Serializable()> Public Class ColorParameter
    Inherits StringParameter


    Public Overrides Sub modifyContent(ByVal xDoc As System.Xml.Linq.XDocument, ByVal xDocType As Integer, ByVal xDocPath As String)
        ' Locking on the document serializes this edit with any other code that locks the same
        ' XDocument instance.
        SyncLock xDoc
            Try
                If Me.mXMLNode Is Nothing Then Exit Sub
            Catch ex As Exception
                Diagnostics.Trace.WriteLine("Error occurs when retrieving parameter '" & Me.ParamName & "'." & vbCrLf & "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString)
            End Try
            If Not Me.mXMLNode Is Nothing Then
                Try
                    ' If the node has no "defaultValue" attribute, Attribute returns Nothing and
                    ' the resulting exception is caught and traced, leaving the document
                    ' unchanged.
                    Me.mXMLNode.Attribute(XName.Get("defaultValue")).SetValue(Me.mParamValue)
                Catch ex As Exception
                    Diagnostics.Trace.WriteLine("Error occurs when modifying parameter '" & Me.ParamName & "'." & vbCrLf & "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString)
                End Try
            End If
        End SyncLock
    End Sub


    Sub New(ByVal user As AbstractModel, ByVal name As String)
        MyBase.New(user, name)
    End Sub

    Public Overrides Function getValue() As Object
        Return Me.getStringValue
    End Function

    Public Overrides Sub writeInExcel(ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer)
    End Sub

End Class
End Namespace
