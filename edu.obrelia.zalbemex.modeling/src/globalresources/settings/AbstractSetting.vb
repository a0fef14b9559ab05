' Models the application settings as a named parameter group. Saving runs the base model's write,
' then writes the settings provider's data to the user settings file, then notifies listeners.
' Notification first re-applies the translator culture and then calls each registered listener
' that implements ISettingUpdatable. The model's XML node is the first ParamGroup element whose
' name attribute matches the model name.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalization
Imports System.Linq
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.util.units
Imports System.Xml.Linq
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.observer

Namespace globalresources.settings
<Serializable()> _
Public Class AbstractSetting
    Inherits AbstractModel


    Public Sub New(ByVal name As String)
        Me.mModelName = name
    End Sub

    Public Overrides Function getModelType() As String
        Return NameList.SETTINGS

    End Function

    Protected Overrides Function getTagName() As String
        Return "ParamGroup"
    End Function

    Public Sub saveSettings()
        writeValue_Setting()
    End Sub

    Public Overrides Sub writeValue_Setting()
        ' The base write runs before the provider's data is written out to the user settings file.
        MyBase.writeValue_Setting()
        DataController.settingsManager.Connection.Write(DataController.settingsManager.Data, DataController.USER_SETTINGS_PATH)
        notifyListeners("")
    End Sub

    Public Overrides Sub notifyListeners(ByVal msg As String)
        ' The translator culture is refreshed before any listener runs, so listeners that
        ' retranslate see the newly chosen language.
        Translator.onApplySettings()
        If mModelListener IsNot Nothing Then
            For Each i As IListener In mModelListener
                If TypeOf i Is ISettingUpdatable Then
                    CType(i, ISettingUpdatable).onApplySettings()
                End If
            Next
        End If

    End Sub

    Public Overrides Function getCurrentNode(ByVal xmlDoc As System.Xml.Linq.XContainer) As System.Xml.Linq.XElement
        Dim result As IEnumerable(Of XElement) = From e In xmlDoc.Descendants("ParamGroup") Where e.@name = mModelName
        ' Returns Nothing when no ParamGroup element carries this model's name.
        If result.Count() > 0 Then
            Return result.FirstOrDefault()
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        ' The clone is built from the model name alone.
        Return New AbstractSetting(Me.mModelName)
    End Function

    Public Overrides Sub addSection()

    End Sub

    Public Overloads Overrides Sub addSection(ByVal modelName As String, Optional ByVal displayName As String = Nothing)

    End Sub
End Class
End Namespace
