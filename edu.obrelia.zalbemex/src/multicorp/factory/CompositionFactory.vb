Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.prototype
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Namespace multicorp.factory
''' <summary>
''' The factory of building <see cref="CompositionModel"/> for the MultiCorp Application
''' </summary>
''' <remarks>This class is depended from <see cref="AbstractModelFactory"/> that is a generic model factory</remarks>
Public NotInheritable Class CompositionFactory
    Inherits AbstractModelFactory
    ''' <summary>
    ''' Shared instance behind getCorrosionFactory. It stays Nothing until the first call.
    ''' </summary>
    Public Shared compositionFactory As CompositionFactory
    ''' <summary>Returns an instance of this class. This is intended to work with design pattern of "singleton"</summary>
    ''' <example>Invoking this function is cached on client</example>
    ''' 	<code>
    ''' 	Dim chemFactory As CompostionFactory = CompositionFactory.getCorrosionFactory
    ''' 	</code>
    Public Shared Function getCorrosionFactory() As CompositionFactory
        ' The first call creates the instance, and every later call returns that same one.
        If compositionFactory Is Nothing Then
            compositionFactory = New CompositionFactory
        End If
        Return compositionFactory
    End Function
    ''' <summary>
    ''' Create the <see cref="CompositionModel"/> that includes flow mole fraction, sweet composition, and sour composition
    ''' </summary>
    ''' <param name="corrosionCase">The corrosion case that should point to any model</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function createModel(ByVal corrosionCase As AbstractCase, ByVal corrosionType As AbstractCase.CorrosionType) As ChemistryModel
        Dim model As ChemistryModel = Nothing
        ' FREE_CORPv1 and FREE_CORPv2 load the same composition prototype. Only TOP_CORP and
        ' MIC_CORP pick other ones.
        If corrosionType = AbstractCase.CorrosionType.FREE_CORPv1 Then
            model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_COMPOSITION), ChemistryModel)
        ElseIf corrosionType = AbstractCase.CorrosionType.FREE_CORPv2 Then
            model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_COMPOSITION), ChemistryModel)
        ElseIf corrosionType = AbstractCase.CorrosionType.TOP_CORP Then
            model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_SUPERCORPCHEMISTRY), ChemistryModel)
        ElseIf corrosionType = AbstractCase.CorrosionType.MIC_CORP Then
            model = CType(ProtoManager.getProtoManager().getModel(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.MODEL_NAME_MICCOMPOSITION), ChemistryModel)
        End If
        ' Callers must pass one of the four types above, because model is used here without a
        ' check. The case is set first, then prerequisite listeners and parameter dependencies are
        ' wired on the model tied to it.
        model.setCorrosionCase(corrosionCase)
        model.listenToPrerequisiteModels()
        model.setupParamsDependency()
        Return model
    End Function
End Class
End Namespace
