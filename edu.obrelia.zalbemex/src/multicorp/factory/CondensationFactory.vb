Imports edu.obrelia.zalbemex.multicorp.prototype
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.condensation

Namespace multicorp.factory
''' <summary>
''' The factory of building Condensation Model for the MultiCorp Application
''' </summary>
''' <remarks>This class is depended from <see cref="AbstractModelFactory"/> that is a generic model factory</remarks>
Public NotInheritable Class CondensationFactory
    Inherits AbstractModelFactory
    ''' <summary>
    ''' Shared instance, created on the first call to getCondensationFactory and reused after.
    ''' </summary>
    Private Shared s_CondensationFactory As CondensationFactory
    ''' <summary>Returns an instance of this class. This is intended to work with design pattern of "singleton"</summary>
    ''' <example>Invoking this function is cached on client</example>
    ''' 	<code>
    ''' 	Dim condFactory As CondensationFactory = CondensationFactory.getCondensationFactory
    ''' 	</code>
    ''' 	<returns>
    ''' 	The instance of this class
    ''' 	</returns>
    Public Shared Function getCondensationFactory() As CondensationFactory
        If s_CondensationFactory Is Nothing Then
            s_CondensationFactory = New CondensationFactory
        End If
        Return s_CondensationFactory
    End Function
    Public Function createModel(ByVal corrosionCase As AbstractCase, ByVal corrosiontype As AbstractCase.CorrosionType) As AbstractCondensationModel
        Dim model As AbstractCondensationModel = Nothing
        ' Only FREE_CORPv2 has a condensation prototype here, so callers must pass that type.
        Select Case corrosiontype
            Case AbstractCase.CorrosionType.FREE_CORPv2
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_CONDENSATION), AbstractCondensationModel)
        End Select
        model.setCorrosionCase(corrosionCase)
        ' Besides its prerequisite models, this model also listens to the case itself. Unlike the
        ' composition factory, no parameter dependencies are set up.
        model.listenToModel(corrosionCase)
        model.listenToPrerequisiteModels()
        Return model
    End Function
End Class
End Namespace
