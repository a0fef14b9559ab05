' Stand-in for the identity and key types of evoleap.Licensing (the licence-server client library,
' not served by NuGet). They only gather what would be sent to the server; see Desktop/ControlManager.vb.

''' <summary>The product's public key file (the key the server's answers are checked with). Nothing
''' reads the key here: no key is shipped, and the stand-in server refuses whatever the key.</summary>
Public Class PublicKeyFile
    Public Shared Function ReadFrom(ByVal path As String) As PublicKeyFile
        Return New PublicKeyFile()
    End Function
End Class

''' <summary>Name and e-mail of the person registering.</summary>
Public Class UserInfo
    Public ReadOnly Property Name As String
    Public ReadOnly Property Email As String

    Public Sub New(ByVal name As String, ByVal email As String)
        _Name = name
        _Email = email
    End Sub
End Class

''' <summary>Key/value facts about the user (e.g. "Organization", "Phone").</summary>
Public Class UserIdentity
    Public ReadOnly Property Data As New Dictionary(Of String, String)
End Class

''' <summary>The user as the operating system names them.</summary>
Public Class ActiveDirectoryBasedUserIdentity
    Public Shared Function GetCurrentAsync() As Task(Of UserIdentity)
        Dim user As New UserIdentity()
        user.Data.Add("UserName", Environment.UserName)
        user.Data.Add("Domain", Environment.UserDomainName)
        Return Task.FromResult(user)
    End Function
End Class

''' <summary>Key/value facts that identify this installation.</summary>
Public Class InstanceIdentity
    Public ReadOnly Property Data As Dictionary(Of String, String)

    Public Sub New(ByVal data As IDictionary(Of String, String), ByVal version As Integer, ByVal minimumMatches As Integer)
        _Data = If(data Is Nothing, New Dictionary(Of String, String), New Dictionary(Of String, String)(data))
    End Sub
End Class

''' <summary>Adds this machine's facts to an instance identity.</summary>
Public Class HardwareBasedInstanceIdentity
    Public Shared Function AddAllHardwareKeysAsync(ByVal identity As InstanceIdentity) As Task(Of InstanceIdentity)
        identity.Data("MachineName") = Environment.MachineName
        identity.Data("ProcessorCount") = Environment.ProcessorCount.ToString()
        identity.Data("OSVersion") = Environment.OSVersion.ToString()
        Return Task.FromResult(identity)
    End Function
End Class
