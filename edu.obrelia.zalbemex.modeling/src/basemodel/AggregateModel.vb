Imports edu.obrelia.zalbemex.modeling.globalresources

Namespace basemodel

''' <summary>
''' AggregateModel class hold a list of models, one major model at a time.  All models are put in memory when 
''' an instance of this class is created.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class AggregateModel : Inherits AbstractModel

    ''' <summary>
    ''' Set only by readLanguage; setLanguage does not change this field.
    ''' </summary>
    Protected language As String
    Protected isSaved As Boolean = False
    Public CASE_ACTION As CaseAction = CaseAction.Unknown
    Protected mFileManager As edu.obrelia.zalbemex.modeling.globalresources.InputFileManager

    Public Property Saved() As Boolean
        Get
            Return isSaved
        End Get
        Set(ByVal value As Boolean)
            isSaved = value
        End Set
    End Property
    Public Property fileManager() As edu.obrelia.zalbemex.modeling.globalresources.InputFileManager
        Get
            Return mFileManager
        End Get
        Set(ByVal value As edu.obrelia.zalbemex.modeling.globalresources.InputFileManager)
            mFileManager = value
        End Set
    End Property

    Public Function getCultureInfo() As System.Globalization.CultureInfo
        ' Builds a new CultureInfo on every call. If readLanguage has not run yet, language is
        ' Nothing and the constructor throws.
        Return New System.Globalization.CultureInfo(language)
    End Function

    Public Sub setLanguage(ByRef name As String)
        ' Goes through the CASE_LANGUAGE parameter, so the language field keeps its old value
        ' until readLanguage runs again.
        getParameter(NameList.CASE_LANGUAGE).setValue(name, True, True, False)
    End Sub

    Protected Overrides Sub readLanguage()
        ' The input node must carry a "language" attribute. Without one, Attribute returns Nothing
        ' and reading Value throws.
        language = mInputXmlNode.Attribute("language").Value
    End Sub

    Public Overrides Function getModelType() As String

    End Function

    ''' <summary>
    ''' Unknown is -1 so it can never equal a real action. CASE_ACTION starts as Unknown until a
    ''' caller sets it.
    ''' </summary>
    Public Enum CaseAction
        Unknown = -1
        [New] = 1
        Existing = 2
        ' An opened case given a model it did not have when it was saved.
        OldCase_NewModel = 3
    End Enum

    ''' <summary>
    ''' get a model of this case
    ''' </summary>
    ''' <param name="modelName"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' A clone model is returned.  The clone models' values will not be a part of the case, thus, there needs to be
    ''' a way to update values back to the case.
    ''' </remarks>
    Public MustOverride Sub setModel(ByVal modelName As String, ByVal model As AbstractModel)
    Public MustOverride Function getModel(ByVal modelName As String) As AbstractModel
    Public Overridable Sub selectCorrosionType(ByVal corrosionType As Integer)

    End Sub
    Public Overridable Sub clearModel(ByVal modelName As String)

    End Sub
    ''' <summary>
    ''' Cloned a case
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel

    End Function
#Region "Abstract methods"
    Public MustOverride Function getCurrentSection() As ParamRow
    Public MustOverride Function getCurrentPoint() As Integer
    Public MustOverride Sub selectFlowType(ByVal flowType As Integer, ByVal useEmptyModel As Boolean)
    Public MustOverride Sub setCurrentSection(ByRef section As ParamRow)
    Public MustOverride Sub setCurrentPoint(ByRef point As Integer)
    Public MustOverride Function readyForLineModel() As Boolean

    Public Overridable Sub generateCaseFile()

    End Sub

    'permits proper cloning of case which otherwise led to segfault
    Public Overrides Sub addSection()
    End Sub
    Public Overrides Sub addSection(ByVal modelName As String, Optional ByVal displayName As String = Nothing)
    End Sub
#End Region

End Class
End Namespace
