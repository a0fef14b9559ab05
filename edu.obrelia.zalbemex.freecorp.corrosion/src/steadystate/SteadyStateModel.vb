Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.postprocessing
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports System.Threading
Imports edu.obrelia.zalbemex.modeling.basemodel.AbstractModel
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.util.plot


Namespace steadystate

    ''' <summary>
    ''' The model calculates corrosion rate or calculate the corresponding parameter value for a specific corrosion rate
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SteadyStateModel

        Inherits PointModel

        Public Property FreeCorpResult() As List(Of SteadyStateResult)
            Get
                Return mResult
            End Get
            Set(ByVal value As List(Of SteadyStateResult))
                mResult = value
            End Set
        End Property
        Private mResult As List(Of SteadyStateResult)

        Public ReadOnly Property concCO2() As Double
            Get
                Return m_concCO2
            End Get
        End Property

        Public ReadOnly Property concHCO3() As Double
            Get
                Return m_concHCO3
            End Get
        End Property

        Public ReadOnly Property concCO3() As Double
            Get
                Return m_concCO3
            End Get
        End Property

        Public Property rpmTag() As Boolean
            Get
                Return m_rpmTag
            End Get
            Set(ByVal value As Boolean)
                m_rpmTag = value
            End Set
        End Property

        Public ReadOnly Property CRpercentH2S_H2S() As Double
            Get
                Return m_CRpercentH2S_H2S
            End Get
        End Property

        Public ReadOnly Property CRpercentHplus_H2S() As Double
            Get
                Return m_CRpercentHplus_H2S
            End Get
        End Property

        Public ReadOnly Property CRpercentHAc_H2S() As Double
            Get
                Return m_CRpercentHAc_H2S
            End Get
        End Property

        Public ReadOnly Property CRpercentH2CO3_H2S() As Double
            Get
                Return m_CRpercentH2CO3_H2S
            End Get
        End Property

        Public Property HplusTag() As Boolean
            Get
                Return m_HplusTag
            End Get
            Set(ByVal value As Boolean)
                m_HplusTag = value
            End Set
        End Property

        Public Property CO2Tag() As Boolean
            Get
                Return m_CO2Tag
            End Get
            Set(ByVal value As Boolean)
                m_CO2Tag = value
            End Set
        End Property

        Public Property HAcTag() As Boolean
            Get
                Return m_HAcTag
            End Get
            Set(ByVal value As Boolean)
                m_HAcTag = value
            End Set
        End Property

        Public Property TimeMax() As Double
            Get
                Return getParameter(NameList.SIMU_DURATION).getDoubleValue()
            End Get
            Set(ByVal value As Double)
                getParameter(NameList.SIMU_DURATION).setValue(value, True, True, False)
            End Set
        End Property

        Public ReadOnly Property isH2S() As Boolean
            Get
                Return m_isH2S
            End Get
        End Property

        Public ReadOnly Property CorrosionPotential() As Double
            Get
                Return m_Corpot
            End Get
        End Property

        Public ReadOnly Property CorrosionLimitC() As Double
            Get
                Return m_icorr
            End Get
        End Property

        Public ReadOnly Property temperature() As Double
            Get
                Return getTemperatureKelvin()
            End Get
        End Property

        Public ReadOnly Property Pressure() As Double
            Get
                Return getParameter(NameList.TOTAL_PRESSURE).getDoubleValue()
            End Get
        End Property

        Public ReadOnly Property Diameter() As Double
            Get
                Return getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
            End Get
        End Property

        Public ReadOnly Property velocity() As Double
            Get
                Return getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue()
            End Get
        End Property

        Public ReadOnly Property P_CO2() As Double
            Get
                Return getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue()
            End Get
        End Property

        Public ReadOnly Property Conc_HAc() As Double
            Get
                Return getParameter(NameList.WATER_SPEC_HAC).getDoubleValue()
            End Get
        End Property

        Public Property Conc_HCO3() As Double
            Get
                Return m_concHCO3ppm
            End Get
            Set(ByVal value As Double)
                m_concHCO3ppm = value
            End Set
        End Property

        Public ReadOnly Property Conc_Fe() As Double
            Get
                Return getParameter(NameList.WATER_SPEC_FE2).getDoubleValue()
            End Get
        End Property

        Public ReadOnly Property Conc_H2S() As Double
            Get
                ' Gas content over total pressure, times 1e6, gives ppm. For example, 0.001 over a
                ' pressure of 10 gives 100 ppm. A total pressure of zero gives infinity or NaN
                ' instead of an error.
                Return getParameter(NameList.H2S_GAS_CONTENT).getDoubleValue * 1000000 / Pressure
            End Get
        End Property

        Public ReadOnly Property Conc_O2() As Double
            Get
                ' Oxygen is always read in ppb by weight, whatever unit the parameter was entered
                ' in.
                Return getParameter(NameList.WATER_SPEC_O2).getModelValue(Unit.PPBW, False)
            End Get
        End Property

        Public Property pH() As Double
            Get
                Return getParameter(NameList.PH).getDoubleValue()
            End Get
            Set(ByVal value As Double)
                getParameter(NameList.PH).setValue(value, True, True, False)
            End Set
        End Property

        Public ReadOnly Property concH2CO3() As Double
            Get
                Return m_concH2CO3
            End Get
        End Property

        Public ReadOnly Property concHAc() As Double
            Get
                Return m_concHAc
            End Get
        End Property

        Public ReadOnly Property SSFeCO3() As Double
            Get
                Return m_SSFeCO3
            End Get
        End Property
        ''' <summary>
        ''' ScaleFactor means FeCO3 scale.  1 means no scale
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property ScaleFactor() As Double
            Get
                Return m_ScaleFactor
            End Get
        End Property
        ''' <summary>
        ''' FeSfactor means FeS scale. 1 means no scale.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property FeSfactor() As Double
            Get
                Return m_FeSfactor
            End Get
        End Property

        Public ReadOnly Property concH2S() As Double
            Get
                Return m_concH2S
            End Get
        End Property

        Public ReadOnly Property concHS() As Double
            Get
                Return m_concHS
            End Get
        End Property

        Public ReadOnly Property concOH() As Double
            Get
                Return m_concOH
            End Get

        End Property

        Private m_concH2CO3 As Double
        Private m_concHAc As Double
        Private m_concH2S, m_concOH, m_concHS As Double
        Private m_pH2S As Double
        Private m_Kwa_H2O As Double
        Private m_K_H2S_sol As Double
        Private m_K_H2S As Double
        Private m_K_HS As Double
        Private m_ConcProX() As Double
        Private m_ConcProY() As Double
        Private m_isH2S As Boolean
        Private m_waterdensity As Double
        Private m_waterviscosity As Double
        Private m_diffTcorrection As Double
        Private m_kfhydration As Double
        Private m_concCO2 As Double
        Private m_concHplus As Double
        Private m_concFe As Double
        Private m_concCO3 As Double
        Private m_concHCO3 As Double
        Private m_ScaleFactor As Double
        Private m_FeSfactor As Double
        Private m_SSFeCO3 As Double
        Private m_K_CO2_ca As Double
        Private m_K_CO2_bi As Double
        Private m_quant_os As Double
        Private m_Epsilon_os, m_Psi_os, m_delta_os As Double
        Private m_CRH2S_ave As Double
        Private m_CRCO2_ave As Double
        Private m_CRH2S_new As Double
        Private m_CR_new As Double
        Private m_Corpot As Double
        Private m_icorr As Double
        Private m_CathodicReactionArray As Collection
        Private m_AnodicReactionArray As Collection
        Private m_rpmTag As Boolean
        Private m_HplusTag As Boolean
        Private m_CO2Tag As Boolean
        Private m_HAcTag As Boolean
        Private m_CRpercentH2S_H2S As Double
        Private m_CRpercentHplus_H2S As Double
        Private m_CRpercentH2CO3_H2S As Double
        Private m_CRpercentHAc_H2S As Double
        Private m_CRpercentH2O_H2S As Double
        Private m_CRpercentO2_H2S As Double
        Private m_concHCO3ppm As Double


        ''' <summary>Sets the type matched with the enumerator value.</summary>
        Public Enum ReactionType
            ''' <summary>Iron Dissolution</summary>
            Iron_dissolution
            ''' <summary>Oxygen Reduction</summary>
            O2_reduction
            ''' <summary>Hplus Reduction</summary>
            Hplus_reduction
            ''' <summary>Water Reduction</summary>
            H2O_reduction
            ''' <summary>H2CO3 Reduction</summary>
            H2CO3_reduction
            ''' <summary>H2S Reduction</summary>
            H2S_reduction
            ''' <summary>HAc Reduction</summary>
            HAc_reduction
        End Enum


        ''' <summary>Creates an SteadyState Object</summary>
        ''' <remarks>Tentatively, this constructor also initializes the SteadyState.</remarks>
        Public Sub New()
            mModelName = NameList.MODEL_NAME_FREECORP_STEADY_STATE
            mDisplayName = NameList.MODEL_NAME_FREECORP_STEADY_STATE_DISP

            InitializeCurves()
            Dim I As New AnodicReaction(Me, "Iron_dissolution")
            Dim hrd As New CathodicReaction(Me, "H+_reduction")
            Dim owrd As New CathodicReaction(Me, "H2O_reduction")
            Dim h2cord As New CathodicReaction(Me, "H2CO3_reduction")
        End Sub

        ''' <summary>Initializes the parameters and set the value to be true for setting value later. </summary>
        Public Sub Initialize()
            Dim T As Double = temperature
            m_waterdensity = getCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.WATER_DENSITY).getDoubleValue
            m_waterviscosity = getCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.WATER_VISCOSITY).getDoubleValue
            ' Diffusion coefficients are scaled from 25 C by T / viscosity, with 0.000894 Pa s as
            ' the water viscosity at 298.15 K. At 298.15 K with that viscosity the factor is
            ' exactly 1.
            m_diffTcorrection = T / 298.15 * 0.000894 / m_waterviscosity
            ' Math.Log(T) / Math.Log(10) is log10(T), so this value is 10 raised to a correlation
            ' in log10(T) and 1/T.
            m_kfhydration = 10 ^ ((329.85 - (110.541 * Math.Log(T) / Math.Log(10)) - (17265.4 / T)))

            Dim chem_model As ChemistryModel = getCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL)
            m_concHplus = chem_model.getWaterSpeciesConcinMpL(NameList.WATER_SPEC_H)
            m_Kwa_H2O = 10 ^ (-(29.3868 - (0.0737549 * T) + (0.0000747881 * T ^ 2)))
            m_concOH = chem_model.getWaterSpeciesConcinMpL(NameList.WATER_SPEC_OH)
            m_concCO2 = chem_model.getWaterSpeciesConcinMpL(NameList.WATER_SPEC_CO2)
            m_concH2CO3 = chem_model.getWaterSpeciesConcinMpL(NameList.WATER_SPEC_H2CO3)
            m_concHAc = chem_model.getWaterSpeciesConcinMpL(NameList.WATER_SPEC_HAC)
            m_K_CO2_ca = DisConst1st_CO2()
            m_concHCO3 = chem_model.getWaterSpeciesConcinMpL(NameList.WATER_SPEC_HCO3)
            ' mol/L x 61 g/mol gives g/L, and x 1000 gives mg/L, taken as ppm. For example, 0.001
            ' mol/L HCO3- gives 61 ppm.
            Conc_HCO3 = m_concHCO3 * 61 * (10 ^ 6) / 1000 'Conc_PPM
            m_concFe = chem_model.getWaterSpeciesConcinMpL(NameList.WATER_SPEC_FE2)
            m_K_CO2_bi = DisConst2nd_CO2()
            m_concCO3 = chem_model.getWaterSpeciesConcinMpL(NameList.WATER_SPEC_CO3)
            ' Supersaturation is [Fe2+][CO3 2-] divided by the FeCO3 solubility product. Dividing
            ' Math.Log by 2.303 turns the natural log into about log10. The same expression is
            ' used in CalScaleFactor.
            m_SSFeCO3 = m_concFe * m_concCO3 / 10 ^ (-59.3498 - 0.041377 * T - 2.1963 / T + 24.5724 * Math.Log(T) / 2.303 + 0.7962615148303979 - 0.06570000000000001)

            ' This undoes the scaling in Conc_H2S and gives back the H2S gas content parameter.
            m_pH2S = (Conc_H2S / 1000000.0) * Pressure
            m_K_H2S_sol = (10 ^ (-(634.27 + (0.2709 * T) - (0.00011132 * T ^ 2) - (16719 / T) - (261.9 * Math.Log(T) / Math.Log(10)))))
            m_concH2S = chem_model.getWaterSpeciesConcinMpL(NameList.WATER_SPEC_H2S)
            m_K_H2S = (10 ^ (782.43945 + 0.36126 * T - 0.00016722 * T ^ 2 - 20565.7315 / T - 142.7417222 * Math.Log(T)))
            m_concHS = chem_model.getWaterSpeciesConcinMpL(NameList.WATER_SPEC_HS)

            ' Both factors start at 1, meaning no scale. The FeS factor is recomputed only when
            ' H2S is present.
            m_ScaleFactor = 1
            m_FeSfactor = 1
            If Isexist(Conc_H2S) Then CalFeSfactor()
            CalScaleFactor()

        End Sub

        ''' <summary>
        ''' This method is used for choosing the H2Co3 reduction calculation in the table below.
        ''' If the concentration of co2 equaled to 0, the curve of H2CO3 will be deleted.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub chooseH2CO3Reduction()
            ' Only an exact zero removes the curve. Any other value builds a CathodicReaction for
            ' H2CO3 reduction with this model.
            If CType(getParameter(NameList.CO2_GAS_CONTENT), Parameter).getDoubleValue = 0 Then
                DeleteCathodicReactionCurve("H2CO3_reduction")
            Else
                Dim h2cord As New CathodicReaction(Me, "H2CO3_reduction")
            End If
        End Sub

        ''' <summary>
        ''' This method is used for choosing the H2S reduction calculation in the table below.
        ''' If the concentration of H2S equaled to 0, the curve of H2S will be deleted.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub chooseH2SReduction()
            ' Only an exact zero removes the curve. Any other value builds a CathodicReaction for
            ' H2S reduction with this model.
            If CType(getParameter(NameList.H2S_GAS_CONTENT), Parameter).getDoubleValue = 0 Then
                DeleteCathodicReactionCurve("H2S_reduction")
            Else
                Dim h2cord As New CathodicReaction(Me, "H2S_reduction")
            End If
        End Sub

        ''' <summary>
        ''' This method is used for choosing the O2 reduction calculation in the table below.
        ''' If the concentration of O2 equaled to 0, the curve of O2 will be deleted.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub chooseO2Reduction()
            ' Only an exact zero removes the curve. Any other value builds a CathodicReaction for
            ' O2 reduction with this model.
            If CType(getParameter(NameList.WATER_SPEC_O2), Parameter).getDoubleValue = 0 Then
                DeleteCathodicReactionCurve("O2_reduction")
            Else
                Dim h2cord As New CathodicReaction(Me, "O2_reduction")
            End If
        End Sub

        ''' <summary>
        ''' This method is used for choosing the HAc reduction calculation in the table below.
        ''' If the concentration of HAc equaled to 0, the curve of HAc will be deleted.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub chooseHAcReduction()
            ' Only an exact zero removes the curve. Any other value builds a CathodicReaction for
            ' HAc reduction with this model.
            If CType(getParameter(NameList.WATER_SPEC_HAC), Parameter).getDoubleValue = 0 Then
                DeleteCathodicReactionCurve("HAc_reduction")
            Else
                Dim h2cord As New CathodicReaction(Me, "HAc_reduction")
            End If
        End Sub

        ''' <summary>Initializes the none-anodic curve to be the empty collections</summary>
        Public Sub InitializeCurves()
            ' Both collections are replaced by new empty ones, so any curves held earlier are
            ' dropped.
            m_CathodicReactionArray = New Collection
            m_AnodicReactionArray = New Collection
        End Sub

        ''' <summary>Prepares map to running model</summary>
        ''' <returns>boolean returned</returns>
        ''' <remarks></remarks>
        Public Overrides Function prepareSimulation() As Boolean

            ' Inputs are copied from the corrosion case and its chemistry and flow models on each
            ' run, so edits made there are picked up. Without a case, the current parameter values
            ' are kept.
            If Me.getCorrosionCase() IsNot Nothing Then
                'setup the input parameter in the table below
                Me.getParameter(NameList.TEMPERATURE).setValue(Me.getCorrosionCase().getParameter(NameList.TEMPERATURE).getDoubleValue(), True, True, False)
                Me.getParameter(NameList.TOTAL_PRESSURE).setValue(Me.getCorrosionCase().getParameter(NameList.TOTAL_PRESSURE).getDoubleValue(), True, True, False)
                Me.getParameter(NameList.CO2_GAS_CONTENT).setValue(Me.getCorrosionCase().getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue(), True, True, False)
                Me.getParameter(NameList.H2S_GAS_CONTENT).setValue(Me.getCorrosionCase().getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.H2S_GAS_CONTENT).getDoubleValue(), True, True, False)
                Me.getParameter(NameList.WATER_SPEC_HAC).setValue(Me.getCorrosionCase().getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.WATER_SPEC_HAC).getDoubleValue(), True, True, False)
                Me.getParameter(NameList.PH).setValue(Me.getCorrosionCase().getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.PH).getDoubleValue(), True, True, False)
                Me.getParameter(NameList.WATER_SPEC_FE2).setValue(Me.getCorrosionCase().getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.WATER_SPEC_FE2).getDoubleValue(), True, True, False)
                Me.getParameter(NameList.SECTION_DIAMETER).setValue(Me.getCorrosionCase().getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.SECTION_DIAMETER).getDoubleValue(), True, True, False)
                Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(Me.getCorrosionCase().getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue(), True, True, False)
            End If

            Dim curUpdInterval As Double = mCurveUpdateInterval
            Dim dataRetrInterval As Double = mDataRetriveInterval
            Try
                ' If a setting is missing or unparsable, the earlier interval is kept and only a
                ' trace line is written.
                dataRetrInterval = Double.Parse(DataController.getSettingValueByName(NameList.DATA_RETRIVE_INTERVAL))
                mDataRetriveInterval = dataRetrInterval
            Catch ex As Exception
                Trace.WriteLine("Failed to use the setting value of [" & NameList.DATA_RETRIVE_INTERVAL & "]", _
                                TraceEventType.Error.ToString())
            End Try

            Try
                curUpdInterval = Double.Parse(DataController.getSettingValueByName(NameList.CURVE_UPDATE_INTERVAL))
                mCurveUpdateInterval = curUpdInterval
            Catch ex As Exception
                Trace.WriteLine("Failed to use the setting value of [" & NameList.CURVE_UPDATE_INTERVAL & "]", _
                                TraceEventType.Error.ToString())
            End Try
            ' Always True, so startSimulation never stops at this step.
            Return True
        End Function

        Public Overrides Sub startSimulation()
            Try
                notifySimuDataListenerToClear()
                'empty the list and plot
                clearData()

                If Not prepareSimulation() Then
                    Exit Sub
                End If

                ' simulate runs on its own thread, so startSimulation returns before any results
                ' exist.
                thdRunSimu = New Thread(AddressOf Me.simulate)
                thdRunSimu.Start()
                Trace.WriteLine("Simulation is started.", TraceEventType.Start.ToString())
            Catch ex As Exception
                Trace.WriteLine("Error occurs when starting simulation because of " & ex.Message _
                    & ControlChars.NewLine & ex.Source, TraceEventType.Information.ToString())
                ' Even when starting fails, simulationfinished is still called, so the finish
                ' handling runs on both paths.
                simulationfinished()
            End Try
        End Sub

        ''' <summary>Runs the simulation</summary>
        ''' <remarks></remarks>
        Public Overrides Sub simulate()
            Dim CR As Double
            ' Initialize reads every species concentration from the chemistry model, so that model
            ' is calculated first if it has not been done yet.
            If Not mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).IsCalculationDone Then
                mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).calculating()
            End If

            ' The choose calls run before getCR so that only reactions with a nonzero input are in
            ' the cathodic collection when getCR initializes and filters the curves.
            chooseH2CO3Reduction()
            chooseH2SReduction()
            chooseO2Reduction()
            chooseHAcReduction()
            ' A new list is created on every run, so points from an earlier simulation are not
            ' mixed into this sweep.
            mResult = New List(Of SteadyStateResult)
            CR = getCR()
            getParameter(NameList.CORROSION_RATE).setValue(CR, True, True, False)
            Dim scenario As StringParameter = CType(getParameter(NameList.CORROSION_SCENARIO), StringParameter)

            'According to the saturation of siderite, judge the corrosion scenario
            If SSFeCO3 >= 0.5 And SSFeCO3 < 2 Then
                scenario.setValue("High possibility of localized corrosion is expected.", True, True, False)
            ElseIf SSFeCO3 >= 2 And SSFeCO3 < 5 Then
                scenario.setValue("Low possibility of localized corrosion is expected.", True, True, False)
            ElseIf SSFeCO3 >= 5 Then
                scenario.setValue("Film covered uniform corrosion is expected.", True, True, False)
            ElseIf SSFeCO3 < 0.5 Then
                scenario.setValue("Film free uniform corrosion is expected.", True, True, False)
            End If


            Dim UpperLimit As Double = 0
            Dim LowerLimit As Double = -1.2
            Dim SweepNumber As Integer = 600
            ' The sweep step is 1.2 V / 600 = 0.002 V.
            Dim delta As Double = Math.Abs(UpperLimit - LowerLimit) / SweepNumber

            For j As Integer = 1 To SweepNumber Step 1
                Dim tempResult As New SteadyStateResult

                tempResult.NetAnodicCurve = 0
                tempResult.NetCathodicCurve = 0
                tempResult.SweepCurve = 0
                tempResult.LoopTime = j

                For i As Integer = 1 To GetAnodicReactionCurveCount Step 1
                    ' Potentials run from -1.2 V at j = 1 up to -0.002 V at j = 600. 0 V itself is
                    ' never sampled.
                    tempResult.YValue = LowerLimit + CType(j - 1, Double) * delta
                    ' With more than one anodic curve, IronDissolution holds the value of the last
                    ' curve, while NetAnodicCurve sums all of them.
                    tempResult.IronDissolution = GetAnodicReactionCurve(i).getCurrentDensity(tempResult.YValue)
                    tempResult.NetAnodicCurve = tempResult.NetAnodicCurve + GetAnodicReactionCurve(i).getCurrentDensity(tempResult.YValue)
                Next

                For i As Integer = 1 To GetCathodicReactionCurveCount Step 1
                    Select Case GetCathodicReactionCurve(i).curveName
                        Case "H+_reduction"
                            tempResult.HPlusReduction = GetCathodicReactionCurve(i).getCurrentDensity(tempResult.YValue)
                        Case "H2O_reduction"
                            tempResult.H2OReduction = GetCathodicReactionCurve(i).getCurrentDensity(tempResult.YValue)
                        Case "H2CO3_reduction"
                            tempResult.H2CO3Reduction = GetCathodicReactionCurve(i).getCurrentDensity(tempResult.YValue)
                        Case "H2S_reduction"
                            tempResult.H2SReduction = GetCathodicReactionCurve(i).getCurrentDensity(tempResult.YValue)
                        Case "O2_reduction"
                            tempResult.O2Reduction = GetCathodicReactionCurve(i).getCurrentDensity(tempResult.YValue)
                        Case "HAc_reduction"
                            tempResult.HAcReduction = GetCathodicReactionCurve(i).getCurrentDensity(tempResult.YValue)
                    End Select
                    tempResult.NetCathodicCurve = tempResult.NetCathodicCurve + GetCathodicReactionCurve(i).getCurrentDensity(tempResult.YValue)
                Next

                ' SweepCurve is the absolute gap between the net anodic and net cathodic current,
                ' so its minimum falls nearest the corrosion potential.
                tempResult.SweepCurve = Math.Abs(tempResult.NetAnodicCurve - tempResult.NetCathodicCurve)
                mResult.Add(tempResult)

            Next

            setCorrosionResult()
            notifySimuDataListenerToUpdate()
            simulationfinished()
        End Sub
        ''' <summary>Cleans things up after the simulation ends</summary>
        ''' <remarks></remarks>
        Public Overrides Sub simulationfinished()
            MyBase.simulationfinished()
        End Sub


        Private Sub setCorrosionResult()
            Dim result As SteadyStateModelResult = CorrosionResultManager.getInstance
            Dim listofPointModelResult As New ArrayList
            ' The results are copied into an ArrayList because setData takes that type.
            For Each mPointModelResult As SteadyStateResult In mResult
                listofPointModelResult.Add(mPointModelResult)
            Next

            If result IsNot Nothing Then
                result.setData(listofPointModelResult)
            End If

            CorrosionResultManager.setCorrosionResult(result)

            If result IsNot Nothing Then
                result.IsDataLoaded = True
            End If
        End Sub

        ''' <summary>Running the Steady_state Model and returns a corrosion rate with unit of mm/year</summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getCR() As Double
            ' Initialize must run first. The curve initialization and the potential search read
            ' the concentrations, scale factors and transport values it sets.
            Initialize()
            If Conc_H2S > 0 Then
                m_isH2S = True
            Else
                m_isH2S = False
            End If

            Dim i As Integer
            ' Collection.Remove shifts the later items down by one. The index therefore advances
            ' only when a curve is kept, while the loop still runs once per original item. A curve
            ' whose Initialize returns False is dropped before the potential search.
            Dim index As Integer = 1
            For i = 1 To m_AnodicReactionArray.Count Step 1
                If Not GetAnodicReactionCurve(index).Initialize() Then
                    m_AnodicReactionArray.Remove(index)
                Else
                    index = index + 1
                End If
            Next

            index = 1
            For i = 1 To m_CathodicReactionArray.Count Step 1
                If Not GetCathodicReactionCurve(index).Initialize() Then
                    m_CathodicReactionArray.Remove(index)
                Else
                    index = index + 1
                End If
            Next
            CalCorpot()
            CalCO2CorrosionRate()
            If Conc_H2S > 0 Then
                m_isH2S = True
            Else
                m_isH2S = False
            End If
            Return m_CRCO2_ave
        End Function

        Private Sub CalCO2CorrosionRate()
            Dim Ecorr As Double = m_Corpot
            Dim index As Integer
            Dim CRcontri As Double
            CRcontri = 0
            ' The corrosion current is taken as the total cathodic current at the corrosion
            ' potential. At that potential it equals the anodic current.
            For index = 1 To m_CathodicReactionArray.Count Step 1
                CRcontri = CRcontri + GetCathodicReactionCurve(index).getCurrentDensity(Ecorr)
            Next
            For index = 1 To m_CathodicReactionArray.Count Step 1
                ' Contribution is each cathodic reaction's fraction of the total, so the fractions
                ' sum to 1. With no cathodic curve left, or a total of zero, the Double division
                ' gives NaN or infinity rather than an exception.
                GetCathodicReactionCurve(index).Contribution = GetCathodicReactionCurve(index).getCurrentDensity(Ecorr) / CRcontri
            Next

            m_icorr = CRcontri
            ' 1.155 converts A/m^2 of iron dissolution to mm/y. From 55.845 g/mol / (2 x 96485
            ' C/mol) / 7.874 g/cm^3 over one year, 1 A/m^2 is about 1.16 mm/y.
            m_CRCO2_ave = 1.155 * CRcontri
        End Sub

        Private Sub CalCorpot()
            Dim EcorrNew As Double
            Dim EcorrOld As Double
            ' These two bounds are the search range for the corrosion potential in volts. A
            ' potential outside -1.0 V to 0 V can never be returned.
            Dim CathUplimit As Double = -1.0
            Dim AnodicLoplimit As Double = 0

            ' Both factors are reset and the FeCO3 factor is recomputed here, so the search always
            ' uses values from the current saturation and not from an earlier run.
            m_ScaleFactor = 1
            m_FeSfactor = 1

            CalScaleFactor()

            ' Bisection for the corrosion potential on the fixed range -1.0 V to 0 V.
            ' AnodicLoplimit is the upper end and CathUplimit the lower end, so the loop runs
            ' while the bracket is wider than 1e-7 V. Halving a 1 V bracket takes 24 passes, since
            ' 2^-24 is about 6e-8 V.
            Do Until (AnodicLoplimit - CathUplimit) <= 0.0000001 'Bisection method

                EcorrOld = AnodicLoplimit
                Dim NewValueofAnodicLoplimit As Double = getNetCurrentDensity(EcorrOld)

                EcorrOld = (AnodicLoplimit + CathUplimit) / 2.0
                EcorrNew = getNetCurrentDensity(EcorrOld)

                ' The test is against the net current at the upper end. Same sign at the upper end
                ' and the midpoint means the zero lies below the midpoint, so the upper end moves
                ' down; otherwise the lower end moves up. If the net current has one sign over the
                ' whole range, every pass moves the upper end down and the result ends near -1.0
                ' V.
                If NewValueofAnodicLoplimit * EcorrNew > 0 Then
                    AnodicLoplimit = EcorrOld
                    CathUplimit = CathUplimit
                Else
                    CathUplimit = EcorrOld
                End If
            Loop

            ' The reported potential is the last midpoint, which lies inside the final bracket of
            ' width at most 1e-7 V.
            m_Corpot = EcorrOld
        End Sub

        ''' <summary>
        ''' Net current is the sum of anodic currents minus the sum of cathodic currents. It is zero
        ''' at the corrosion potential, and that root is what CalCorpot searches for.
        ''' </summary>
        Private Function getNetCurrentDensity(ByVal Ecorr As Double) As Double
            Dim index As Integer
            Dim CatholicICD As Double = 0

            For index = 1 To m_CathodicReactionArray.Count Step 1
                CatholicICD = CatholicICD - GetCathodicReactionCurve(index).getCurrentDensity(Ecorr)
            Next
            For index = 1 To m_AnodicReactionArray.Count Step 1
                CatholicICD = CatholicICD + GetAnodicReactionCurve(index).getCurrentDensity(Ecorr)
            Next
            getNetCurrentDensity = CatholicICD
        End Function

        Private Sub CalpH()

            m_concCO2 = P_CO2 * getHenryconst_CO2()             ' Concentration based; MPa must be used.
            m_concH2CO3 = 0.00258 * m_concCO2

            m_K_CO2_ca = DisConst1st_CO2()

            m_concHCO3 = Conc_HCO3 / 61 / 1000000 * 1000

            m_concHplus = m_K_CO2_ca * m_concH2CO3 / m_concHCO3
            pH = -0.4343 * Math.Log(m_concHplus)

        End Sub

        Private Sub CalScaleFactor()
            Dim T As Double = temperature
            Dim k_sp_FeCO3 As Double
            k_sp_FeCO3 = 10 ^ (-59.3498 - 0.041377 * T - 2.1963 / T + 24.5724 * Math.Log(T) / 2.303 + 0.7962615148303979 - 0.06570000000000001)
            m_SSFeCO3 = m_concFe * m_concCO3 / k_sp_FeCO3

            If m_SSFeCO3 > 1 Then
                Dim K_FeCO3 As Double = Math.Exp(21.3 - 7799.98316154096 / T)
                Dim tau_w_os_new As Double = m_SSFeCO3
            End If

            If m_SSFeCO3 > 1 Then
                ' Above saturation, mass transfer limits are reduced by SS^-0.7. For example, SS =
                ' 10 gives 10^-0.7, about 0.2. At or below 1 the factor stays 1.
                m_ScaleFactor = m_SSFeCO3 ^ (-0.7)
            Else
                m_ScaleFactor = 1
            End If

        End Sub

        Private Sub CalFeSfactor()
            m_FeSfactor = 1
        End Sub

        Private Function DisConst1st_CO2() As Double
            Dim TF As Double
            ' Temperature in Fahrenheit, because the correlation is written in TF. For example, 25
            ' C is 77 F.
            TF = (temperature - 273.15) * 9 / 5 + 32

            DisConst1st_CO2 = 387.6 * 10 ^ (-(6.41 - 0.0015940000000000001 * TF + 0.00000852 * TF ^ 2 - 0.00044515 * P_CO2 - 0.15090388994323506 + 0.0118))
        End Function

        Private Function DisConst2nd_CO2() As Double
            Dim TF As Double
            TF = (temperature - 273.15) * 9 / 5 + 32

            DisConst2nd_CO2 = 10 ^ (-(10.61 - 0.00497 * TF + 1.3310000000000001E-05 * TF ^ 2 - 2.6240000000000003E-05 * P_CO2 * 14.5 - 0.36872157517563303 + 0.03466))
        End Function

        Private Function getHenryconst_CO2() As Double
            Dim TF As Double
            Dim T As Double

            TF = (temperature - 273.15) * 9 / 5 + 32
            T = temperature
            getHenryconst_CO2 = 14.5 / 1.00258 * (10 ^ (-(2.27 + 0.00565 * TF - 0.00000806 * TF ^ 2 + 0.0075)))
        End Function

        Private Function getKm(ByVal Diff As Double) As Double
            ' rpmTag picks between two Sherwood-number correlations, each of the form a x Re^b x
            ' Sc^c. km = Sh x D / diameter in m/s. A zero velocity gives km = 0, which makes every
            ' mass transfer limit zero.
            If m_rpmTag = True Then
                'Km = 0.0791*(vs*Ds*rho_w/miu_w)^0.7*(miu_w/rho_w/D2char)^0.356*D2char/Ds
                getKm = 0.0791 * (velocity * Diameter * m_waterdensity / m_waterviscosity) ^ 0.7 * (m_waterviscosity / m_waterdensity / Diff) ^ 0.356 * Diff / Diameter
            Else
                'Canale(1997):
                'Km = 0.0165*(vs*Ds*rho_w/miu_w)^0.86*(miu_w/rho_w/D2char)^0.33*D2char/Ds
                getKm = 0.0165 * (velocity * Diameter * m_waterdensity / m_waterviscosity) ^ 0.86 * (m_waterviscosity / m_waterdensity / Diff) ^ 0.33 * Diff / Diameter
            End If
        End Function

        Private Function getFlux(ByVal flux1 As Double, ByVal flux2 As Double, ByVal conc_b As Double, ByVal Diff As Double, ByVal km As Double, ByVal conc_s As Double, ByVal expterm As Double) As Double
            ' Calculating the molar flux of a species
            Dim flux As Double
            Dim f1 As Double
            Dim f2 As Double
            Do
                flux = flux1

                ' f(flux) is the bulk concentration minus the drop across the porous layer (delta
                ' / (D x porosity x tortuosity)) and the boundary layer (1 / km), minus the
                ' surface term. The flux is the root of f. With m_delta_os = 0 the layer term is
                ' zero.
                f1 = conc_b - flux * ((m_delta_os / (Diff * m_Epsilon_os * m_Psi_os)) + 1 / km) - conc_s * Math.Exp(flux / expterm) 'f(x1)

                flux = (flux1 + flux2) / 2
                f2 = conc_b - flux * ((m_delta_os / (Diff * m_Epsilon_os * m_Psi_os)) + 1 / km) - conc_s * Math.Exp(flux / expterm) 'f(xm)

                ' Bisection between flux1 and flux2 on the sign of f. Only the sign of the product
                ' is used, so the two ends may be passed in either order.
                If f1 * f2 > 0 Then
                    flux1 = flux
                    flux2 = flux2
                Else
                    flux2 = flux
                End If

            Loop Until Math.Abs(f1) / conc_s < 0.0001

            getFlux = flux

        End Function

        Private Function getFluxCO2(ByVal flux1 As Double, ByVal flux2 As Double, ByVal conc_b As Double, ByVal Diff As Double, ByVal km As Double,
                                                              ByVal conc_s As Double, ByVal para As Double, ByVal expterm As Double) As Double

            Dim flux As Double
            Dim f1 As Double
            Dim f2 As Double
            Do
                flux = flux1
                ' Here the surface concentration is not fixed. It is recomputed from each trial
                ' flux as flux / para, so the surface term follows the flux.
                conc_s = flux / para

                f1 = conc_b - flux * ((m_delta_os / (Diff * m_Epsilon_os * m_Psi_os)) + 1 / km) - conc_s * Math.Exp(flux / expterm) 'f(x1)

                flux = (flux1 + flux2) / 2
                conc_s = flux / para
                f2 = conc_b - flux * ((m_delta_os / (Diff * m_Epsilon_os * m_Psi_os)) + 1 / km) - conc_s * Math.Exp(flux / expterm) 'f(xm)

                If f1 * f2 > 0 Then
                    flux1 = flux
                    flux2 = flux2
                Else
                    flux2 = flux
                End If

            Loop Until Math.Abs(f1) / conc_s < 0.0001

            getFluxCO2 = flux

        End Function

        Private Function Isexist(ByVal speciesconc As Double) As Boolean

            ' Any runtime error in the test falls through to L0 and counts as absent. Only a
            ' strictly positive value counts as present, so zero, negative and NaN all give False.
            On Error GoTo L0
            If speciesconc > 0 Then
                Return True
            Else
                Return False
            End If
L0:
            Return False
        End Function

        ''' <summary>
        ''' This function calculates the Hplus releaseing rate(corrosion rate) 
        '''  if the corrsion rate within the diffusion controlled limit
        ''' </summary>
        ''' <returns>limited current density(A/m^2)</returns>
        ''' <remarks>Calculation equation is taken from freecorp2007 2.4.1.1
        ''' The limited current density is (flux)*(concentration of Hplus)*96485
        ''' The unit in this model is A/m^2, so the mole is converted from g/cm^2s to mole/m^2s</remarks>
        Public Function getlimitcur_Hplus() As Double

            Dim D_Hplus As Double = 0.000000000931 * m_diffTcorrection
            ' 10^(-pH) mol/L x 1000 gives mol/m^3, times km (m/s) gives mol/m^2/s, times 96485 for
            ' one electron gives A/m^2. For example, pH 4 with km = 1e-4 m/s gives 0.1 x 1e-4 x
            ' 96485, about 0.96 A/m^2.
            Return getKm(D_Hplus) * m_ScaleFactor * m_FeSfactor * 96485 * 10 ^ (-pH) * 1000 'mole/cm2/s==>mole/m2/s,A/m2
        End Function

        ''' <summary>
        ''' This function calculates the Hplus releaseing rate(corrosion rate) 
        '''  if the corrsion rate within the diffusion controlled limit
        ''' </summary>
        ''' <returns>limited current density(A/m^2)</returns>
        ''' <remarks>Calculation equation is taken from freecorp2007 2.4.1.1
        ''' The limited current density is (flux)*(concentration of Hplus)*96485
        ''' The unit in this model is A/m^2, so the mole is converted from g/cm^2s to mole/m^2s</remarks>
        Public Function getlimitcur_H2CO3() As Double
            Dim D_H2CO3 As Double = 0.000000002 * m_diffTcorrection

            ' The chemical reaction limit is F x [CO2] x 1000 (mol/L to mol/m^3) x sqrt(D x
            ' 0.00258 x k_hydration). 0.00258 is the H2CO3 to CO2 ratio also used in CalpH. The
            ' scale factors sit inside the square root here, so they reduce this limit only by
            ' their square root.
            Dim H2CO3limitcur As Double = 96485 * m_concCO2 * 1000 * (D_H2CO3 * m_ScaleFactor * m_FeSfactor * 0.00258 * m_kfhydration) ^ 0.5

            Dim Dkm_H2CO3 As Double = getKm(D_H2CO3)

            Dim phaseparameter_H2CO3 As Double
            Dim rdsparameter_H2CO3 As Double
            Dim scaleCorrection As Double
            ' The correction is coth(x), with x the diffusion layer thickness D/km divided by the
            ' reaction layer thickness sqrt(D x 0.00258 / k_hydration). It tends to 1 for large x
            ' and grows without bound as x nears 0. It is applied only when FeCO3 scale is
            ' present.
            If m_ScaleFactor <> 1 Then
                phaseparameter_H2CO3 = D_H2CO3 / Dkm_H2CO3
                rdsparameter_H2CO3 = Math.Sqrt((D_H2CO3 * 0.00258) / m_kfhydration)

                scaleCorrection = (1 + Math.Exp(-2 * phaseparameter_H2CO3 / rdsparameter_H2CO3)) / (1 - Math.Exp(-2 * phaseparameter_H2CO3 / rdsparameter_H2CO3))
            Else
                scaleCorrection = 1
            End If
            Return H2CO3limitcur * scaleCorrection
        End Function

        ''' <summary>
        ''' This function calculates the Hplus releaseing rate(corrosion rate) 
        '''  if the corrsion rate within the diffusion controlled limit
        ''' </summary>
        ''' <returns>limited current density(A/m^2)</returns>
        ''' <remarks>Calculation equation is taken from freecorp2007
        ''' The limited current density is (flux)*(concentration of Hplus)*96485
        ''' The unit in this model is A/m^2, so the mole is converted from g/cm^2s to mole/m^2s</remarks>
        Public Function getlimitcur_H2S() As Double

            Dim D_H2S As Double = 0.00000000161 * m_diffTcorrection

            ' Same form as the H+ limit: km x bulk H2S (mol/L x 1000) x 96485, with one electron
            ' per H2S.
            Return getKm(D_H2S) * m_ScaleFactor * m_FeSfactor * 96485 * m_concH2S * 1000
        End Function

        ''' <summary>
        ''' This function calculates the HAc releaseing rate(corrosion rate) 
        '''  if the corrsion rate within the diffusion controlled limit
        ''' </summary>
        ''' <returns>limited current density(A/m^2)</returns>
        ''' <remarks>Calculation equation is taken from freecorp2007
        ''' The limited current density is (flux)*(concentration of Hplus)*96485
        ''' The unit in this model is A/m^2, so the mole is converted from g/cm^2s to mole/m^2s</remarks>
        Public Function getlimitcur_HAc() As Double

            Dim D_HAc As Double = 0.0000000005 * m_diffTcorrection

            ' Same form as the H+ limit: km x bulk HAc (mol/L x 1000) x 96485, with one electron
            ' per HAc.
            Return getKm(D_HAc) * m_ScaleFactor * m_FeSfactor * 96485 * m_concHAc * 1000

        End Function

        ''' <summary>
        ''' This function calculates the H2O releaseing rate(corrosion rate) 
        '''  if the corrsion rate within the diffusion controlled limit
        ''' </summary>
        ''' <returns>limited current density(A/m^2)</returns>
        ''' <remarks>Calculation equation is taken from freecorp2007
        ''' The limited current density is (flux)*(concentration of Hplus)*96485
        ''' The unit in this model is A/m^2, so the mole is converted from g/cm^2s to mole/m^2s</remarks>
        Public Function getlimitcur_O2() As Double
            Dim D_O2 As Double
            D_O2 = 0.000000002 * m_diffTcorrection
            Dim Km As Double
            Km = getKm(D_O2)
            ' Four electrons per O2. ppb / 1000 gives g/m^3, and / 32 g/mol gives mol/m^3. For
            ' example, 100 ppb is 0.1 g/m^3 or 0.003125 mol/m^3 before km and F are applied.
            getlimitcur_O2 = 4 * Km * m_ScaleFactor * m_FeSfactor * 96485 * Conc_O2 / 1000 / 32 '96485 from (A Sec)/mol

        End Function

        ''' <summary>
        ''' User input Concentration of HAc based on X30, X80 test result and it calculates HAc 
        '''  concentration in the bulk solution.
        ''' </summary>
        ''' <returns>HAc correlated to bulk pH and ACetate concentration</returns>
        ''' <remarks></remarks>
        Public Function getHAc(ByVal concAcppm As Double) As Double
            Dim H_plus As Double
            Dim concAc As Double
            Dim Kew As Double
            H_plus = 10 ^ (-pH)
            ' ppm / 59 g/mol (acetate) / 1000 gives mol/L. HAc = [Ac-][H+] / K, and x 60 x 1000
            ' turns mol/L of HAc back into ppm.
            concAc = concAcppm / 59 / 1000000 * 1000
            Kew = 10 ^ (-6.66104 + 0.0134916 * temperature + (-0.0000237856) * temperature ^ 2)
            getHAc = concAc * H_plus / Kew * 60 * 1000000 / 1000

            'k=concHplus*concAc/concHAc => Ac=HAc*k/H

        End Function

        ''' <summary>
        ''' User input Concentration of HAc based on X30, X80 test result and it calculates HAc 
        '''  concentration in the bulk solution.
        ''' </summary>
        ''' <returns>HAc correlated to bulk pH and ACetate concentration</returns>
        ''' <remarks></remarks>
        Public Function getAc(ByVal concHAcppm As Double) As Double
            Dim H_plus As Double
            Dim Kew As Double
            H_plus = 10 ^ (-pH)
            Kew = 10 ^ (-6.66104 + 0.0134916 * temperature + (-0.0000237856) * temperature ^ 2)
            ' Inverse of getHAc: HAc ppm to mol/L, then x K / [H+], then back to ppm with 59 g/mol
            ' for acetate.
            getAc = concHAcppm * 1000 * Kew / H_plus / 60 / 1000000 * 59 * 1000000 / 1000
            'k=concHplus*concAc/concHAc => Ac=HAc*k/H

        End Function

        ''' <summary>
        ''' This function calculates the pH of the bulk solution from the HCO3 concentration. 
        ''' </summary>
        ''' <returns>pH correlated to CO2 partial pressure and HCO3 concentration</returns>
        ''' <remarks></remarks>
        Public Function getPH(ByVal concHCO3ppm As Double) As Double
            Dim T As Double = temperature

            Dim TF As Double = (temperature - 273.15) * 9 / 5 + 32
            Dim concHCO3 As Double
            Dim concH2CO3 As Double
            Dim phco2 As Double
            Dim concHplus As Double
            ' ppm / 61 g/mol / 1000 gives mol/L of HCO3-.
            concHCO3 = concHCO3ppm / 61 / 1000000 * 1000
            phco2 = P_CO2 * 14.5 / 1.00258 * 10 ^ (-(2.27 + 0.00565 * TF - 0.00000806 * TF ^ 2 + 0.0075)) 'unit change
            concH2CO3 = 0.00258 * phco2

            concHplus = 387.6 * 10 ^ (-(6.41 - 0.0015940000000000001 * TF + 0.00000852 * TF ^ 2 - 0.00044515 * P_CO2 - 0.15090388994323506 + 0.0118)) * concH2CO3 / concHCO3
            ' 0.4343 is 1/ln(10), so -0.4343 x ln[H+] is -log10[H+], the pH.
            getPH = -0.4343 * Math.Log(concHplus)

        End Function

        ''' <summary>AddCathodicReaction adds a cathodiceaction curve object to the sorted collection without duplficate in the name of cathodic reation</summary>
        ''' <param name="newCurve">The type of calss cathodicreaction </param>
        ''' <remarks>The collection of cathodic reaction is shown in the "Electrochemical Curve section on the operator interface"</remarks>
        Public Sub AddCathodicReactionCurve(ByVal newCurve As CathodicReaction)

            ' A curve whose name is already present is skipped, so each reaction name appears at
            ' most once. The collection is re-sorted after every add.
            For i As Integer = 1 To m_CathodicReactionArray.Count Step 1
                If GetCathodicReactionCurve(i).curveName = newCurve.curveName Then GoTo skip
            Next

            m_CathodicReactionArray.Add(newCurve)
            SortCathodicReactionCurve()
skip:
        End Sub

        ''' <summary>AddAnodicReaction adds a cathodiceaction curve object to the sorted collection without duplficate in the name of anodic reation</summary>
        ''' <param name="newCurve">The type of calss anodiceaction </param>
        ''' <remarks>The collection of anodic reaction is shown in the "Electrochemical Curve section on the operator interface"</remarks>
        Public Sub AddAnodicReactionCurve(ByVal newCurve As AnodicReaction)

            ' A curve whose name is already present is skipped, so each anodic name appears at
            ' most once. The collection is re-sorted after every add.
            For i As Integer = 1 To m_AnodicReactionArray.Count Step 1
                If GetAnodicReactionCurve(i).curveName = newCurve.curveName Then GoTo skip
            Next

            m_AnodicReactionArray.Add(newCurve)
            SortAnodicReactionCurve()
skip:
        End Sub

        ''' <summary>Delete the cathodiceaction from the cathodiceaction name</summary>
        ''' <param name="Name">The name of the cathodiceaction </param>
        ''' <remarks></remarks>
        Public Sub DeleteCathodicReactionCurve(ByVal Name As String)

            For i As Integer = 1 To m_CathodicReactionArray.Count Step 1
                If GetCathodicReactionCurve(i).curveName = Name Then
                    ' Only the first match is removed. Exit Sub is required because Remove shifts
                    ' the later items and the loop bound was fixed at the starting Count.
                    m_CathodicReactionArray.Remove(i)
                    Exit Sub
                End If
            Next

        End Sub

        ''' <summary>Delete the anodiceaction from the anodiceaction name</summary>
        ''' <param name="Name">The name of the anodiceaction </param>
        ''' <remarks></remarks>
        Public Sub DeleteAnodicReactionCurve(ByVal Name As String)

            For i As Integer = 1 To m_AnodicReactionArray.Count Step 1
                If GetAnodicReactionCurve(i).curveName = Name Then
                    ' Only the first match is removed. Exit Sub is required because Remove shifts
                    ' the later items and the loop bound was fixed at the starting Count.
                    m_AnodicReactionArray.Remove(i)
                    Exit Sub
                End If
            Next

        End Sub

        ''' <summary>Return cathodiceaction object</summary>
        ''' <param name="index">The index value of an item in the cathodic reaction collection</param>
        ''' <returns>The type of class cathodiceaction</returns>
        ''' <remarks></remarks>
        Public Function GetCathodicReactionCurve(ByVal index As Integer) As CathodicReaction

            ' Collection indices are 1-based, so valid indices run from 1 to
            ' GetCathodicReactionCurveCount.
            Return CType(m_CathodicReactionArray(index), CathodicReaction)

        End Function

        ''' <summary>Return cathodiceaction object </summary>
        ''' <param name="index">The index value of an item in the anodic reaction collection</param>
        ''' <returns>The type of class anodiceaction</returns>
        ''' <remarks></remarks>
        Public Function GetAnodicReactionCurve(ByVal index As Integer) As AnodicReaction

            ' Collection indices are 1-based, so valid indices run from 1 to
            ' GetAnodicReactionCurveCount.
            Return CType(m_AnodicReactionArray(index), AnodicReaction)

        End Function

        ''' <summary>Return the count number of the anodiceaction curve collection</summary>
        ''' <returns>The count number of the anodiceaction curve collection </returns>
        ''' <remarks></remarks>
        Public Function GetAnodicReactionCurveCount() As Integer
            Return m_AnodicReactionArray.Count
        End Function

        ''' <summary >Return the count number of the cathodiceaction curve collection</summary>
        ''' <returns >The count number of the cathodic reaction curve collection </returns>
        ''' <remarks ></remarks>
        Public Function GetCathodicReactionCurveCount() As Integer
            Return m_CathodicReactionArray.Count
        End Function

        ''' <summary>
        ''' Clear all cathodiceactions in the cathodiceaction collection
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearCathodicReactionCurve()

            For i As Integer = 1 To m_CathodicReactionArray.Count Step 1
                ' Item 1 is always removed, because the items shift down after each removal. Count
                ' is read once when the loop starts.
                m_CathodicReactionArray.Remove(1)
            Next

        End Sub

        ''' <summary>
        ''' Clear all anodiceactions in the anodiceaction collection
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearAnodicReactionCurve()

            For i As Integer = 1 To m_AnodicReactionArray.Count Step 1
                ' Item 1 is always removed, because the items shift down after each removal. Count
                ' is read once when the loop starts.
                m_AnodicReactionArray.Remove(1)
            Next

        End Sub

        ''' <summary>SortCathodicRction rearrages the items in the collection based on its name</summary>
        ''' <remarks>Various interface functions that enables the users to add/delete cathodic reactions from the collection and the sorting is done to make this addition seamlessly.</remarks>
        Public Sub SortCathodicReactionCurve()
            'Sort according to the Name of curves
            Dim index As Integer
            Dim reaction As CathodicReaction

            For index = 1 To m_CathodicReactionArray.Count Step 1
                ' Only curves whose name is none of the six known reactions are moved. Each one is
                ' re-added at the end of the collection.
                If Not GetCathodicReactionCurve(index).curveName = "H+_reduction" And Not GetCathodicReactionCurve(index).curveName = "H2O_reduction" And Not GetCathodicReactionCurve(index).curveName = "HAc_reduction" And Not GetCathodicReactionCurve(index).curveName = "H2CO3_reduction" And Not GetCathodicReactionCurve(index).curveName = "O2_reduction" And Not GetCathodicReactionCurve(index).curveName = "H2S_reduction" Then
                    reaction = CType(m_CathodicReactionArray(index), CathodicReaction)
                    m_CathodicReactionArray.Remove(index)
                    m_CathodicReactionArray.Add(reaction)
                End If
            Next

        End Sub

        ''' <summary>SortAnodicRection rearrages the items in the collection based on its order (i.e) Iron_dissolution is always first</summary>
        ''' <remarks>This sorting function is necessary when we add the anodic curves. This ensures that the Iron_Dissolution is always kept in the first place.</remarks>
        Public Sub SortAnodicReactionCurve()
            'Sort according to the Name of curves
            Dim index As Integer
            Dim reaction As AnodicReaction

            For index = 1 To m_AnodicReactionArray.Count Step 1
                ' Iron_dissolution is never moved. Any other anodic curve is re-added at the end.
                If Not GetAnodicReactionCurve(index).curveName = "Iron_dissolution" Then
                    reaction = CType(m_AnodicReactionArray(index), AnodicReaction)
                    m_AnodicReactionArray.Remove(index)
                    m_AnodicReactionArray.Add(reaction)
                End If
            Next

        End Sub

        ''' <summary>newH2Smodel runs the model corresponding to H2S and calculates the corrosion rate</summary>
        ''' <remarks></remarks>
        Private Sub newH2Smodel()
            Dim T As Double = temperature

            Dim tottime As Double = 0
            Dim tstep As Double = 1

            '    Empirical constant for porosity and tortuosity of inner layer
            m_quant_os = 0
            m_Epsilon_os = 0.9   'porosity
            m_Psi_os = 0.002     'tortuosity
            m_delta_os = 0

            '    Bulk concentration of species
            Dim Cb_H2S As Double
            Cb_H2S = Conc_H2S / 1000000 * Pressure * 44 / 34  'ppm(wt)->ppm(mole)->[kg/m^3]

            '    Surface concentration of species
            Dim Cs_HS As Double = 0.0000004 '[Kg/m3]
            Dim Cs_H2S As Double = 0.0000001 '[Kg/m3]

            Dim Cs_Hplus As Double                              '   [H+]
            Dim D_Hplus As Double = 0.000000000931
            D_Hplus = D_Hplus * m_diffTcorrection   'Re-calculate diffusion constant according to exprimental temperature
            Dim Km_Hplus As Double = getKm(D_Hplus)   'Re-calculate mass transfer coefficient

            Cs_Hplus = m_concHplus
            Dim G_Hplus As Double = Km_Hplus * Cs_Hplus
            Dim expterm_Hplus As Double = Cs_HS
            Dim psi_H2S As Double = 0.00000002
            Dim Cs_H2S_0 As Double = 0.0000001

            Dim K_H2S_sol As Double = 10 ^ (-(634.27 + 0.2709 * T - 0.00011132 * T ^ 2 - 16719 / T - 261.9 * Math.Log(T) / Math.Log(10)))
            Dim K_H2S As Double = 10 ^ (-(15.345 - 0.045676 * T + 0.000059666 * T * T))
            Dim K_HS As Double
            Dim D_H2S As Double = 0.0000000013
            D_H2S = D_H2S * m_diffTcorrection
            Dim Km_H2S As Double = getKm(D_H2S)
            Dim Ks As Double = K_H2S_sol * Cb_H2S                '   Surface partial pressure of H2S
            K_HS = 10 ^ (2848.779 / T - 6.347)

            Dim CsFe As Double = m_concFe * Ks / Cs_Hplus ^ 2 / K_HS '   Surface concentration of Fe^2+
            Dim G_H2S As Double = Km_H2S * Ks
            Dim expterm_H2S As Double = psi_H2S

            Dim D_CO2w As Double
            Dim Km_CO2w As Double
            Dim D_H2CO3 As Double
            Dim CsCO2 As Double
            Dim CsH2CO3 As Double
            Dim expterm_CO2 As Double

            If Isexist(P_CO2) = True Then
                Dim D_CO2 As Double = 0.000000002

                D_CO2w = 0.00000000196
                D_CO2w = D_CO2w * m_diffTcorrection
                Km_CO2w = getKm(D_CO2w)

                D_H2CO3 = 0.0000000013 * m_diffTcorrection
                CsCO2 = P_CO2 * getHenryconst_CO2()
                CsH2CO3 = CsCO2 * (D_H2CO3 * 0.00258 * m_kfhydration) ^ 0.5
                expterm_CO2 = D_CO2
            End If

            '"Acid acetate corrosion
            Dim D_HAc As Double
            Dim Km_HAc As Double
            Dim Cs_HAc As Double
            Dim Cs_HAc_0 As Double
            Dim G_HAc As Double
            Dim expterm_HAc As Double

            If Isexist(Conc_HAc) = True Then
                Dim D_Ac As Double = 0.000000002
                Cs_HAc_0 = 0.0000001

                D_HAc = 0.0000000005
                D_HAc = D_HAc * m_diffTcorrection
                Km_HAc = getKm(D_HAc)

                Cs_HAc = m_concHAc
                G_HAc = Km_HAc * Cs_HAc
                expterm_HAc = D_Ac
            End If

            Dim Ji_H2S As Double
            Dim Cnt_h2s_corr As Double
            Dim Cnt_H_corr As Double
            Dim Cnt_co2_corr As Double
            Dim Ji_HAc As Double
            Dim Cnt_HAc_corr As Double
            Dim Cnt_summation As Double
            Dim CrSum As Double

            ' TimeMax is in hours, and the loop compares it in seconds.
            Do While tottime < TimeMax * 3600
                Dim CsCO2_s, para As Double
                Dim num As Double = 0.00001
                Dim expterm As Double = 0

                Ji_H2S = num
                Ji_H2S = getFlux(num, expterm, Ks, D_H2S, Km_H2S, Cs_H2S_0, expterm_H2S)
                ' mol/m^2/s x 1000 x 55.845 / 7874 gives mm/s of iron, and x 3600 x 24 x 365 gives
                ' mm/y.
                Cnt_h2s_corr = Ji_H2S * 1000 * 55.845 / 7874 * 3600 * 24 * 365 'Corrosion rate of iron release in the condition of using H2S in unit of mm/y
                Dim CrS_new_h2s As Double = G_H2S * 1000 * 55.845 / 7874

                m_delta_os = m_delta_os + Ji_H2S * tstep * 87.911 / 4200 / (1 - m_Epsilon_os) * 0.5 'thickness of each FeS powder layer
                m_quant_os = m_quant_os + Ji_H2S * tstep * 1000

                '"Strong acid corrosion
                If m_HplusTag = True Then
                    num = 0.0001
                    expterm = 0
                    Cnt_H_corr = getFlux(num, expterm, Cs_Hplus, D_Hplus, Km_Hplus, Cs_H2S, expterm_Hplus) * 1000 * 55.845 / 7874 * 3600 * 24 * 365 'Corrosion rate of iron release in the condition of using strong acid in unit of mm/y
                    Dim Crplus_new_h2s As Double = G_Hplus * 1000 * 55.845 / 7874
                End If

                '"CO2 corrosion
                If m_CO2Tag = True Then
                    If Isexist(P_CO2) = True Then
                        num = 0.000001
                        expterm = 0
                        Dim num1 As Double = num

                        para = (D_H2CO3 * m_Epsilon_os * m_Psi_os * 0.00258 * m_kfhydration) ^ 0.5
                        CsCO2_s = num1 / para
                        Cnt_co2_corr = getFluxCO2(num, expterm, CsCO2, D_CO2w, Km_CO2w, CsCO2_s, para, expterm_CO2) * 1000 * 55.845 / 7874 * 3600 * 24 * 365 'Corrosion rate of iron release in the condition of using CO2 in unit of mm/y

                        Dim CrCO2_new_h2s_t As Double = CsH2CO3 * 1000 * 55.845 / 7874
                    End If
                End If


                '"Acid Acetate corrosion
                If m_HAcTag = True Then
                    If Isexist(Conc_HAc) = True Then
                        num = 0.000001
                        expterm = 0
                        Ji_HAc = num
                        Ji_HAc = getFlux(num, expterm, Cs_HAc, D_HAc, Km_HAc, Cs_HAc_0, expterm_HAc)
                    End If
                    Cnt_HAc_corr = Ji_HAc * 1000 * 55.845 / 7874 * 3600 * 24 * 365 'Corrosion rate of iron release in the condition of using HAc in unit of mm/y

                    Dim CrAc_new_h2s_t As Double = G_HAc * 1000 * 55.845 / 7874
                End If

                ' The time step grows by 10 percent each pass, so long durations need few passes.
                ' For example, steps of 1.1, 1.21 and 1.331 s give about 3.6 s after three passes.
                tstep = 1.1 * tstep
                tottime = tottime + tstep

                Cnt_summation = Cnt_h2s_corr + Cnt_H_corr + Cnt_co2_corr + Cnt_HAc_corr
                m_CR_new = Cnt_summation

                If tottime < 2 Then
                    m_CRH2S_new = m_CR_new
                End If

                CrSum = CrSum + (Cnt_h2s_corr + Cnt_H_corr + Cnt_co2_corr + Cnt_HAc_corr) * tstep / 3600 / 24 / 365
            Loop

            m_CRpercentH2S_H2S = Cnt_h2s_corr / Cnt_summation * 100
            m_CRpercentHplus_H2S = Cnt_H_corr / Cnt_summation * 100
            m_CRpercentH2CO3_H2S = Cnt_co2_corr / Cnt_summation * 100
            m_CRpercentHAc_H2S = Cnt_HAc_corr / Cnt_summation * 100
            m_CRpercentH2O_H2S = 0
            m_CRpercentO2_H2S = 0
            m_CRH2S_ave = CrSum / tottime * 3600 * 24 * 365

            'table generation for graph y input
            m_ConcProX = New Double(5) {}
            m_ConcProY = New Double(5) {}
            m_ConcProX(1) = 0.001
            m_ConcProY(1) = 9.999999999999999E-05

            m_ConcProX(2) = (10.0) / 1000
            m_ConcProY(2) = Math.Exp(Ji_H2S / expterm_H2S) * 0.0000001 * 1000

            m_ConcProX(3) = 10.0 / 1000 + m_delta_os * 1000000
            m_ConcProY(3) = (Ks - Ji_H2S / Km_H2S) * 1000

            m_ConcProX(4) = 10.0 / 1000 + m_delta_os * 1000000 + D_H2S / Km_H2S * 1000000
            m_ConcProY(4) = Ks * 1000

            If (10.0 / 1000 + m_delta_os * 1000000 + D_H2S / Km_H2S * 1000000) < 1000 Then
                m_ConcProX(5) = 1000
                m_ConcProY(5) = Ks * 1000
            Else
                m_ConcProX(5) = 10.0 / 1000 + m_delta_os * 1000000 + D_H2S / Km_H2S * 1000000 + 1000
                m_ConcProY(5) = Ks * 1000
            End If

        End Sub

        ''' <summary>
        ''' Returns the X or Y values of the concentration profile
        ''' </summary>
        ''' <remarks></remarks>
        Public Function getConcentrationProfile(ByVal XorY As Boolean) As Double()
            ' True returns the X values and False returns the Y values. Both are Nothing until the
            ' profile arrays have been filled.
            If XorY = False Then
                getConcentrationProfile = m_ConcProY
            Else
                getConcentrationProfile = m_ConcProX
            End If
        End Function

        ''' <summary>
        ''' This method causes parameters to follow some other parameter whose value is changed
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub setupParamsDependency()
            ' CO2 and H2S gas contents are tied to total pressure, so a change in pressure also
            ' updates them.
            CType(getParameter(NameList.CO2_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.H2S_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
        End Sub

        ''' <summary>
        ''' This method indicates if pre-requisites of the model(flow regime, temperature, pressure etc.) are calculated before the simulation of this model. 
        ''' </summary>
        ''' <returns>True or false depending on if prerequisite stuff is computed</returns>
        ''' <remarks>Template Pattern and this implements the primitive method that is defined in the BaseClass</remarks>
        Public Overrides Function arePreprocsDone() As Boolean
            Return isPrereqDone(mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL))
        End Function

        ''' <summary>
        ''' This method makes clicking the option in the model list active. 
        ''' </summary>
        ''' <returns>The type of ModelState indicating whether to make the tree node active or not</returns>
        ''' <remarks>Template Pattern, this implements the primitive method that is defined in the BaseClass</remarks>
        Public Overrides Function makeOptionState() As ModelState
            ' Always reports the flow-calculated state, whatever the inputs.
            Return AbstractModel.ModelState.FLOW_CALC_SUCCEEDED
        End Function

        ''' <summary>
        ''' This method gets hold of the temperature parameter to be used in the temperature panel of the otherProperties table
        ''' </summary>
        ''' <returns>Returns the parameter of temperature</returns>
        ''' <remarks></remarks>
        Public Overrides Function getTemperatureParameter() As Parameter
            Return getParameter(NameList.TEMPERATURE)
        End Function

        Public Overrides Function getTemperatureKelvin() As Double
            Return getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN, False)
        End Function

        ''' <summary>
        ''' This function is used to check whether corrosion type is selected and flow type is selected before running this SteadyStaet 
        ''' </summary>
        ''' <returns>False or true which indicates conditional corrosion analysis possible or not </returns>
        ''' <remarks></remarks>
        Public Overrides Function isCorrosionPossible(Optional ByVal showError As Boolean = True) As Boolean
            Dim isCorrValid As Boolean = mCorrosionCase.getParameter(NameList.CORROSION_TYPE).getIntegerValue() > 0
            Dim isFlowTypeSelected As Boolean = mCorrosionCase.getParameter(NameList.FLOW_TYPE).getIntegerValue() > 0
            ' Both the corrosion type and the flow type must be selected, meaning a value above 0,
            ' before a run is allowed.
            Dim result As Boolean = isCorrValid And isFlowTypeSelected
            If Not result Then
                Trace.WriteLine("Simulation is locked. Please select corrosion type and flow type before running simulation.", _
                TraceEventType.Error.ToString())
            End If

            Return result
        End Function

        Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
            ' The clone gets only the corrosion case link. It is the parent when one is given,
            ' otherwise this model's case.
            Dim clone As New SteadyStateModel
            If parent Is Nothing Then
                clone.setCorrosionCase(getCorrosionCase())
            Else
                clone.setCorrosionCase(parent)
            End If

            Return clone
        End Function

        Public Overrides Function getScatterPlot() As ScatterPlot
            Dim messageIds() As String = {NameList.STEADYSTATE_OPTION_NODE_IRON_DISSOLUTION, NameList.STEADYSTATE_OPTION_NODE_HPLUS_REDUCTION, NameList.STEADYSTATE_OPTION_NODE_H2O_REDUCTION, NameList.STEADYSTATE_OPTION_NODE_H2CO3_REDUCTION, NameList.STEADYSTATE_OPTION_NODE_H2S_REDUCTION, NameList.STEADYSTATE_OPTION_NODE_O2_REDUCTION, NameList.STEADYSTATE_OPTION_NODE_HAC_REDUCTION, NameList.STEADYSTATE_OPTION_NODE_NET_ANODIC_CURVE, NameList.STEADYSTATE_OPTION_NODE_NET_CATHODIC_CURVE, NameList.STEADYSTATE_OPTION_NODE_SWEEP_CURVE}
            ' The x axis is current density in A/m^2 and the y axis is potential versus SHE in
            ' volts, the same potentials as the sweep.
            mSimulationPlot = New ScatterPlot(Nothing, "i/(A/m^2)", "E  vs  SHE / V", New System.Drawing.RectangleF(0.0F, 0.0F, 10.0F, 4.5F))

            For Each messageId As String In messageIds
                Dim series1 As Series = generateSteadyStateModelSeries(messageId)
                ' Data names with no series are skipped, so the plot holds only the curves that
                ' have data.
                If series1 IsNot Nothing Then
                    mSimulationPlot.addSeriesGroup(series1)
                End If
            Next

            Return mSimulationPlot
        End Function

        Private Function generateSteadyStateModelSeries(ByVal dataName As String) As Series
            Return DirectCast(CorrosionResultManager.getInstance(), SteadyStateModelResult).getDataset(dataName, 0, CorrosionResult.ANALYSIS_TYPE.STEADY_STATE, Nothing)
        End Function

        ''' <summary>
        ''' Remove data from model
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub clearData()
            Me.mCorrosionRateDiscretePoints.Clear()
        End Sub

        Public Overrides Function getDescId() As String
            Return NameList.FREE_STEADYSTATE_DESC
        End Function

        Public Overrides Function useOutputButton() As Boolean
            Return False
        End Function

        Public Overrides Function wasSimulationSuccess() As Boolean
            Return True
        End Function

    End Class
End Namespace
