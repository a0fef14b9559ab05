' Computes gas-oil-water flow by chaining two two-phase models. An oil-water LiquidLiquidFlow is
' built first, and its mixture density, viscosity and velocity become the liquid phase of a
' GasLiquidFlow, which is then fully calculated. The gas-liquid results (hydraulic liquid
' diameter, in-situ liquid velocity, layer or film thickness) are written back into the oil-water
' model before its three-phase wetting calculation. The flow characteristics then come from
' ThreeLayerStratifiedFlow when both models report stratified flow, and otherwise from the
' gas-liquid model. collectOutputValues copies these into this model's parameters, and the plot
' methods delegate to the gas-liquid model.
Imports System.Math
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.util.myXMLFunctions
Imports edu.obrelia.zalbemex.modeling.utils
Imports edu.obrelia.zalbemex.multicorp.report
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.modeling.controller

<System.Serializable()> _
Public Class ThreePhaseFlow
    Inherits AbstractGasFlowModel
    ''' <summary>
    ''' Gas-liquid sub-model, rebuilt on every calculating call; it stays Nothing until then, which
    ''' modelCheck guards against in the plot methods.
    ''' </summary>
    Private mGasWaterModel As GasLiquidFlow
    ''' <summary>
    ''' Oil-water sub-model, built first in calculating; it later receives the gas-liquid diameter,
    ''' layer thickness and velocity for the wetting step.
    ''' </summary>
    Private mWaterOilModel As LiquidLiquidFlow
    Private mThreeLayerStratifiedFlow As ThreeLayerStratifiedFlow
    ''' <summary>
    ''' The three mixture fields are read from the oil-water model and fed by configureGasWaterModel
    ''' into the gas-liquid model's water slots, so they must be set before that call.
    ''' </summary>
    Private mMixtureDensity As Double
    Private mMixtureViscosity As Double
    Private mMixtureVelocity As Double
    ''' <summary>
    ''' Message of the exception thrown by modelCheck when a plot method runs before calculating has
    ''' created the gas-liquid model.
    ''' </summary>
    Private ModelNotCreatedException As String = "WARNING: Can not create the graph for three phase flow before calculation"

    Public Sub New(ByVal cc As AbstractCase)
        MyBase.New(cc)
        mModelName = NameList.MODEL_NAME_THREE_PHASE_FLOW
    End Sub

    ''' <summary>
    ''' Parameterless form used by newClone, which attaches the case afterwards.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mModelName = NameList.MODEL_NAME_THREE_PHASE_FLOW
    End Sub

    Public Overrides Function getFlowType() As Integer
        Return 4
    End Function

    ''' <summary>
    ''' Builds a new LiquidLiquidFlow on a Clone of the current case, with mCorrosionCase reassigned
    ''' to the reference held before cloning. It loads defaults, imports pipe properties, and then
    ''' copies fluid, pipe and velocity inputs from this model.
    ''' </summary>
    Private Sub configureWaterOilModel()

        Dim cc, templateCase As AbstractCase

        templateCase = mCorrosionCase
        cc = mCorrosionCase.Clone()

        mCorrosionCase = templateCase

        mWaterOilModel = New LiquidLiquidFlow(cc)
        ' Defaults are read before any value is copied, so every setValue below overrides the
        ' default it replaces.
        mWaterOilModel.readDefaultValue(CType(DataController.getDefaultXDoc(), XContainer), True)

        Dim pipelineModel As AbstractModel = DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_PIPELINE)
        Dim tempLine As PipeLine
        ' The pipe data comes from the case held by DataController, not from mCorrosionCase; if
        ' the clone is Nothing, the import is skipped and the defaults stay.
        tempLine = CType(pipelineModel.Clone(cc, True), PipeLine)

        If tempLine IsNot Nothing Then
            mWaterOilModel.importParamGroups(tempLine, "Pipe Properties")
        End If

        ' Hard-limit checking is switched off on the sub-model before any values are pushed into
        ' it.
        mWaterOilModel.CheckHardLimit = False

        mWaterOilModel.getParameter(NameList.WATER_PROPERTIES_INPUT).setValue(Me.getParameter(NameList.WATER_PROPERTIES_INPUT).getDoubleValue, False, True, False, False)
        ' The gas properties input is forced to 0 here, because this sub-model only handles the
        ' oil and water phases.
        mWaterOilModel.getParameter(NameList.GAS_PROPERTIES_INPUT).setValue(0, False, True, False, False)
        mWaterOilModel.getParameter(NameList.OIL_DENSITY).setValue(Me.getParameter(NameList.OIL_DENSITY).getDoubleValue, False, True, False, False)
        mWaterOilModel.getParameter(NameList.OIL_VISCOSITY).setValue(Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue, False, True, False, False)

        mWaterOilModel.getParameter(NameList.WATER_DENSITY).setValue(Me.getParameter(NameList.WATER_DENSITY).getDoubleValue, False, True, False, False)
        mWaterOilModel.getParameter(NameList.WATER_VISCOSITY).setValue(Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue, False, True, False, False)

        mWaterOilModel.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).setValue(Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue, False, True, False, False)
        mWaterOilModel.getParameter(NameList.CONTACT_ANGLE).setValue(Me.getParameter(NameList.CONTACT_ANGLE).getDoubleValue, False, True, False, False)

        mWaterOilModel.getParameter(NameList.SECTION_INCLINATION).setValue(Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue, False, True, False, False)
        mWaterOilModel.getParameter(NameList.PIPE_ROUGHNESS).setValue(Me.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue, False, True, False, False)

        mWaterOilModel.getParameter(NameList.VELOCITY_INPUT_TYPE).setValue(Me.getParameter(NameList.VELOCITY_INPUT_TYPE).getDoubleValue, False, True, False, False)
        mWaterOilModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue, False, True, False, False)
        mWaterOilModel.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue(Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue, False, True, False, False)


        ' Mixture velocity and water cut are set last, with flag arguments that differ from the
        ' earlier inputs; calculating later overwrites the mixture velocity with the gas-liquid
        ' liquid velocity.
        mWaterOilModel.getParameter(NameList.MIXTURE_VELOCITY).setValue(Me.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue, False, False, False, False)
        mWaterOilModel.getParameter(NameList.WATER_CUT).setValue(Me.getParameter(NameList.WATER_CUT).getDoubleValue, True, True, False, False)

    End Sub

    ''' <summary>
    ''' Same construction pattern as configureWaterOilModel, but the water parameters receive the
    ''' oil-water mixture values, so the gas-liquid model treats the whole oil-water mixture as its
    ''' liquid. Call it only after calculating has filled the mixture fields.
    ''' </summary>
    Private Sub configureGasWaterModel()

        Dim cc, templateCase As AbstractCase

        Trace.WriteLine("Calculation of gas-water model in three-phase flow is started.", TraceEventType.Start.ToString)

        templateCase = mCorrosionCase
        cc = CType(mCorrosionCase.Clone, AbstractCase)
        mCorrosionCase = templateCase
        mGasWaterModel = New GasLiquidFlow(cc)
        mGasWaterModel.readDefaultValue(CType(DataController.getDefaultXDoc, XContainer), True)

        Dim pipelineModel As AbstractModel = DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_PIPELINE)
        Dim tempLine As PipeLine
        tempLine = CType(pipelineModel.Clone(cc, True), PipeLine)

        If tempLine IsNot Nothing Then
            mGasWaterModel.importParamGroups(tempLine, "Pipe Properties")
        End If

        mGasWaterModel.CheckHardLimit = False

        mGasWaterModel.getParameter(NameList.WATER_PROPERTIES_INPUT).setValue(0, False, True, False, False)
        ' For example, a mixture density of 900 from the oil-water model makes the gas-liquid
        ' model run with a water density of 900.
        mGasWaterModel.getParameter(NameList.WATER_DENSITY).setValue(mMixtureDensity, False, True, False, False)
        mGasWaterModel.getParameter(NameList.WATER_VISCOSITY).setValue(mMixtureViscosity, False, True, False, False)

        mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(mMixtureVelocity, False, True, False, False)

        ' Input-type selectors are copied as integers, while the physical quantities below are
        ' copied as doubles.
        mGasWaterModel.getParameter(NameList.GAS_PROPERTIES_INPUT).setValue(Me.getParameter(NameList.GAS_PROPERTIES_INPUT).getIntegerValue, False, True, False, False)
        mGasWaterModel.getParameter(NameList.VELOCITY_INPUT_TYPE).setValue(Me.getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue, False, True, False, False)
        mGasWaterModel.getParameter(NameList.GAS_DENSITY).setValue(Me.getParameter(NameList.GAS_DENSITY).getDoubleValue, False, True, False, False)
        mGasWaterModel.getParameter(NameList.GAS_VISCOSITY).setValue(Me.getParameter(NameList.GAS_VISCOSITY).getDoubleValue, False, True, False, False)
        mGasWaterModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).setValue(Me.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue, False, True, False, False)
        ' The full section diameter goes to the gas-liquid model; the oil-water model instead
        ' receives the hydraulic liquid diameter after the gas-liquid solution.
        mGasWaterModel.getParameter(NameList.SECTION_DIAMETER).setValue(Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue, False, True, False, False)
        mGasWaterModel.getParameter(NameList.SECTION_INCLINATION).setValue(Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue, False, True, False, False)
        mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).setValue(Me.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue, False, True, False, False)
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue, False, True, False, False)
    End Sub

    ''' <summary>
    ''' The order matters: configure oil-water, read its mixture properties, configure and calculate
    ''' gas-liquid, push the gas-liquid results into oil-water, run wetting, then pick the flow
    ''' characteristics.
    ''' </summary>
    Public Overrides Sub calculating()
        MyBase.calculating()

        Dim wDiam, wFlowDepth, gasVelocity As Double
        Dim flowPattern_Gas_Liquid, flowPattern_Liquid_Liquid As String
        Dim msg As String
        Trace.WriteLine("Calculation of oil-water model in three-phase flow is started.", TraceEventType.Start.ToString)
        configureWaterOilModel()

        ' These getters are read right after configuration, so they reflect the inputs copied from
        ' this model before any gas-liquid result exists.
        mMixtureDensity = mWaterOilModel.getMixtureDensity

        mMixtureViscosity = mWaterOilModel.getMixtureViscosity

        mMixtureVelocity = mWaterOilModel.getMixtureVelocity

        ' The mixture density is stored on this model as a result value.
        Me.getParameter(NameList.MIXTURE_DENSITY).setValue(mMixtureDensity, False, False, False, False)

        configureGasWaterModel()

        ' Only the gas-liquid model runs a full doCalculation; the oil-water model is used
        ' afterwards only through calThreePhaseWetting.
        mGasWaterModel.doCalculation()

        wDiam = mGasWaterModel.getFlowCharacteristics.getHydraulicLiqDiameter()
        ' The oil-water model's section diameter becomes the hydraulic diameter of the liquid
        ' region, so the wetting step works on the liquid under the gas rather than on the full
        ' pipe.
        mWaterOilModel.getParameter(NameList.SECTION_DIAMETER).setValue(wDiam, False, False, False, True)

        ' Despite its name, gasVelocity holds the in-situ liquid velocity of the gas-liquid
        ' solution.
        gasVelocity = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocity()

        wFlowDepth = mGasWaterModel.getFlowCharacteristics.getLiquidLayerThickness()
        flowPattern_Gas_Liquid = mGasWaterModel.getFlowPattern
        ' For intermittent gas-liquid flow, the liquid film thickness is used as the water layer
        ' thickness; every other pattern uses the liquid layer thickness.
        If flowPattern_Gas_Liquid.Equals(NameList.FLOW_PATTERN_INTERMITTENT) = True Then
            mWaterOilModel.getParameter(NameList.WATER_LAYER_THICKNESS).setValue(mGasWaterModel.getFlowCharacteristics.getLiquidFilmThickness, True, True, False, False)
        Else
            mWaterOilModel.getParameter(NameList.WATER_LAYER_THICKNESS).setValue(wFlowDepth, True, True, False, False)
        End If

        ' Abs makes the velocity nonnegative, so an in-situ liquid velocity of -0.8 is passed as
        ' 0.8.
        mWaterOilModel.getParameter(NameList.MIXTURE_VELOCITY).setValue(Abs(gasVelocity), True, False, False, False)

        Trace.WriteLine("Calculation of wetting model in three-phase flow is starting", TraceEventType.Start.ToString)

        ' Wetting uses the diameter, layer thickness and velocity set just above; the oil-water
        ' flow pattern is read only after this step.
        mWaterOilModel.calThreePhaseWetting()

        flowPattern_Liquid_Liquid = mWaterOilModel.getFlowPattern

        ' The three-layer model is chosen only when the gas-liquid pattern is stratified wavy or
        ' stratified smooth and the oil-water pattern is stratified. Any other pairing, such as
        ' intermittent with stratified, reuses the gas-liquid characteristics. And/Or evaluate
        ' every Equals call.
        If (flowPattern_Gas_Liquid.Equals(NameList.FLOW_PATTERN_STRATIFIED_WAVY) And flowPattern_Liquid_Liquid.Equals(NameList.FLOW_PATTERN_STRATIFIED)) Or _
             (flowPattern_Gas_Liquid.Equals(NameList.FLOW_PATTERN_STRATIFIED_SMOOTH) And flowPattern_Liquid_Liquid.Equals(NameList.FLOW_PATTERN_STRATIFIED)) Then
            Dim wTempDouble As Double
            Trace.WriteLine("Calculation of three layer stratified is started.")
            Me.getParameter(NameList.FLOW_PATTERN).setValue(mGasWaterModel.getFlowPattern, True, True, False, False)
            mFlowCharacteristics = New ThreeLayerStratifiedFlow(Me, CType(mCorrosionCase.getCurrentSection(), PipeSection))
            ' The section diameter is read after the three-layer object is built and written back
            ' after flowModel is assigned, so the parameter ends with the value it had before that
            ' assignment.
            wTempDouble = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
            mFlowCharacteristics.flowModel = Me
            Trace.WriteLine("Calculation of three layer stratified is done.")
            Me.getParameter(NameList.SECTION_DIAMETER).setValue(wTempDouble, False, True, False, False)
        Else
            ' The gas-liquid model's characteristics object is reused, and its flowModel now
            ' points at this model instead of the gas-liquid one.
            mFlowCharacteristics = mGasWaterModel.getFlowCharacteristics
            mFlowCharacteristics.flowModel = Me
        End If

        ' afterCalculation is called explicitly at the end of calculating.
        afterCalculation()

        Trace.WriteLine("Calculation of oil-water and gas-water models in three-phase flow are done.", TraceEventType.Stop.ToString)
        msg = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, DisplayName)
        Trace.WriteLine(msg, TraceEventType.Stop.ToString)
        Trace.WriteLine(msg, TraceEventType.Information.ToString)

    End Sub

    Public Overrides Sub afterCalculation()
        MyBase.afterCalculation()
        Trace.WriteLine("Calculation of gas-oil-water is done.", TraceEventType.Stop.ToString)
    End Sub

    ''' <summary>
    ''' Flow pattern comes from the gas-liquid model and wetting phase from the oil-water model.
    ''' With no flow characteristics, only these two outputs are written.
    ''' </summary>
    Protected Overrides Sub collectOutputValues()

        getParameter(NameList.FLOW_PATTERN).setValue(mGasWaterModel.getFlowPattern, True, True, False, False)

        getParameter(NameList.WETTING_PHASE).setValue(mWaterOilModel.getParameter(NameList.WETTING_PHASE).getStringValue, True, True, False, False)

        If mFlowCharacteristics IsNot Nothing Then

            ' Under water wetting, the water layer thickness is the liquid layer thickness.
            ' Otherwise the water-layer outputs are set to NaN and only the liquid, gas, holdup,
            ' slug, entrainment and pressure values are filled.
            If Me.getParameter(NameList.WETTING_PHASE).getStringValue.Equals(NameList.PHASE_WETTING_WATERWETTING) Then
                getParameter(NameList.WATER_LAYER_THICKNESS).setValue(mFlowCharacteristics.getLiquidLayerThickness(), True, True, False, False)
                getParameter(NameList.LIQUID_LAYER_VELOCITY).setValue(mFlowCharacteristics.getInSituLiquidVelocity(), True, True, False, False)
                getParameter(NameList.GAS_LAYER_VELOCITY).setValue(mFlowCharacteristics.getInSituGasVelocity(), True, True, False, False)
                getParameter(NameList.LIQUID_HOLDUP).setValue(mFlowCharacteristics.getLiquidHoldUp(), True, True, False, False)
                getParameter(NameList.WSS_IN_LIQUID_LAYER).setValue(mFlowCharacteristics.getWallLiquidShearStress(), True, True, False, False)
                getParameter(NameList.SLUG_FREQUENCY).setValue(mFlowCharacteristics.getSlugFrequency, True, True, False, False)
                getParameter(NameList.ENTRAINMENT_FRACTION).setValue(mFlowCharacteristics.getEntrainmentFraction, True, True, False, False)
                getParameter(NameList.HYDRAULIC_LIQUID_DIAMETER).setValue(mFlowCharacteristics.getHydraulicLiqDiameter(), True, True, False, False)
                getParameter(NameList.PRESSURE_DROP).setValue(mFlowCharacteristics.getTotalPressureDrop, True, True, False, False)
                getParameter(NameList.PRESSURE_GRADIENT).setValue(mFlowCharacteristics.getTotalPressureDrop, True, True, False, False)
            Else
                getParameter(NameList.WATER_LAYER_THICKNESS).setValue(Double.NaN, True, True, False, False)
                getParameter(NameList.WATER_LAYER_VELOCITY).setValue(Double.NaN, True, True, False, False)
                getParameter(NameList.WSS_IN_WATER_LAYER).setValue(Double.NaN, True, True, False, False)
                getParameter(NameList.LIQUID_LAYER_VELOCITY).setValue(mFlowCharacteristics.getInSituLiquidVelocity(), True, True, False, False)
                getParameter(NameList.GAS_LAYER_VELOCITY).setValue(mFlowCharacteristics.getInSituGasVelocity(), True, True, False, False)
                getParameter(NameList.LIQUID_HOLDUP).setValue(mFlowCharacteristics.getLiquidHoldUp(), True, True, False, False)
                getParameter(NameList.WSS_IN_LIQUID_LAYER).setValue(mFlowCharacteristics.getWallLiquidShearStress(), True, True, False, False)
                getParameter(NameList.SLUG_FREQUENCY).setValue(mFlowCharacteristics.getSlugFrequency(), True, True, False, False)
                getParameter(NameList.ENTRAINMENT_FRACTION).setValue(mFlowCharacteristics.getEntrainmentFraction(), True, True, False, False)
                ' Only this branch checks that the hydraulic liquid diameter parameter exists
                ' before writing it.
                If getParameter(NameList.HYDRAULIC_LIQUID_DIAMETER) IsNot Nothing Then
                    getParameter(NameList.HYDRAULIC_LIQUID_DIAMETER).setValue(mFlowCharacteristics.getHydraulicLiqDiameter(), True, True, False, False)
                End If

                getParameter(NameList.PRESSURE_DROP).setValue(mFlowCharacteristics.getTotalPressureDrop, True, True, False, False)
                getParameter(NameList.PRESSURE_GRADIENT).setValue(mFlowCharacteristics.getTotalPressureDrop, True, True, False, False)
            End If

        End If
    End Sub

    ''' <summary>
    ''' A velocity input type of 1 reads the water cut directly, and 0 derives it as vw/(vo+vw); for
    ''' example, vw 0.3 and vo 0.7 give 0.3. Any other type returns 0, and both velocities at zero
    ''' give NaN from the Double division.
    ''' </summary>
    Public Overrides Function getWaterCut() As Double
        Dim wWaterCut As Double

        Select Case getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue
            Case 1
                wWaterCut = getParameter(NameList.WATER_CUT).getDoubleValue
            Case 0
                Dim vw, vo As Double
                vw = getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
                vo = getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue
                wWaterCut = vw / (vo + vw)
        End Select

        Return wWaterCut
    End Function

    ''' <summary>
    ''' Returns the stored output parameter, so the value reflects the last collectOutputValues run.
    ''' </summary>
    Public Overrides Function getWallShearStress() As Double
        Return getParameter(NameList.WSS_IN_LIQUID_LAYER).getDoubleValue
    End Function

    ''' <summary>
    ''' Returns this model's superficial water velocity input, not the in-situ water layer velocity.
    ''' </summary>
    Public Overrides Function getWaterLayerVelocityParam() As Parameter
        Return CType(getParameter(NameList.SUPERFICIAL_WATER_VELOCITY), Parameter)
    End Function

    Private Function getCpMixture() As Double
        Trace.Write("WARNING: Need to implement getCpMixture in ThreePhaseFlow (Jordan), done in line model")
        Return Double.NaN
    End Function
    ''' <summary>
    ''' Plot data comes entirely from the gas-liquid model; modelCheck throws if calculating has not
    ''' yet created it.
    ''' </summary>
    Public Overrides Function getPlotSeries() As System.Collections.ArrayList
        modelCheck(mGasWaterModel)
        Return mGasWaterModel.getPlotSeries
    End Function

    Public Overrides Function getPlotName() As String
        Return "Three Phase " & NameList.FLOW_REGIME_MAP
    End Function

    Public Overrides Function getPlotXAxisName() As String
        modelCheck(mGasWaterModel)
        Return Nothing
    End Function

    Public Overrides Function getPlotYAxisName() As String
        modelCheck(mGasWaterModel)
        ' Fixed axis label; modelCheck still throws before any calculation.
        Return "Superficial Liquid Velocity / (m/s)"
    End Function

    Public Overrides Function getPlotXAxisParam() As AbstractParameter
        modelCheck(mGasWaterModel)
        Return mGasWaterModel.getPlotXAxisParam
    End Function

    Public Overrides Function getPlotYAxisParam() As AbstractParameter
        modelCheck(mGasWaterModel)
        Return mGasWaterModel.getPlotYAxisParam
    End Function
    ''' <summary>
    ''' Both sub-model accessors return Nothing until calculating has run, and after it they return
    ''' the instances from the latest run.
    ''' </summary>
    Public Function getGasLiquidModel() As GasLiquidFlow
        Return mGasWaterModel
    End Function
    Public Function getLiquidLiquidModel() As LiquidLiquidFlow
        Return mWaterOilModel
    End Function
    ''' <summary>
    ''' Throws a general Exception carrying ModelNotCreatedException when the given sub-model is
    ''' Nothing.
    ''' </summary>
    Private Sub modelCheck(ByVal m As AbstractModel)
        If m Is Nothing Then
            Throw New Exception(ModelNotCreatedException)
        End If
    End Sub

    Public Overrides Function getParamValue(ByVal paraName As String) As Object


        Dim para As Parameter = CType(mGasWaterModel.getParameter(paraName), Parameter)
        If para Is Nothing Then
            para = CType(mWaterOilModel.getParameter(paraName), Parameter)
        End If

        ' The returned value comes from the base class lookup on this model's own parameters.
        Return MyBase.getParamValue(paraName)
    End Function

    Public Overrides Function getDescId() As String
        Return NameList.THREE_PHASE_FLOW_DESC
    End Function
    ''' <summary>
    ''' Creates an empty instance bound to the parent case when one is given, otherwise to this
    ''' model's case. The sub-models and results are not carried over and are rebuilt on the next
    ''' calculating call.
    ''' </summary>
    Public Overrides Function newClone(ByRef parent As edu.obrelia.zalbemex.modeling.basemodel.AbstractModel) As edu.obrelia.zalbemex.modeling.basemodel.AbstractModel
        Dim clone As ThreePhaseFlow = New ThreePhaseFlow()
        If parent Is Nothing Then
            clone.setCorrosionCase(Me.getCorrosionCase)
        Else
            clone.setCorrosionCase(parent)
        End If
        Return clone
    End Function
End Class
