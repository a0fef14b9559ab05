' Implements IDataConnect by passing a DataSet and file path to DataSet.ReadXml and WriteXml;
' Modify does nothing.
Namespace globalresources
Public Class XmlDataConnect
    Implements IDataConnect

    Public Sub New()
    End Sub

    Public Sub Modify() Implements IDataConnect.Modify

    End Sub

    Public Sub Read(ByVal ds As System.Data.DataSet, ByVal path As String) Implements IDataConnect.Read
        ds.ReadXml(path)
    End Sub

    Public Sub Write(ByVal ds As System.Data.DataSet, ByVal path As String) Implements IDataConnect.Write
        ds.WriteXml(path)
    End Sub

End Class
End Namespace
