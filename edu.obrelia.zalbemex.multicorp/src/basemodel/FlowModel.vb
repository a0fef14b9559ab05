' Provides the shared calculations for a multiphase pipe flow model. It decides which velocity,
' flow-rate, water-cut and fluid-property parameters are inputs and which are outputs, then
' derives the rest from pipe diameter and gas composition. A run calls setInputsAndOutputs, then
' calculateParameters, which may recompute gas and water properties before calcVelAndFlowRate
' fills in the missing flow values. Gas properties come from flash calculations built from the
' case's partial pressures; a glycol-aware flash also writes its result back into the case's MEG
' gas content. The other methods supply derived values such as wetted-area iron rates, friction
' factor, mixture density and viscosity, heat capacity, a per-step temperature drop and case-file
' output. Values are read both from this model and from the owning corrosion case, so case
' parameters must be set before any calculation.
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.util.chemistry
Imports edu.obrelia.zalbemex.util.units
Imports System.IO
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.condensation
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.multicorp.linetopography

Namespace basemodel

    <Serializable()> _
    Partial Public MustInherit Class FlowModel
        Inherits AbstractModel

        ''' <summary>
        ''' Cache of flow maps keyed by an integer. autoCalculate empties it through
        ''' flowMapNeedRecalculation, so no map built from earlier parameter values survives a
        ''' recalculation.
        ''' </summary>
        Protected flowMaps As New Dictionary(Of Integer, ArrayList)
        ''' <summary>
        ''' Stays Nothing until assigned. setPipeSection, heatLoss, calcFeFluxFactor and the
        ''' non-oil-water branch of calcFeRatefromFlux all dereference it, so they may only run
        ''' after it has been set.
        ''' </summary>
        Protected mFlowCharacteristics As FlowCharacteristics = Nothing

        ''' <summary>
        ''' Reads and writes mFlowMapStyle directly, with no range check on the integer.
        ''' </summary>
        Public Property FlowMapType As Integer
            Get
                Return mFlowMapStyle
            End Get

            Set(ByVal value As Integer)
                mFlowMapStyle = value
            End Set
        End Property

        ''' <summary>
        ''' Shared, so setting it through any instance affects every flow model in the process. The
        ''' setter only stores the flag; any stopping has to be done by code that reads it.
        ''' </summary>
        Public Shared Property StopFlowMapCalculation() As Boolean
            Get
                Return FlowModel._stopFlowMapCalculation
            End Get

            Set(ByVal value As Boolean)

                FlowModel._stopFlowMapCalculation = value

            End Set
        End Property

        ''' <summary>
        ''' Only sets the model name and type. Unlike the aggregate constructor, it registers the
        ''' model nowhere.
        ''' </summary>
        Public Sub New()
            mModelName = NameList.MODEL_NAME_FLOW_MODEL
            mModelType = NameList.MODEL_TYPE_FLOW_MODEL
        End Sub

        ''' <summary>
        ''' Hands the aggregate to the base constructor, then registers this instance under the
        ''' flow-model name. A Nothing aggregate skips registration without error.
        ''' </summary>
        Public Sub New(ByRef cc As AggregateModel)
            MyBase.new(cc, NameList.MODEL_NAME_FLOW_MODEL)
            If (cc IsNot Nothing) Then
                cc.setModel(NameList.MODEL_NAME_FLOW_MODEL, Me)
            End If
        End Sub

        ''' <summary>
        ''' Returns the same constant that the parameterless constructor stores in mModelType.
        ''' </summary>
        Public Overrides Function getModelType() As String
            Return NameList.MODEL_TYPE_FLOW_MODEL
        End Function

        ''' <summary>
        ''' Takes over the parameter and parameter-group tables returned by the source model's
        ''' getters. Name, type, case and flow characteristics are not assigned here.
        ''' </summary>
        Public Sub New(ByRef fl As FlowModel)
            mParamHashTable = fl.getParameterTable
            mParamGroupsHashTable = fl.getParamGroupTable
        End Sub

        ''' <summary>
        ''' The order matters. Input/output flags are set first so calculateParameters knows which
        ''' values to derive, and the flow-map cache is cleared last so no map outlives the values
        ''' just recomputed.
        ''' </summary>
        Public Overrides Sub autoCalculate()
            Me.setInputsAndOutputs()
            calculateParameters()
            flowMapNeedRecalculation()
        End Sub

        ''' <summary>
        ''' Empties the whole cache; nothing in this method rebuilds it.
        ''' </summary>
        Public Sub flowMapNeedRecalculation()
            flowMaps.Clear()
        End Sub

        Public Overrides Sub setInputsAndOutputs()
            MyBase.setInputsAndOutputs()
        End Sub

#Region "Set Inputs and Outputs"
        'set Inputs and outputs for gas/liquid flow models based on input type: vel,flow rate. Should be called at the end of setInputsAndOutputs
        Public Sub setIO(ByVal inputType As Integer, ByVal velType As Integer, ByVal hasResult As Boolean)
            ' inputType 0 means velocities are given and 1 means flow rates; velType 0 means
            ' per-phase values and 1 means a mixture value plus water cut. Any other combination
            ' leaves every flag as it was.
            If inputType = 0 And velType = 0 Then

                setIOForVelAndOilWater(hasResult)

            ElseIf inputType = 0 And velType = 1 Then

                setIOForVelAndMixture(hasResult)
            ElseIf inputType = 1 And velType = 0 Then
                setIOForFlowRateAndOilWater(hasResult)
            ElseIf inputType = 1 And velType = 1 Then
                setIOForFlowRateAndMixture(hasResult)
            End If
        End Sub
        ''' <summary>
        ''' Pairs the new input type with the stored velocity input type. The parameter read sits
        ''' outside the Try, so a missing VELOCITY_INPUT_TYPE throws to the caller; only failures
        ''' inside setIO are traced and swallowed.
        ''' </summary>
        Private Sub setIOForInputType(ByVal inputType As Integer, ByVal hasResult As Boolean)
            Dim velinputtype As Integer = getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue
            Try
                setIO(inputType, velinputtype, hasResult)
            Catch ex As Exception
                ' Execution continues after the trace. Any setAsInput or setAsOutput calls made
                ' before the failure stay in effect, so flags can be left partly switched.
                Trace.WriteLine("Parameters for Input Type options do not exist for " + ModelName, TraceEventType.Error.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Mirror of setIOForInputType. The stored INPUT_TYPE is read outside the Try and combined
        ''' with the new velocity type.
        ''' </summary>
        Private Sub setIOForVelInputType(ByVal velType As Integer, ByVal hasResult As Boolean)
            Dim inputtype As Integer = getParameter(NameList.INPUT_TYPE).getIntegerValue
            Try
                setIO(inputtype, velType, hasResult)
            Catch ex As Exception
                Trace.WriteLine("Parameters for Velocity Input Type options do not exist for " + ModelName, TraceEventType.Error.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Matches the calcVelAndFlowRate branch for inputtype 0 with velinputtype 0. The three
        ''' superficial velocities are given; water cut, mixture velocity and all four flow rates
        ''' are derived.
        ''' </summary>
        Public Sub setIOForVelAndOilWater(ByVal hasResult As Boolean)

            getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setAsInput()
            getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setAsInput()
            getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setAsInput()

            getParameter(NameList.WATER_CUT).setAsOutput(hasResult)
            getParameter(NameList.MIXTURE_VELOCITY).setAsOutput(hasResult)
            getParameter(NameList.WATER_FLOW_RATE).setAsOutput(hasResult)
            getParameter(NameList.OIL_FLOW_RATE).setAsOutput(hasResult)
            getParameter(NameList.GAS_FLOW_RATE).setAsOutput(hasResult)
            getParameter(NameList.MIXTURE_FLOW_RATE).setAsOutput(hasResult)
        End Sub
        Public Sub setIOForVelAndMixture(ByVal hasResult As Boolean)
            Dim flowtype As String
            ' FLOW_TYPE on the case is used as an index into FLOW_TYPE_OPTIONS, so an index
            ' outside that range throws before any flag changes.
            flowtype = NameList.FLOW_TYPE_OPTIONS(mCorrosionCase.getParameter(NameList.FLOW_TYPE).getIntegerValue)
            ' Only the listed display names get the mixture-velocity and water-cut layout. Every
            ' other flow type makes water and gas superficial velocities the inputs and their flow
            ' rates the outputs, leaving the oil, mixture and water-cut flags untouched.
            If flowtype = NameList.MODEL_NAME_THREE_PHASE_FLOW_DISP Or flowtype = NameList.MODEL_NAME_SHELL_WW_FLOW_DISP Or flowtype = NameList.MODEL_NAME_LIQUID_LIQUID_MODEL_DISP _
            Or flowtype = NameList.MODEL_NAME_OIL_WATER_WW_FLOW_DISP Or flowtype = NameList.MODEL_NAME_OIL_WATER_WW_PRCI_DISP Or flowtype = NameList.MODEL_NAME_THREE_PHASE_WW_FLOW_DISP Then
                getParameter(NameList.MIXTURE_VELOCITY).setAsInput()
                getParameter(NameList.WATER_CUT).setAsInput()
                getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setAsInput()

                getParameter(NameList.MIXTURE_FLOW_RATE).setAsOutput(hasResult)
                getParameter(NameList.GAS_FLOW_RATE).setAsOutput(hasResult)
                getParameter(NameList.WATER_FLOW_RATE).setAsOutput(hasResult)
                getParameter(NameList.OIL_FLOW_RATE).setAsOutput(hasResult)
                getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setAsOutput(hasResult)
                getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setAsOutput(hasResult)
            Else
                getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setAsInput()
                getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setAsInput()

                getParameter(NameList.WATER_FLOW_RATE).setAsOutput(hasResult)
                getParameter(NameList.GAS_FLOW_RATE).setAsOutput(hasResult)
            End If
        End Sub

        ''' <summary>
        ''' Flow-rate counterpart of setIOForVelAndOilWater. The three phase rates are inputs; every
        ''' superficial velocity, the mixture velocity and rate, and the water cut become outputs.
        ''' </summary>
        Public Sub setIOForFlowRateAndOilWater(ByVal hasResult As Boolean)

            getParameter(NameList.WATER_FLOW_RATE).setAsInput()
            getParameter(NameList.OIL_FLOW_RATE).setAsInput()
            getParameter(NameList.GAS_FLOW_RATE).setAsInput()

            getParameter(NameList.WATER_CUT).setAsOutput(hasResult)
            getParameter(NameList.MIXTURE_VELOCITY).setAsOutput(hasResult)
            getParameter(NameList.MIXTURE_FLOW_RATE).setAsOutput(hasResult)
            getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setAsOutput(hasResult)
            getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setAsOutput(hasResult)
            getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setAsOutput(hasResult)
        End Sub
        ''' <summary>
        ''' Uses the same flow-type test as setIOForVelAndMixture. Matching types take mixture rate,
        ''' water cut and gas rate as inputs and derive everything else. Other types take only the
        ''' water and gas rates and derive their superficial velocities.
        ''' </summary>
        Public Sub setIOForFlowRateAndMixture(ByVal hasResult As Boolean)
            Dim flowtype As String
            flowtype = NameList.FLOW_TYPE_OPTIONS(mCorrosionCase.getParameter(NameList.FLOW_TYPE).getIntegerValue)
            If flowtype = NameList.MODEL_NAME_THREE_PHASE_FLOW_DISP Or flowtype = NameList.MODEL_NAME_SHELL_WW_FLOW_DISP Or flowtype = NameList.MODEL_NAME_LIQUID_LIQUID_MODEL_DISP _
           Or flowtype = NameList.MODEL_NAME_OIL_WATER_WW_FLOW_DISP Or flowtype = NameList.MODEL_NAME_OIL_WATER_WW_PRCI_DISP Or flowtype = NameList.MODEL_NAME_THREE_PHASE_WW_FLOW_DISP Then

                getParameter(NameList.MIXTURE_FLOW_RATE).setAsInput()
                getParameter(NameList.WATER_CUT).setAsInput()
                getParameter(NameList.GAS_FLOW_RATE).setAsInput()

                getParameter(NameList.MIXTURE_VELOCITY).setAsOutput(hasResult)
                getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setAsOutput(hasResult)

                getParameter(NameList.WATER_FLOW_RATE).setAsOutput(hasResult)
                getParameter(NameList.OIL_FLOW_RATE).setAsOutput(hasResult)
                getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setAsOutput(hasResult)
                getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setAsOutput(hasResult)
            Else
                getParameter(NameList.WATER_FLOW_RATE).setAsInput()
                getParameter(NameList.GAS_FLOW_RATE).setAsInput()

                getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setAsOutput(hasResult)
                getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setAsOutput(hasResult)
            End If

        End Sub
        ''' <summary>
        ''' A value of 0 makes density and viscosity user inputs; any other value marks them as
        ''' outputs. calculateParameters recomputes them only when the stored WATER_PROPERTIES_INPUT
        ''' is 1. Missing parameters are traced, not rethrown.
        ''' </summary>
        Public Sub setWaterPropInputAndOutput(ByVal waterPropInput As Integer, ByVal hasResult As Boolean)
            Try
                If waterPropInput = 0 Then
                    getParameter(NameList.WATER_DENSITY).setAsInput()
                    getParameter(NameList.WATER_VISCOSITY).setAsInput()

                Else
                    getParameter(NameList.WATER_DENSITY).setAsOutput(hasResult)
                    getParameter(NameList.WATER_VISCOSITY).setAsOutput(hasResult)
                End If
            Catch ex As Exception
                Trace.WriteLine("Parameters for Gas Properties Input do not exist for " + ModelName, TraceEventType.Error.ToString)
            End Try
        End Sub
        ''' <summary>
        ''' Same 0-versus-other rule for gas density and viscosity. calcGasDensityAndViscosity fills
        ''' them only for the flow-type indices checked in calculateParameters.
        ''' </summary>
        Public Sub setGasPropInputAndOutput(ByVal gasPropInput As Integer, ByVal hasResult As Boolean)
            Try
                If gasPropInput = 0 Then
                    getParameter(NameList.GAS_DENSITY).setAsInput()
                    getParameter(NameList.GAS_VISCOSITY).setAsInput()

                Else
                    getParameter(NameList.GAS_DENSITY).setAsOutput(hasResult)
                    getParameter(NameList.GAS_VISCOSITY).setAsOutput(hasResult)
                End If
            Catch ex As Exception
                Trace.WriteLine("Parameters for Gas Properties Input do not exist for " + ModelName, TraceEventType.Error.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Forwards progress only to listeners that are FlowMapProgressListener; other listener
        ''' types are skipped. With none registered the call does nothing.
        ''' </summary>
        Public Sub notifyFlowMapProgressListenerToUpdate(ByVal current As Double, ByVal max As Double)

            For Each l As IListener In mModelListener
                If TypeOf (l) Is FlowMapProgressListener Then
                    CType(l, FlowMapProgressListener).updateOnProgressChange(current, max)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Same type filter for status messages. The timeout defaults to 0 and is passed on
        ''' unchanged.
        ''' </summary>
        Public Sub notifyFlowMapStatusListenerToShow(ByVal msg As String, Optional ByVal timeout As Integer = 0)

            For Each l As IListener In mModelListener
                If TypeOf (l) Is FlowMapStatusListener Then
                    CType(l, FlowMapStatusListener).showStatus(msg, timeout)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Properties come before flow values because calcVelAndFlowRate reads GAS_DENSITY for its
        ''' gas density ratio. Changing this order would mix fresh velocities with stale densities.
        ''' </summary>
        Public Overridable Sub calculateParameters()
            Dim flowtype As Integer
            flowtype = mCorrosionCase.getParameter(NameList.FLOW_TYPE).getIntegerValue
            ' The flow type is compared here as a raw integer index, not by display name. Gas
            ' properties are recomputed only for these indices, and only when GAS_PROPERTIES_INPUT
            ' is 1.
            If flowtype = 4 Or flowtype = 4 Or flowtype = 6 Or flowtype = 9 Or flowtype = 3 Then
                If getParameter(NameList.GAS_PROPERTIES_INPUT).getIntegerValue = 1 Then
                    calcGasDensityAndViscosity()
                End If
            End If
            ' The water-property check does not depend on flow type, so water density and
            ' viscosity can be recomputed for every flow model.
            If getParameter(NameList.WATER_PROPERTIES_INPUT).getIntegerValue = 1 Then
                calcWaterDensityAndViscosity()
            End If

            calcVelAndFlowRate()
        End Sub
#End Region
        ''' <summary>
        ''' Runs the base calculation before the property and flow derivation. It then sets the
        ''' droplet deposition rate to NaN, leaving that parameter explicitly undefined after this
        ''' model has run.
        ''' </summary>
        Public Overrides Sub calculating()
            Trace.WriteLine(String.Format(Messages.TRACE_MODEL_CALCULATION_STARTED, NameList.MODEL_NAME_FLOW_MODEL), TraceEventType.Start.ToString)
            MyBase.calculating()

            calculateParameters()
            getParameter(NameList.DROPLET_DEPOSITION_RATE).setValue(Double.NaN, True, True)
            Trace.WriteLine(String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, NameList.MODEL_NAME_FLOW_MODEL), TraceEventType.Stop.ToString)

        End Sub

        ''' <summary>
        ''' Fills whichever values setIO marked as outputs, using the cross-section A = π·D²/4; D =
        ''' 0.1 m gives A ≈ 0.007854 m². Velocities stay in model units, and flow rates are
        ''' converted between per-second and per-day units on write. Gas volumes are scaled by
        ''' GAS_DENSITY over the reference density, giving the standard-volume unit used for
        ''' GAS_FLOW_RATE.
        ''' </summary>
        Public Sub calcVelAndFlowRate()
            Dim inputtype As Integer = getParameter(NameList.INPUT_TYPE).getIntegerValue
            Dim velinputtype As Integer = getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue
            Dim flowtype As String = NameList.FLOW_TYPE_OPTIONS(mCorrosionCase.getParameter(NameList.FLOW_TYPE).getIntegerValue)
            Dim id As Double = getParameter(NameList.SECTION_DIAMETER).getModelValue(Unit.METER)
            Dim area As Double = Math.PI * (id ^ 2) / 4

            Dim mixMolecularWeight As Double = 0
            Dim gasDensityNew As Double = 0
            Dim gasDensity As Double = 0

            ' The reference density depends only on the case gas composition, through the mixed
            ' molecular weight. A composition change therefore alters every gas rate even when
            ' velocities are fixed.
            mixMolecularWeight = getMixedMolecularWeight()
            gasDensityNew = getReferenceDensity(mixMolecularWeight)
            gasDensity = getParameter(NameList.GAS_DENSITY).getDoubleValue

            ' This branch is chosen by the model's own name, not by the case flow-type index that
            ' setIO uses. Models with any other name take the two-phase branch below, which
            ' derives only water and gas values.
            If ModelName = NameList.MODEL_NAME_THREE_PHASE_FLOW Or ModelName = NameList.MODEL_NAME_THREE_PHASE_WW_FLOW _
            Or ModelName = NameList.MODEL_NAME_THREE_PHASE_WW_SHELL_FLOW Or ModelName = NameList.MODEL_NAME_LIQUID_LIQUID_MODEL Or ModelName = NameList.MODEL_NAME_OIL_WATER_WW_FLOW _
            Or ModelName = NameList.MODEL_NAME_OIL_WATER_WW_PRCI Then
                If inputtype = 0 And velinputtype = 1 Then ' mixture velocity and water cut
                    Dim ugcalc As Double
                    Dim uc As Double
                    Dim wc As Double
                    Dim uw As Double
                    Dim uo As Double
                    Dim qw As Double
                    Dim qg As Double
                    Dim qo As Double
                    Dim qc As Double

                    ugcalc = getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
                    uc = getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue
                    wc = getParameter(NameList.WATER_CUT).getDoubleValue
                    ' Water cut splits the mixture velocity. uc = 2 m/s and wc = 0.25 give uw =
                    ' 0.5 and uo = 1.5 m/s. With A = 0.007854 m², qw ≈ 0.003927 m³/s, about 339
                    ' m³/day after conversion.
                    uw = uc * wc
                    uo = uc - uw
                    qw = uw * area
                    ' If GAS_DENSITY equals the reference density the factor is 1. A density 50
                    ' times the reference gives a standard gas rate 50 times the in-pipe volume
                    ' rate.
                    qg = ugcalc * area * (gasDensity / gasDensityNew)
                    qo = uo * area
                    qc = uc * area

                    getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(uw, True, True)
                    getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue(uo, True, True)
                    getParameter(NameList.WATER_FLOW_RATE).setValue(Unit.METER_3_PER_DAY.convertFrom(qw, Unit.METER_3_PER_SECOND))
                    getParameter(NameList.GAS_FLOW_RATE).setValue(Unit.STANDARD_METER_3_PER_DAY.convertFrom(qg, Unit.STANDARD_METER_3_PER_SECOND))
                    getParameter(NameList.OIL_FLOW_RATE).setValue(Unit.METER_3_PER_DAY.convertFrom(qo, Unit.METER_3_PER_SECOND))
                    getParameter(NameList.MIXTURE_FLOW_RATE).setValue(Unit.METER_3_PER_DAY.convertFrom(qc, Unit.METER_3_PER_SECOND), True, True)
                ElseIf inputtype = 0 And velinputtype = 0 Then 'superficial velocity defined flow
                    Dim ugcalc As Double
                    Dim uocalc As Double
                    Dim uwcalc As Double
                    Dim qw As Double
                    Dim qg As Double
                    Dim qo As Double
                    Dim qc As Double
                    Dim uc As Double
                    Dim wc As Double

                    ugcalc = getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
                    uocalc = getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue
                    uwcalc = getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue

                    qw = uwcalc * area
                    qo = uocalc * area
                    qg = ugcalc * area * (gasDensity / gasDensityNew)
                    ' Mixture velocity and rate exclude gas, and water cut is water's share of the
                    ' liquid: uw = 0.5 and uo = 1.5 give uc = 2 and wc = 0.25. If both liquid
                    ' velocities are 0, uc is 0 and wc becomes NaN by floating-point division.
                    qc = qw + qo
                    uc = uwcalc + uocalc
                    wc = uwcalc / uc

                    getParameter(NameList.WATER_FLOW_RATE).setValue(Unit.METER_3_PER_DAY.convertFrom(qw, Unit.METER_3_PER_SECOND))
                    getParameter(NameList.OIL_FLOW_RATE).setValue(Unit.METER_3_PER_DAY.convertFrom(qo, Unit.METER_3_PER_SECOND))
                    getParameter(NameList.GAS_FLOW_RATE).setValue(Unit.STANDARD_METER_3_PER_DAY.convertFrom(qg, Unit.STANDARD_METER_3_PER_SECOND))
                    getParameter(NameList.MIXTURE_FLOW_RATE).setValue(Unit.METER_3_PER_DAY.convertFrom(qc, Unit.METER_3_PER_SECOND), True, True)
                    getParameter(NameList.MIXTURE_VELOCITY).setValue(uc, True)
                    getParameter(NameList.WATER_CUT).setValue(wc, True, True)

                ElseIf inputtype = 1 And velinputtype = 1 Then ' mixture flow rate and water cut
                    Dim ugcalc As Double
                    Dim wc As Double
                    Dim qc As Double
                    Dim qw As Double
                    Dim qo As Double
                    Dim uw As Double
                    Dim uo As Double
                    Dim uc As Double
                    Dim ug As Double

                    wc = getParameter(NameList.WATER_CUT).getDoubleValue
                    ' Rates are read in per-second model units so they combine with an area in m².
                    ' In this branch ugcalc holds the standard gas flow rate.
                    ugcalc = getParameter(NameList.GAS_FLOW_RATE).getModelValue(Unit.STANDARD_METER_3_PER_SECOND)
                    qc = getParameter(NameList.MIXTURE_FLOW_RATE).getModelValue(Unit.METER_3_PER_SECOND)
                    ' Example: qc = 0.01 m³/s and wc = 0.3 give qw = 0.003 and qo = 0.007 m³/s.
                    ' With A = 0.007854 m² that is uw ≈ 0.382 and uo ≈ 0.891 m/s.
                    qw = wc * qc
                    qo = qc - qw
                    uw = qw / area
                    uo = qo / area
                    uc = uw + uo
                    ' Inverse of the gas scaling in the velocity branches. Dividing the standard
                    ' rate by area times the density ratio gives back a superficial gas velocity.
                    ug = ugcalc / (area * (gasDensity / gasDensityNew))
                    getParameter(NameList.WATER_FLOW_RATE).setValue(Unit.METER_3_PER_DAY.convertFrom(qw, Unit.METER_3_PER_SECOND))
                    getParameter(NameList.OIL_FLOW_RATE).setValue(Unit.METER_3_PER_DAY.convertFrom(qo, Unit.METER_3_PER_SECOND))
                    getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(uw, True, True)
                    getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue(uo, True, True)
                    getParameter(NameList.MIXTURE_VELOCITY).setValue(uc, True)
                    getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(ug, True, True)
                ElseIf inputtype = 1 And velinputtype = 0 Then ' water and gas flow rate defined
                    Dim uwcalc As Double
                    Dim ugcalc As Double
                    Dim qomodel As Double

                    Dim uw As Double
                    Dim uo As Double
                    Dim ug As Double
                    Dim uc As Double
                    Dim qc As Double
                    Dim wc As Double

                    uwcalc = getParameter(NameList.WATER_FLOW_RATE).getModelValue(Unit.METER_3_PER_SECOND)
                    ugcalc = getParameter(NameList.GAS_FLOW_RATE).getModelValue(Unit.STANDARD_METER_3_PER_SECOND)
                    qomodel = getParameter(NameList.OIL_FLOW_RATE).getModelValue(Unit.METER_3_PER_SECOND)
                    ' Each phase rate is divided by area on its own. qc sums only water and oil,
                    ' so wc = qw/(qw+qo), and zero water and oil rates make wc NaN.
                    uw = uwcalc / area
                    ug = ugcalc / (area * (gasDensity / gasDensityNew))
                    uo = qomodel / area
                    qc = uwcalc + qomodel
                    uc = uw + uo
                    wc = uwcalc / qc
                    getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(uw, True, True)
                    getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(ug, True, True)
                    getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue(uo, True, True)
                    getParameter(NameList.MIXTURE_FLOW_RATE).setValue(Unit.METER_3_PER_DAY.convertFrom(qc, Unit.METER_3_PER_SECOND), True, True)
                    getParameter(NameList.MIXTURE_VELOCITY).setValue(uc, True)
                    getParameter(NameList.WATER_CUT).setValue(wc, True, True)
                End If
            Else
                ' Two-phase case. Only water and gas are converted, so oil, mixture and water-cut
                ' parameters keep whatever values they already hold.
                If inputtype = 0 Then
                    Dim uw As Double = getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
                    Dim ug As Double = getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
                    Dim qwcalc As Double = uw * area
                    Dim qgcalc As Double = ug * area * (gasDensity / gasDensityNew)
                    getParameter(NameList.WATER_FLOW_RATE).setValue(Unit.METER_3_PER_DAY.convertFrom(qwcalc, Unit.METER_3_PER_SECOND))
                    getParameter(NameList.GAS_FLOW_RATE).setValue(Unit.STANDARD_METER_3_PER_DAY.convertFrom(qgcalc, Unit.STANDARD_METER_3_PER_SECOND))
                Else
                    Dim qwmodel As Double = getParameter(NameList.WATER_FLOW_RATE).getModelValue(Unit.METER_3_PER_SECOND)
                    Dim qgmodel As Double = getParameter(NameList.GAS_FLOW_RATE).getModelValue(Unit.STANDARD_METER_3_PER_SECOND)
                    Dim uwcalc As Double = qwmodel / area
                    Dim ugcalc As Double = qgmodel / (area * (gasDensity / gasDensityNew))
                    getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(uwcalc, True, True)
                    getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(ugcalc, True, True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Weights each molecular weight by that component's share of total pressure, pairing the
        ''' two arrays by position, so both must keep the same order and length. Example: total
        ''' pressure 10, with only the first two contents set to 4 and 6, gives 0.4·44.01 +
        ''' 0.6·28.014 ≈ 34.41. A total pressure of 0 gives an infinite or NaN result.
        ''' </summary>
        Public Function getMixedMolecularWeight() As Double
            Dim total_p As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue
            Dim co2_gascontent As Double = mCorrosionCase.getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue
            Dim h2s_gascontent As Double = mCorrosionCase.getParameter(NameList.H2S_GAS_CONTENT).getDoubleValue
            Dim n2_gascontent As Double = mCorrosionCase.getParameter(NameList.N2_GAS_CONTENT).getDoubleValue
            Dim hac_gascontent As Double = mCorrosionCase.getParameter(NameList.HAC_GAS_CONTENT).getDoubleValue
            Dim h2o_gascontent As Double = mCorrosionCase.getParameter(NameList.H2O_GAS_CONTENT).getDoubleValue
            Dim ch4_gascontent As Double = mCorrosionCase.getParameter(NameList.CH4_GAS_CONTENT).getDoubleValue
            Dim c2h6_gascontent As Double = mCorrosionCase.getParameter(NameList.C2H6_GAS_CONTENT).getDoubleValue
            Dim c3h8_gascontent As Double = mCorrosionCase.getParameter(NameList.C3H8_GAS_CONTENT).getDoubleValue
            Dim c4h10_gascontent As Double = mCorrosionCase.getParameter(NameList.C4H10_GAS_CONTENT).getDoubleValue
            Dim c5h12_gascontent As Double = mCorrosionCase.getParameter(NameList.C5H12_GAS_CONTENT).getDoubleValue
            Dim c6h14_gascontent As Double = mCorrosionCase.getParameter(NameList.C6H14_GAS_CONTENT).getDoubleValue
            Dim c7h16_gascontent As Double = mCorrosionCase.getParameter(NameList.C7H16_GAS_CONTENT).getDoubleValue
            Dim c8h18_gascontent As Double = mCorrosionCase.getParameter(NameList.C8H18_GAS_CONTENT).getDoubleValue
            Dim meg_gascontent As Double = 0
            Dim megdeg As Double = 0
            ' MEG counts only when a condensation model exists and the case's MEG_DEG is positive.
            ' Otherwise its slot stays 0 and adds nothing to the sum.
            If (mCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION) IsNot Nothing) Then
                megdeg = mCorrosionCase.getParameter(NameList.MEG_DEG).getDoubleValue
            End If
            If megdeg > 0 Then
                meg_gascontent = mCorrosionCase.getParameter(NameList.MEG_GAS_CONTENT).getDoubleValue
            End If
            Dim partial_p() As Double = {co2_gascontent, n2_gascontent, h2s_gascontent, h2o_gascontent, hac_gascontent,
                                       ch4_gascontent, c2h6_gascontent, c3h8_gascontent, c4h10_gascontent, c5h12_gascontent, c6h14_gascontent,
                                       c7h16_gascontent, c8h18_gascontent, meg_gascontent}
            Dim molecularweight() As Double = {44.01, 28.014, 34.081, 18.015, 60.05196, 16.043, 30.07, 44.097, 58.124, 72.151, 86.178, 100.204, 114.231, 62.08}
            Dim mixedmolecularweight As Double = 0

            For i = 0 To partial_p.Length - 1
                mixedmolecularweight += partial_p(i) * molecularweight(i) / total_p
            Next
            Return mixedmolecularweight
        End Function

        ''' <summary>
        ''' Scales a fixed 100000 by the molecular weight and fixed divisors. MixedMW = 20 gives
        ''' 100000·20/1000/2477.572 ≈ 0.807. The result depends only on composition, not on case
        ''' temperature or pressure.
        ''' </summary>
        Public Function getReferenceDensity(ByVal MixedMW As Double) As Double
            Dim po As Double = 100000.0
            Dim reference_density As Double
            reference_density = po * MixedMW / 1000 / 2477.572
            Return reference_density
        End Function

#Region "Water and Gas Properties"
        ''' <summary>
        ''' Both correlations take temperature in Celsius (Kelvin minus 273.15), pressure divided by
        ''' 10, and the chloride value in mol/L multiplied by 0.0355. Temperature comes from the
        ''' flow model registered on the case, so it is the interface/bulk mean whenever a
        ''' condensation model exists. Viscosity is scaled by 0.001 and density by 1000 before
        ''' storing.
        ''' </summary>
        Public Sub calcWaterDensityAndViscosity()
            ' getViewValue yields a value that is passed through CDbl at each use, so a
            ' non-numeric value makes CDbl throw.
            Dim cl As String = CType(getCorrosionCase.getParameter(NameList.WATER_SPEC_Cl), Parameter).getViewValue(Unit.MOL_PER_LITER)
            Dim temp As Double = CType(getCorrosionCase.getModel(NameList.MODEL_NAME_FLOW_MODEL), FlowModel).getViscTemperatureKelvin()
            Dim total_p As Double = getCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue
            ' At zero chloride and 0 °C the exponential term is 1, so viscosity is (0.1 +
            ' 1.65)·0.001 = 0.00175. Below 0 °C the fractional power of a negative Celsius value
            ' gives NaN.
            getParameter(NameList.WATER_VISCOSITY).setValue((0.1 + 0.333 * CDbl(cl) * 0.0355 + (1.65 + 91.9 * ((CDbl(cl) * 0.0355) ^ 3)) * Math.Exp(-((0.42 * ((CDbl(cl) * 0.0355) ^ 0.8 - 0.17) ^ 2 + 0.045) * (temp - 273.15) ^ 0.8))) * 0.001, True, True)
            ' At zero chloride, 0 °C and zero pressure every correction term vanishes, and density
            ' is 1·1000 = 1000.
            getParameter(NameList.WATER_DENSITY).setValue((1 + 0.000001 * (-80 * (temp - 273.15) - 3.3 * (temp - 273.15) ^ 2 + 0.00175 * (temp - 273.15) ^ 3 + 489 * total_p / 10 - 2 * (temp - 273.15) * total_p / 10 + 0.016 * (temp - 273.15) ^ 2 * total_p / 10 - 0.000013 * (temp - 273.15) ^ 3 * total_p / 10 - 0.333 * (total_p / 10) ^ 2 - 0.002 * (temp - 273.15) * (total_p / 10) ^ 2) + CDbl(cl) * 0.0355 * (0.668 + 0.44 * CDbl(cl) * 0.0355 + 0.000001 * (300 * total_p / 10 - 2400 * CDbl(cl) * 0.0355 * total_p / 10 + (temp - 273.15) * (80 + 3 * (temp - 273.15) - 3300 * CDbl(cl) * 0.0355 - 13 * total_p / 10 + 47 * CDbl(cl) * 0.0355 * total_p / 10)))) * 1000, True, True)
        End Sub
        ''' <summary>
        ''' Builds the vapor composition from two flashes, turns it into mole fractions, and passes
        ''' them with Kelvin temperature and stored pressure to the equation-of-state density.
        ''' Viscosity then weights per-component values by mole fraction. getGasViscosity calls
        ''' getGasComposition again, so the flash calculations run a second time.
        ''' </summary>
        Public Sub calcGasDensityAndViscosity()
            Dim Temp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)
            Dim total_p As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getValue
            Dim gascomp() As Double = getGasComposition(Temp)
            Dim molevapor() As Double = getMoleFraction(gascomp)
            'calculation of the gas density
            Dim calgasdensity As New GasDensityEoS
            Dim gasdensity As Double = 0
            gasdensity = calgasdensity.CalcGasDensity(Temp, total_p, molevapor)

            getParameter(NameList.GAS_DENSITY).setValue(gasdensity, True, True)

            Dim vaporviscbyelement() As Double = getViscosityByElement(Temp) 'viscosity by component
            Dim gasvisc As Double = getGasViscosity(Temp, vaporviscbyelement)

            getParameter(NameList.GAS_VISCOSITY).setValue(gasvisc, True, True)
        End Sub
        Public Function h2oVaporPressure(ByVal T As Double, ByVal Glycol As Double) As Double
            'Siangsanam and Dobson, Boiling point elevation in natural gas dehydrator operations by the use of mixed glycols, 1982
            'Glycol is % of MEG or TEG in MEG_TEG
            'if [MEG] = 5%, Glycol = 5
            Dim PureWaterVaporPressure As Double
            Dim alpha As Double
            Dim Moleg As Double
            Dim MoleH2O As Double
            Dim megMassFraction As Double
            ' The glycol percent becomes a mass fraction by weighting it with 1132 and the
            ' remainder with 1000; Glycol = 50 gives 566/1066 ≈ 0.531. Dividing by 62.067 and
            ' 18.015 then gives a glycol mole fraction, ≈ 0.247 in this example.
            megMassFraction = Glycol / 100 * 1132 / (1132 * Glycol / 100 + (1 - Glycol / 100) * 1000)

            Moleg = megMassFraction / 62.067 / (megMassFraction / 62.067 + (1 - megMassFraction) / 18.015)
            MoleH2O = 1 - Moleg

            ' Any positive glycol uses a mole-fraction blend of two vapor-pressure terms, scaled
            ' by 10^5. Zero or negative glycol falls back to the pure-water expression in T alone.
            ' Both branches take T in Kelvin, and both callers divide the result by 10^5.
            If Glycol > 0 Then
                alpha = Moleg * 0.013 * 10 ^ (8.0908 - 2088.9 / (T - 273.15 + 203.5)) + MoleH2O * Math.Exp(23.35013 - 3916.01 / (T - 43)) / 10 ^ 5
                PureWaterVaporPressure = 10 ^ 5 * alpha

            Else
                PureWaterVaporPressure = Math.Exp((73.649 - 7258.2 / T - 7.3037 * Math.Log(T) + 0.0000041653 * T ^ 2))
            End If


            Return PureWaterVaporPressure
        End Function
        ''' <summary>
        ''' Returns one viscosity per component in the 13-slot order of the flash composition, so
        ''' the three tables must stay aligned with that order. Each component uses tr = T/Tc in the
        ''' correction term fv. At T = Tc, tr = 1 and fv ≈ 1.16145 + 0.2422 + 0.1888 ≈ 1.592.
        ''' </summary>
        Public Function getViscosityByElement(ByVal TempInKelvin As Double) As Double()
            Dim molecularweight() As Double = {44.01, 28.014, 34.081, 18.015, 16.043, 30.07, 44.097, 58.124, 72.151, 86.178, 100.204, 114.231, 62.08}
            Dim volumeparam() As Double = {3.996, 3.667, 3.911428598977851, 3.486021132981455, 3.78, 4.388, 4.934, 5.604, 5.85, 6.264, 6.663, 7.035, 4.53}
            Dim crit_temp() As Double = {190, 99.8, 287.98, 498.2901, 154, 232, 273, 304, 326, 342, 352, 361, 362.6}
            Dim tr(crit_temp.Length - 1) As Double
            Dim fv(crit_temp.Length - 1) As Double
            Dim viscoself(crit_temp.Length - 1) As Double
            For i = 0 To crit_temp.Length - 1
                tr(i) = TempInKelvin / crit_temp(i)
                fv(i) = 1.16145 / tr(i) ^ 0.14874 + 0.52487 / Math.Exp(0.7732 * tr(i)) + 2.16178 / Math.Exp(2.43787 * tr(i))
                viscoself(i) = 0.000026693 * (molecularweight(i) * TempInKelvin) ^ 0.5 / (volumeparam(i) ^ 2 * fv(i)) / 10
            Next

            Return viscoself
        End Function
        ''' <summary>
        ''' Combines two flashes. The dry flash (flag 0) supplies the water slot 3 and the MEG slot
        ''' 12; the glycol flash (flag 1) supplies every other slot. Slot 1 is then rebuilt as the
        ''' pressure the others leave over. Total pressure 10 with the other slots summing to 7
        ''' leaves 3. If they exceed 10, slot 1 is clamped to 0 and the sum then exceeds the case
        ''' pressure.
        ''' </summary>
        Public Function getGasComposition(ByVal TempInKelvin As Double) As Double()

            Dim VaporP1 As Double
            Dim temp1 As Double

            Dim tarray() As Double = Nothing
            Dim yArray2() As Double = Nothing

            Dim dryFlash As flashCalculation.results = getFlashResult(TempInKelvin, 0)  'get the vapor composition modified co2, n2, hc, h2s
            tarray = getPartialPressure(dryFlash, TempInKelvin)   'get partial pressure based on new vapor composition

            Dim glycolFlash As flashCalculation.results = getFlashResult(TempInKelvin, 1)  'get the vapor composition with glycol for dry gas content then modify hc, n2, co2, and h2s
            yArray2 = getPartialPressure(glycolFlash, TempInKelvin) 'get partial pressures

            Dim pressure As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue
            VaporP1 = tarray(12)
            temp1 = tarray(3)

            ' Slot 1 is set to 0 inside the loop so that tarray.Sum below leaves it out.
            For i As Integer = 0 To 12
                Select Case i
                    Case 0
                        tarray(i) = yArray2(i)
                    Case 1
                        tarray(i) = 0
                    Case 2
                        tarray(i) = yArray2(i)
                    Case 3
                        tarray(i) = tarray(i)
                    Case 12
                        tarray(i) = tarray(i) 'temporary use this inconsistent rule
                    Case Else
                        tarray(i) = yArray2(i)
                End Select
            Next
            tarray(1) = pressure - tarray.Sum
            If tarray(1) < 0 Then
                tarray(1) = 0
            End If
            Return tarray
        End Function

        ''' <summary>
        ''' Recomputes the composition instead of taking it as an argument. It then sums viscosity
        ''' times mole fraction over VaporViscosityByElement's length, so molevapor must be at least
        ''' that long. Two components at 50% each with viscosities 1e-5 and 2e-5 give 1.5e-5.
        ''' </summary>
        Public Function getGasViscosity(ByVal TempInKelvin As Double, ByVal VaporViscosityByElement() As Double) As Double
            Dim gascomp() As Double
            'compostion of the gas
            gascomp = getGasComposition(TempInKelvin)
            Dim molevapor() As Double = getMoleFraction(gascomp)
            Dim vaporviscosity As Double = 0
            For i = 0 To VaporViscosityByElement.Length - 1
                vaporviscosity += VaporViscosityByElement(i) * molevapor(i)
            Next

            Return vaporviscosity
        End Function
        Public Function getFlashResult(ByVal tempKelvin As Double, ByVal flag As Integer) As flashCalculation.results
            'flag =0: dry gas
            'flag=1: gas with glycol content
            'flag=-1: gas - glycol
            Dim flashresult1 As flashCalculation.results
            Dim pressure As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getValue
            Dim bulkTempKelvin As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)
            Dim megdeg As Double = 0
            Dim gascomp() As Double
            Dim vaporP As Double = 0
            Dim partialPressure As Double = 0
            Dim co2mole As Double
            Dim n2mole As Double
            Dim h2smole As Double
            Dim c1mole As Double
            Dim c2mole As Double
            Dim c3mole As Double
            Dim C4mole As Double
            Dim C5mole As Double
            Dim C6mole As Double
            Dim C7mole As Double
            Dim C8mole As Double


            ' MEG is considered only when the corrosion type equals TLC_CORROSION, and is then
            ' read from the condensation model. For other types megdeg stays 0 and the plain
            ' vapor-pressure path below is used.
            If getCorrosionCase.getParameter(NameList.CORROSION_TYPE).getStringValue.Equals(NameList.TLC_CORROSION) Then
                megdeg = getCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION).getParameter(NameList.MEG_DEG).getDoubleValue
            Else
                megdeg = 0
            End If
            ' With MEG present, a MEG flash at the bulk temperature (not tempKelvin) gives the
            ' water and MEG partial pressures. The MEG value is written back to the case's
            ' MEG_GAS_CONTENT, which getMixedMolecularWeight and the next getFlashResultMEG read.
            ' Without MEG, the water slot is the vapor pressure at tempKelvin divided by 10^5 and
            ' MEG is 0.
            If megdeg > 0 Then
                Dim flashresult2 As flashCalculation.results = getFlashResultMEG(bulkTempKelvin)
                gascomp = getPartialPressure(flashresult2, bulkTempKelvin) 'return the pressure 
                mCorrosionCase.getParameter(NameList.MEG_GAS_CONTENT).setValue(gascomp(12), True, True)
                partialPressure = gascomp(12) 'mmHg
                vaporP = gascomp(3) 'mmHg
            Else
                vaporP = h2oVaporPressure(tempKelvin, megdeg) / 10 ^ 5
                partialPressure = 0
            End If
            co2mole = mCorrosionCase.getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue
            ' The HAC content is added into the N2 slot, since the 13-slot flash composition has
            ' no separate HAC slot.
            n2mole = mCorrosionCase.getParameter(NameList.N2_GAS_CONTENT).getDoubleValue + mCorrosionCase.getParameter(NameList.HAC_GAS_CONTENT).getDoubleValue
            h2smole = mCorrosionCase.getParameter(NameList.H2S_GAS_CONTENT).getDoubleValue
            c1mole = mCorrosionCase.getParameter(NameList.CH4_GAS_CONTENT).getDoubleValue
            c2mole = mCorrosionCase.getParameter(NameList.C2H6_GAS_CONTENT).getDoubleValue
            c3mole = mCorrosionCase.getParameter(NameList.C3H8_GAS_CONTENT).getDoubleValue
            C4mole = mCorrosionCase.getParameter(NameList.C4H10_GAS_CONTENT).getDoubleValue
            C5mole = mCorrosionCase.getParameter(NameList.C5H12_GAS_CONTENT).getDoubleValue
            C6mole = mCorrosionCase.getParameter(NameList.C6H14_GAS_CONTENT).getDoubleValue
            C7mole = mCorrosionCase.getParameter(NameList.C7H16_GAS_CONTENT).getDoubleValue
            C8mole = mCorrosionCase.getParameter(NameList.C8H18_GAS_CONTENT).getDoubleValue
            Dim gaspartial() As Double = {co2mole, n2mole, h2smole, vaporP, c1mole, c2mole, c3mole, C4mole, C5mole,
                                          C6mole, C7mole, C8mole, partialPressure}
            ' y is the same array object as gaspartial. The loop therefore turns the partial
            ' pressures into fractions of total pressure in place, and gaspartial is overwritten
            ' as well.
            Dim y() As Double = gaspartial
            For i = 0 To gaspartial.Length - 1
                y(i) = gaspartial(i) / pressure
            Next
            Dim flashdryinput As New flashCalculation
            ' flag 0 first lumps every hydrocarbon plus the CO2 and H2S slots into slot 1. It then
            ' resets slot 1 so the fractions sum to 1, with only water, MEG and that slot nonzero.
            If flag = 0 Then
                Dim hedrycomp As Double = 0
                For i = 4 To 11
                    hedrycomp = hedrycomp + y(i)
                    y(i) = 0
                Next
                y(1) = hedrycomp + y(1) + y(0) + y(2)
                y(0) = 0
                y(2) = 0
                If megdeg > 0 Then
                    y(3) = y(3) * 1.01
                    y(12) = y(12) * 1.01
                    y(1) = 1 - y(12) - y(3)
                Else
                    ' Without MEG the water fraction is raised by 2·pressure/1000, capped at 0.3.
                    ' Pressure 100 gives ×1.2, while pressure 200 would give 0.4 and is capped to
                    ' ×1.3. With MEG the increase is a flat 1% on both water and MEG.
                    Dim correction As Double = 2 * pressure / 1000
                    If correction > 0.3 Then
                        correction = 0.3
                    End If
                    y(3) = y(3) * (1 + correction)
                    y(1) = 1 - y(3)
                End If
                flashresult1 = flashdryinput.flash(tempKelvin, pressure, y)
            ElseIf flag = 1 Then
                Dim hellycomp As Double = 0
                hellycomp = y(3) + y(12)
                y(3) = 0
                y(12) = 0
                y(1) = y(1) + hellycomp
                flashresult1 = flashdryinput.flash(tempKelvin, pressure, y)
            Else
                flashresult1 = flashdryinput.flash(tempKelvin, pressure, y)

            End If

            Return flashresult1
        End Function
        ''' <summary>
        ''' Builds the MEG flash input from gas and water rates read from the case. Each rate is
        ''' turned into qg or qw by multiplying by a density and dividing by mw_gas or mw_water. The
        ''' feed fractions are then shares of the sum of these two.
        ''' </summary>
        Public Function getFlashResultMEG(ByVal tempKelvin As Double) As flashCalculation.results
            Dim pressure As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getValue
            Dim inputtype As Integer = getParameter(NameList.INPUT_TYPE).getIntegerValue
            Dim velinputtype As Integer = getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue
            Dim megdeg As Double
            Dim mw_meg As Double
            Dim mw_water As Double
            Dim mw_gas As Double
            Dim Moleg As Double
            Dim megMassFraction As Double
            Dim mixmolwt As Double
            Dim temp As Double
            Dim p1 As Double
            Dim reference_density As Double
            Dim id As Double
            Dim ug As Double
            Dim uw As Double
            Dim qg As Double
            Dim qw As Double
            Dim water_v As Double
            Dim qc As Double

            megdeg = 0
            If (mCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION) IsNot Nothing) Then
                ' MEG_DEG is multiplied by 100 because the mass-fraction step below and
                ' h2oVaporPressure both take a percentage.
                megdeg = mCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION).getParameter(NameList.MEG_DEG).getDoubleValue * 100
            End If

            mw_meg = 62.067
            mw_water = 0.018015
            mw_gas = 0.028014
            megMassFraction = megdeg / 100 * 1132 / (1132 * megdeg / 100 + (1 - megdeg / 100) * 1000)

            Moleg = megMassFraction / mw_meg / (megMassFraction / mw_meg + (1 - megMassFraction) / 18.015)

            mixmolwt = getMixedMolecularWeight()

            temp = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)
            ' p1 uses the ideal-gas form P·M/(R·T) with R = 8.314, pressure scaled by 10^5 and the
            ' result divided by 1000. Multiplying by p1/reference_density rescales the in-pipe gas
            ' volume.
            p1 = (pressure * 10 ^ 5) * mixmolwt / (8.314 * temp) / 1000
            reference_density = getReferenceDensity(mixmolwt)

            id = getParameter(NameList.SECTION_DIAMETER).getModelValue(Unit.METER)

            ' Only these four model names take the branch that can use water cut and mixture
            ' values; all others take the two-phase branch below.
            If ModelName = NameList.MODEL_NAME_THREE_PHASE_FLOW Or ModelName = NameList.MODEL_NAME_THREE_PHASE_WW_FLOW _
       Or ModelName = NameList.MODEL_NAME_LIQUID_LIQUID_MODEL Or ModelName = NameList.MODEL_NAME_OIL_WATER_WW_FLOW Then

                If inputtype = 0 And velinputtype = 1 Then 'mixture velocity and water cut defined flow
                    ' Velocities become daily volumes through area π(D/2)² and 86400 seconds, so
                    ' ug and uw hold rates here. In the flow-rate branches the stored case values
                    ' are used without any unit conversion.
                    ug = mCorrosionCase.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue * Math.PI * (id / 2) ^ 2 * 3600 * 24 * p1 / reference_density

                    Dim uc As Double
                    Dim wc As Double
                    wc = mCorrosionCase.getParameter(NameList.WATER_CUT).getDoubleValue
                    uc = mCorrosionCase.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue
                    uw = wc * uc * Math.PI * (id / 2) ^ 2 * 3600 * 24

                ElseIf inputtype = 0 And velinputtype = 0 Then 'superficial velocity defined flow
                    ug = mCorrosionCase.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue * Math.PI * (id / 2) ^ 2 * 3600 * 24 * p1 / reference_density
                    uw = mCorrosionCase.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue * Math.PI * (id / 2) ^ 2 * 3600 * 24
                ElseIf inputtype = 1 And velinputtype = 1 Then

                    Dim wc As Double
                    ug = mCorrosionCase.getParameter(NameList.GAS_FLOW_RATE).getDoubleValue()
                    wc = mCorrosionCase.getParameter(NameList.WATER_CUT).getDoubleValue()
                    uw = mCorrosionCase.getParameter(NameList.MIXTURE_FLOW_RATE).getDoubleValue * wc
                ElseIf inputtype = 1 And velinputtype = 0 Then
                    ug = mCorrosionCase.getParameter(NameList.GAS_FLOW_RATE).getDoubleValue
                    uw = mCorrosionCase.getParameter(NameList.WATER_FLOW_RATE).getDoubleValue
                End If
            Else
                If inputtype = 0 Then
                    ug = mCorrosionCase.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue * 3.14 * (id / 2) ^ 2 * 3600 * 24 * p1 / reference_density
                    uw = mCorrosionCase.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue * 3.14 * (id / 2) ^ 2 * 3600 * 24
                Else
                    ug = mCorrosionCase.getParameter(NameList.GAS_FLOW_RATE).getDoubleValue
                    uw = mCorrosionCase.getParameter(NameList.WATER_FLOW_RATE).getDoubleValue
                End If
            End If

            ' qc = 0 when both rates are 0, and every feed fraction below then becomes NaN.
            qg = ug * reference_density / mw_gas
            water_v = mCorrosionCase.getParameter(NameList.WATER_DENSITY).getDoubleValue
            qw = uw * water_v / mw_water

            qc = qw + qg

            Dim flashdryinput As New flashCalculation

            Dim vaporP As Double = h2oVaporPressure(tempKelvin, megdeg) / 10 ^ 5
            ' At 100% MEG the water vapor pressure is forced to 0.
            If megdeg = 100 Then
                vaporP = 0
            End If

            Dim partialPressure As Double = 0
            If megdeg > 0 Then
                partialPressure = mCorrosionCase.getParameter(NameList.MEG_GAS_CONTENT).getDoubleValue
            Else
                partialPressure = 0
            End If

            Dim co2mole As Double = mCorrosionCase.getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue
            Dim n2mole As Double = mCorrosionCase.getParameter(NameList.N2_GAS_CONTENT).getDoubleValue + mCorrosionCase.getParameter(NameList.HAC_GAS_CONTENT).getDoubleValue
            Dim h2smole As Double = mCorrosionCase.getParameter(NameList.H2S_GAS_CONTENT).getDoubleValue
            Dim c1mole As Double = mCorrosionCase.getParameter(NameList.CH4_GAS_CONTENT).getDoubleValue
            Dim c2mole As Double = mCorrosionCase.getParameter(NameList.C2H6_GAS_CONTENT).getDoubleValue
            Dim c3mole As Double = mCorrosionCase.getParameter(NameList.C3H8_GAS_CONTENT).getDoubleValue
            Dim C4mole As Double = mCorrosionCase.getParameter(NameList.C4H10_GAS_CONTENT).getDoubleValue
            Dim C5mole As Double = mCorrosionCase.getParameter(NameList.C5H12_GAS_CONTENT).getDoubleValue
            Dim C6mole As Double = mCorrosionCase.getParameter(NameList.C6H14_GAS_CONTENT).getDoubleValue
            Dim C7mole As Double = mCorrosionCase.getParameter(NameList.C7H16_GAS_CONTENT).getDoubleValue
            Dim C8mole As Double = mCorrosionCase.getParameter(NameList.C8H18_GAS_CONTENT).getDoubleValue
            Dim gasPartialNew() As Double = {co2mole, n2mole, h2smole, vaporP, c1mole, c2mole, c3mole, C4mole, C5mole,
                                          C6mole, C7mole, C8mole, partialPressure}

            ' Sums CO2, N2 (with HAC), H2S and all hydrocarbons into slot 1. The loop then clears
            ' those source slots, so the MEG flash sees a single lumped gas.
            Dim totnvvc = gasPartialNew(0) + gasPartialNew(1) + gasPartialNew(2)
            For y = 4 To 11
                totnvvc = totnvvc + gasPartialNew(y)
            Next
            gasPartialNew(1) = totnvvc

            ' Feed fractions: slot 1 = lumped fraction·qg/qc, slot 3 = (qw·(1−Moleg) + water
            ' fraction·qg)/qc, slot 12 = qw·Moleg/qc. Example: qg = 3, qw = 1, Moleg = 0.25,
            ' lumped fraction 0.9, water 0.1. Slot 1 = 0.675, slot 3 = (0.75+0.3)/4 = 0.2625, slot
            ' 12 = 0.0625, total 1.0.
            For y = 0 To gasPartialNew.Length - 1
                Select Case y
                    Case 0
                        gasPartialNew(y) = 0
                    Case 1
                        gasPartialNew(y) = gasPartialNew(y) / pressure * qg / qc
                    Case 3
                        gasPartialNew(y) = (qw * (1 - Moleg) + gasPartialNew(y) / pressure * qg) / qc
                    Case 2
                        gasPartialNew(y) = 0
                    Case 4, 5, 6, 7, 8, 9, 10, 11
                        gasPartialNew(y) = 0
                    Case 12
                        gasPartialNew(gasPartialNew.Length - 1) = qw * Moleg / qc
                End Select

            Next
            Return flashdryinput.flashMEG(tempKelvin, pressure, gasPartialNew)
        End Function
        ''' <summary>
        ''' Multiplies each flash vapor fraction Y by the case total pressure, keeping the flash's
        ''' slot order and length.
        ''' </summary>
        Public Function getPartialPressure(ByVal flashResult As flashCalculation.results, ByVal tempKelvin As Double) As Double()
            Dim totalpressure As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getValue
            Dim gascomp(flashResult.Y.Length - 1) As Double
            For i = 0 To gascomp.Length - 1
                gascomp(i) = flashResult.Y(i) * totalpressure
            Next
            Return gascomp
        End Function
        ''' <summary>
        ''' Divides by the same TOTAL_PRESSURE value, so applying it to getPartialPressure output
        ''' returns the flash's Y fractions.
        ''' </summary>
        Public Function getMoleFraction(ByVal PartialPressure() As Double) As Double()
            Dim totalpressure As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getValue
            Dim molevapornew(PartialPressure.Length - 1) As Double
            For i = 0 To molevapornew.Length - 1
                molevapornew(i) = PartialPressure(i) / totalpressure
            Next
            Return molevapornew
        End Function
#End Region
        Public Function getFlowCharacteristics() As FlowCharacteristics
            Return mFlowCharacteristics
        End Function
        ''' <summary>
        ''' Turns a corrosion rate into an iron rate over the current section: rate × 4.55e-6 × step
        ''' length × diameter × an angle. For the two named oil-water models in stratified or
        ''' semi-dispersed flow the angle is acos(1 − 2h/D), so D times it is the wetted arc. h =
        ''' D/4 gives π/3 ≈ 1.047 and h = D/2 gives π/2. Other patterns use π, the full
        ''' circumference; other models ask FlowCharacteristics.
        ''' </summary>
        Public Function calcFeRatefromFlux(ByVal corrosionRate As Double) As Double
            Dim feflux As Double = corrosionRate * 4.55 * 10 ^ -6
            Dim ps As PipeSection = mCorrosionCase.getCurrentSection
            Dim wettedFactor As Double
            If ModelName = NameList.MODEL_NAME_OIL_WATER_WW_FLOW Or ModelName = NameList.MODEL_NAME_LIQUID_LIQUID_MODEL Then
                Dim tt As String = getParameter(NameList.FLOW_PATTERN).getStringValue
                If tt = NameList.FLOW_PATTERN_STRATIFIED Then
                    wettedFactor = Math.Acos((1 - 2 * getParameter(NameList.WATER_LAYER_THICKNESS).getDoubleValue / getParameter(NameList.SECTION_DIAMETER).getDoubleValue))
                ElseIf tt = NameList.FLOW_PATTERN_WATER_IN_OIL_SEMI_DISPERSED Then
                    wettedFactor = Math.Acos((1 - 2 * getParameter(NameList.WATER_LAYER_THICKNESS).getDoubleValue / getParameter(NameList.SECTION_DIAMETER).getDoubleValue))
                Else
                    wettedFactor = Math.PI
                End If
            Else
                wettedFactor = mFlowCharacteristics.calcWettingFactor()
            End If


            Return feflux * ps.getStepLength * ps.getDiameter * wettedFactor
        End Function

        ''' <summary>
        ''' The rate is used without rescaling, and the wetting factor comes from the overridable
        ''' calcFeFluxFactor, so subclasses can change it.
        ''' </summary>
        Public Function calcFePrecipFeCO3Flux(ByVal PrecipRate As Double) As Double
            Dim precipflux As Double = PrecipRate
            Dim ps As PipeSection = mCorrosionCase.getCurrentSection
            Return precipflux * ps.getStepLength * ps.getDiameter * calcFeFluxFactor()
        End Function

        ''' <summary>
        ''' TEMPERATURE is treated as Celsius and shifted by 273.15 in each term, and
        ''' Math.Log(x)/Math.Log(10) is log10. Ionic strength enters through its square root and
        ''' linearly, and the whole expression is a power of 10.
        ''' </summary>
        Public Function getFeCO3Ksp() As Double
            Dim Temp As Double
            Temp = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue

            getFeCO3Ksp = 10 ^ (-59.3498 - 0.041377 * (Temp + 273.15) - 2.1963 / (Temp + 273.15) + 24.5724 * Math.Log(Temp + 273.15) / Math.Log(10) + 2.518 * mCorrosionCase.getParameter(NameList.IONIC_STRENGTH).getDoubleValue ^ 0.5 - 0.657 * mCorrosionCase.getParameter(NameList.IONIC_STRENGTH).getDoubleValue)

        End Function

        Protected Overridable Function calcFeFluxFactor() As Double

            Return mFlowCharacteristics.calcWettingFactor()

        End Function

        ''' <summary>
        ''' The list is created on first add, so a model that never adds properties keeps
        ''' mFlowProperties as Nothing, and getFlowProperties returns Nothing.
        ''' </summary>
        Protected Overridable Sub addFlowProperties(ByVal f As FlowProperties)

            If mFlowProperties Is Nothing Then
                mFlowProperties = New List(Of FlowProperties)
            End If

            mFlowProperties.Add(f)
        End Sub

        Public Overridable Function getFlowPattern() As String
            Return getParameter(NameList.FLOW_PATTERN).getStringValue
        End Function

        Public Overridable Function getFlowProperties() As List(Of FlowProperties)
            Return mFlowProperties
        End Function


        'this is for showing detailed information in the View Data
        Public Overridable Function getPlotSeries() As ArrayList
            ' The base model has no plot data. Every getPlot member returns Nothing until a
            ' subclass overrides it, so callers must handle Nothing.
            Return Nothing
        End Function
        Public Overridable Function getPlotName() As String
            Return Nothing
        End Function
        Public Overridable Function getPlotXAxisName() As String
            Return Nothing
        End Function
        Public Overridable Function getPlotYAxisName() As String
            Return Nothing
        End Function
        Public Overridable Function getPlotXAxisParam() As AbstractParameter
            Return Nothing
        End Function
        Public Overridable Function getPlotYAxisParam() As AbstractParameter
            Return Nothing
        End Function
        ''' <summary>
        ''' Empty hook, called by afterCalculation after the base completion and before the done
        ''' flag is set.
        ''' </summary>
        Protected Overridable Sub collectOutputValues()

        End Sub
        ''' <summary>
        ''' Order: base completion, output collection, done flag and state, then listener
        ''' notification. Listeners therefore already see mIsCalculationDone as True and the state
        ''' set by identifyState; mState is set to 2 before identifyState runs.
        ''' </summary>
        Public Overrides Sub afterCalculation()
            MyBase.afterCalculation()
            collectOutputValues()

            mIsCalculationDone = True
            mState = 2
            identifyState()

            notifyStateListeners()
        End Sub

        ''' <summary>
        ''' Mole-fraction weighted gas heat capacity. The water vapor share is vapor pressure over
        ''' total pressure, H2S and CO2 come from the chemistry model as fractions, and the
        ''' remainder takes the CH4 value. Water 0.02, H2S 0.01 and CO2 0.05 leave 0.92 for the CH4
        ''' term. A chemistry model must exist on the case.
        ''' </summary>
        Public Function calcCpMixture() As Double
            Dim calTemp As Double = CType(mCorrosionCase.getParameter(NameList.TEMPERATURE), Parameter).getModelValue(Unit.KELVIN)

            Dim vaporcp, CO2cp, CH4cp, H2Scp, partialDryGas As Double

            vaporcp = ChemCalc.getCpWater(calTemp)
            CO2cp = ChemCalc.getCpCO2(calTemp)
            CH4cp = ChemCalc.getCpCH4(calTemp)
            H2Scp = ChemCalc.getCpH2S(calTemp)

            Dim partialpvc As Double = ChemCalc.H2Opressure(calTemp) / mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue

            Dim chemmodel As ChemistryModel = CType(mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL), ChemistryModel)
            Dim molH2S As Double = chemmodel.getParameter(NameList.H2S_GAS_CONTENT).getModelValue(Unit.MOL_PERCENTAGE)
            Dim molCO2 As Double = chemmodel.getParameter(NameList.CO2_GAS_CONTENT).getModelValue(Unit.MOL_PERCENTAGE)

            molH2S = Unit.FRACTION.convertFrom(molH2S, Unit.MOL_PERCENTAGE)
            molCO2 = Unit.FRACTION.convertFrom(molCO2, Unit.MOL_PERCENTAGE)

            partialDryGas = 1 - partialpvc - molH2S - molCO2

            Return CH4cp * partialDryGas + CO2cp * molCO2 + vaporcp * partialpvc + H2Scp * molH2S

        End Function
        Public Overridable Function getH2SForCorrsim() As Double
            Return mCorrosionCase.getParameter(NameList.H2S_GAS_CONTENT).getDoubleValue
        End Function
        Public Overridable Function getWaterDensity() As Double
            Return getParameter(NameList.WATER_DENSITY).getDoubleValue
        End Function
        Public Overridable Function getWaterViscosity() As Double
            Return getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        End Function
        Public Overridable Function getOilDensity() As Double
            Return getParameter(NameList.OIL_DENSITY).getDoubleValue
        End Function
        ''' <summary>
        ''' The base version traces and returns NaN, so calcTotalDensity and calcTotalMul yield NaN
        ''' unless a subclass overrides it.
        ''' </summary>
        Public Overridable Function getWaterCut() As Double
            Trace.WriteLine("GetWaterCut not implemented in " + mModelName)
            Return Double.NaN
        End Function
        Public Overridable Function getWaterLayerVelocity() As Double
            Return getWaterLayerVelocityParam.getDoubleValue
        End Function
        ''' <summary>
        ''' By default the water layer velocity is the superficial water velocity. writeCaseFile
        ''' uses this overridable accessor, so an override also changes that case-file column.
        ''' </summary>
        Public Overridable Function getWaterLayerVelocityParam() As Parameter
            Return CType(getParameter(NameList.SUPERFICIAL_WATER_VELOCITY), Parameter)
        End Function
        Public Overridable Function getWaterLayerThickness() As Double
            Return getParameter(NameList.WATER_LAYER_THICKNESS).getDoubleValue
        End Function
        Public Overridable Function getWallShearStress() As Double
            Return getParameter(NameList.WSS_IN_WATER_LAYER).getDoubleValue
        End Function
        ''' <summary>
        ''' 16/Re below Re 1900, the turbulent value above 2200, and a straight line between.
        ''' Example at Re = 2050 on a smooth pipe: laminar 0.00780, turbulent 0.046/2050^0.2 ≈
        ''' 0.01001, blended ≈ 0.00891, the midpoint. Roughness and diameter must share a unit, and
        ''' Re = 0 makes the laminar term infinite.
        ''' </summary>
        Public Function calcFrictionFactor(ByVal Re As Double) As Double
            Dim id As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue 'pipe ID
            Dim er As Double = getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue 'pipe roughness

            Dim ff_lam As Double = 16.0 / Re
            Dim ff_tur As Double
            If er = 0 Then
                ff_tur = 0.046 / Math.Pow(Re, 0.2)
            Else 'if roughness is not zero, use Colebrook Equation

                ff_tur = (1.0 / (-2.0 * Math.Log10(er / id / 3.7 - 4.518 / Re * Math.Log10(6.9 / Re + (er / id / 3.7) ^ 1.11)))) ^ 2 / 4.0
            End If

            Dim ff As Double
            If Re < 1900 Then
                ff = ff_lam
            ElseIf Re > 2200 Then
                ff = ff_tur
            Else
                Dim slop As Double
                slop = (ff_tur - ff_lam) / (2200 - 1900)
                ff = slop * Re - (slop * 1900 - ff_lam)
            End If


            Return ff
        End Function
        ''' <summary>
        ''' Volume-weighted by water cut: wc = 0.3 with 1000 and 800 kg/m³ gives 860.
        ''' </summary>
        Public Overridable Function calcTotalDensity() As Double
            Dim wc As Double = getWaterCut()
            Return getWaterDensity() * wc + getOilDensity() * (1 - wc)
        End Function
        ''' <summary>
        ''' Combines the current section's diameter with this class's mixture density and mixture
        ''' viscosity.
        ''' </summary>
        Public Function calcReynoldsNumber() As Double
            Return CType(mCorrosionCase.getCurrentSection(), PipeSection).getDiameter() * calcTotalDensity() / calcTotalMul()
        End Function
        ''' <summary>
        ''' Log-linear blend, a geometric mean weighted by water cut. wc = 0.5 with 0.001 and 0.01
        ''' Pa·s gives √(1e-5) ≈ 0.00316. A zero viscosity makes Math.Log return negative infinity.
        ''' </summary>
        Public Function calcTotalMul() As Double
            Dim wc As Double = getWaterCut()
            Return Math.Exp(wc * Math.Log(getParameter(NameList.WATER_VISCOSITY).getDoubleValue()) + (1 - wc) * Math.Log(getParameter(NameList.OIL_VISCOSITY).getDoubleValue()))
        End Function
        ''' <summary>
        ''' At 293.15 K the exponent is 0, so the result is 0.001002 divided by water density, e.g.
        ''' 1.002e-6 at 1000 kg/m³. The denominator of the exponent reaches zero at 168.15 K.
        ''' </summary>
        Public Function getKinematicViscosity() As Double
            'Taitel and Dukler 1976
            Dim kin_v As Double
            Dim temp As Double = getViscTemperatureKelvin()
            kin_v = 0.001002 / getWaterDensity() * 10 ^ ((1.3272 * (293.15 - temp) - 0.001053 * (-293.15 + temp) ^ 2) / (temp - 168.15))
            Return kin_v
        End Function
        ''' <summary>
        ''' With a condensation model the temperature is the mean of its interface temperature and
        ''' the bulk temperature, e.g. 330 K and 350 K give 340 K. Without one, it is the bulk
        ''' temperature.
        ''' </summary>
        Public Function getViscTemperatureKelvin() As Double
            Dim vtemp As Double

            Dim tc_model As AbstractModel = mCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION)
            If tc_model IsNot Nothing Then
                Dim tempInterface As Double = tc_model.getParameter(NameList.INTERFACE_TEMPERATURE).getModelValue(Unit.KELVIN)
                Dim tempBulk As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)
                vtemp = (tempInterface + tempBulk) / 2
            Else
                vtemp = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)
            End If

            Return vtemp
        End Function

        ''' <summary>
        ''' Forwards to FlowCharacteristics, which must already be assigned.
        ''' </summary>
        Public Sub setPipeSection(ByRef section As PipeSection)
            mFlowCharacteristics.setPipeSection(section)
        End Sub

        Public Function heatLoss() As Double
            Return mFlowCharacteristics.heatLoss()
        End Function
        ''' <summary>
        ''' Volume rate in m³/s times a water density from ChemCalc. TEMPERATURE is passed as
        ''' stored, without unit conversion.
        ''' </summary>
        Public Function calcWaterMassRate() As Double
            Dim vaportemp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue
            Return getParameter(NameList.WATER_FLOW_RATE).getModelValue(Unit.METER_3_PER_SECOND) * ChemCalc.calcWaterDensity(vaportemp)
        End Function
        ''' <summary>
        ''' Standard gas volume rate times a standard density that ChemCalc derives from Kelvin
        ''' temperature, pressure and GAS_DENSITY.
        ''' </summary>
        Public Overridable Function calcGasMassRate() As Double
            Dim gasflowrate As Double = getParameter(NameList.GAS_FLOW_RATE).getModelValue(Unit.STANDARD_METER_3_PER_SECOND)
            Dim calTemp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)
            Dim totalp As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue
            Dim superficialvelocty As Double = getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue


            Return gasflowrate * ChemCalc.calStdDensity(calTemp, totalp, getParameter(NameList.GAS_DENSITY).getDoubleValue)

        End Function
        Public Overridable Function calcOilMassRate() As Double
            Dim oilflowrate As Double = getParameter(NameList.OIL_FLOW_RATE).getModelValue(Unit.METER_3_PER_SECOND)
            Dim oildensity As Double = getParameter(NameList.OIL_DENSITY).getDoubleValue
            Return oilflowrate * oildensity
        End Function
        ''' <summary>
        ''' Energy balance over one step: the temperature drop is heat loss divided by the sum of
        ''' mass rate times heat capacity over gas, water and oil. Heat loss 5000 with a capacity
        ''' sum of 1000 gives a 5 K drop. The result is converted back to Celsius before returning.
        ''' </summary>
        Public Function calcNewTemperature(ByVal CurrentSection As PipeSection) As Double
            Dim temp As Double = CType(mCorrosionCase.getParameter(NameList.TEMPERATURE), Parameter).getModelValue(Unit.KELVIN)
            Dim pressure As Double = CType(mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE), Parameter).getModelValue(Unit.BAR)
            Dim rhoG As Double

            rhoG = getParameter(NameList.GAS_DENSITY).getDoubleValue

            Dim nc As Double
            Dim qtotal As Double
            Dim qw As Double
            Dim qo As Double
            Dim Cpw As Double
            Dim Cpm As Double
            Dim Cpo As Double
            Dim newtemp As Double
            Dim deltaT, deltaH As Double
            Dim minLength As Double
            Dim stepLength As Double

            nc = heatLoss()
            qtotal = calcGasMassRate()
            qw = calcWaterMassRate()
            qo = calcOilMassRate()

            Cpw = ChemCalc.getCpWaterliq()
            Cpm = calcCpMixture()
            Cpo = getParameter(NameList.OIL_HEAT_CAPACITY).getDoubleValue

            deltaH = qtotal * Cpm + qw * Cpw + qo * Cpo

            deltaT = nc / deltaH

            newtemp = temp - deltaT

            Dim tsource As Double = CurrentSection.getParameter(NameList.OUTSIDE_TEMPERATURE).getModelValue(Unit.KELVIN)
            stepLength = mCorrosionCase.getParameter(NameList.STEP_LENGTH).getDoubleValue
            Dim toler As Double = 1.2

            ' The step must not exceed minLength. Capacity 1000, a 30 K difference from outside,
            ' heat loss 5000 and step 100 give 1000·30/50/1.2 = 500, so a step of 100 passes. Zero
            ' heat loss gives an infinite or NaN minLength, which never throws.
            minLength = deltaH * Math.Abs(temp - tsource) / (Math.Abs(nc) / stepLength) / toler

            If stepLength > minLength Then
                Throw New MulticorpException(String.Format(Messages.ERR_INVALID_CALCULATION_INTERVAL, CurrentSection.DisplayName, Math.Round(minLength).ToString + " " + Unit.METER.getName))
            End If

            Return Unit.CELSIUS.convertFrom(newtemp, Unit.KELVIN)

        End Function

        ''' <summary>
        ''' Writes a header line of descriptions and a value line in the same six-column order, each
        ''' ending with a line break, then an extra blank line. The first three values use the
        ''' parameters' own case-file strings. Density, viscosity and wall shear stress come from
        ''' overridable getters formatted with caseFileNumberFormat.
        ''' </summary>
        Public Overrides Sub writeCaseFile(ByRef caseFileStream As StreamWriter)
            Dim flowCaseFileComments As String = NameList.CASE_FILE_COMMENTS_STARTER
            Dim flowCaseFileValues As String = ""

            Dim pmt As AbstractParameter
            'add comments
            pmt = getParameter(NameList.WATER_LAYER_THICKNESS)
            flowCaseFileComments &= pmt.toCommentsString() & ","
            flowCaseFileValues &= pmt.toCaseFileString() & ","

            pmt = getWaterLayerVelocityParam()
            flowCaseFileComments &= pmt.toCommentsString() & ","
            flowCaseFileValues &= pmt.toCaseFileString() & ","

            pmt = getParameter(NameList.SECTION_DIAMETER)
            flowCaseFileComments &= pmt.toCommentsString() & ","
            flowCaseFileValues &= pmt.toCaseFileString() & ","


            flowCaseFileComments &= getParameter(NameList.WATER_DENSITY).toCommentsString() & ","
            flowCaseFileValues &= getWaterDensity.ToString(AbstractModel.caseFileNumberFormat) & ","

            ' The viscosity and wall shear stress headers are fixed text, not taken from a
            ' parameter.
            flowCaseFileComments &= "Dynamic Viscosity / (Pa.s)" & ","
            flowCaseFileValues &= getWaterViscosity().ToString(AbstractModel.caseFileNumberFormat) & ","

            flowCaseFileComments &= "Wall Shear Stress / (Pa)" & vbCrLf
            flowCaseFileValues &= getWallShearStress().ToString(AbstractModel.caseFileNumberFormat) & vbCrLf


            caseFileStream.Write(flowCaseFileComments & flowCaseFileValues & vbCrLf)

        End Sub

        ''' <summary>
        ''' Equal densities also fail. The check throws InputException instead of returning a
        ''' result.
        ''' </summary>
        Public Sub checkOilWaterDensity()
            If getParameter(NameList.WATER_DENSITY).getDoubleValue <= getParameter(NameList.OIL_DENSITY).getDoubleValue Then
                Throw New InputException("Flow calculation cannot be performed: Water Density MUST be larger than Oil Density")
            End If
        End Sub

        ''' <summary>
        ''' The chemistry model is optional. When the case has one, both the case and that model
        ''' must be done; otherwise only the case.
        ''' </summary>
        Public Overrides Function arePreprocsDone() As Boolean


            If mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL) IsNot Nothing Then
                Return mCorrosionCase.IsDone And mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).IsDone
            Else
                Return mCorrosionCase.IsDone
            End If

        End Function

        ''' <summary>
        ''' Substring match, so any flow-pattern string containing the stratified keyword counts as
        ''' stratified.
        ''' </summary>
        Public Overridable Function isStratified() As Boolean
            Return getParameter(NameList.FLOW_PATTERN).getStringValue.Contains(NameList.KEYWORD_STRATIFIED)
        End Function

        ''' <summary>
        ''' The same substring rule, applied to the wetting-phase string.
        ''' </summary>
        Public Overridable Function isWaterWetting() As Boolean
            Return getParameter(NameList.WETTING_PHASE).getStringValue.Contains(NameList.KEYWORD_WATER)
        End Function

        ''' <summary>
        ''' Reports the flag that afterCalculation sets.
        ''' </summary>
        Public Overrides Function areSubProcsDone() As Boolean
            Return mIsCalculationDone
        End Function

        Public Overrides Sub onModelStateChanged(ByVal sender As AbstractModel)
            MyBase.onModelStateChanged(sender)
        End Sub

        ''' <summary>
        ''' Subscribes only to the chemistry model, the one model besides the case that
        ''' arePreprocsDone checks.
        ''' </summary>
        Public Overrides Sub listenToPrerequisiteModels()
            MyBase.listenToModel(mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL))
        End Sub

        ''' <summary>
        ''' Constant in the base class; getCpPhase is its heat-capacity counterpart and defaults to
        ''' the liquid-water value.
        ''' </summary>
        Public Overridable Function getKcPhase() As Double
            'Usagelib v101 calculates kc using water parameters [use water phase constants]
            'Corrsim calculates kc using oil parameters
            Return 0.58
        End Function

        Public Overridable Function getCpPhase() As Double
            Return ChemCalc.getCpWaterliq()
        End Function

        ''' <summary>
        ''' Empty by default; it has behaviour only through a subclass override.
        ''' </summary>
        Public Overridable Sub setVisibilityAdvancedFlowParams()

        End Sub

        ''' <summary>
        ''' Both overloads do nothing, so adding sections through a flow model has no effect.
        ''' </summary>
        Public Overrides Sub addSection()
            'do nothing
        End Sub
        Public Overrides Sub addSection(ByVal modelName As String, Optional ByVal displayName As String = Nothing)
            'do nothing
        End Sub

        ''' <summary>
        ''' Empty by default; a subclass override supplies any behaviour.
        ''' </summary>
        Public Overridable Sub stopSolver()

        End Sub
    End Class
End Namespace
