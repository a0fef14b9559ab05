' Builds corrosion models for a case from prototypes that ProtoManager looks up by name, through
' one shared factory instance. createModel hands off to genSimulationModelByType, which picks a
' builder by simulation type: a point model, a free-corrosion or steady-state model, or a batch or
' line MultiPlexModel. Each builder gives the model its case with setCorrosionCase before any
' other setup call. Point and line models then pass through manageCorrosionAllowance, which hides
' the inhibitor and allowance inputs. createModel wires prerequisite listeners last, and only on a
' non-Nothing model.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.prototype
Imports edu.obrelia.zalbemex.multicorp.itemizedparams
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources

Namespace multicorp.factory
''' <summary>
''' The factory of building <see cref="CorrosionModel" /> for the MulitCorp Application
''' </summary>
''' <remarks>This class is depended from <see cref="AbstractModelFactory"/> that is a generic model factory</remarks>
Public NotInheritable Class CorrosionFactory
    Inherits AbstractModelFactory
    ''' <summary>
    ''' Shared cache behind getCorrosionFactory. It stays Nothing until the first call, then holds
    ''' that one instance for the life of the process.
    ''' </summary>
    Shared s_CorrosionFactory As CorrosionFactory
    ''' <summary>Returns an instance of this class. This is intended to work with design pattern of "singleton"</summary>
    ''' <example>Invoking this function is cached on client</example>
    ''' 	<code>
    ''' 	Dim corrFactory As CorrosionFactory = CorrosionFactory.getCorrosionFactory
    ''' 	</code>

    Public Shared Function getCorrosionFactory() As CorrosionFactory
        If s_CorrosionFactory Is Nothing Then
            s_CorrosionFactory = New CorrosionFactory
        End If
        Return s_CorrosionFactory
    End Function

    ''' <summary>
    ''' Use method {@route genSimulationModelByType(ModelingCase cc, int simType, int corrType)} to create <see cref="CorrosionModel" /> based on simulation and corrosion types
    ''' </summary>
    ''' <param name="corrosionCase">A virtual base layer that has default meaning will turn depend on the requirement of developer</param>
    ''' <param name="simulationType">
    ''' PointModel = 1;
    ''' Batch = 2;
    ''' Line = 3;
    ''' Section = 4;
    ''' </param>
    ''' <param name="corrosionType">
    ''' 0 = No Corrosion;
    ''' FREE_CORPv1 = 1;
    ''' FREE_CORPv2 = 2;
    ''' TOP_CORP = 3;
    ''' MIC_CORP = 4;
    ''' </param>
    ''' <returns>A corrosion model</returns>
    ''' <remarks></remarks>
    Public Function createModel(ByVal corrosionCase As AbstractCase, ByVal simulationType As Integer, ByVal corrosionType As Integer) As CorrosionModel
        ' The type checks happen in genSimulationModelByType. It returns Nothing for
        ' ModelType.NONE, an unknown type or a corrosion type the simulation type has no model for
        ' (the free corrosion models are for type 1 only); the case then has no corrosion model.
        Dim model As CorrosionModel = genSimulationModelByType(corrosionCase, simulationType, corrosionType)
        If model IsNot Nothing Then model.listenToPrerequisiteModels()
        Return model
    End Function
    ''' <summary>
    ''' Only FREE_CORPv1 gets a steady-state prototype; every other corrosion type returns Nothing
    ''' with no setup. The case is set before setupParamsDependency, so the dependencies are built
    ''' against that case.
    ''' </summary>
    Public Function makeFreecorpSteadyStateModel(ByVal corrosionCase As AbstractCase, ByVal corrosionType As AbstractCase.CorrosionType) As PointModel
        Dim model As PointModel = Nothing
        Select Case corrosionType
            Case AbstractCase.CorrosionType.FREE_CORPv1
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_FREECORP_STEADY_STATE),  _
                PointModel)
            Case Else
                model = Nothing
        End Select
        If model IsNot Nothing Then
            model.setCorrosionCase(corrosionCase)
            model.setupParamsDependency()
        End If
        Return model
    End Function
    ''' <summary>
    ''' As with the steady-state model, only FREE_CORPv1 yields a model. The setup order is case,
    ''' output options, parameter dependencies, then inputs and outputs, so each step finds the
    ''' state the earlier ones made.
    ''' </summary>
    Public Function makeFreecorpModel(ByVal corrosionCase As AbstractCase, ByVal corrosionType As AbstractCase.CorrosionType) As PointModel
        Dim model As PointModel = Nothing
        Select Case corrosionType
            Case AbstractCase.CorrosionType.FREE_CORPv1
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_FREECORP),  _
                PointModel)
            Case Else
                model = Nothing
        End Select
        If model IsNot Nothing Then
            model.setCorrosionCase(corrosionCase)
            model.buildOutputOptions()
            model.setupParamsDependency()
            model.setInputsAndOutputs()
        End If
        Return model
    End Function
    ''' <summary>
    ''' FREE_CORPv1 and MIC_CORP both take the MODEL_NAME_MULTICORP prototype, and FREE_CORPv2 takes
    ''' MODEL_NAME_TOPCORP. TOP_CORP falls to Case Else, so createModel(cc, ModelType.POINT,
    ''' CorrosionType.TOP_CORP) ends with Nothing.
    ''' </summary>
    Public Function makePointModel(ByVal corrosionCase As AbstractCase, ByVal corrosionType As AbstractCase.CorrosionType) As PointModel
        Dim model As PointModel = Nothing
        Select Case corrosionType
            Case AbstractCase.CorrosionType.FREE_CORPv1
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_MULTICORP),  _
                PointModel)
            Case AbstractCase.CorrosionType.FREE_CORPv2
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_TOPCORP),  _
                PointModel)
            Case AbstractCase.CorrosionType.MIC_CORP
                model = CType(ProtoManager.getProtoManager().getModel(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.MODEL_NAME_MULTICORP),  _
                PointModel)
            Case Else
                model = Nothing
        End Select
        If model IsNot Nothing Then
            model.setCorrosionCase(corrosionCase)
            model.buildOutputOptions()
            ' The localized model registers with the corrosion model the case already holds under
            ' MODEL_TYPE_CORROSION_MODEL. It does not register with the point model built here.
            If CType(model, CorrosionModel).isLocalizedCorrosionPossible() Then
                makeLocalizedCorrosionModel(corrosionCase)
            End If
        End If
        ' A Nothing model comes back unchanged; otherwise the same instance is returned with
        ' allowance inputs hidden.
        Return manageCorrosionAllowance(model)
    End Function
    ''' <summary>
    ''' Builds the localized-corrosion prototype and subscribes it to the case's current corrosion
    ''' model. If the prototype lookup gives Nothing, Nothing is returned. If the case has no
    ''' corrosion model yet, the new model gets the case but listens to nothing.
    ''' </summary>
    Private Function makeLocalizedCorrosionModel(ByVal cc As AbstractCase) As CorrosionModel
        Dim outputCorrosionModel As CorrosionModel = Nothing
        ' The lookup is done before the new model is fetched, so it finds whatever corrosion model
        ' the case held on entry.
        Dim existingCorrosionModel As CorrosionModel = CType(cc.getModel(NameList.MODEL_TYPE_CORROSION_MODEL),  _
                        CorrosionModel)
        outputCorrosionModel = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_LOCALIZED_CORROSION),  _
                CorrosionModel)
        If outputCorrosionModel IsNot Nothing Then
            outputCorrosionModel.setCorrosionCase(cc)
            If existingCorrosionModel IsNot Nothing Then
                existingCorrosionModel.registerListener(outputCorrosionModel)
            End If
        End If
        Return outputCorrosionModel
    End Function
    ''' <summary>
    ''' Hides six parameters and one group title on the given model and returns that same instance.
    ''' Each lookup is checked first, so a model that lacks some of these names is left as it is for
    ''' those names.
    ''' </summary>
    Private Function manageCorrosionAllowance(ByVal model As CorrosionModel) As CorrosionModel
        If model Is Nothing Then
            Return Nothing
        End If
        If model.getParameter(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.INHIBITOR_AVAILABILITY) IsNot Nothing Then
            model.getParameter(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.INHIBITOR_AVAILABILITY).IsVisible = False
        End If
        If model.getParameter(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.TIME_INHIBITOR_IS_ADDED) IsNot Nothing Then
            model.getParameter(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.TIME_INHIBITOR_IS_ADDED).IsVisible = False
        End If
        If model.getParameter(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.INHIBITED_CORROSION_RATE) IsNot Nothing Then
            model.getParameter(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.INHIBITED_CORROSION_RATE).IsVisible = False
        End If
        If model.getParameter(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.LIFE_TIME_OF_LINE) IsNot Nothing Then
            model.getParameter(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.LIFE_TIME_OF_LINE).IsVisible = False
        End If
        If model.getParameter(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.CORROSION_ALLOWANCE) IsNot Nothing Then
            model.getParameter(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.CORROSION_ALLOWANCE).IsVisible = False
        End If
        If model.getParameter(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.OVERALL_CORROSION_RATE) IsNot Nothing Then
            model.getParameter(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.OVERALL_CORROSION_RATE).IsVisible = False
        End If
        ' The group is looked up by the same CORROSION_ALLOWANCE name as the parameter above, and
        ' only its title is hidden.
        If model.getParamGroup(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.CORROSION_ALLOWANCE) IsNot Nothing Then
            model.getParamGroup(Global.edu.obrelia.zalbemex.modeling.globalresources.NameList.CORROSION_ALLOWANCE).TitleVisible = False
        End If
        Return model
    End Function
    ''' <summary>
    ''' Dispatches on the simulation type. The corrosion type is cast to the enum only for the point
    ''' and free-corrosion paths; the batch and line paths ignore it.
    ''' </summary>
    Private Function genSimulationModelByType(ByVal cc As AbstractCase, ByVal simType As Integer, ByVal corrType As Integer) As CorrosionModel
        Dim model As CorrosionModel
        Dim mutliModel As MultiPlexModel = Nothing
        Select Case simType
            Case AbstractCase.ModelType.POINT
                model = makePointModel(cc, CType(corrType, AbstractCase.CorrosionType))
            Case AbstractCase.ModelType.BATCH
                ' The batch model gets registerModelToParams instead of buildOutputOptions, and it
                ' skips manageCorrosionAllowance, so its allowance inputs stay visible.
                mutliModel = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_BATCH_MODEL),  _
                MultiPlexModel)
                mutliModel.setCorrosionCase(cc)
                mutliModel.registerModelToParams()
                model = mutliModel
            Case AbstractCase.ModelType.LINE
                ' The line model builds its output options before the allowance inputs are hidden,
                ' so the hiding applies to the parameters that exist after that build.
                mutliModel = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_LINE_MODEL),  _
                MultiPlexModel)
                mutliModel.setCorrosionCase(cc)
                mutliModel.buildOutputOptions()
                model = manageCorrosionAllowance(mutliModel)
            Case AbstractCase.ModelType.FREE_CORP
                model = makeFreecorpModel(cc, CType(corrType, AbstractCase.CorrosionType))
            Case AbstractCase.ModelType.FREE_CORP_STEADY_STEADY
                model = makeFreecorpSteadyStateModel(cc, CType(corrType, AbstractCase.CorrosionType))
            ' model is never assigned on this branch; a local reference variable starts as Nothing
            ' in Visual Basic, so Nothing is returned.
            Case AbstractCase.ModelType.NONE
                'Do nothing, return nothing
            Case Else
                model = Nothing
        End Select
        Return model
    End Function
End Class
End Namespace
