Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.prototype
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources

Namespace multicorp.factory
''' <summary>
''' The factory of building <see cref="FlowModel"/> for the MultiCorp Application
''' </summary>
''' <remarks>This class is depended from <see cref="AbstractModelFactory"/> that is a generic model factory</remarks>
Public NotInheritable Class FlowFactory
    Inherits AbstractModelFactory
    ''' <summary>
    ''' Shared instance, created on the first call to getFlowFactory and reused after.
    ''' </summary>
    Shared s_FlowFactory As FlowFactory
    ''' <summary>Returns an instance of this class. This is intended to work with design pattern of "singleton"</summary>
    ''' <example>Invoking this function is cached on client</example>
    ''' 	<code>
    ''' 	Dim flowFactory As FlowFactory = FlowFactory.getFlowFactory
    ''' 	</code>
    Public Shared Function getFlowFactory() As FlowFactory
        If s_FlowFactory Is Nothing Then
            s_FlowFactory = New FlowFactory
        End If
        Return s_FlowFactory
    End Function
    ''' <summary>
    ''' Creating a <see cref="FlowModel"/> based on the flow type and corrosion case
    ''' </summary>
    ''' <param name="corrosionCase">The corrosion case that is pointed to this model</param>
    ''' <param name="flowType">The Flow Type can be invoked in {@code AbstractCase.FlowTypeEnum} </param>
    ''' <remarks>
    ''' The list of variables of FlowTypeEnum is here:
    ''' 	'''''<enumList name="FlowTypeEnum">
    ''' 		'''''	<enum index="0" name="NONE" />
    ''' 		'''''	<enum index="1" name="Free Flow" />
    ''' 		'''''	<enum index="2" name="Liquid-Liquid Flow" />
    ''' 		'''''	<enum index="3" name="Gas-Liquid Flow" />
    ''' 		'''''	<enum index="4" name="Three Phase Water Flow" />
    ''' 		'''''	<enum index="5" name="Water-Oil Wall Wetting Flow" />
    ''' 		'''''	<enum index="6" name="Three Phase Wall Wetting Flow" />
    ''' 		'''''	<enum index="7" name="Dense CO2 Wall Wetting Flow" />
    ''' 		'''''	<enum index="8" name="Wall Wetting Flow" />
    ''' 	'''''</enumList>
    ''' </remarks>
    ''' 	<example>
    ''' 	How to invoke this function
    ''' 	<code>
    ''' 	Dim model As FlowModel = FlowFactory.CreateModel(cc, _DynamicRef.getFlowType())
    ''' 	</code>
    ''' </example>
    Public Function createModel(ByVal corrosionCase As AbstractCase, ByVal flowType As Integer) As FlowModel
        ' flowType must map to a prototype below. NONE or an unknown value gives Nothing, which is
        ' returned as is.
        Dim model As FlowModel = genFlowModelByType(flowType)
        If model Is Nothing Then
            Return Nothing
        End If
        ' The case is linked before listenToPrerequisiteModels, the same order as in the other
        ' factories.
        model.setCorrosionCase(corrosionCase)
        model.listenToPrerequisiteModels()
        Return model
    End Function
    ''' <summary>
    ''' Maps a FlowTypeEnum value to its prototype name. Returns Nothing for NONE and for any value
    ''' not listed.
    ''' </summary>
    Private Function genFlowModelByType(ByVal flowType As Integer) As FlowModel
        Dim model As FlowModel
        Select Case flowType
            Case AbstractCase.FlowTypeEnum.NONE
                model = Nothing
            Case AbstractCase.FlowTypeEnum.Free_Flow
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_FREE_FLOW_MODEL),FlowModel)
            Case AbstractCase.FlowTypeEnum.Liquid_Liquid_flow
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_LIQUID_LIQUID_MODEL),FlowModel)
            Case AbstractCase.FlowTypeEnum.Gas_Liquid_Flow
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_GAS_LIQUID_MODEL),FlowModel)
            Case AbstractCase.FlowTypeEnum.Three_Phase_Water_Flow
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_THREE_PHASE_FLOW),FlowModel)
            Case AbstractCase.FlowTypeEnum.OilWaterWWflow
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_OIL_WATER_WW_FLOW),FlowModel)
            ' OilWaterWWflow and OilWaterWWflowPRCI are separate cases, each with its own
            ' prototype.
            Case AbstractCase.FlowTypeEnum.OilWaterWWflowPRCI
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_OIL_WATER_WW_PRCI),FlowModel)
            Case AbstractCase.FlowTypeEnum.ThreePhaseWWflow
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_THREE_PHASE_WW_FLOW),FlowModel)
            Case AbstractCase.FlowTypeEnum.WetCO2flow
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_WET_CO2_FLOW),FlowModel)
            ' WallWettingFmg has no prototype of its own. It loads the free flow prototype, the
            ' same one as Free_Flow.
            Case AbstractCase.FlowTypeEnum.WallWettingFmg
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_FREE_FLOW_MODEL),FlowModel)
            Case AbstractCase.FlowTypeEnum.ThreePhase_Wall_Wetting
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_THREE_PHASE_WW_SHELL_FLOW),FlowModel)
            Case AbstractCase.FlowTypeEnum.SaturatedProppantPackFlow
                model = CType(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_THREE_PHASE_SHALE_FLOW),FlowModel)
            Case Else
                model = Nothing
        End Select
        Return model
    End Function
End Class
End Namespace
