' Runs a transient iron corrosion simulation for one point of a corrosion case, stepping time
' forward and recording corrosion rate, potential, species concentrations, pH and porosity.
' prepareSimulation copies temperature, pressure, gas content, chemistry and flow inputs from the
' case's chemistry and flow models. It then derives water properties and NaCl-based concentrations
' and resets the time step and scale state. startSimulation makes sure the chemistry model has
' calculated, calls prepareSimulation and runs simulate on a new thread. Each step of simulate
' rebuilds the layer-growth, mass-transfer and electrochemical objects from the state the previous
' step left, then writes the new state back to the shared fields. simulationfinished hands the
' collected results and selected species names to the case's post-processing model.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.criticalevent
Imports System.ComponentModel.Design
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.postprocessing
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.util.plot
Imports System.Threading
Imports System.Math
Namespace transient
''' <summary>
''' Freecorp model
''' </summary>
Public Class FreeCorpModel
    Inherits PointModel


#Region "Corrosion case variable calculated from preprocessing"

   
    ''' <summary>
    ''' Only handed to WaterChemistry when simulate creates it at the start of a run.
    ''' </summary>
    Public Fetag As Boolean = True
    ''' <summary>
    ''' Passed with rotationSpeed to MassTransferConstants on every step; neither is set from case
    ''' parameters in this class.
    ''' </summary>
    Public equipType As GlobalData.equipmentType = GlobalData.equipmentType.pipeline
    Public rotationSpeed As Double = 1000
    ''' <summary>
    ''' Elapsed simulated seconds; prepareSimulation resets it to zero and simulate advances it by
    ''' delta_t until it reaches the duration.
    ''' </summary>
    Public time As Double     ' '[s]' simulation time 
    ''' <summary>
    ''' Current step length in seconds; prepareSimulation sets it to 0.01, and simulate grows it by
    ''' 10% per step and caps it at 3600.
    ''' </summary>
    Public delta_t As Double   ' '[s]' simulation time 
    ''' <summary>
    ''' Filled by simulate with one LoopResult per recorded step; simulationfinished rewrites the
    ''' stored times to minutes.
    ''' </summary>
    Private result As List(Of LoopResult)
    Public Property FreecorpResult As List(Of LoopResult)
        Get
            Return result
        End Get
        Set(value As List(Of LoopResult))
            result = value
        End Set
    End Property
    Public oparray(,) As Double
    Public Nrow As Integer
    Public Ncol As Integer
    ''' <summary>
    ''' Seed value used only by the first step. After that, each step stores 1.16 times the
    ''' electrochemical iron current and feeds it into the next step's layer-growth and
    ''' electrochemical objects.
    ''' </summary>
    Public corrosionRate As Double = 0.001  ' '[mm/yr]' corrosion rate of iron due to water species 
    Public Ecorr As Double '[V]' corrosion potential of Iron in mild steel
    ''' <summary>
    ''' 21 rows, one per species, indexed like GlobalData.Zcharge and like the order of the output
    ''' options. Rows 12 and 13 are set from NaCl in prepareSimulation, and after each step the
    ''' whole array is replaced by the WaterChemistry array.
    ''' </summary>
    Public concSpecies(20, 2) As Double ' '[mol/m^3]', concentration of water species.
    Public pH(2) As Double         ' '[]' pH of the solution

    ''' <summary>
    ''' Three entries each; prepareSimulation resets porosity to 0.999 and tortuosity to 1, and
    ''' porosity is copied into every LoopResult.
    ''' </summary>
    Public porosity(2) As Double 'porosity
    Public Tortuosity(2) As Double 'tortuosity tao
    ''' <summary>
    ''' Both thicknesses start at zero and are read back from CorrosionProductLayersGrowth after
    ''' each step, so growth accumulates across steps.
    ''' </summary>
    Public Delta_scale As Double      ' '[m]' final thickness of corrosion product layer (scale)
    Public Delta_scale_m As Double   ' '[m]' final thickness of corrosion product layer (scale)
    Public waterviscosity As Double
    ''' <summary>
    ''' Temperature correction for diffusion; it is exactly 1 at 20 degrees, see prepareSimulation.
    ''' </summary>
    Public diffTcorrection As Double
    Public waterdensity As Double ' '[kg/m^3]' density
    Public ionic As Double  '[]' ionic streight of the solution

#End Region

    ''' <summary>
    ''' crc and wc are built once per run in simulate; cplg, MS and ECM are rebuilt on every step.
    ''' </summary>
    Private MS As MassTransferConstants
    Private wc As WaterChemistry
    Private crc As ChemicalReactionConstant
    Private cplg As CorrosionProductLayersGrowth
    Private ECM As ElectroChemicalModel

    ''' <summary>
    ''' Only sets the model and display names; inputs are loaded later by prepareSimulation.
    ''' </summary>
    Sub New()
        mModelName = NameList.MODEL_NAME_FREECORP
        mDisplayName = NameList.MODEL_NAME_FREECORP_DISP
    End Sub

    Public Overrides Function getDescId() As String
        Return NameList.DESC_FREECORP_MODEL
    End Function

    Public Overrides Function arePreprocsDone() As Boolean
        ' Preprocessing counts as done when the case's chemistry model passes the base
        ' prerequisite check.
        Return isPrereqDone(mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL))
    End Function

    Public Overrides Function getTemperatureParameter() As Parameter
        Return mCorrosionCase.getParameter(NameList.TEMPERATURE)
    End Function

    Public Overrides Function getTemperatureKelvin() As Double
        ' Reads the temperature from the corrosion case, not from this model's own copy, converted
        ' to Kelvin.
        Return mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN, False)
    End Function


    Public Overrides Sub buildOutputOptions()

    End Sub
    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        ' The clone starts with fresh state; only the corrosion case link carries over, taken from
        ' the given parent when there is one.
        Dim newModel As New FreeCorpModel()
        If parent Is Nothing Then
            newModel.setCorrosionCase(getCorrosionCase())
        Else
            newModel.setCorrosionCase(parent)
        End If
        Return newModel
    End Function
    'check the selection of Corrosion Type and FLow Type at the beginning of simulation
    Public Overrides Function isCorrosionPossible(Optional ByVal showError As Boolean = True) As Boolean

        ' A zero or negative integer value means no corrosion type or flow type has been chosen;
        ' both must be positive for the run to go ahead.
        Dim corrosionTypeSelected As Boolean = (mCorrosionCase.getParameter(NameList.CORROSION_TYPE)).getIntegerValue > 0
        Dim flowTypeSelected As Boolean = (mCorrosionCase.getParameter(NameList.FLOW_TYPE)).getIntegerValue > 0

        Dim correctionPossible As Boolean

        correctionPossible = corrosionTypeSelected And flowTypeSelected

        If Not correctionPossible Then
            Trace.WriteLine("Simulation is locked. Please select corrosion type and flow type before running simulation.", TraceEventType.Error.ToString)
        End If
        Return correctionPossible
    End Function

    'get the input/output parameters of freecorp.
    Public Overrides Sub setInputsAndOutputs()
        getParameter(NameList.ENABLE_MIC).setVisibility(False)
    End Sub

    Public Overrides Sub setupParamsDependency()
        CType(getParameter(NameList.CO2_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
        CType(getParameter(NameList.H2S_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
    End Sub
    '===========================================================================================================

    ' set to select all output options
    ' ***************************************************************
    Public Sub selectAllOutputOptions()
        ' The selection decides which species rows simulate stores and which names
        ' simulationfinished passes on.
        Dim aParameter As ListParameter = CType(getParameter(NameList.OUTPUT_OPTIONS), ListParameter)
        For Each item As ListParameterItem In aParameter.Items
            item.Selected = True
        Next
    End Sub

    Public Sub removeAllOutputOptions()
        Dim aParameter As ListParameter = CType(getParameter(NameList.OUTPUT_OPTIONS), ListParameter)
        For Each item As ListParameterItem In aParameter.Items
            item.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Reports valid whatever options are selected.
    ''' </summary>
    Public Overrides Function makeOptionState() As ModelState
        Return AbstractModel.ModelState.Valid
    End Function

    ' add all the concentration of species in the water into the item list of output options
    'The list of species is defined in GlobalData.species enumeration
    Public Overrides Sub makeOutputOptionList()
        Dim param As ListParameter = CType(getParameter(NameList.OUTPUT_OPTIONS), ListParameter)
        ' The list is filled only when it is empty, so existing user selections survive repeated
        ' calls.
        If param.Items.Count <= 0 Then
            Dim speciesArray = System.Enum.GetValues(GetType(GlobalData.species))
            ' Species are added in enumeration order; simulate relies on this order matching the
            ' rows of concSpecies.
            For Each sp In speciesArray
                Select Case sp
                    Case GlobalData.species.co2 : param.Add(NameList.WATER_SPEC_CO2, True, True)
                    Case GlobalData.species.h2co3 : param.Add(NameList.WATER_SPEC_H2CO3, True, True)
                    Case GlobalData.species.hco3 : param.Add(NameList.WATER_SPEC_HCO3, True, True)
                    Case GlobalData.species.co3 : param.Add(NameList.WATER_SPEC_CO3, True, True)
                    Case GlobalData.species.h2s : param.Add(NameList.WATER_SPEC_H2S, True, True)
                    Case GlobalData.species.hs : param.Add(NameList.WATER_SPEC_HS, True, True)
                    Case GlobalData.species.s2 : param.Add(NameList.WATER_SPEC_S2, True, True)
                    Case GlobalData.species.hac : param.Add(NameList.WATER_SPEC_HAC, True, True)
                    Case GlobalData.species.ac : param.Add(NameList.WATER_SPEC_AC, True, True)
                    Case GlobalData.species.oh : param.Add(NameList.WATER_SPEC_OH, True, True)
                    Case GlobalData.species.h : param.Add(NameList.WATER_SPEC_H, True, True)
                    Case GlobalData.species.fe : param.Add(NameList.WATER_SPEC_FE2, True, True)
                    Case GlobalData.species.na : param.Add(NameList.WATER_SPEC_NA, True, True)
                    Case GlobalData.species.cl : param.Add(NameList.WATER_SPEC_Cl, True, True)
                    Case GlobalData.species.ca : param.Add(NameList.WATER_SPEC_CA2, True, True)
                    Case GlobalData.species.ba : param.Add(NameList.WATER_SPEC_BA, True, True)
                    Case GlobalData.species.kk : param.Add(NameList.WATER_SPEC_K, True, True)
                    Case GlobalData.species.Mg : param.Add(NameList.WATER_SPEC_Mg, True, True)
                    Case GlobalData.species.Sr : param.Add(NameList.WATER_SPEC_SR, True, True)
                    Case GlobalData.species.so4 : param.Add(NameList.WATER_SPEC_SO4, True, True)
                End Select
            Next
            ' By default only the H and FE2 entries are selected for output.
            For Each item As ListParameterItem In param.Items
                If item.Name.Equals(NameList.WATER_SPEC_H) Or item.Name.Equals(NameList.WATER_SPEC_FE2) Then
                    item.Selected = True
                Else
                    item.Selected = False
                End If
            Next
        End If
    End Sub

    Public Overrides Function prepareSimulation() As Boolean
        ' import all parameters values from Corrosion case

        If Not getCorrosionCase() Is Nothing Then
            ' Without a corrosion case, these parameters keep the values they already hold.
            ' Temperature and pressure come from the case itself, chemistry values from its
            ' chemistry model, and diameter and water velocity from its flow model.
            getParameter(NameList.TEMPERATURE).setValue(getCorrosionCase().getParameter(NameList.TEMPERATURE).getDoubleValue, True, True, False)
            getParameter(NameList.TOTAL_PRESSURE).setValue(getCorrosionCase().getParameter(NameList.TOTAL_PRESSURE).getDoubleValue, True, True, False)
            getParameter(NameList.CO2_GAS_CONTENT).setValue(getCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue, True, True, False)
            getParameter(NameList.H2S_GAS_CONTENT).setValue(getCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.H2S_GAS_CONTENT).getDoubleValue, True, True, False)
            getParameter(NameList.WATER_SPEC_HAC).setValue(getCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.WATER_SPEC_HAC).getDoubleValue, True, True, False)
            getParameter(NameList.PH).setValue(getCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.PH).getDoubleValue, True, True, False)
            getParameter(NameList.WATER_SPEC_FE2).setValue(getCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.WATER_SPEC_FE2).getDoubleValue, True, True, False)
            getParameter(NameList.WATER_SPEC_NACL).setValue(getCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.WATER_SPEC_NACL).getDoubleValue, True, True, False)
            getParameter(NameList.SECTION_DIAMETER).setValue(getCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.SECTION_DIAMETER).getDoubleValue, True, True, False)
            getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(getCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue, True, True, False)
        End If

        'input parameters for Electrochemical Model
        Dim nacl = getParameter(NameList.WATER_SPEC_NACL).getModelValue(Unit.PERCENT_W, False)
        ' Charge of each species row in concSpecies, indexed 0 to 20; rows 12 and 13 (+1 and -1)
        ' are the ones filled from NaCl below.
        GlobalData.Zcharge(0) = 0.0
        GlobalData.Zcharge(1) = 0.0
        GlobalData.Zcharge(2) = -1.0
        GlobalData.Zcharge(3) = -2.0
        GlobalData.Zcharge(4) = 0.0
        GlobalData.Zcharge(5) = -1.0
        GlobalData.Zcharge(6) = -2.0
        GlobalData.Zcharge(7) = 0.0
        GlobalData.Zcharge(8) = -1.0
        GlobalData.Zcharge(9) = -1.0
        GlobalData.Zcharge(10) = +1.0
        GlobalData.Zcharge(11) = +2.0
        GlobalData.Zcharge(12) = +1.0
        GlobalData.Zcharge(13) = -1.0
        GlobalData.Zcharge(14) = 0.0
        GlobalData.Zcharge(15) = +2.0
        GlobalData.Zcharge(16) = +2.0
        GlobalData.Zcharge(17) = +1.0
        GlobalData.Zcharge(18) = +2.0
        GlobalData.Zcharge(19) = +2.0
        GlobalData.Zcharge(20) = -2.0
        'calculation of viscosity and density of the medium
        'calculation of viscosity and density of the medium depend on concentration of NaCl and temperature
        Me.waterviscosity = (1.002 * 10 ^
                             ((1.3272 * (20 - getParameter(NameList.TEMPERATURE).getDoubleValue) -
                               0.001053 * (getParameter(NameList.TEMPERATURE).getDoubleValue - 20) ^
                               2) / (getParameter(NameList.TEMPERATURE).getDoubleValue + 105))) / 1000
        ' Absolute temperature over 293.15, times the 20-degree viscosity over the current one;
        ' this is exactly 1 at 20 and rises as the water heats.
        Me.diffTcorrection = ((getParameter(NameList.TEMPERATURE).getDoubleValue + 273.15) / (293.15)) * (0.001002) / waterviscosity
        ' Linear in absolute temperature; at 20 this gives 1152.30 - 0.5116 * 293.15, about
        ' 1002.3.
        Me.waterdensity = 1.15230 * 1000 - 0.5116 * 1 * (getParameter(NameList.TEMPERATURE).getDoubleValue + 273.15)
        ' Weight percent NaCl is divided by its molar mass 58.5 and then scaled by density; for 1
        ' percent at a density of 1000 this is 1/58.5/0.0001/1000, about 0.171. Both ion rows get
        ' the same value, since each NaCl gives one of each.
        concSpecies(12, 0) = (nacl / 58.5) / (0.1 / waterdensity) / 1000
        concSpecies(13, 0) = (nacl / 58.5) / (0.1 / waterdensity) / 1000

        '  calculation of ionic strength

        ionic = 0.5 * (concSpecies(12, 0) * 1 + concSpecies(13, 0) * 1)   '  for divalent species such as SO4-, CO3-, there is no need for this term as it is embeded in activity coefficient

        '  initially assume the thickness of water layer is zero delta(0) = 0 
        '  therefore the corrosion rate is very high
        delta_t = 0.01                  ' delta_t = 0.01 s   '[s]'
        time = 0.0

        '  intitialization for porosity, tortuosity tao and thickness
        'Porosity and tortuosity of scale layers
        porosity = {0.999, 0.999, 0.999}
        Tortuosity = {1.0, 1.0, 1.0}
        Delta_scale = 0.0 : Delta_scale_m = 0.0


        ' The current interval values are kept so that a missing or unparsable setting leaves them
        ' unchanged; such a failure is only traced.
        Dim temp As Double = mCurveUpdateInterval
        Dim data As Double = mDataRetriveInterval
        Try
            data = Double.Parse(DataController.getSettingValueByName(NameList.DATA_RETRIVE_INTERVAL))
            mDataRetriveInterval = data
        Catch ex As Exception
            Trace.WriteLine("Failed to use the setting value of [" & NameList.DATA_RETRIVE_INTERVAL & "]", _
                                      TraceEventType.Error.ToString)
        End Try
        Try
            temp = Double.Parse(DataController.getSettingValueByName(NameList.CURVE_UPDATE_INTERVAL))
            mCurveUpdateInterval = temp
        Catch ex As Exception
            Trace.WriteLine("Failed to use the setting value of [" & NameList.CURVE_UPDATE_INTERVAL & "]", _
                                      TraceEventType.Error.ToString)
        End Try

        ' Always reports success; startSimulation aborts only on a False return.
        Return True
    End Function

    Public Overrides Sub startSimulation()
        Try
            ' The chemistry model must have calculated before prepareSimulation copies its values
            ' and WaterChemistry imports its bulk concentrations.
            If Not mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).IsCalculationDone Then
                mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).calculating()
            End If

            ' Listeners are told to clear, and old data is dropped, before prepareSimulation
            ' resets the state, so stale results are not shown.
            notifySimuDataListenerToClear()
            ' calculate simulation only when the introduction is done and provided data is updated
            clearData()
            If Not prepareSimulation() Then
                Return
            End If
            ' simulate runs on its own thread, so this method returns while the run continues;
            ' stopSimulation signals the run through mSimuState.
            thdRunSimu = New Thread(AddressOf simulate)
            thdRunSimu.Start()  ' start simulation
            Trace.WriteLine("Simulation is started.", TraceEventType.Start.ToString)

        Catch ex As Exception
            Trace.WriteLine("Error occurs when starting simulation because of " & ex.Message & vbCrLf & ex.Source, _
                              TraceEventType.Information.ToString)
            ' An empty list is set so that simulationfinished can loop over the results even when
            ' the run never started.
            result = New List(Of LoopResult)
            simulationfinished()
        End Try
    End Sub

    Public Overrides Sub stopSimulation()
        Trace.WriteLine("Simulation is stopping...", TraceEventType.Warning.ToString)
        ' simulate checks this state only at the end of each step, so the current step completes
        ' before the run ends and simulationfinished is called.
        mSimuState = SIMULATION_STATE.STOPPED
        Me.notifyListeners("")
        notifySimulationStateListeners()

        notifyStateListeners()
    End Sub

    Public Overrides Sub pauseSimulation()
        mSimuState = SIMULATION_STATE.PAUSED
        notifySimulationStateListeners()
    End Sub

    ' ************************************************************
    ' begin the simulation processing 
    ' DO NOT allow partial simulation (or partial data), which will complicate the process!!!
    ' ************************************************************
    Public Overrides Sub simulate()

        mSimuState = SIMULATION_STATE.RUNNING
        ' Starting above interval makes sure the first step is recorded; after each record this is
        ' reset to zero and then counts seconds since the last record.
        Dim simuTime As Double = 100.0        ' current simulation time
        ' delta_t is at least 0.011, and this becomes 60 only once delta_t already exceeds 60. The
        ' time since the last record therefore always reaches it, so every step is recorded.
        Dim interval As Double = 0.01         ' increasement of simulation time to output to the curve data file

        result = New List(Of LoopResult)
        'Initialize the concentration of species in aqueous liquid base
        crc = New ChemicalReactionConstant(getParameter(NameList.TEMPERATURE).getDoubleValue, _
                                           getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue, Me.ionic)

        wc = New WaterChemistry(crc, getParameter(NameList.PH).getDoubleValue, getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue, _
                                        getParameter(NameList.WATER_SPEC_HAC).getDoubleValue, getParameter(NameList.H2S_GAS_CONTENT).getDoubleValue, _
                                        getParameter(NameList.WATER_SPEC_FE2).getDoubleValue, Me.Fetag, Me.concSpecies)
        wc.importBulkConc(getCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL))
        ' The duration parameter is in hours and is converted to seconds; 24 gives 86400.
        Dim simuDuration As Double = getParameter(NameList.SIMU_DURATION).getDoubleValue * 3600 '[s]'
        Dim totalCount As Integer = 0

        ' The check comes before the step is added, so the final time can pass the duration by up
        ' to one step.
        While time < simuDuration
            ' Growing by 10% per step, 0.01 s reaches the 3600 s cap after 135 steps, since 0.01 *
            ' 1.1^135 is about 3870.
            delta_t = delta_t * 1.1
            If delta_t > 60 Then
                interval = 60
            End If
            If delta_t > 3600 Then
                delta_t = 3600
            End If
            time = time + delta_t
            simuTime += delta_t
            'substance the concentration of species in solution into the corrosion product layers
            cplg = New CorrosionProductLayersGrowth(crc, concSpecies, corrosionRate, porosity, Delta_scale, Delta_scale_m, delta_t)
            MS = New MassTransferConstants(crc, cplg, equipType, getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue, rotationSpeed, _
                                                           getParameter(NameList.SECTION_DIAMETER).getDoubleValue, _
                                                           Me.diffTcorrection, Me.waterdensity, Me.waterviscosity)
            ECM = New ElectroChemicalModel(wc, cplg, MS, crc, corrosionRate, pH, delta_t)
            ' The iron current is scaled by 1.16 to the mm/y rate; this value feeds the next
            ' step's layer growth and electrochemistry.
            corrosionRate = (1.16 * ECM.i_Fe)  ' '[mm/y]' corrosion rate of iron

            Ecorr = ECM.Ecorr
            ' The updated state is copied into the shared fields so that the next step and the
            ' stored result both see it.
            concSpecies = wc.concSpecies
            pH = wc.pH
            Delta_scale = cplg.Delta_scale
            Delta_scale_m = cplg.Delta_scale_m

            Dim outputOptions = CType(getParameter(NameList.OUTPUT_OPTIONS), ListParameter)

            If simuTime >= interval Then
                Dim sl As New LoopResult
                sl.Simulation_Time = time
                sl.Corrosion_Rate = corrosionRate
                sl.Corrosion_Potential = Ecorr

                ' One array per selected species; its length comes from getSelectedSpeciesList,
                ' which applies the same Selected filter as the loop below.
                Dim speciesValue(getSelectedSpeciesList().Count - 1)() As Double
                Dim index2 = 0
                ' The option's position i is used directly as the concSpecies row, so the option
                ' list must stay in species row order.
                For i = 0 To outputOptions.Items.Count - 1
                    If outputOptions.Items(i).Selected Then
                        ' Each stored entry holds every column of that species row, three with the
                        ' current array size.
                        Dim spec(concSpecies.GetLength(1) - 1) As Double
                        For j = 0 To spec.Length - 1
                            spec(j) = concSpecies(i, j)
                        Next
                        speciesValue(index2) = spec
                        index2 += 1
                    End If
                Next
                sl.Species_Concentration = speciesValue
                ' New three-element copies, so changes to the fields in later steps leave stored
                ' results untouched.
                ReDim sl.Porosity(2)
                Array.Copy(porosity, sl.Porosity, porosity.Length)
                ReDim sl.PHValue(2)
                Array.Copy(pH, sl.PHValue, pH.Length)
                result.Add(sl)

                '=============================================================
                '   updating the results to the view
                '=============================================================
                Dim tempSimuTime As Double = 0.0
                Dim tempCoRate As Double = 0.0

                tempSimuTime = sl.Simulation_Time
                ' The display time unit is chosen from elapsed minutes; the point's x value is
                ' then divided by timeUnitFactor.
                findProperUnitForTime(tempSimuTime / 60)
                tempCoRate = sl.Corrosion_Rate

                Dim rp As New Point2D(tempSimuTime / 60 / timeUnitFactor, tempCoRate)   '  in unit of hr
                mCorrosionRateDiscretePoints.Add(rp)

                '   update value of corresponding cell in table
                getParameter(NameList.CORROSION_RATE).setValue(tempCoRate, True, True, False)
                ' Progress time is shown in hours, that is seconds divided by 3600.
                getParameter(NameList.SIMU_TIME).setValue(tempSimuTime / 3600, True, True, False)
                totalCount += 1 ' total number of data is decided here
                ' notify listeners to update the trend data for the table.
                If totalCount Mod mCurveUpdateInterval = 0 Then
                    notifySimuDataListenerToUpdate()
                    notifySimuProgressListenerToUpdate(getParameter(NameList.SIMU_TIME).getDoubleValue, _
                                                       getParameter(NameList.SIMU_DURATION).getDoubleValue)
                End If
                simuTime = 0.0
            End If
            If mSimuState = SIMULATION_STATE.STOPPED Then
                simulationfinished()
                Return
            End If
        End While
        simulationfinished()

    End Sub

    Public Overrides Sub simulationfinished()
        ' When the case has no result model, the data is not handed over, but the base finish
        ' still runs.
        Dim pr = CType(getCorrosionCase.getModel(NameList.MODEL_TYPE_CORROSION_RESULT), FreePostProcessingResult)
        Dim data As New ArrayList
        For Each sl As LoopResult In result
            ' Times are converted in place from seconds to minutes, so the LoopResult objects held
            ' in result change as well.
            sl.Simulation_Time = sl.Simulation_Time / 60
            data.Add(sl)
        Next
        ' init Freecorp data
        If Not pr Is Nothing Then
            Dim speciesArray = System.Enum.GetValues(GetType(GlobalData.species))
            ' Names are collected with the same Selected filter and order as the species arrays
            ' stored in each LoopResult, so name k labels entry k.
            Dim species(getSelectedSpeciesList().Count - 1) As String
            Dim index = 0
            Dim speParam = CType(getParameter(NameList.OUTPUT_OPTIONS), ListParameter)
            For Each item As ListParameterItem In speParam.Items
                If Not item Is Nothing AndAlso item.Selected Then
                    species(index) = item.Name
                    index += 1
                End If
            Next
            pr.setSpecies(species)
            pr.setData(data)
            pr.IsDataLoaded = True
        End If

        MyBase.simulationfinished()
    End Sub

    ' get the list of species whose output option is selected
    ' when settting the value of the list 'output options', 
    ' this function MUST be called to retrieve the correct selection of the output option list
    Private Function getSelectedSpeciesList() As List(Of ListParameterItem)
        ' Skips Nothing entries and keeps list order; simulate and simulationfinished size their
        ' arrays from this count.
        Dim result As New List(Of ListParameterItem)
        Dim aParameter As ListParameter = CType(getParameter(NameList.OUTPUT_OPTIONS), ListParameter)
        For Each item As ListParameterItem In aParameter.Items
            If Not item Is Nothing AndAlso item.Selected Then
                result.Add(item)
            End If
        Next
        Return result
    End Function

    Public Overrides Function useOutputButton() As Boolean
        Return True
    End Function

End Class
End Namespace
