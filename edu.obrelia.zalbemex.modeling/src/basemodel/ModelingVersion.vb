' Identifies the modeling assembly. Each instance takes its name and version from the executing
' assembly's metadata, while shared members give a display title and a location text built from
' the assembly path.
Imports System.Globalization, System.Reflection, System.Diagnostics
Imports edu.obrelia.zalbemex.util

Namespace basemodel
<Serializable()> Public Class ModelingVersion : Inherits AbstractVersion
    ''' <summary>
    ''' Built once when shared members initialise, reading " in " plus the assembly path for
    ''' appending.
    ''' </summary>
    Public Shared Property folder As String = " in " + Assembly.GetExecutingAssembly.Location
    Private Shared mTitleName As String
    Private Shared mTitleSuffix As String
    Public Shared ReadOnly Property Title() As String
        Get
            Return mTitleName + mTitleSuffix
        End Get
    End Property

    ''' <summary>
    ''' This method must be called before any other operations of the project 
    ''' </summary>
    Public Shared Sub configureModes()
    End Sub

    Public Sub New()
        Me.Name = Assembly.GetExecutingAssembly().GetName().Name
        Me.Version = Assembly.GetExecutingAssembly().GetName().Version
    End Sub

End Class

End Namespace
