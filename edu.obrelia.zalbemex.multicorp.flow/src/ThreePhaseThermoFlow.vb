' Couples a flow calculation to the fluid properties of a thermodynamic composition model. When
' that model changes, its phase densities, viscosities and flow rates are copied in, and pipe
' geometry for the selected point is pulled from the well's points table. Velocities and flow
' rates are then derived from those values. At calculation time the number of phases with a
' positive flow rate picks one of four sub-models: single-phase, gas-liquid, oil-water or
' three-phase. Each sub-model is built on a cloned case, fed this model's values and run, and its
' outputs are copied back. The chosen sub-model is kept in selectedModel, which getFlowType and
' getWallShearStress read, and results are exposed as a tree of flow rates, superficial velocities
' and flow outputs.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.helper
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.multicorp.postprocessing
Imports edu.obrelia.zalbemex.multicorp.thermo
Imports edu.obrelia.zalbemex.multicorp.thermo.comp
Imports edu.obrelia.zalbemex.multicorp.thermo.phase

<Serializable()>
Public Class ThreePhaseThermoFlow
    Inherits AbstractGasFlowModel
    Implements modeling.observer.GeometryPointsTableListener, postprocessing.IResultsModel


#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42353 ' Function 'GetFlowType' is declared as 'As Integer', but not all code paths return a value
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    Public Enum PointType
        Imported
        UserDefined
    End Enum


    ''' <summary>
    ''' Most recently created sub-model of each kind; each do*Calc method replaces its own field
    ''' with a fresh instance on every calculation, so nothing carries over between runs.
    ''' </summary>
    Private mSinglePhaseModel As SinglePhaseFlow
    Private mGasLiquidModel As GasLiquidFlow
    Private mLiquidLiquidModel As OilWaterWWPRCI
    Private mThreePhaseModel As ThreePhaseFlow


    Private mThermoFlowOutput As String = "Thermo Flow Output"
    ''' <summary>
    ''' Sub-model picked by the last run of calculating; it stays Nothing until one of the do*Calc
    ''' methods has set it, and getFlowType and getWallShearStress both dereference it.
    ''' </summary>
    Private selectedModel As FlowModel

    Public Property ThermoModel As ThermoModel
    Public Property CompModel As ChemistryModel

    Public Sub New()
        mModelName = NameList.MODEL_NAME_THERMO_FLOW
    End Sub

    ''' <summary>
    ''' Any change to the geometry points table reruns autoCalculate, so the diameter, inclination
    ''' and area of the selected point are imported again.
    ''' </summary>
    Sub onGeometryPointsTableChange() Implements modeling.observer.GeometryPointsTableListener.onGeometryPointsTableChange
        autoCalculate()
    End Sub

    ''' <summary>
    ''' Reacts only to the thermo composition model and only once preprocessing is done; the
    ''' dictionary maps each source output name to the parameter name it fills in this model.
    ''' </summary>
    Public Overrides Sub onModelStateChanged(ByVal sender As AbstractModel)
        MyBase.onModelStateChanged(sender)
        If sender.ModelName = NameList.MODEL_NAME_THERMOCOMPOSITION And arePreprocsDone() Then
            Dim chemModel As ChemistryModel = CType(sender, ChemistryModel)

            getParameter(NameList.INPUT_TYPE).setValue(1)

            Dim Params As Dictionary(Of String, String) = New Dictionary(Of String, String) From {
                    {ThermoModel.WATER_VOL_FR_Output, NameList.WATER_FLOW_RATE},
                    {ThermoModel.WATER_DENS_Output, NameList.WATER_DENSITY},
                    {ThermoModel.WATER_VISC_Output, NameList.WATER_VISCOSITY},
                    {ThermoModel.OIL_DENS_Output, NameList.OIL_DENSITY},
                    {ThermoModel.OIL_VISC_Output, NameList.OIL_VISCOSITY},
                    {ThermoModel.OIL_VOL_FR_Output, NameList.OIL_FLOW_RATE},
                    {ThermoModel.GAS_DENS_Std_Output, NameList.GAS_DENSITY},
                    {ThermoModel.GAS_VISC_Std_Output, NameList.GAS_VISCOSITY},
                    {ThermoModel.GAS_MW_Output, NameList.GAS_MW},
                    {ThermoModel.Total_Dissolved_Solitds_Output, NameList.TOTAL_DISSOLVED_SOLIDS}}

            For Each pair As KeyValuePair(Of String, String) In Params
                Dim value As Double = chemModel.getParameter(pair.Key).getDoubleValue()
                ' Rates above zero but below 1E-10 are zeroed because calculating counts a phase
                ' as present whenever its rate is above zero; a residual such as 1E-14 would
                ' otherwise add a phase and switch the sub-model.
                If pair.Key.Contains("Flow Rate") AndAlso value < 1E-10 Then
                    value = 0
                End If
                getParameter(pair.Value).setValue(value)
            Next

            ' Gas density at standard conditions from the ideal gas law: Pstd divided by Rgas
            ' times Tstd, multiplied by the gas molecular weight.
            Dim stdGasDensity As Double = ThermoModel.Pstd / (ThermoModel.Rgas * ThermoModel.Tstd) * chemModel.getParameter(NameList.GAS_MW).getDoubleValue()
            Dim actualDensity As Double = chemModel.getParameter(NameList.GAS_DENSITY).getDoubleValue()
            Dim actualQvol As Double = chemModel.getParameter(NameList.GAS_VOL_FLOW_RATE).getDoubleValue()
            ' Actual volumetric rate times actual density gives a mass rate, and dividing by the
            ' standard density turns it into a standard volumetric rate; for example 2 × 50 / 0.8
            ' = 125. The gas rate is set only here, not through the dictionary above.
            getParameter(NameList.GAS_FLOW_RATE).setValue(actualQvol * actualDensity / stdGasDensity)

            ' Recomputes geometry and velocities at once so the derived values match the
            ' properties just copied.
            autoCalculate()
        End If
    End Sub

    ''' <summary>
    ''' Throws unless the chemistry model is the thermo composition model. Pipe properties are
    ''' marked as not output when they come from geometry, since autoCalculate fills them from the
    ''' well table, and as inputs otherwise so the user types them. The phase properties and rates
    ''' below are outputs because they are copied or derived rather than entered.
    ''' </summary>
    Public Overrides Sub setInputsAndOutputs()
        Dim chemModel As ChemistryModel = mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL)
        If chemModel IsNot Nothing Then
            If chemModel.ModelName <> NameList.MODEL_NAME_THERMOCOMPOSITION Then
                Throw New Exception($"The thermo flow model is not compatible with the chemistry model {chemModel.ModelName}")
            End If

            'as chemistry model is thermocomp
            '--> geometry dependency managed in this class by importing geometry data from well model if
            ' generated by thermocomp. User input geometry values if generated via user defined input (no geometry needed)
            If chemModel.getParameter(NameList.IMPORT_SOURCE).getStringValue = NameList.IMPORT_SOURCE_GEOMETRY Then
                For Each param As AbstractParameter In getParamGroup("Pipe Properties").getAllParameters
                    param.setAsOutput(False)
                Next
            Else
                If getParamGroup("Pipe Properties") IsNot Nothing Then
                    For Each param As AbstractParameter In getParamGroup("Pipe Properties").getAllParameters
                        param.setAsInput()
                    Next
                End If
            End If
        End If
        ' These two selectors are the only flags here that are cleared from output; every other
        ' parameter listed below is marked as output.
        getParameter(NameList.INPUT_TYPE).setAsOutput(False)
        getParameter(NameList.VELOCITY_INPUT_TYPE).setAsOutput(False)
        getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setAsOutput()
        getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setAsOutput()
        getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setAsOutput()
        getParameter(NameList.WATER_CUT).setAsOutput()
        getParameter(NameList.MIXTURE_VELOCITY).setAsOutput()
        getParameter(NameList.WATER_FLOW_RATE).setAsOutput()
        getParameter(NameList.OIL_FLOW_RATE).setAsOutput()
        getParameter(NameList.GAS_FLOW_RATE).setAsOutput()
        getParameter(NameList.MIXTURE_FLOW_RATE).setAsOutput()
        getParameter(NameList.GAS_DENSITY).setAsOutput()
        getParameter(NameList.GAS_VISCOSITY).setAsOutput()
        getParameter(NameList.OIL_DENSITY).setAsOutput()
        getParameter(NameList.OIL_VISCOSITY).setAsOutput()
        getParameter(NameList.WATER_DENSITY).setAsOutput()
        getParameter(NameList.WATER_VISCOSITY).setAsOutput()
    End Sub

    ''' <summary>
    ''' Order matters: flags are refreshed first, then geometry is imported, then the base class
    ''' derives velocities and flow rates from the values just set. The last step is skipped
    ''' entirely when no chemistry model exists.
    ''' </summary>
    Public Overrides Sub autoCalculate()
        Me.setInputsAndOutputs()
        Dim chemModel As ChemistryModel = mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL)

        'Import diameter, cross section area and angle from geometry
        If chemModel IsNot Nothing Then
            If chemModel.getParameter(NameList.IMPORT_SOURCE).getStringValue = NameList.IMPORT_SOURCE_GEOMETRY Then
                Dim PointSel As String = chemModel.getParameter(NameList.SELECTED_POINT).getStringValue()

                If PointSel <> NameList.NO_POINTS_AVAILABLE Then
                    ' Point number from the selection label: the text before the first colon, then
                    ' its second space-separated word; for example "Point 12: …" gives "Point 12",
                    ' then 12.
                    Dim point As Integer = CInt(PointSel.Split(":")(0).Split(" ")(1))
                    Dim PointsTable As ExtendedDataTable = CType(mCorrosionCase.getModel(NameList.MODEL_TYPE_WELL), Well).PointsTable
                    Dim row As DataRow
                    ' Takes the first row whose Point column equals that number; with no match the
                    ' current pipe values are left as they were.
                    row = PointsTable.Select($"Point = {point}").FirstOrDefault
                    If row IsNot Nothing Then
                        getParameter(NameList.SECTION_DIAMETER).setValue(row(NameList.HYDRAULIC_DIAMETER))
                        getParameter(NameList.SECTION_INCLINATION).setValue(row(NameList.FLOW_INCLINATION))
                        ' Roughness is a fixed value here, not read from the points table.
                        getParameter(NameList.PIPE_ROUGHNESS).setValue(0.00002)
                        getParameter(NameList.CROSS_SECTIONAL_AREA).setValue(row(NameList.CROSS_SECTIONAL_AREA))
                    End If
                End If
            End If
            ' Runs whether the pipe values came from geometry or were typed in, as long as a
            ' chemistry model exists.
            Call MyBase.calcVelAndFlowRate()
        End If
    End Sub

    ''' <summary>
    ''' Gas molecular weight comes from the chemistry model; the fixed value is returned only when
    ''' there is none.
    ''' </summary>
    Public Overrides Function getMixedMolecularWeight() As Double
        Dim chemModel As ChemistryModel = mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL)

        If chemModel IsNot Nothing Then
            Return chemModel.getParameter(NameList.GAS_MW).getDoubleValue()
        Else
            Return 16.043
        End If
    End Function

    ''' <summary>
    ''' Delegates to whichever sub-model the last calculation chose.
    ''' </summary>
    Public Overrides Function getFlowType() As Integer
        getFlowType = selectedModel.getFlowType()
    End Function

    ''' <summary>
    ''' Validates the chemistry model, runs the base calculation, counts flowing phases, dispatches
    ''' to one sub-model calculation, then finishes with afterCalculation.
    ''' </summary>
    Public Overrides Sub calculating()

        ' The chemistry model is looked up once and cached in CompModel; later calls reuse it.
        If CompModel Is Nothing Then
            CompModel = TryCast(mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL), ChemistryModel)
        End If


        ' A missing or non-thermo chemistry model is logged with its name, which may be empty when
        ' there is no model, and the calculation aborts with an exception.
        If CompModel Is Nothing OrElse CompModel.ModelName <> NameList.MODEL_NAME_THERMOCOMPOSITION Then
            Trace.WriteLine($"Chemistry model with name {CompModel?.ModelName} is invalid for the ThermoFlow model.", TraceEventType.Error.ToString())
            Throw New Exception
        End If

        'the names are defined by the thermo class. 
        MyBase.calculating()
        Dim doWaterFlow As Boolean = getParameter(NameList.WATER_FLOW_RATE).getDoubleValue > 0
        Dim doGasFlow As Boolean = getParameter(NameList.GAS_FLOW_RATE).getDoubleValue > 0
        Dim doOilFlow As Boolean = getParameter(NameList.OIL_FLOW_RATE).getDoubleValue > 0
        Dim numPhases As Integer = 0

        ' A phase counts when its rate is above zero; for example water 5, oil 2 and gas 0 gives
        ' two phases.
        For Each tmp As Boolean In {doWaterFlow, doOilFlow, doGasFlow}
            If tmp Then
                numPhases += 1
            End If
        Next

        Dim doSinglePhase As Boolean = True
        If doSinglePhase Or doWaterFlow Then
            ' One phase uses single-phase flow. Two phases use gas-liquid when gas is one of them,
            ' otherwise oil-water; for example water 5, gas 3, oil 0 goes to gas-liquid, while
            ' water 5, oil 2 goes to oil-water. Three phases use three-phase flow. With none,
            ' every parameter in the Thermo_Flow group is blanked, numbers to NaN and others to
            ' "N/A".
            If numPhases = 1 Then

                doSinglePhaseCalc()
            ElseIf numPhases = 2 Then
                If doGasFlow Then
                    doGasLiquidPhaseCalc()
                Else
                    doOilWaterPhaseCalc()
                End If
            ElseIf numPhases = 3 Then
                doThreePhaseCalc()
            Else
                For Each param As AbstractParameter In getParamGroup(NameList.PARAM_GROUP_Thermo_Flow).getAllParameters
                    If TypeOf param Is Parameter Then
                        param.setValue(Double.NaN, True)
                    Else
                        param.setValue("N/A", True)
                    End If
                Next
            End If

        End If

        ' Runs after every branch, including the case where no phase flows.
        MyBase.afterCalculation()
    End Sub

    ''' <summary>
    ''' Runs the single-phase sub-model for whichever phase flows, copies its pattern, gradient and
    ''' shear back, then sets wetting and flow pattern from the phase itself.
    ''' </summary>
    Private Sub doSinglePhaseCalc()
        Dim doWaterFlow As Boolean = getParameter(NameList.WATER_FLOW_RATE).getDoubleValue > 0
        Dim doGasFlow As Boolean = getParameter(NameList.GAS_FLOW_RATE).getDoubleValue > 0
        Dim doOilFlow As Boolean = getParameter(NameList.OIL_FLOW_RATE).getDoubleValue > 0

        mSinglePhaseModel = CType(createFlowModel(FlowModel.FlowType.Single), SinglePhaseFlow)
        selectedModel = mSinglePhaseModel

        mSinglePhaseModel.getParameter(NameList.WATER_PROPERTIES_INPUT).setValue(0)
        mSinglePhaseModel.CheckHardLimit = False
        Dim KeyValueDict As Dictionary(Of String, String) = New Dictionary(Of String, String)
        ' The single-phase sub-model reads its fluid through water-named parameters, so gas or oil
        ' values are mapped into those slots. Keys are this model's names and values are the
        ' sub-model's. Water is checked first, then gas, then oil; with one phase flowing only one
        ' of them matches.
        If doWaterFlow Then
            KeyValueDict.Add(NameList.WATER_DENSITY, NameList.WATER_DENSITY)
            KeyValueDict.Add(NameList.WATER_VISCOSITY, NameList.WATER_VISCOSITY)
            KeyValueDict.Add(NameList.SUPERFICIAL_WATER_VELOCITY, NameList.SUPERFICIAL_WATER_VELOCITY)
            KeyValueDict.Add(NameList.WATER_FLOW_RATE, NameList.WATER_FLOW_RATE)
        ElseIf doGasFlow Then
            KeyValueDict.Add(NameList.GAS_DENSITY, NameList.WATER_DENSITY)
            KeyValueDict.Add(NameList.GAS_VISCOSITY, NameList.WATER_VISCOSITY)
            KeyValueDict.Add(NameList.SUPERFICIAL_GAS_VELOCITY, NameList.SUPERFICIAL_WATER_VELOCITY)
            KeyValueDict.Add(NameList.GAS_FLOW_RATE, NameList.WATER_FLOW_RATE)
        Else
            KeyValueDict.Add(NameList.OIL_DENSITY, NameList.WATER_DENSITY)
            KeyValueDict.Add(NameList.OIL_VISCOSITY, NameList.WATER_VISCOSITY)
            KeyValueDict.Add(NameList.SUPERFICIAL_OIL_VELOCITY, NameList.SUPERFICIAL_WATER_VELOCITY)
            KeyValueDict.Add(NameList.OIL_FLOW_RATE, NameList.WATER_FLOW_RATE)
        End If

        For Each kvp In KeyValueDict
            mSinglePhaseModel.getParameter(kvp.Value).setValue(getParameter(kvp.Key).getValue())
        Next

        mSinglePhaseModel.importParameters(Me, NameList.FLOW_PATTERN, NameList.FLOW_OUTPUT)

        mSinglePhaseModel.autoCalculate()
        mSinglePhaseModel.calculating()
        ' The flow-output group is cleared to NaN or an empty string before importing, so a value
        ' left by a different sub-model on an earlier run does not survive when the current one
        ' lacks it.
        For Each param As AbstractParameter In getParamGroup(NameList.FLOW_OUTPUT).getAllParameters
            If TypeOf param Is Parameter Then
                param.setValue(Double.NaN, True, True)
            ElseIf TypeOf param Is StringParameter Then
                param.setValue("", True, True)
            End If
        Next
        ' Only names the sub-model has are copied; string parameters are copied as text and all
        ' others as numbers.
        Dim importStrings As String() = {NameList.WETTING_PHASE, NameList.FLOW_PATTERN, NameList.PRESSURE_GRADIENT, NameList.SINGLE_WALL_SHEAR}
        For Each imp As String In importStrings
            If mSinglePhaseModel.getParameter(imp) IsNot Nothing Then
                If TypeOf mSinglePhaseModel.getParameter(imp) Is StringParameter Then
                    getParameter(imp).setValue(mSinglePhaseModel.getParameter(imp).getStringValue(), True, True)
                Else
                    getParameter(imp).setValue(mSinglePhaseModel.getParameter(imp).getDoubleValue(), True, True)
                End If
            End If
        Next

        ' Liquid-layer shear is set to the single-phase wall shear, because the results tree
        ' reports the liquid-layer value.
        getParameter(NameList.WSS_IN_LIQUID_LAYER).setValue(mSinglePhaseModel.getParameter(NameList.SINGLE_WALL_SHEAR).getDoubleValue(), True, True)

        ' Wetting is set from the phase that flows and overrides any imported value; gas maps to
        ' the literal label "Gas".
        Dim wettingDict As New Dictionary(Of AbstractPhase.PhaseTypes, String) From {{AbstractPhase.PhaseTypes.Water, NameList.PHASE_WETTING_WATERWETTING}, {AbstractPhase.PhaseTypes.Oil, NameList.PHASE_WETTING_OILWETTING}, {AbstractPhase.PhaseTypes.Gas, "Gas"}}
        If doWaterFlow Then
            getParameter(NameList.WETTING_PHASE).setValue(wettingDict(AbstractPhase.PhaseTypes.Water), True, True)
        ElseIf doGasFlow Then
            getParameter(NameList.WETTING_PHASE).setValue(wettingDict(AbstractPhase.PhaseTypes.Gas), True, True)
        Else
            getParameter(NameList.WETTING_PHASE).setValue(wettingDict(AbstractPhase.PhaseTypes.Oil), True, True)
        End If

        ' The flow pattern is forced to the single-phase label whatever the sub-model reported.
        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_SINGLE_PHASE, True, True)

        ' Flow characteristics are taken from the sub-model; newClone carries them to clones.
        mFlowCharacteristics = mSinglePhaseModel.getFlowCharacteristics()
    End Sub

    Private Sub doGasLiquidPhaseCalc()
        mGasLiquidModel = CType(createFlowModel(FlowModel.FlowType.GasLiquid), GasLiquidFlow)
        selectedModel = mGasLiquidModel

        mGasLiquidModel.getParameter(NameList.GAS_PROPERTIES_INPUT).setValue(0)
        mGasLiquidModel.getParameter(NameList.WATER_PROPERTIES_INPUT).setValue(0)

        Dim doWaterFlow As Boolean = getParameter(NameList.WATER_FLOW_RATE).getDoubleValue > 0
        Dim doGasFlow As Boolean = getParameter(NameList.GAS_FLOW_RATE).getDoubleValue > 0
        Dim doOilFlow As Boolean = getParameter(NameList.OIL_FLOW_RATE).getDoubleValue > 0

        Dim LiquidPhase As AbstractPhase.PhaseTypes
        ' With gas as one of two phases, the liquid is water when water flows and oil otherwise.
        If doWaterFlow Then
            LiquidPhase = AbstractPhase.PhaseTypes.Water
        Else
            LiquidPhase = AbstractPhase.PhaseTypes.Oil
        End If

        Dim KeyValueDict As Dictionary(Of String, String) = New Dictionary(Of String, String)
        Select Case LiquidPhase
            Case AbstractPhase.PhaseTypes.Water
                KeyValueDict.Add(NameList.WATER_DENSITY, NameList.WATER_DENSITY)
                KeyValueDict.Add(NameList.WATER_VISCOSITY, NameList.WATER_VISCOSITY)
                KeyValueDict.Add(NameList.WATER_FLOW_RATE, NameList.WATER_FLOW_RATE)
                KeyValueDict.Add(NameList.SUPERFICIAL_WATER_VELOCITY, NameList.SUPERFICIAL_WATER_VELOCITY)
            Case AbstractPhase.PhaseTypes.Oil
                ' As in the single-phase path, oil properties go into the sub-model's water-named
                ' slots.
                KeyValueDict.Add(NameList.OIL_DENSITY, NameList.WATER_DENSITY)
                KeyValueDict.Add(NameList.OIL_VISCOSITY, NameList.WATER_VISCOSITY)
                KeyValueDict.Add(NameList.OIL_FLOW_RATE, NameList.WATER_FLOW_RATE)
                KeyValueDict.Add(NameList.SUPERFICIAL_OIL_VELOCITY, NameList.SUPERFICIAL_WATER_VELOCITY)
        End Select

        For Each kvp In KeyValueDict
            mGasLiquidModel.getParameter(kvp.Value).setValue(getParameter(kvp.Key).getValue())
        Next

        ' Gas quantities and the gas-liquid surface tension are copied under the same names on
        ' both sides.
        Dim listGas As New List(Of String) From {NameList.GAS_FLOW_RATE, NameList.SUPERFICIAL_GAS_VELOCITY, NameList.GAS_DENSITY, NameList.GAS_VISCOSITY, NameList.GAS_LIQUID_SURFACE_TENSION}
        For Each gasItem As String In listGas
            mGasLiquidModel.getParameter(gasItem).setValue(getParameter(gasItem).getDoubleValue, False, True)
        Next

        mGasLiquidModel.autoCalculate()
        mGasLiquidModel.calculating()

        For Each param As AbstractParameter In getParamGroup(NameList.FLOW_OUTPUT).getAllParameters
            If TypeOf param Is Parameter Then
                param.setValue(Double.NaN, True, True)
            ElseIf TypeOf param Is StringParameter Then
                param.setValue("", True, True)
            End If
        Next


        Dim importStringList As String() = {}
        Dim importNameList As String() = {NameList.WETTING_PHASE, NameList.FLOW_PATTERN, NameList.PRESSURE_GRADIENT, NameList.PRESSURE_DROP, NameList.LIQUID_HOLDUP, NameList.SLUG_FREQUENCY, NameList.ENTRAINMENT_FRACTION, NameList.WSS_IN_WATER_LAYER, NameList.WATER_LAYER_THICKNESS, NameList.SINGLE_WALL_SHEAR}
        For Each impItem As String In importNameList
            ' Each import sits in its own Try, so a failure on one name skips only that name and
            ' the rest are still copied.
            Try
                If mGasLiquidModel.getParameter(impItem) IsNot Nothing Then
                    If TypeOf mGasLiquidModel.getParameter(impItem) Is StringParameter Then
                        getParameter(impItem).setValue(mGasLiquidModel.getParameter(impItem).getStringValue(), True, True)
                    Else
                        getParameter(impItem).setValue(mGasLiquidModel.getParameter(impItem).getDoubleValue(), True, True)
                    End If
                End If
            Catch ex As Exception
            End Try
        Next

        ' Liquid-layer shear comes from the sub-model's water-layer shear, whether the liquid is
        ' water or oil.
        getParameter(NameList.WSS_IN_LIQUID_LAYER).setValue(mGasLiquidModel.getParameter(NameList.WSS_IN_WATER_LAYER).getDoubleValue(), True, True)

        ' When the liquid is oil, a water-wetting result in either label form is replaced with oil
        ' wetting, since no water flows in this case.
        If LiquidPhase = AbstractPhase.PhaseTypes.Oil And (getParameter(NameList.WETTING_PHASE).getStringValue() = NameList.PHASE_WETTING_WATERWETTING Or getParameter(NameList.WETTING_PHASE).getStringValue() = "Water") Then
            'flow pattern chart only defined for liquid-liquid
            getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_OILWETTING, True, True)
        End If

        mFlowCharacteristics = mGasLiquidModel.getFlowCharacteristics()
    End Sub

    ''' <summary>
    ''' Unlike the other paths, only calculating is called on this sub-model; its inputs are set
    ''' directly beforehand.
    ''' </summary>
    Private Sub doOilWaterPhaseCalc()
        mLiquidLiquidModel = CType(createFlowModel(FlowModel.FlowType.LiquidLiquid), OilWaterWWPRCI)
        selectedModel = mLiquidLiquidModel

        mLiquidLiquidModel.getParameter(NameList.WATER_PROPERTIES_INPUT).setValue(0)

        ' Both liquids' properties plus contact angle, water cut, wetting factor and interfacial
        ' tension are copied under the same names.
        Dim ThermoFlowOutputs As List(Of String) = New List(Of String) From {NameList.WATER_DENSITY, NameList.WATER_VISCOSITY,
                                                                    NameList.OIL_DENSITY, NameList.OIL_VISCOSITY,
                                                                    NameList.SUPERFICIAL_WATER_VELOCITY, NameList.SUPERFICIAL_OIL_VELOCITY,
                                                                    NameList.CONTACT_ANGLE, NameList.WATER_CUT,
                                                                    NameList.WETTING_FACTOR, NameList.OIL_WATER_INTERFACIAL_TENSION}
        For Each Item As String In ThermoFlowOutputs
            mLiquidLiquidModel.getParameter(Item).setValue(getParameter(Item).getDoubleValue(), True)
        Next

        mLiquidLiquidModel.calculating()

        For Each param As AbstractParameter In getParamGroup(NameList.FLOW_OUTPUT).getAllParameters
            If TypeOf param Is Parameter Then
                param.setValue(Double.NaN, True, True)
            ElseIf TypeOf param Is StringParameter Then
                param.setValue("", True, True)
            End If
        Next

        Dim ParamGroup As ParamGroup = mLiquidLiquidModel.getParamGroup(NameList.FLOW_OUTPUT)
        ' Copies back every output in the sub-model's flow-output group that has a same-named
        ' parameter here, so the set copied depends on that group's contents.
        For Each param As AbstractParameter In ParamGroup.getAllParameters
            If getParameter(param.ParamName) IsNot Nothing Then
                If TypeOf param Is Parameter Then
                    getParameter(param.ParamName).setValue(param.getDoubleValue, True, True)
                ElseIf TypeOf param Is StringParameter Then
                    getParameter(param.ParamName).setValue(param.getStringValue, True, True)
                End If
            End If
        Next
        ' As in the gas-liquid path, liquid-layer shear mirrors the sub-model's water-layer shear.
        getParameter(NameList.WSS_IN_LIQUID_LAYER).setValue(mLiquidLiquidModel.getParameter(NameList.WSS_IN_WATER_LAYER).getDoubleValue(), True, True)

        mFlowCharacteristics = mLiquidLiquidModel.getFlowCharacteristics()
    End Sub

    ''' <summary>
    ''' Runs the three-phase sub-model with all three phases' properties, tensions, contact angle,
    ''' superficial velocities and water cut, then copies its outputs back.
    ''' </summary>
    Private Sub doThreePhaseCalc()
        mThreePhaseModel = CType(createFlowModel(FlowModel.FlowType.ThreePhase), ThreePhaseFlow)
        selectedModel = mThreePhaseModel

        mThreePhaseModel.getParameter(NameList.GAS_PROPERTIES_INPUT).setValue(0)
        mThreePhaseModel.getParameter(NameList.WATER_PROPERTIES_INPUT).setValue(0)
        mThreePhaseModel.CheckHardLimit = False

        selectedModel = mThreePhaseModel

        Dim ThermoFlowOutputs As List(Of String) = New List(Of String) From {NameList.OIL_DENSITY, NameList.OIL_VISCOSITY, NameList.WATER_DENSITY, NameList.WATER_VISCOSITY,
                                                                    NameList.GAS_DENSITY, NameList.GAS_VISCOSITY, NameList.OIL_WATER_INTERFACIAL_TENSION,
                                                                    NameList.GAS_LIQUID_SURFACE_TENSION,
                                                                    NameList.CONTACT_ANGLE, NameList.SUPERFICIAL_GAS_VELOCITY, NameList.SUPERFICIAL_OIL_VELOCITY,
                                                                    NameList.SUPERFICIAL_WATER_VELOCITY, NameList.WATER_CUT}
        For Each Item As String In ThermoFlowOutputs
            mThreePhaseModel.getParameter(Item).setValue(getParameter(Item).getDoubleValue(), False)
        Next

        mThreePhaseModel.autoCalculate()
        mThreePhaseModel.calculating()

        ' Outputs are copied back only for names present in both flow-output groups, looked up
        ' through this model's group rather than getParameter.
        Dim ParamGroup As ParamGroup = mThreePhaseModel.getParamGroup(NameList.PARAM_GROUP_FLOW_OUTPUT)
        For Each param As AbstractParameter In ParamGroup.getAllParameters
            If Me.getParamGroup(NameList.PARAM_GROUP_FLOW_OUTPUT).getParameter(param.ParamName) IsNot Nothing Then
                If TypeOf param Is edu.obrelia.zalbemex.modeling.param.Parameter Then
                    Me.getParamGroup(NameList.PARAM_GROUP_FLOW_OUTPUT).getParameter(param.ParamName).setValue(param.getDoubleValue, False, True, False, True)
                ElseIf TypeOf param Is edu.obrelia.zalbemex.modeling.param.StringParameter Then
                    Me.getParamGroup(NameList.PARAM_GROUP_FLOW_OUTPUT).getParameter(param.ParamName).setValue(param.getStringValue, False, True)
                End If
            End If
        Next

        mFlowCharacteristics = mThreePhaseModel.getFlowCharacteristics()
    End Sub

    ''' <summary>
    ''' The sub-model's name selects the shear field: single-phase reads the single wall shear,
    ''' gas-liquid and oil-water read the water-layer shear, and three-phase reads the liquid-layer
    ''' shear. Any other name falls back to the water-layer shear.
    ''' </summary>
    Public Overrides Function getWallShearStress() As Double
        Dim st As String = selectedModel.ModelName
        If st = NameList.MODEL_NAME_SINGLE_PHASE_FLOW Then
            Return getParameter(NameList.SINGLE_WALL_SHEAR).getDoubleValue()
        ElseIf st = NameList.MODEL_NAME_GAS_LIQUID_MODEL Then
            Return getParameter(NameList.WSS_IN_WATER_LAYER).getDoubleValue
        ElseIf st = NameList.MODEL_NAME_LIQUID_LIQUID_MODEL Then
            Return getParameter(NameList.WSS_IN_WATER_LAYER).getDoubleValue()
        ElseIf st = NameList.MODEL_NAME_THREE_PHASE_FLOW Then
            Return getParameter(NameList.WSS_IN_LIQUID_LAYER).getDoubleValue
        Else
            Return getParameter(NameList.WSS_IN_WATER_LAYER).getDoubleValue()
        End If
    End Function

    Public Overrides Sub calcWaterDensityAndViscosity()
        'no need to calculate as properties are imported from thermo
    End Sub

    Public Overrides Sub calcGasDensityAndViscosity()
        'no need to calculate as properties are imported from thermo
    End Sub

    Public Overrides Sub calcOilDensityAndViscosity()
        'no need to calculate as properties are imported from thermo
    End Sub

    ''' <summary>
    ''' The clone attaches to the parent's case when one is given, otherwise to this model's case.
    ''' Only the flow characteristics are carried over; sub-models and selectedModel are not, so the
    ''' clone needs its own calculating before getFlowType or getWallShearStress.
    ''' </summary>
    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        Dim clone As New ThreePhaseThermoFlow()
        If parent Is Nothing Then
            clone.setCorrosionCase(getCorrosionCase)
        Else
            clone.setCorrosionCase(parent)
        End If
        clone.mFlowCharacteristics = mFlowCharacteristics
        Return clone
    End Function

    Private Function createFlowModel(ByVal ftype As FlowModel.FlowType) As FlowModel
        ' mCorrosionCase is saved and restored around Clone, so the field refers to the same case
        ' afterwards; the sub-model is built on the copy.
        Dim temp As AbstractCase = mCorrosionCase
        Dim newcase As AbstractCase = mCorrosionCase.Clone
        mCorrosionCase = temp
        Dim model As FlowModel

        Select Case ftype
            Case FlowModel.FlowType.Single
                model = New SinglePhaseFlow(newcase)
            Case FlowModel.FlowType.GasLiquid
                model = New GasLiquidFlow(newcase)
            Case FlowModel.FlowType.LiquidLiquid
                model = New OilWaterWWPRCI(newcase)
            Case FlowModel.FlowType.ThreePhase
                model = New ThreePhaseFlow(newcase)
            Case Else
                Throw New Exception("flow type not understood!")
        End Select
        ' Defaults are loaded here, before returning, so the values the do*Calc methods set
        ' afterwards take precedence over them.
        model.readDefaultValue(DataController.getDefaultXDoc, True)
        ' The pipeline comes from DataController's current case, not mCorrosionCase. It is cloned
        ' into the new case, and its Pipe Properties group is imported only when the clone is not
        ' Nothing.
        Dim pp As AbstractModel = DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_PIPELINE)
        Dim pp2 As PipeLine = pp.Clone(newcase, True)
        If pp2 IsNot Nothing Then
            model.importParamGroups(pp2, "Pipe Properties")
        End If
        model.CheckHardLimit = False
        Return model
    End Function

    ''' <summary>
    ''' Returns the same text whatever tabName is passed.
    ''' </summary>
    Public Overrides Function getInstructionText(Optional ByVal tabName As String = Nothing) As String
        Dim instructionText As String
        instructionText = "1. Ensure the fluid composition model has been calculated and the relevant properties have been copied into this model." & vbNewLine & vbNewLine _
                & "2. Fine tune the model by editing any remaining parameters." & vbNewLine & vbNewLine _
                & "3. Calculate the model by clicking on the Calculate button in the Ribbon." & vbNewLine
        Return instructionText
    End Function


    'implementation of IResultsModel
    Public Function getParamResultsTreeNode() As ResultTreeNodeGroup Implements IResultsModel.getParamResultsTreeNode
        ' Top node named after the display name, one child group per entry below, and one leaf per
        ' parameter: numeric parameters get ParamResultNode and string ones StringParamResultNode.
        Dim top_node As ResultTreeNodeGroup = New ResultTreeNodeGroup((DisplayName))
        Dim groupDictParams As Dictionary(Of String, String()) = New Dictionary(Of String, String()) From {{"Flow Rates", _flowRateParams}, {"Superficial Velocities", _supVelParams}, {"Flow Outputs", _flowOutputs}}
        For Each item As KeyValuePair(Of String, String()) In groupDictParams
            Dim node As ResultTreeNodeGroup = New ResultTreeNodeGroup((item.Key))
            For Each paramName As String In item.Value
                Dim param As AbstractParameter = getParameter(paramName)
                Dim childnode As AbstractParamResultNode
                If TypeOf param Is Parameter Then
                    childnode = New ParamResultNode(CType(param, Parameter))
                ElseIf TypeOf param Is StringParameter Then
                    childnode = New StringParamResultNode(CType(param, StringParameter))
                End If
                node.addItem(childnode)
            Next
            top_node.addItem(node)
        Next
        Return top_node
    End Function

    ''' <summary>
    ''' These arrays drive both IResultsModel methods, so the group names and parameter lists used
    ''' to build the tree match those used to append values.
    ''' </summary>
    Private _flowRateParams As String() = {NameList.MIXTURE_FLOW_RATE, NameList.WATER_CUT, NameList.WATER_FLOW_RATE, NameList.GAS_FLOW_RATE, NameList.OIL_FLOW_RATE}
    Private _supVelParams As String() = {NameList.SUPERFICIAL_WATER_VELOCITY, NameList.SUPERFICIAL_GAS_VELOCITY, NameList.SUPERFICIAL_OIL_VELOCITY, NameList.MIXTURE_VELOCITY}
    Private _flowOutputs As String() = {NameList.FLOW_PATTERN, NameList.WETTING_PHASE, NameList.PRESSURE_GRADIENT,
                                             NameList.LIQUID_HOLDUP, NameList.WSS_IN_LIQUID_LAYER}

    ''' <summary>
    ''' Walks the existing tree by group name and then parameter name, appending each parameter's
    ''' current value. Any failure, such as a missing node, abandons the rest and is logged.
    ''' </summary>
    Public Sub addResultToParamResultNode(ByRef result As ResultTreeNodeGroup) Implements IResultsModel.addResultToParamResultNode
        Try
            Dim groupDictParams As Dictionary(Of String, String()) = New Dictionary(Of String, String()) From {{"Flow Rates", _flowRateParams}, {"Superficial Velocities", _supVelParams}, {"Flow Outputs", _flowOutputs}}
            For Each item As KeyValuePair(Of String, String()) In groupDictParams
                Dim node As ResultTreeNodeGroup = result.getResultTreeNodeGroupByName(item.Key)
                For Each paramName As String In item.Value
                    Dim childNode As AbstractParamResultNode = node.getParamResultNodeByParamName(paramName)
                    Dim param As AbstractParameter = getParameter(paramName)
                    If TypeOf param Is StringParameter Then
                        childNode.addValue(param.getStringValue)
                    ElseIf TypeOf param Is Parameter Then
                        childNode.addValue(param.getDoubleValue)
                    End If
                Next
            Next
        Catch ex As Exception
            Trace.WriteLine("Could not add results to parameter result node.", TraceEventType.Error.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Input and output flags are reapplied after loading so they follow the current chemistry
    ''' model. A load failure is logged with the display name and not rethrown.
    ''' </summary>
    Public Overrides Sub readSubModels(ByVal inputDoc As System.Xml.Linq.XDocument)
        Try
            MyBase.readSubModels(inputDoc)
            setInputsAndOutputs()
        Catch ex As Exception
            Trace.WriteLine("Could not load ThreePhaseThermoFlowModel " & Me.mDisplayName & ". " & ex.Message, TraceEventType.Error.ToString)
        End Try
    End Sub

End Class
