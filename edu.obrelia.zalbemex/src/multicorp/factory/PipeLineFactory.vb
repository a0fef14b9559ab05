Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.prototype
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources

Namespace multicorp.factory
''' <summary>
''' The factory of building <see cref="PipeLineModel"/> for the MultiCorp Application
''' </summary>
''' <remarks>This class is depended from <see cref="AbstractModelFactory"/> that is a generic model factory</remarks>
Public NotInheritable Class PipeLineFactory
    Inherits AbstractModelFactory
    ''' <summary>
    ''' Shared instance, created on the first call to getPipeLineFactory and reused after.
    ''' </summary>
    Shared s_PipeLineFactory As PipeLineFactory
    ''' <summary>Returns an instance of this class. This is intended to work with design pattern of "singleton"</summary>
    ''' <example>Invoking this function is cached on client</example>
    ''' 	<code>
    ''' 	Dim pipeFactory As PipeLineFactory = PipeLineFactory.getPipeLineFactory
    ''' 	</code>
    Public Shared Function getPipeLineFactory() As PipeLineFactory
        If s_PipeLineFactory Is Nothing Then
            s_PipeLineFactory = New PipeLineFactory
        End If
        Return s_PipeLineFactory
    End Function
    ''' <summary>
    ''' Use method {@link createModel( ModelingCase corrosionCase )} to create <see cref="PipeLineModel" />
    ''' </summary>
    ''' 	<example>
    ''' 	How to invoke this function
    ''' 	<code>
    ''' 	Dim pipeFactory As PipeLineFactory = PipeLineFactory.getPipeLineFactory
    ''' 	Dim model As PipeLineModel = pipeFactory.createModel(cc)
    ''' 	</code>
    ''' </example>
    ''' <param name="corrosionCase">A virtual base layer that has default meaning will turn depend on the requirement of developer</param>
    ''' <returns>A PipeLineModel</returns>
    Public Function createModel(ByVal corrosionCase As AbstractCase) As AbstractPipeline
        ' There is one pipeline prototype, so no type is taken. The result is only linked to the
        ' given case.
        Dim model As AbstractPipeline = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_PIPELINE),AbstractPipeline)
        model.setCorrosionCase(corrosionCase)
        model.listenToPrerequisiteModels()
        ' addSection runs once per new model, after the case and prerequisite listeners are wired,
        ' so the section is added to a model already tied to the case.
        model.addSection()
        Return model
    End Function
End Class
End Namespace
