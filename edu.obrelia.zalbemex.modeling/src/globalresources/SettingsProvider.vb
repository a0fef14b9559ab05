' Loads the user settings once, when the provider is built, by asking the given IDataConnect to
' fill a new DataSet from DataController.USER_SETTINGS_PATH. It then hands out that same DataSet
' and connection unchanged.
Imports edu.obrelia.zalbemex.modeling.controller

Namespace globalresources
    Public Class SettingsProvider
        Private mSettings As DataSet
        Private mConnection As IDataConnect

        Public Sub New(ByVal dataConnection As IDataConnect)
            mConnection = dataConnection

            If mSettings Is Nothing Then
                mSettings = New DataSet
                ' Read fills the DataSet in place, and nothing here catches its errors, so a
                ' failed read ends the constructor with an exception.
                mConnection.Read(mSettings, DataController.USER_SETTINGS_PATH)
            End If

        End Sub

        Public ReadOnly Property Data() As DataSet
            Get
                Return mSettings
            End Get
        End Property

        Public ReadOnly Property Connection() As IDataConnect
            Get
                Return mConnection
            End Get
        End Property

    End Class

End Namespace
