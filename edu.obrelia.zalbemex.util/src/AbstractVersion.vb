''' <summary>
''' Base of every part's version class: the part names its assembly and version, callers read them
''' back as text.
''' </summary>
<Serializable()>
Public MustInherit Class AbstractVersion

    Public Property Name As String
    Public Property Version As System.Version

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Full version text, e.g. 5.5.2.0 (written into case files and parsed back with New Version).
    ''' </summary>
    Public ReadOnly Property BuildVersion As String
        Get
            Return Version.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Major and minor version, e.g. 5.5.
    ''' </summary>
    Public ReadOnly Property MinorVersion As String
        Get
            Return Version.ToString(2)
        End Get
    End Property

    Public Function getBasicInfo() As String
        Return Name & " " & BuildVersion
    End Function

End Class
