' Computes the water chemistry for a corrosion case. Entered species concentrations are converted
' to mol/L in a working array, then the pH and the split of carbonate, sulfide and acetate species
' are solved inside an ionic-strength fixed-point loop. The results are written back as ppm
' parameters, along with scale saturation levels. The normal path is calculating, then calculate,
' then initCal, then runPH or get_pure_pH (chosen by the pH type), then updateModelValue, and
' finally isModelValid, which checks the partial pressures and fills N2. Every helper reads and
' overwrites the shared working array, mPH and mIonicStrength, so the order in which species are
' computed matters. TLCCalculate and writeCaseFile are separate entry points for a forced
' condensed-water run and for case-file export.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.multicorp.basemodel.ChemistryModel

Namespace composition

    <Serializable()> Public Class CompositionModel
        Inherits ChemistryModel
        Implements ParameterValueChangeListener

        ''' <summary>
        ''' Current pH result, written into the PH parameter by updateModelValue; initCal sets it to
        ''' 0 for every pH type except pH-known.
        ''' </summary>
        Private mPH As Double
        ''' <summary>
        ''' Total acetic acid plus acetate in mol/L, taken once per run in initCal and later split
        ''' into HAc and Ac- by calculate_species_concentration_H2S_HAc.
        ''' </summary>
        Private mTotalHAcAc As Double
        ''' <summary>
        ''' Set by calculate when it catches an exception and read by calculating. Because it is
        ''' NonSerialized, it is False after deserialization.
        ''' </summary>
        <NonSerialized()> Private mCalculationFailed As Boolean
        ''' <summary>
        ''' validateSpecies requires at least this many species, and checks that the first this-many
        ''' entries of WATER_SPECS_LIST have nonzero values.
        ''' </summary>
        Public Const Minimum_Num_Species As Integer = 7

        Public Sub New()
            MyBase.New()
            mModelName = NameList.MODEL_NAME_COMPOSITION

        End Sub

        Public Sub New(ByRef cc As AbstractCase)
            MyBase.New(cc)
            mModelName = NameList.MODEL_NAME_COMPOSITION
        End Sub
        ''' <summary>
        ''' Maps the case's integer corrosion type 1 or 2 to the same value as a Double. Any other
        ''' type leaves result at its default, so it returns 0.
        ''' </summary>
        Public Overrides Function getCorrosionType() As Double
            Dim result As Double
            Select Case Me.getCorrosionCase.getParameter(NameList.CORROSION_TYPE).getIntegerValue()
                Case 1
                    result = 1.0
                Case 2
                    result = 2.0
            End Select
            Return result
        End Function
        ''' <summary>
        ''' Sets the N2 partial pressure to 0 before summing the CompoCol1 group, so an N2 value
        ''' left from an earlier check adds nothing if N2 is in that group. If the sum is strictly
        ''' below the total pressure, N2 takes the remainder. For example, a sum of 8 with a total
        ''' of 10 gives N2 = 2. A sum equal to the total fails.
        ''' </summary>
        Public Overrides Function isModelValid() As Boolean
            Me.getParameter(NameList.N2_GAS_CONTENT).setValue(0, True, True, False)
            Dim sum As Double = 0
            For Each param As AbstractParameter In Me.getParamGroup("CompoCol1").getAllParameters()
                sum = sum + param.getDoubleValue()
            Next
            Dim totalPressure As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue()
            If (sum < totalPressure) Then
                Me.getParameter(NameList.N2_GAS_CONTENT).setValue(totalPressure - sum, True, True, False)
                Return True
            Else
                Trace.WriteLine(String.Format("ERROR:Sum of Partial Pressures ({0}) exceeds total pressure ({1})", sum, totalPressure), TraceEventType.Error.ToString())
                ' On failure, traces each output parameter of the group in its current unit, so
                ' the computed values that pushed the sum over the limit can be seen.
                For Each param As AbstractParameter In Me.getParamGroup("CompoCol1").getAllParameters()
                    If param.IsOutput Then
                        Trace.WriteLine(String.Format("ERROR:Calculated value of {0} is {1} {2})", param.ParamName, param.getModelValue(CType(param, Parameter).getCurrentUnit, False), CType(param, Parameter).getCurrentUnit))
                    End If
                Next
                Return False
            End If
        End Function
        ''' <summary>
        ''' Only this path marks success and notifies state listeners, and only after both the
        ''' calculation and the pressure check pass.
        ''' </summary>
        Public Overrides Sub calculating()
            Trace.WriteLine(String.Format(Messages.getTranslatedMsgDesc(Messages.TRACE_MODEL_CALCULATION_STARTED), NameList.MODEL_NAME_COMPOSITION), TraceEventType.Start.ToString())
            Me.calculate()
            ' calculate swallows its own exceptions but records the failure, so a failed
            ' calculation is treated as invalid. An invalid result resets the model instead of marking success.
            If Not mCalculationFailed AndAlso Me.isModelValid() Then
                Me.afterCalculation()
                Me.mIsCalculationDone = True
                Me.mState = ModelState.State_Success
                Me.notifyStateListeners()
                Dim message As String = String.Format(Messages.getTranslatedMsgDesc(Messages.TRACE_MODEL_CALCULATION_DONE), NameList.MODEL_NAME_COMPOSITION)
                Trace.WriteLine(message, TraceEventType.Stop.ToString())
                Trace.WriteLine(message, TraceEventType.Information.ToString())
            Else
                Me.resetModel()
                Trace.WriteLine(String.Format(Messages.getTranslatedMsgDesc(Messages.ERR_MODEL_INVALID), NameList.MODEL_NAME_COMPOSITION), TraceEventType.Error.ToString())
            End If
        End Sub
        ''' <summary>
        ''' Builds the working array from the entered ppm values, converted to mol/L. ReDim to
        ''' Length gives an upper bound of Length, which leaves one slot beyond the species list.
        ''' </summary>
        Private Sub initCal()
            ReDim mTempSpeciesConcentration(NameList.WATER_SPECS_LIST.Length)
            For i = 0 To UBound(NameList.WATER_SPECS_LIST) 'init temp concentration first. 
                mTempSpeciesConcentration(i) = getSpeciesConcentrationinMOLperL(NameList.WATER_SPECS_LIST(i), Me.getParameter(NameList.WATER_SPECS_LIST(i)).getDoubleValue())
            Next
            ' The pH type parameter is an index into PH_TYPE_OPTIONS, and the option string
            ' chooses which inputs count as unknown.
            Dim selectedPHType As String = NameList.PH_TYPE_OPTIONS(Me.getParameter(NameList.PH_TYPE).getIntegerValue)
            Select Case selectedPHType
                Case NameList.OPT_PH_KNOWN
                    ' With a known pH, bicarbonate is derived from the pH and CO2, so the entered
                    ' value is discarded.
                    setTempConc(NameList.WATER_SPEC_HCO3, 0)
                Case NameList.OPT_BICARB_KNOWN 'bicarbonate was known. 
                    mPH = 0
                Case NameList.OPT_CONDENSED_WATER
                    ' Condensed water has no dissolved salts, so every ion is zeroed and only the
                    ' dissolved gases and their products stay.
                    cleanWaterSpecsConcentration(New String() {NameList.WATER_SPEC_HCO3, NameList.WATER_SPEC_FE2, NameList.WATER_SPEC_NA, NameList.WATER_SPEC_CA2, NameList.WATER_SPEC_BA, NameList.WATER_SPEC_K, NameList.WATER_SPEC_Mg, NameList.WATER_SPEC_SR, NameList.WATER_SPEC_Cl, NameList.WATER_SPEC_SO4})
                    mPH = 0
                Case NameList.OPT_ALKALINITY_KNOWN
                    mPH = 0
            End Select
            ' Read after the switch and not cleared by any branch, so acetic acid and acetate
            ' always come from the entered HAc/Ac value.
            mTotalHAcAc = getSpeciesConcentrationinMOLperL(NameList.WATER_SPEC_HAC_AC, Me.getParameter(NameList.WATER_SPEC_HAC_AC).getDoubleValue())
        End Sub
        Private Function getTempConc(ByVal specName As String) As Double
            Return mTempSpeciesConcentration(WaterSpecs.getWaterSpecIndex(specName))
        End Function
        Private Function getTempChargeConc(ByVal specName As String) As Double
            Return getTempConc(specName) * WaterSpecs.getWaterSpecCharge(specName)
        End Function
        Private Function getSumOfChargeConc(ByVal specNames() As String) As Double
            If specNames Is Nothing Then Return 0
            If specNames.Count = 0 Then Return 0
            Dim result As Double = 0
            For i As Integer = 0 To specNames.Count - 1
                result += getTempChargeConc(specNames(i))
            Next
            Return result
        End Function
        Private Sub setTempConc(ByVal specName As String, ByVal newConc As Double)
            mTempSpeciesConcentration(WaterSpecs.getWaterSpecIndex(specName)) = newConc
        End Sub
        Private Sub cleanWaterSpecsConcentration(ByVal specNames() As String)
            If specNames Is Nothing Then Return
            If specNames.Count = 0 Then Return
            For i As Integer = 0 To specNames.Count - 1
                setTempConc(specNames(i), 0)
            Next
        End Sub
        ''' <summary>
        ''' Resets the failure flag on every run. Any exception thrown from initCal, the pH solvers
        ''' (including the NaN and iteration-limit throws) or updateModelValue is caught here,
        ''' flagged and traced, so it never reaches the caller.
        ''' </summary>
        Public Sub calculate()
            mCalculationFailed = False
            Try
                initCal()
                ' The option is read again rather than passed from initCal, so initCal and this
                ' switch must agree on the same parameter value.
                Dim selectedPHType As String = NameList.PH_TYPE_OPTIONS(Me.getParameter(NameList.PH_TYPE).getIntegerValue)
                Select Case selectedPHType
                    Case NameList.OPT_PH_KNOWN
                        runPH(True)
                    Case NameList.OPT_CONDENSED_WATER
                        ' Re-zeroes bicarbonate, which initCal already cleared for this option.
                        ' get_pure_pH then also clears the cations, anions and alkalinity.
                        setTempConc(NameList.WATER_SPEC_HCO3, 0)
                        mPH = get_pure_pH()
                    Case NameList.OPT_BICARB_KNOWN 'bicarbonate was known. 
                        runPH(False)
                    Case NameList.OPT_ALKALINITY_KNOWN
                        ' Passing False keeps the entered ions and the ALKALINITY parameter, so
                        ' the bisection balances against the known alkalinity instead of pure
                        ' water.
                        mPH = get_pure_pH(False)
                End Select
                updateModelValue()
            Catch ex As Exception
                mCalculationFailed = True
                Trace.Write(Messages.getTranslatedMsgDesc(Messages.ERR_WATER_CHEMISTRY_CAL) + " " + ex.Message + " " + ex.StackTrace, TraceEventType.Error.ToString())
            End Try
        End Sub

        Public Overrides Sub autoCalculate()
            Me.setInputsAndOutputs()
        End Sub

        ''' <summary>
        ''' Forces a condensed-water run with the top-of-line HAc/Ac concentration and zero
        ''' alkalinity, then writes the results. Unlike calculating, it does not call isModelValid
        ''' or notifyStateListeners, and an exception is only traced without setting
        ''' mCalculationFailed.
        ''' </summary>
        Public Sub TLCCalculate()
            Try
                Me.getParameter(NameList.WATER_SPEC_HAC_AC).setValue(Me.get_Top_HAcAc_Concentration(), True, True, False)

                Me.getParameter(NameList.PH_TYPE).setValue(pHType.Condensing_Water_Unknown_pH, True, True, False)
                Me.getParameter(NameList.ALKALINITY).setValue(0.0, True, False, False)
                ' initCal must follow the parameter changes above so the working array and pH
                ' option reflect the forced condensed-water settings.
                initCal()
                mPH = get_pure_pH()

                updateModelValue()

                mIsCalculationDone = True
                mState = ModelState.State_Success
                ' The pH is traced for every corrosion type except 1.
                If mCorrosionCase.getParameter(NameList.CORROSION_TYPE).getIntegerValue <> 1 Then
                    Trace.Write("TLC Chemistry pH is calculated at " + Math.Round(mPH, 2).ToString(), TraceEventType.Information.ToString())
                End If
            Catch ex As Exception
                Trace.Write(Messages.getTranslatedMsgDesc(Messages.ERR_TLC_WATER_CHEMISTRY_CAL) + ex.StackTrace, TraceEventType.Error.ToString())
            End Try
        End Sub

        ''' <summary>
        ''' Writes each output species back in ppm by position i. This relies on
        ''' WaterSpecs.getWaterSpecIndex giving index i for WATER_SPECS_LIST(i), since setTempConc
        ''' fills the array by that lookup.
        ''' </summary>
        Private Sub updateModelValue()
            For i = 0 To UBound(NameList.WATER_SPECS_LIST)
                If Me.getParameter(NameList.WATER_SPECS_LIST(i)).IsOutput Then
                    Me.getParameter(NameList.WATER_SPECS_LIST(i)).setValue(getSpeciesConcentrationinPPM(NameList.WATER_SPECS_LIST(i), mTempSpeciesConcentration(i)), True, True, False)
                    Me.getParameter(NameList.WATER_SPECS_LIST(i)).HasResult = True
                End If
            Next
            ' Runs after the species loop so that the H2S, HS and S2 parameters read next already
            ' hold this run's values.
            assignH2OGasContent()
            ' Total sulfide is the sum of the three sulfide parameters in their stored units, not
            ' the mol/L working values.
            Dim concH2S_H2S_S As Double = Me.getParameter(NameList.WATER_SPEC_H2S).getDoubleValue + Me.getParameter(NameList.WATER_SPEC_HS).getDoubleValue + Me.getParameter(NameList.WATER_SPEC_S2).getDoubleValue
            Me.getParameter(NameList.WATER_SPEC_H2S_HS_S).setValue(concH2S_H2S_S, True, True, False)
            Dim HAcPartialPressure As Double = getHAcPartialPressure(getTempConc(NameList.WATER_SPEC_HAC))
            Me.getParameter(NameList.HAC_GAS_CONTENT).setValue(HAcPartialPressure, True, True, False)
            Me.getParameter(NameList.PH).setValue(mPH, True, True, True)
            Me.getParameter(NameList.IONIC_STRENGTH).setValue(mIonicStrength, True, False, False)

            ' The saturation levels use mIonicStrength and the working concentrations from the
            ' final solver iteration, so they must run before anything else changes the array.
            Me.getParameter(NameList.FECO3_SATURATION_LEVEL).setValue(getFeCO3SaturationLevel(), True, True, False)
            Me.getParameter(NameList.CACO3_SATURATION_LEVEL).setValue(getCaCO3SaturationLevel(), True, True, False)
            Me.getParameter(NameList.CASO4_SATURATION_LEVEL).setValue(geCaSO4SaturationLevel(), True, True, False)
            Me.getParameter(NameList.FES_SATURATION_LEVEL).setValue(getFeSSaturationLevel(), True, True, False)
            identifyReactions()
            identifySpecies()
        End Sub

        ''' <summary>
        ''' Reacts only to checkbox parameters. A value of 1 hides every disabled parameter and the
        ''' Hydrocarbon content group, and any other value shows them again. Enabled parameters are
        ''' never hidden.
        ''' </summary>
        Public Sub onParamValueChanged(ByRef sender As AbstractParameter) Implements ParameterValueChangeListener.onParamValueChanged
            If TypeOf sender Is CheckBoxParameter Then
                If CType(sender, CheckBoxParameter).getValue() = 1 Then
                    For Each param As AbstractParameter In Me.getAllParameters
                        If Not param.IsEnabled Then
                            param.setVisibility(False)
                        End If
                    Next

                    Me.getParamGroup("Hydrocarbon content").setVisibility(False)
                Else
                    For Each param As AbstractParameter In Me.getAllParameters
                        If Not param.IsEnabled Then
                            param.setVisibility(True)
                        End If
                    Next
                    Me.getParamGroup("Hydrocarbon content").setVisibility(True)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Saturation is the Fe2+ times CO3 2- ion product divided by a solubility product. The
        ''' solubility product is computed from the temperature in kelvin (°C + 273.15) and the
        ''' square root of the ionic strength. Math.Log(x)/Math.Log(10) is the base-10 logarithm.
        ''' With no Fe2+ the level is 0.
        ''' </summary>
        Private Function getFeCO3SaturationLevel() As Double
            Dim Temp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue
            Dim solubility_FeCO3 As Double = 10 ^ (-59.3498 - 0.041377 * (Temp + 273.15) - 2.1963 / (Temp + 273.15) + 24.5724 * Math.Log(Temp + 273.15) / Math.Log(10) + 2.518 * mIonicStrength ^ 0.5 - 0.657 * mIonicStrength)

            If getTempConc(NameList.WATER_SPEC_FE2) <> 0 Then
                Return getTempConc(NameList.WATER_SPEC_FE2) * getTempConc(NameList.WATER_SPEC_CO3) / solubility_FeCO3
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' The FeS solubility is exp(-81.369 + 12091.75/T). At 25 °C, T = 298.15 K, the exponent is
        ''' about -40.81, giving roughly 1.9e-18. The level is 0 unless both Fe2+ and S2- are
        ''' nonzero.
        ''' </summary>
        Private Function getFeSSaturationLevel() As Double
            Dim Temp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue
            Dim solubility_FeS As Double = Math.Exp(-81.369 + 12091.75 / (Temp + 273.15))

            If getTempConc(NameList.WATER_SPEC_FE2) <> 0 Then
                If getTempConc(NameList.WATER_SPEC_S2) <> 0 Then
                    Return getTempConc(NameList.WATER_SPEC_FE2) * getTempConc(NameList.WATER_SPEC_S2) / solubility_FeS
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' The CaCO3 solubility depends on the CO3/SO4 molar ratio. Without sulfate, or with a
        ''' ratio above 18, the sulfate-free constant applies; otherwise a band is chosen by ratio
        ''' above 8, above 2.5, or lower. For example, a ratio of 10 at 25 °C gives 10^(-8.725 +
        ''' 341/298.15) ≈ 2.6e-8.
        ''' </summary>
        Private Function getCaCO3SaturationLevel() As Double
            Dim Temp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue

            If getTempConc(NameList.WATER_SPEC_CA2) <> 0 Then
                Dim ion_product As Double = getTempConc(NameList.WATER_SPEC_CA2) * getTempConc(NameList.WATER_SPEC_CO3)
                Dim solubility_CaCO3 As Double
                If getTempConc(NameList.WATER_SPEC_SO4) = 0 Then
                    solubility_CaCO3 = 10 ^ (-14.058 + 1890 / (Temp + 273.15))
                Else
                    ' The checks run from the highest threshold down, so each ratio falls into the
                    ' first band it exceeds. The SO4 = 0 test above keeps these divisions off a
                    ' zero denominator.
                    If (getTempConc(NameList.WATER_SPEC_CO3) / getTempConc(NameList.WATER_SPEC_SO4)) > 18 Then
                        solubility_CaCO3 = 10 ^ (-14.058 + 1890 / (Temp + 273.15))
                    ElseIf (getTempConc(NameList.WATER_SPEC_CO3) / getTempConc(NameList.WATER_SPEC_SO4)) > 8 Then
                        solubility_CaCO3 = 10 ^ (-8.725 + 341 / (Temp + 273.15))
                    ElseIf (getTempConc(NameList.WATER_SPEC_CO3) / getTempConc(NameList.WATER_SPEC_SO4)) > 2.5 Then
                        solubility_CaCO3 = 10 ^ (-8.838 + 519 / (Temp + 273.15))
                    Else
                        solubility_CaCO3 = 10 ^ (-8.977 + 544 / (Temp + 273.15))
                    End If
                End If
                Return ion_product / solubility_CaCO3
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' The CaSO4 solubility at 25 °C is 10^(-7.856 + 854/298.15), about 1.0e-5. The level is 0
        ''' unless both Ca2+ and SO4 2- are present.
        ''' </summary>
        Private Function geCaSO4SaturationLevel() As Double
            Dim Temp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue
            Dim solubility_CaSO4 As Double = 10 ^ (-7.856 + 854 / (Temp + 273.15))

            If getTempConc(NameList.WATER_SPEC_CA2) <> 0 Then
                If getTempConc(NameList.WATER_SPEC_SO4) <> 0 Then
                    Return getTempConc(NameList.WATER_SPEC_CA2) * getTempConc(NameList.WATER_SPEC_SO4) / solubility_CaSO4
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        End Function


        ''' <summary>
        ''' Fixed-point iteration on ionic strength. It starts at 0.1 with a previous value of 1, so
        ''' the loop always runs at least once. It stops when the change relative to the new value
        ''' is below 1%. A NaN strength throws to calculate, and this loop has no iteration cap.
        ''' </summary>
        Private Sub runPH(ByVal isPHKnown As Boolean)
            mIonicStrength = 0.1
            Dim icTemp As Double = 1
            While Not (Math.Abs(mIonicStrength - icTemp) / mIonicStrength < 0.01)
                If isPHKnown Then
                    calculate_species_concentration_known_pH()
                Else
                    calculate_species_concentration_unknown_pH()
                End If
                icTemp = mIonicStrength
                mIonicStrength = getIonicStrength(mTempSpeciesConcentration)
                If Double.IsNaN(mIonicStrength) = True Then Throw New Exception()
            End While

            'recalculate Theoretical version of Na and Cl
            setTempConc(NameList.WATER_SPEC_NA, getSpeciesConcentrationinMOLperL(NameList.WATER_SPEC_NA, Me.getParameter(NameList.WATER_SPEC_NA).getDoubleValue))
            ' balance_charge adds the charge imbalance to Cl- or Na+ on each pass. Restoring both
            ' from their inputs makes the written-back Na and Cl equal the entered values, while
            ' mIonicStrength keeps the value computed with the adjusted ones.
            setTempConc(NameList.WATER_SPEC_Cl, getSpeciesConcentrationinMOLperL(NameList.WATER_SPEC_Cl, Me.getParameter(NameList.WATER_SPEC_Cl).getDoubleValue))
        End Sub
        ''' <summary>
        ''' Bicarbonate-known path. H+ follows from carbonic acid and the entered HCO3-, and the pH
        ''' is derived from H+. CO2 is recomputed from the gas only when the CO2 partial pressure is
        ''' nonzero; otherwise the initCal value stays.
        ''' </summary>
        Private Sub calculate_species_concentration_unknown_pH()
            If Me.getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue <> 0 Then setTempConc(NameList.WATER_SPEC_CO2, get_specs_CO2l)
            setTempConc(NameList.WATER_SPEC_H2CO3, get_specs_H2CO3(getTempConc(NameList.WATER_SPEC_CO2)))
            setTempConc(NameList.WATER_SPEC_H, get_specs_H(getTempConc(NameList.WATER_SPEC_H2CO3), getTempConc(NameList.WATER_SPEC_HCO3)))
            mPH = get_pH(getTempConc(NameList.WATER_SPEC_H))
            setTempConc(NameList.WATER_SPEC_OH, get_specs_OH(getTempConc(NameList.WATER_SPEC_H)))
            setTempConc(NameList.WATER_SPEC_CO3, get_specs_CO3(getTempConc(NameList.WATER_SPEC_HCO3), getTempConc(NameList.WATER_SPEC_H)))
            calculate_species_concentration_H2S_HAc()
            balance_charge()
        End Sub

        ''' <summary>
        ''' Known-pH path. H+ is 10^-pH, so pH 4 gives 1e-4 mol/L. Every carbonate species is then
        ''' derived in dependency order: CO2, then H2CO3, then HCO3-, then CO3 2-.
        ''' </summary>
        Private Sub calculate_species_concentration_known_pH()
            mPH = Me.getParameter(NameList.PH).getDoubleValue
            setTempConc(NameList.WATER_SPEC_H, 10 ^ (-mPH)) 'VBASIC can handle extreme number.
            setTempConc(NameList.WATER_SPEC_CO2, get_specs_CO2l)
            setTempConc(NameList.WATER_SPEC_OH, get_specs_OH(getTempConc(NameList.WATER_SPEC_H)))
            setTempConc(NameList.WATER_SPEC_H2CO3, get_specs_H2CO3(getTempConc(NameList.WATER_SPEC_CO2)))
            setTempConc(NameList.WATER_SPEC_HCO3, get_specs_HCO3(getTempConc(NameList.WATER_SPEC_H2CO3), getTempConc(NameList.WATER_SPEC_H)))
            setTempConc(NameList.WATER_SPEC_CO3, get_specs_CO3(getTempConc(NameList.WATER_SPEC_HCO3), getTempConc(NameList.WATER_SPEC_H)))
            calculate_species_concentration_H2S_HAc()
            balance_charge()
        End Sub

        ''' <summary>
        ''' Needs H+ already set. Each line feeds the next: H2S from the gas, HS- from H2S, S2- from
        ''' HS-, then the total acetic acid is split into Ac- and HAc at that H+.
        ''' </summary>
        Private Sub calculate_species_concentration_H2S_HAc()
            setTempConc(NameList.WATER_SPEC_H2S, get_specs_H2Sl)
            setTempConc(NameList.WATER_SPEC_HS, get_specs_HS(getTempConc(NameList.WATER_SPEC_H2S), getTempConc(NameList.WATER_SPEC_H)))
            setTempConc(NameList.WATER_SPEC_S2, CDbl(get_specs_S(getTempConc(NameList.WATER_SPEC_HS), getTempConc(NameList.WATER_SPEC_H))))
            setTempConc(NameList.WATER_SPEC_AC, CDbl(get_specs_Ac_HAcl_HAcPressure(mTotalHAcAc, getTempConc(NameList.WATER_SPEC_H))))
            setTempConc(NameList.WATER_SPEC_HAC, CDbl(get_specs_HAcl_Ac(getTempConc(NameList.WATER_SPEC_AC), getTempConc(NameList.WATER_SPEC_H))))
        End Sub

        ''' <summary>
        ''' The charge concentrations are signed and summed, so ChargeTemp is the net charge of the
        ''' solution. The ALKALINITY parameter gets the net charge of the conservative ions only,
        ''' excluding H+, Fe2+ and the weak-acid anions, and is computed before any adjustment.
        ''' </summary>
        Private Sub balance_charge()
            Dim chargeC As Double = getSumOfChargeConc(New String() {NameList.WATER_SPEC_H, NameList.WATER_SPEC_FE2, NameList.WATER_SPEC_NA, NameList.WATER_SPEC_CA2, NameList.WATER_SPEC_BA, NameList.WATER_SPEC_K, NameList.WATER_SPEC_Mg, NameList.WATER_SPEC_SR}) 'SUM of Positive charge
            Dim chargeA As Double = getSumOfChargeConc(New String() {NameList.WATER_SPEC_OH, NameList.WATER_SPEC_HCO3, NameList.WATER_SPEC_CO3, NameList.WATER_SPEC_HS, NameList.WATER_SPEC_S2, NameList.WATER_SPEC_AC, NameList.WATER_SPEC_Cl, NameList.WATER_SPEC_SO4}) 'SUM of Negative charge
            Dim ChargeTemp As Double = chargeC + chargeA
            chargeC = getSumOfChargeConc(New String() {NameList.WATER_SPEC_NA, NameList.WATER_SPEC_CA2, NameList.WATER_SPEC_BA, NameList.WATER_SPEC_K, NameList.WATER_SPEC_Mg, NameList.WATER_SPEC_SR}) 'SUM of Positive charge
            chargeA = getSumOfChargeConc(New String() {NameList.WATER_SPEC_Cl, NameList.WATER_SPEC_SO4})
            Me.getParameter(NameList.ALKALINITY).setValue(chargeC + chargeA, True, False, False)
            ' A positive net charge is neutralised by adding that much Cl-, and a zero or negative
            ' one by adding Na+. For example, a net +0.002 mol/L raises Cl- by 0.002.
            If ChargeTemp > 0 Then
                ' Cl- must be adjuated 
                setTempConc(NameList.WATER_SPEC_Cl, getTempConc(NameList.WATER_SPEC_Cl) + ChargeTemp)
            Else
                setTempConc(NameList.WATER_SPEC_NA, getTempConc(NameList.WATER_SPEC_NA) + Math.Abs(ChargeTemp))
            End If
        End Sub

        ''' <summary>
        ''' With removeSpecies True, the salts and alkalinity are cleared so the pH reflects only
        ''' the dissolved gases. The loop alternates the carbonic-acid update and the bisection with
        ''' the ionic-strength update until the relative change is below 1%.
        ''' </summary>
        Private Function get_pure_pH(Optional ByVal removeSpecies As Boolean = True) As Double
            If removeSpecies Then
                cleanWaterSpecsConcentration(New String() {NameList.WATER_SPEC_FE2, NameList.WATER_SPEC_NA, NameList.WATER_SPEC_CA2, NameList.WATER_SPEC_BA,
                                                                NameList.WATER_SPEC_K, NameList.WATER_SPEC_Mg, NameList.WATER_SPEC_SR, NameList.WATER_SPEC_Cl, NameList.WATER_SPEC_SO4})
                Me.getParameter(NameList.ALKALINITY).setValue(0.0, True, False, False)
            End If
            mIonicStrength = 0.1
            Dim icTemp As Double = 1
            Dim count As Integer = 0
            ' The convergence test here is relative to the previous strength (icTemp), unlike
            ' runPH. More than 1000 passes or a NaN strength throws to the caller.
            While Not (Math.Abs(mIonicStrength - icTemp) / icTemp < 0.01)
                Trace.WriteLine("strength: " + mIonicStrength.ToString + ", temp: " + icTemp.ToString)
                setTempConc(NameList.WATER_SPEC_CO2, get_specs_CO2l)
                setTempConc(NameList.WATER_SPEC_H2CO3, get_specs_H2CO3(getTempConc(NameList.WATER_SPEC_CO2)))

                solve_charge_balance_equation()
                icTemp = mIonicStrength
                mIonicStrength = getIonicStrength(mTempSpeciesConcentration)  'Ionic Strength
                count += 1
                If Double.IsNaN(mIonicStrength) OrElse count > 1000 Then Throw New Exception()
            End While
            ' Converts the solved H+ concentration to pH as -log10[H+].
            Return -Math.Log(getTempConc(NameList.WATER_SPEC_H)) / Math.Log(10)
        End Function


        ''' <summary>
        ''' Bisection for H+ between 1e-14 and 0.1 mol/L (pH 14 to 1). The residual is the charge of
        ''' the weak-acid system plus the alkalinity and Fe2+ charge. The bracket half that keeps a
        ''' sign change is kept, and the loop stops when the width drops below 1e-14, which takes
        ''' about 44 halvings.
        ''' </summary>
        Private Sub solve_charge_balance_equation()
            Dim lowBound As Double = 1.0E-14
            Dim highBound As Double = 0.1
            Dim middlePoint As Double

            Dim valueAtLow As Double
            Dim valueAtMiddle As Double

            Dim i As Integer = 0
            Do
                valueAtLow = charge_balance_equation(lowBound)
                middlePoint = (highBound + lowBound) / 2
                valueAtMiddle = charge_balance_equation(middlePoint)

                valueAtLow = valueAtLow + Me.getParameter(NameList.ALKALINITY).getDoubleValue + getTempChargeConc(NameList.WATER_SPEC_FE2)
                valueAtMiddle = valueAtMiddle + Me.getParameter(NameList.ALKALINITY).getDoubleValue + getTempChargeConc(NameList.WATER_SPEC_FE2)

                ' When the residual has the same sign at low and middle, lowBound moves up. If no
                ' root lies in the bracket, every step does this, so the result approaches 0.1
                ' mol/L.
                If valueAtLow * valueAtMiddle < 0 Then
                    highBound = middlePoint
                Else
                    lowBound = middlePoint
                End If
                i = i + 1
            Loop Until Math.Abs(highBound - lowBound) < 1.0E-14

            ' charge_balance_equation overwrote the species at the last trial point, so they are
            ' recomputed at the chosen middlePoint to leave the array consistent with the returned
            ' H+.
            setTempConc(NameList.WATER_SPEC_H, middlePoint)
            setTempConc(NameList.WATER_SPEC_OH, get_specs_OH(getTempConc(NameList.WATER_SPEC_H)))

            setTempConc(NameList.WATER_SPEC_HCO3, get_specs_HCO3(getTempConc(NameList.WATER_SPEC_H2CO3), getTempConc(NameList.WATER_SPEC_H)))

            setTempConc(NameList.WATER_SPEC_CO3, get_specs_CO3(getTempConc(NameList.WATER_SPEC_HCO3), getTempConc(NameList.WATER_SPEC_H)))

            calculate_species_concentration_H2S_HAc()
        End Sub

        ''' <summary>
        ''' Writes H+ and every species derived from it into the working array as a side effect,
        ''' then returns the signed charge of H+ plus the carbonate, sulfide and acetate anions.
        ''' H2CO3 is neutral and must already be set by the caller. cHPlus is untyped, hence the
        ''' CDbl.
        ''' </summary>
        Private Function charge_balance_equation(ByVal cHPlus) As Double
            setTempConc(NameList.WATER_SPEC_H, CDbl(cHPlus))
            setTempConc(NameList.WATER_SPEC_OH, get_specs_OH(getTempConc(NameList.WATER_SPEC_H)))
            setTempConc(NameList.WATER_SPEC_HCO3, get_specs_HCO3(getTempConc(NameList.WATER_SPEC_H2CO3), getTempConc(NameList.WATER_SPEC_H)))
            setTempConc(NameList.WATER_SPEC_CO3, get_specs_CO3(getTempConc(NameList.WATER_SPEC_HCO3), getTempConc(NameList.WATER_SPEC_H)))

            calculate_species_concentration_H2S_HAc()
            'Equation is "The sum of the positive charges" minus "sum of negative charges"
            Dim SumChargeFromH As Double = getTempChargeConc(NameList.WATER_SPEC_H)
            Dim SumChargeFromOH_H2CO3_H2S_H3C2OH As Double = getSumOfChargeConc(New String() {NameList.WATER_SPEC_OH, NameList.WATER_SPEC_HCO3, NameList.WATER_SPEC_CO3, NameList.WATER_SPEC_HS, NameList.WATER_SPEC_S2, NameList.WATER_SPEC_AC})
            Dim Temp As Double
            Temp = SumChargeFromH + SumChargeFromOH_H2CO3_H2S_H3C2OH
            Return Temp
        End Function

        ''' <summary>
        ''' Writes pH, the three gas contents and an aggression value. The aggression value is the
        ''' aggression level parameter plus one for corrosion type 4, and 0 otherwise. It then
        ''' writes the reaction-constant block and the species table, separated by CRLF.
        ''' </summary>
        Public Overrides Sub writeCaseFile(ByRef caseFileStream As System.IO.StreamWriter)
            If Me.getCorrosionCase.getParameter(NameList.CORROSION_TYPE).getIntegerValue = 4 Then
                Me.writeParamsToCaseFile(caseFileStream,
                                     New String() {NameList.PH, NameList.CO2_GAS_CONTENT, NameList.H2S_GAS_CONTENT, NameList.HAC_GAS_CONTENT, NameList.AGGRESSION_LEVEL},
                                     New Double() {Me.getParameter(NameList.PH).getDoubleValue,
                                                   Me.getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue, Me.getParameter(NameList.H2S_GAS_CONTENT).getDoubleValue,
                                                   Me.getParameter(NameList.HAC_GAS_CONTENT).getDoubleValue, Me.getParameter(NameList.AGGRESSION_LEVEL).getIntegerValue + 1})
            Else
                Me.writeParamsToCaseFile(caseFileStream,
                                     New String() {NameList.PH, NameList.CO2_GAS_CONTENT, NameList.H2S_GAS_CONTENT, NameList.HAC_GAS_CONTENT, NameList.AGGRESSION_LEVEL},
                                     New Double() {Me.getParameter(NameList.PH).getDoubleValue,
                                                   Me.getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue, Me.getParameter(NameList.H2S_GAS_CONTENT).getDoubleValue,
                                                   Me.getParameter(NameList.HAC_GAS_CONTENT).getDoubleValue, 0})
            End If

            caseFileStream.Write(vbCrLf)
            caseFileStream.Write(Me.generateDataStringForReactionRates())
            caseFileStream.Write(vbCrLf)
            caseFileStream.Write(Me.generateDataStringForSpecs())
            caseFileStream.Write(vbCrLf)
        End Sub
        ''' <summary>
        ''' Emits one CSV line per species whose mNameIndex entry is positive and which is Fe2+ or
        ''' has a nonzero value, so Fe2+ is listed even at zero. Each line holds the name, charge,
        ''' concentration in mol/L, diffusion coefficient, and one stoichiometric coefficient per
        ''' reaction in mReactions order.
        ''' </summary>
        Private Function generateDataStringForSpecs() As String
            Dim result As String = NameList.CASE_FILE_COMMENTS_STARTER + "Species, specification" + vbCrLf +
                          NameList.CASE_FILE_COMMENTS_STARTER + "Species name, charge, concentration, diffusion coefficients, stoichiometric coefficients" + vbCrLf
            For i = 0 To UBound(mNameIndex)
                If mNameIndex(i) > 0 Then
                    Dim speciesName As String = NameList.WATER_SPECS_LIST(i)
                    If speciesName.Equals(NameList.WATER_SPEC_FE2) Or Not (Me.getParameter(speciesName).getDoubleValue = 0) Then
                        result += NameList.WATER_SPECS_LIST(i) + "," + WaterSpecs.getWaterSpecCharge(NameList.WATER_SPECS_LIST(i)).ToString + "," + CType(Me.getParameter(NameList.WATER_SPECS_LIST(i)), Parameter).getViewValue(Unit.MOL_PER_LITER, False, caseFileNumberFormat)
                        result = result + "," + WaterSpecs.getWaterSpecDiffCoef(NameList.WATER_SPECS_LIST(i)).ToString(caseFileNumberFormat)
                        For j = 0 To mReactions.Count - 1
                            result += "," + mReactions.Item(j).getSpecStoichPos(NameList.WATER_SPECS_LIST(i)).ToString(caseFileNumberFormat)
                        Next
                        result += vbCrLf
                    End If
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' One line per reaction in mReactions order, matching the stoichiometric columns of the
        ''' species table.
        ''' </summary>
        Private Function generateDataStringForReactionRates() As String
            Dim result As String
            result = NameList.CASE_FILE_COMMENTS_STARTER + "forward and backward reaction rate constants" + vbCrLf
            For i = 0 To mReactions.Count - 1
                result = result + mReactions.Item(i).generateEquationDesc + vbCrLf
            Next
            Return result
        End Function
        Public Overrides Sub resetModel()
            MyBase.resetModel()
        End Sub

        ''' <summary>
        ''' Fails if fewer than seven species exist. Otherwise it checks all of the first seven and
        ''' traces every missing one, rather than stopping at the first.
        ''' </summary>
        Public Overrides Function validateSpecies() As Boolean
            If mSpecSize < Minimum_Num_Species Then
                Trace.WriteLine(Messages.ERR_LESS_SPECIES)
                Return False
            Else
                Dim result As Boolean = True
                For i = 0 To Minimum_Num_Species - 1
                    If Me.getParameter(NameList.WATER_SPECS_LIST(i)).getDoubleValue = 0 Then
                        result = False
                        Trace.WriteLine(String.Format(Messages.ERR_SPECIE_MISSING, NameList.WATER_SPECS_LIST(i)), TraceEventType.Error.ToString())
                    End If
                Next
                Return result
            End If
        End Function
        Public Overrides Sub identifyState()
            MyBase.identifyState()
        End Sub

        ''' <summary>
        ''' The clone comes from the parameterless constructor and gets this model's case when
        ''' corrCase is Nothing. Otherwise corrCase is cast to AggregateModel, and the cast
        ''' reference is written back through the ByRef argument.
        ''' </summary>
        Public Overrides Function newClone(ByRef corrCase As AbstractModel) As AbstractModel
            Dim newModel As New CompositionModel
            If corrCase Is Nothing Then
                newModel.setCorrosionCase(Me.getCorrosionCase)
            Else
                Dim modelCorrCase As AggregateModel = CType(corrCase, AggregateModel)
                newModel.setCorrosionCase(modelCorrCase)
                corrCase = modelCorrCase
            End If

            Return newModel
        End Function

        Public Overrides Function getDescId() As String
            Return NameList.COMPOSITION_DESC
        End Function

        Public Sub markOutOfSoftLimits(ByVal resultOfCheck As String) Implements ParameterValueChangeListener.markOutOfSoftLimits

        End Sub

    End Class

End Namespace
