' Computes a heat-balance residual at the top of a gas pipe; a root finder drives it to zero to
' find the interfacial temperature. setInputs must be called first: it caches case and
' condensation-model parameters and builds bulk partial pressures from two flash results. Each
' evaluation goes through getFunctionValue to calcCondRateDiff, which calls calculateQtLeft for
' the gas-side heat flux and subtracts the heat carried outward. That outward path runs through
' droplets, condensate film, wall, insulation, soil and the outside medium. calculateQtLeft leaves
' condensate fractions and liquid properties in fields that calcCondRateDiff reads next, and
' calcCondRateDiff publishes rates, droplet regime and sizes through public fields.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.rootfindingmethods
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.multicorp.basemodel

''' <summary>
''' Holds per-solve state. Fields set by setInputs stay fixed across evaluations, while
''' PartialPressureAtTi, condRate3, condRate4, the liquid property arrays and the public results are
''' overwritten on every call to calculateQtLeft or calcCondRateDiff, so one instance serves one
''' solve at a time.
''' </summary>
<Serializable()>
Public Class condRateDiff
	Implements Solvable
	'Variables Needed
	Protected mCorrosionCase As AbstractCase
	Private mCondensationModel As CondensationModel
	Private mFlowModel As FlowModel
	''' <summary>
	''' Scalars cached by setInputs; the two temperatures are converted to kelvin, the rest are read
	''' as the parameters' stored values without conversion.
	''' </summary>
	Private p_h2o_Tb, p_diff_Tb, bulkGasTempKelvin, OutsideTempKelvin, TotalPressure, PipeDiameter, GasVelocity, realGasVelocity, current_wind_velocity, PipeThickness, Pipe_K As Double
	Private mPipe As PipeSection
	Private flashCalc As New flashCalculation
	Private flashBulk As flashCalculation.results 'flash program results
	''' <summary>
	''' After setInputs, water and MEG come from the flag-0 flash, the other species from the flag-1
	''' flash, and N2 holds the remainder up to TotalPressure.
	''' </summary>
	Private PartialPressureAtTBulk() As Double 'partial pressure of vapor components taken from the rigorous model
	Private GasDensityCalc As New GasDensityEoS 'GasDensityEoS calculator
	''' <summary>
	''' Each has six entries, one per component 6 to 11, and sums to 1 whenever any hydrocarbon
	''' condenses.
	''' </summary>
	Private condRate3(), condRate4() As Double 'mole and mass fractions of the HC condensate components
	''' <summary>
	''' Seven entries for components 6 to 12; an entry is 0 when that component is not condensing at
	''' the current Ti.
	''' </summary>
	Private liqHeatOfVap() As Double 'heat of vaporization of HC components
	Private liqThermalConductivity() As Double 'thermal conductivity of HC components
	Private liqViscosity() As Double 'liquid viscosity of HC components
	''' <summary>
	''' Per-mass density, obtained by scaling the molar correlation by molecular weight.
	''' </summary>
	Private LiquidDensity() As Double 'liquid density of HC components
	''' <summary>
	''' Interface partial pressures rebuilt on each call to calculateQtLeft; calcCondRateDiff reads
	''' the water and MEG entries.
	''' </summary>
	Private PartialPressureAtTi() As Double
	Private densityMixedAtTi As Double 'gas mixture density at the interface temperature
	Private h2oLiqHeatOfVap As Double 'Heat of vaporization of water
	Private h2oLiqDensity As Double 'liquid density of water condensation
	Private h2oLiqSurfaceTension As Double 'surface tension of water
	Private MixedVaporDensityAtmeanT As Double
	''' <summary>
	''' Set by calculateQtLeft when the summed hydrocarbon rates exceed 0.0001; selects whether
	''' calcCondRateDiff mixes the film coefficient into keff.
	''' </summary>
	Private PresenceOfHC As Boolean 'Indicate the presence of condensing HC components in the gas phase
	''' <summary>
	''' True when the MEG_DEG parameter is nonzero.
	''' </summary>
	Private PresenceofMEG As Boolean
	Private MEGLiqHeatofVap As Double

	'CO2, N2, H2S, H2O, CH4, C2H6, C3H8, Ic4H10, Nc4H10, Ic5H12, Nc5H12, C6H14, MEG
	Private Tc() As Double = New Double() {304.21, 126.0, 374.0, 647.13, 190.56, 305.32, 369.83, 425.12, 469.7, 507.6, 540.2, 568.7, 720.0}
	''' <summary>
	''' Tc, Pc and MolecularWeight are parallel arrays of 13 entries in the order listed above; Pc
	''' is on the bar scale that the 0.9869 factor in the diffusivity fit expects.
	''' </summary>
	Private Pc() As Double = New Double() {73.9, 33.9, 89.6, 219.0, 45.9, 48.5, 42.1, 37.7, 33.6, 30.4, 27.2, 24.7, 82.0}
	''' <summary>
	''' Molar masses in g/mol. Dividing per-kmol correlations by these gives per-kilogram values,
	''' and index i + 6 links the six-entry hydrocarbon arrays back to this table.
	''' </summary>
	Private MolecularWeight() As Double = New Double() {44.01, 28.014, 34.081, 18.015, 16.043, 30.07, 44.097, 58.124, 72.151, 86.178, 100.204, 114.231, 62.08}

	Const GravitationalConstant As Double = 9.81
	''' <summary>
	''' Per-layer insulation columns, left Nothing when no insulation group exists, which sends
	''' calcCondRateDiff down the uninsulated path; entries pair by index, so both columns need the
	''' same length.
	''' </summary>
	Private mInsulationConductivity() As Double
	Private mInsulationThickness() As Double 'thickness in "m"
	''' <summary>
	''' Compared with OutsideEnvironmentType (0 Sea, 1 River, 2 Air); any other value leaves
	''' UOutside at 0 and makes convectiveterm fall back to 1e-20.
	''' </summary>
	Private outsideEnvironment As Integer ' surrounding media type
	''' <summary>
	''' InterfacialT records the last Ti evaluated. CondensationrateH2o is the water liquid-volume
	''' flux scaled by 1e6 and can be negative when the interface holds more water than the bulk.
	''' </summary>
	Public InterfacialT, CondensationrateH2o As Double
	''' <summary>
	''' Six entries (upper bound 5) for components 6 to 11; each is 0 unless that component's bulk
	''' mass fraction exceeds its interface value.
	''' </summary>
	Public HCcondensationrate(5) As Double

	'condensation drop and film parameters Rate
	Public mMaxDroplet, mMaxRadius As Double
	''' <summary>
	''' Set from CondensationRegimeType by calcCondRateDiff; mMaxDroplet is in millimetres, while
	''' mMaxRadius and mTLCDiameter are only refreshed in the sliding branch.
	''' </summary>
	Public mCondensationRegime As Integer
	''' <summary>
	''' Zero for stagnant droplets; otherwise the gas velocity left after the surface-tension term,
	''' replaced by 3 when that comes out negative.
	''' </summary>
	Public mTLCWaterFilmVelocity As Double
	Public mTLCDiameter As Double
	Public MEGcontentTop As Double 'The weight percent of the MEG at the top of pipe
	Public MEGcondensationrate As Double 'The mass condensation rate of MEG
	''' <summary>
	''' The numeric values 0, 1 and 2 are what the integer ENVIRONMENT_TYPE parameter is compared
	''' against.
	''' </summary>
	Private Enum OutsideEnvironmentType
		Sea
		River
		Air
	End Enum

	''' <summary>
	''' Chosen by comparing the gas layer velocity with the threshold TLClevel in calcCondRateDiff.
	''' </summary>
	Public Enum CondensationRegimeType
		STAGNANT_DROPLET
		SLIDING_DROPLET
	End Enum

	''' <summary>
	''' Caches inputs and builds the bulk partial pressures. It must run before any evaluation,
	''' since calculateQtLeft reads PartialPressureAtTBulk, the temperatures and the pipe data set
	''' here.
	''' </summary>
	Public Sub setInputs(ByVal mCondensationModel As CondensationModel, ByVal cc As AbstractCase)
		Me.mCorrosionCase = cc
		Me.mFlowModel = CType(mCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL), FlowModel)
		Me.mCondensationModel = mCondensationModel
		Me.bulkGasTempKelvin = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN, False)
		Me.OutsideTempKelvin = mCondensationModel.getParameter(NameList.OUTSIDE_TEMPERATURE).getModelValue(Unit.KELVIN, False)
		Me.TotalPressure = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getValue
		Me.PipeDiameter = mCorrosionCase.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
		Me.GasVelocity = mCorrosionCase.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
		Me.realGasVelocity = mCorrosionCase.getParameter(NameList.GAS_LAYER_VELOCITY).getDoubleValue
		Me.current_wind_velocity = mCondensationModel.getParameter(NameList.CURRENT_WIND_VELOCITY).getDoubleValue
		Me.PipeThickness = mCondensationModel.getParameter(NameList.PIPE_THICKNESS).getDoubleValue
		Me.Pipe_K = mCondensationModel.getParameter(NameList.PIPE_CONDUCTIVITY).getDoubleValue
		' A missing insulation group leaves both arrays Nothing, which is how calcCondRateDiff
		' tells an uninsulated pipe apart.
		Dim pt As ParamTable = mCondensationModel.getParamGroup(NameList.INSULATION)
		If Not pt Is Nothing Then
			Me.mInsulationConductivity = pt.getCol(NameList.INSULATION_CONDUCTIVITY)
			Me.mInsulationThickness = pt.getCol(NameList.INSULATION_THICKNESS)
		End If
		Me.outsideEnvironment = mCondensationModel.getParameter(NameList.ENVIRONMENT_TYPE).getIntegerValue

		' The two flashes at the bulk temperature differ only in the second argument; the flag-0
		' result supplies water and MEG, and the flag-1 result supplies the other species.
		Me.flashBulk = mFlowModel.getFlashResult(bulkGasTempKelvin, 0)
		Me.PartialPressureAtTBulk = mFlowModel.getPartialPressure(flashBulk, bulkGasTempKelvin)


		'Adjust Partial pressure
		Dim flashBulkMEG As flashCalculation.results = mFlowModel.getFlashResult(bulkGasTempKelvin, 1)
		Dim PartialPressureAtTbulkMEG() As Double = mFlowModel.getPartialPressure(flashBulkMEG, bulkGasTempKelvin)
		Dim ParPresMEGTb As Double = PartialPressureAtTBulk(12)
		Dim ParPresH2OTb As Double = PartialPressureAtTBulk(3)
		'CO2, N2, H2S, H2O, CH4, C2H6, C3H8, Ic4H10, Nc4H10, Ic5H12, Nc5H12, C6H14, MEG
		For i As Integer = 0 To PartialPressureAtTBulk.Length - 1
			Select Case i
				Case 0 'CO2
					PartialPressureAtTBulk(i) = PartialPressureAtTbulkMEG(i)
				Case 1 'N2
					PartialPressureAtTBulk(i) = 0
				Case 2 'H2S
					PartialPressureAtTBulk(i) = PartialPressureAtTbulkMEG(i)
				Case 3 'H2O
					PartialPressureAtTBulk(i) = PartialPressureAtTBulk(i)
				Case 12 'MEG
					PartialPressureAtTBulk(i) = PartialPressureAtTBulk(i)
				Case Else
					PartialPressureAtTBulk(i) = PartialPressureAtTbulkMEG(i)
			End Select
		Next
		' N2 takes whatever pressure is left, so the array sums to TotalPressure. For example,
		' TotalPressure 10 with the rest summing to 9.2 gives 0.8; a negative remainder is clamped
		' to 0, so the sum can then exceed TotalPressure.
		PartialPressureAtTBulk(1) = TotalPressure - PartialPressureAtTBulk.Sum
		If PartialPressureAtTBulk(1) < 0 Then PartialPressureAtTBulk(1) = 0
	End Sub

	''' <summary>
	''' Solvable entry point. x is the trial interfacial temperature in kelvin, p is passed through
	''' with p(0) choosing the burial geometry, and inputName is not read.
	''' </summary>
	Public Function getFunctionValue(ByVal x As Double, ByVal p() As Double, ByVal inputName As String) As Double Implements Solvable.getFunctionValue
		getFunctionValue = calcCondRateDiff(x, p)
	End Function

	''' <summary>
	''' Returns the heat flux reaching the interface at trial temperature Ti: forced-convection
	''' sensible heat plus the latent heat of each condensing species. It also refreshes
	''' PartialPressureAtTi, both mixture densities, the liquid property arrays,
	''' condRate3/condRate4, the rate fields and both presence flags; case1 is not read.
	''' </summary>
	Public Function calculateQtLeft(ByVal Ti As Double, Optional case1 As Integer = 0) As Double
		' This local shadows the field of the same name and holds the flag-0 flash at Ti, not at
		' the bulk temperature.
		Dim flashBulk As flashCalculation.results = mFlowModel.getFlashResult(Ti, 0)
		Dim megContentTop As Double = 0

		megContentTop = mCorrosionCase.getParameter(NameList.MEG_DEG).getDoubleValue
		' The If yields 0 or 1, which becomes a Boolean on assignment, so any nonzero MEG_DEG sets
		' PresenceofMEG to True.
		PresenceofMEG = If(megContentTop = 0, 0, 1)

		' Transport properties are taken at the arithmetic mean of bulk and interface
		' temperatures; for example, 330 K and 310 K give 320 K.
		Dim MeanTemp As Double = (bulkGasTempKelvin + Ti) * 0.5
		Me.PartialPressureAtTi = mFlowModel.getPartialPressure(flashBulk, Ti)

		Dim flashT As flashCalculation.results = mFlowModel.getFlashResult(Ti, 1)
		Dim PartialPressureAtTiMEG(PartialPressureAtTBulk.Length - 1) As Double
		PartialPressureAtTiMEG = mFlowModel.getPartialPressure(flashT, Ti)
		Dim ParPresMEGTi As Double = PartialPressureAtTi(12)
		Dim ParPresH2OTi As Double = PartialPressureAtTi(3)
		'CO2, N2, H2S, H2O, CH4, C2H6, C3H8, Ic4H10, Nc4H10, Ic5H12, Nc5H12, C6H14, MEG
		For i As Integer = 0 To PartialPressureAtTBulk.Length - 1
			Select Case i
				Case 0 'CO2
					PartialPressureAtTi(i) = PartialPressureAtTiMEG(i)
				Case 1 'N2
					PartialPressureAtTi(i) = 0
				Case 2 'H2S
					PartialPressureAtTi(i) = PartialPressureAtTiMEG(i)
				Case 3 'H2O
					PartialPressureAtTi(i) = PartialPressureAtTi(i)
				Case 12 'MEG
					PartialPressureAtTi(i) = PartialPressureAtTi(i)
				Case Else
					PartialPressureAtTi(i) = PartialPressureAtTiMEG(i)
			End Select
		Next
		' N2 remainder at the interface, clamped to 0 like the bulk value.
		PartialPressureAtTi(1) = TotalPressure - PartialPressureAtTi.Sum
		If PartialPressureAtTi(1) < 0 Then PartialPressureAtTi(1) = 0
		Dim PartialPressureMean(PartialPressureAtTBulk.Length - 1) As Double
		' Mean partial pressures average the bulk and interface values. N2 is left at 0 so the Sum
		' skips it and is then set to the remainder, here without the clamp applied to the
		' endpoint arrays.
		For i As Integer = 0 To PartialPressureMean.Length - 1
			If i = 1 Then
				PartialPressureMean(i) = 0
			Else
				PartialPressureMean(i) = 0.5 * (PartialPressureAtTBulk(i) + PartialPressureAtTi(i))
			End If

		Next
		PartialPressureMean(1) = TotalPressure - PartialPressureMean.Sum

		' Mean mole fractions feed the EoS density and every mole-fraction weighting below.
		Dim YMean() As Double = mFlowModel.getMoleFraction(PartialPressureMean)
		MixedVaporDensityAtmeanT = GasDensityCalc.CalcGasDensity(MeanTemp, TotalPressure, YMean)

		Dim GasViscMean() As Double = mFlowModel.getViscosityByElement(MeanTemp)
		Dim GasViscosityMixMean As Double = 0

		' Mixture viscosity is a plain mole-fraction average of component viscosities, with no
		' interaction terms.
		For i As Integer = 0 To GasViscMean.Length - 1
			GasViscosityMixMean += (GasViscMean(i) * YMean(i))
		Next
		' The Reynolds number uses the superficial gas velocity and the pipe diameter.
		Dim ReynoldsMix As Double = PipeDiameter * GasVelocity * MixedVaporDensityAtmeanT / GasViscosityMixMean


		' Ideal-gas heat capacities in the 13-component order of Tc; the loop below divides each
		' by its molar mass so the mole-fraction average is per mass.
		Dim GasHeatCapacityMean() As Double = New Double() {co2IdealGasHeatCapacity(MeanTemp), n2IdealGasHeatCapacity(MeanTemp), h2sIdealGasHeatCapacity(MeanTemp), h2oIdealGasHeatCapacity(MeanTemp), ch4IdealGasHeatCapacity(MeanTemp), _
										  c2h6IdealGasHeatCapacity(MeanTemp), c3h8IdealGasHeatCapacity(MeanTemp), c4h10IdealGasHeatCapacity(MeanTemp), c5h12IdealGasHeatCapacity(MeanTemp), c6h14IdealGasHeatCapacity(MeanTemp), c7h16IdealGasHeatCapacity(MeanTemp), c8h18IdealGasHeatCapacity(MeanTemp), MEGIdealGasHeatCapacity(MeanTemp)}

		For i As Integer = 0 To GasHeatCapacityMean.Length - 1
			GasHeatCapacityMean(i) = GasHeatCapacityMean(i) / MolecularWeight(i)
		Next
		Dim CGasMixMean As Double = 0
		For i As Integer = 0 To GasHeatCapacityMean.Length - 1
			CGasMixMean += GasHeatCapacityMean(i) * YMean(i)
		Next


		Dim GasThermalConductivityMean(MolecularWeight.Length - 1) As Double

		For i As Integer = 0 To GasThermalConductivityMean.Length - 1

			' Component vapour conductivity from the per-mass heat capacity plus a constant over
			' molar mass, times the component viscosity.
			GasThermalConductivityMean(i) = (GasHeatCapacityMean(i) + 10.393125000000001 / MolecularWeight(i)) * GasViscMean(i)
		Next

		Dim ThermalConductivityGasMixMean As Double = 0
		For i As Integer = 0 To GasThermalConductivityMean.Length - 1
			ThermalConductivityGasMixMean += GasThermalConductivityMean(i) * YMean(i)
		Next

		' Mixture Prandtl number from the averaged heat capacity, viscosity and conductivity.
		Dim Prandtl As Double = CGasMixMean * GasViscosityMixMean / ThermalConductivityGasMixMean
		' Despite its name, this holds 0.023·Re^0.8·Pr^0.4 multiplied by k/D, which is a film heat
		' transfer coefficient; Qdiff and Kc use it that way.
		Dim Nusselt As Double = 0.023 * (ReynoldsMix) ^ 0.8 * Prandtl ^ 0.4 * ThermalConductivityGasMixMean / PipeDiameter

		'Height of Gas layer

		Dim y() As Double = mFlowModel.getMoleFraction(PartialPressureAtTBulk)
		Dim MeanMolecularWeightAtTb As Double = 0

		For i As Integer = 0 To MolecularWeight.Length - 1
			MeanMolecularWeightAtTb += MolecularWeight(i) * y(i)

		Next

		Dim MassFractionAtTb(MolecularWeight.Length - 1) As Double
		For i As Integer = 0 To MassFractionAtTb.Length - 1
			MassFractionAtTb(i) = y(i) * MolecularWeight(i) / MeanMolecularWeightAtTb
		Next

		'Calculate latent heat of vaporization
		Dim yAtTi() As Double = mFlowModel.getMoleFraction(PartialPressureAtTi)
		Dim meanMolecularWeightAtTi As Double = 0
		For i As Integer = 0 To MolecularWeight.Length - 1
			meanMolecularWeightAtTi += MolecularWeight(i) * yAtTi(i)
		Next

		Dim MassFractionAtTi(MolecularWeight.Length - 1) As Double
		For i As Integer = 0 To MassFractionAtTi.Length - 1
			MassFractionAtTi(i) = yAtTi(i) * MolecularWeight(i) / meanMolecularWeightAtTi
		Next

		' Gas density at the interface temperature, read by the film condensation coefficient in
		' calcCondRateDiff.
		densityMixedAtTi = GasDensityCalc.CalcGasDensity(Ti, TotalPressure, yAtTi)

		' Heats of vaporization for components 6 to 12, each evaluated at reduced temperature
		' Ti/Tc and divided by molar mass to give a per-mass value; a component that is not
		' condensing gets 0, which removes its latent term from QcondHCAtTb.
		liqHeatOfVap = New Double() {If(MassFractionAtTb(6) > MassFractionAtTi(6), c3h8HeatOfVaporization(Ti / Tc(6)) / MolecularWeight(6), 0), If(MassFractionAtTb(7) > MassFractionAtTi(7), c4h10HeatOfVaporization(Ti / Tc(7)) / MolecularWeight(7), 0),
					If(MassFractionAtTb(8) > MassFractionAtTi(8), c5h12HeatOfVaporization(Ti / Tc(8)) / MolecularWeight(8), 0), If(MassFractionAtTb(9) > MassFractionAtTi(9), c6h14HeatOfVaporization(Ti / Tc(9)) / MolecularWeight(9), 0),
					If(MassFractionAtTb(10) > MassFractionAtTi(10), c7h16HeatOfVaporization(Ti / Tc(10)) / MolecularWeight(10), 0), If(MassFractionAtTb(11) > MassFractionAtTi(11), c8h18HeatOfVaporization(Ti / Tc(11)) / MolecularWeight(11), 0),
					If(MassFractionAtTb(12) > MassFractionAtTi(12), c8h18HeatOfVaporization(Ti / Tc(12)) / MolecularWeight(12), 0)}
		Dim liqSurfaceTension() As Double = New Double() {c3h8SurfaceTension(Ti / Tc(6)), c4h10SurfaceTension(Ti / Tc(7)), c5h12SurfaceTension(Ti / Tc(8)), c6h14SurfaceTension(Ti / Tc(9)), _
													 c7h16SurfaceTension(Ti / Tc(10)), c8h18SurfaceTension(Ti / Tc(11))}
		' Liquid properties of the six hydrocarbons at Ti; calcCondRateDiff weights these arrays
		' by condRate3 and condRate4.
		liqThermalConductivity = New Double() {c3h8LiqThermalConductivity(Ti), c4h10LiqThermalConductivity(Ti), c5h12LiqThermalConductivity(Ti), c6h14LiqThermalConductivity(Ti), _
											   c7h16LiqThermalConductivity(Ti), c8h18LiqThermalConductivity(Ti)}
		liqViscosity = New Double() {c3h8LiquidViscosity(Ti), c4h10LiquidViscosity(Ti), c5h12LiquidViscosity(Ti), c6h14LiquidViscosity(Ti), _
									 c7h16LiquidViscosity(Ti), c8h18LiquidViscosity(Ti)}
		LiquidDensity = New Double() {c3h8LiquidDensity(Ti), c4h10LiquidDensity(Ti), c5h12LiquidDensity(Ti), c6h14LiquidDensity(Ti), _
									  c7h16LiquidDensity(Ti), c8h18LiquidDensity(Ti)}
		' Scales each molar liquid density by molar mass, pairing entry i with component i + 6.
		For i As Integer = 0 To LiquidDensity.Length - 1
			LiquidDensity(i) = LiquidDensity(i) * MolecularWeight(i + 6)
		Next

		'Calculate water heat of vaporization
		h2oLiqHeatOfVap = If(MassFractionAtTb(3) > MassFractionAtTi(3), h2oHeatOfVaporization(Ti / Tc(3)) / MolecularWeight(3), 1.0E-20)


		'Calculate water thermodynamic and thermophysical properties
		h2oLiqSurfaceTension = -0.0002 * (Ti - 273.15) + 0.0759

		Dim ln_Pb As Double = -51.964 + 3670.7 / Ti + 5.7311 * Math.Log(Ti) - 5.349E-29 * Ti ^ 10
		Dim PressureSatH2O As Double = Math.Exp(ln_Pb)

		' Water density and surface tension are Celsius polynomials. At 25 °C the density gives
		' 0.3125 − 3.75 + 0.5225 + 1000.1 ≈ 997.18, and the surface tension line above gives
		' 0.0709.
		h2oLiqDensity = 0.00002 * (Ti - 273.15) ^ 3 - 0.006 * (Ti - 273.15) ^ 2 + 0.0209 * (Ti - 273.15) + 1000.1
		Dim max_diameter_water_Ti As Double = Math.Sqrt(h2oLiqSurfaceTension / GravitationalConstant / (h2oLiqDensity - densityMixedAtTi))
		' Pairwise binary diffusivities at MeanTemp. Pressures are scaled by 0.9869 (bar to atm)
		' and the result by 0.0001 (cm²/s to m²/s), and pairs involving water (index 3) use the
		' second coefficient and exponent. Operator precedence makes the first factor MeanTemp
		' divided by the square root of Tc(i)·Tc(j).
		Dim alpha(Tc.Length - 1, Tc.Length - 1) As Double

		For i As Integer = 0 To alpha.GetLength(0) - 1

			For j As Integer = 0 To alpha.GetLength(0) - 1
				If i <> 3 And j <> 3 Then
					alpha(i, j) = 0.0002745 * (MeanTemp / (Tc(i) * Tc(j)) ^ (1 / 2)) ^ 1.823 * (Pc(i) * Pc(j) * 0.9869 * 0.9869) ^ 0.333 * (Tc(i) * Tc(j)) ^ 0.4166666666666667 * (1 / MolecularWeight(i) + 1 / MolecularWeight(j)) ^ 0.5 / (TotalPressure * 0.9869) * 0.0001
				Else
					alpha(i, j) = 0.000364 * (MeanTemp / (Tc(i) * Tc(j)) ^ (1 / 2)) ^ 2.334 * (Pc(i) * Pc(j) * 0.9869 * 0.9869) ^ 0.333 * (Tc(i) * Tc(j)) ^ 0.4166666666666667 * (1 / MolecularWeight(i) + 1 / MolecularWeight(j)) ^ 0.5 / (TotalPressure * 0.9869) * 0.0001
				End If

			Next
		Next

		' Nu(i) sums y_j / D_ij over the other species using bulk mole fractions; the bound
		' alpha.GetUpperBound(1) - 1 stops j at index 11.
		Dim Nu(Tc.Length - 1) As Double
		For i As Integer = 0 To Nu.Length - 1
			Nu(i) = 0
			For j As Integer = 0 To alpha.GetUpperBound(1) - 1
				If Not (j = i) Then
					Nu(i) = Nu(i) + PartialPressureAtTBulk(j) / TotalPressure / alpha(i, j)
				End If
			Next

		Next
		' Effective diffusivity of each species through the rest of the mixture, (1 − y_i)/Nu(i).
		Dim eta_V(Tc.Length - 1) As Double
		For i As Integer = 0 To eta_V.Length - 1
			eta_V(i) = (1 - PartialPressureAtTBulk(i) / TotalPressure) / Nu(i)
		Next
		Dim GasDensity = mCorrosionCase.getParameter(NameList.GAS_DENSITY).getDoubleValue
		' Bulk density from the EoS at the bulk temperature and bulk mole fractions; it replaces
		' the parameter value just read and scales only the hydrocarbon rates.
		GasDensity = GasDensityCalc.CalcGasDensity(bulkGasTempKelvin, TotalPressure, y)
		Dim velocity_Vap(eta_V.Length - 1) As Double

		' velocity_Vap holds μ/(ρ·D), the Schmidt number of each species in the mean-temperature
		' mixture.
		For j As Integer = 0 To velocity_Vap.Length - 1
			velocity_Vap(j) = GasViscosityMixMean / MixedVaporDensityAtmeanT / eta_V(j)
		Next
		Dim Kc(velocity_Vap.Length - 1) As Double
		' Mass-transfer coefficient from the heat/mass analogy, h/(ρ·cp)·(Pr/Sc)^0.667, using the
		' film coefficient held in Nusselt.
		For i As Integer = 0 To Kc.Length - 1
			Kc(i) = Nusselt / (MixedVaporDensityAtmeanT * CGasMixMean) * (Prandtl / velocity_Vap(i)) ^ 0.667
		Next
		' Water liquid-volume flux from the mass-fraction difference, scaled by 1e6. Nothing
		' bounds it at 0, so a negative difference yields a negative rate.
		CondensationrateH2o = Kc(3) * MixedVaporDensityAtmeanT * (MassFractionAtTb(3) - MassFractionAtTi(3)) / h2oLiqDensity * 1000000

		' Hydrocarbon rates use the bulk-temperature density and are set to 0 when the component
		' is not condensing.
		For i As Integer = 0 To HCcondensationrate.Length - 1
			HCcondensationrate(i) = If(MassFractionAtTb(i + 6) > MassFractionAtTi(i + 6), (Kc(i + 6) * GasDensity * (MassFractionAtTb(i + 6) - MassFractionAtTi(i + 6))) / LiquidDensity(i) * 1000000, 0)
		Next

		' Condensate mass flux per component, undoing the 1e6 scale; multiplied by 1000 and
		' divided by molar mass below, it becomes a molar flux.
		Dim condensateLiquidDensity(LiquidDensity.Length - 1) As Double
		For i As Integer = 0 To condensateLiquidDensity.Length - 1
			condensateLiquidDensity(i) = HCcondensationrate(i) / 1000000 * LiquidDensity(i)
		Next

		'Mole fraction of the condensate liquid
		Dim condensateLiquidMole(condensateLiquidDensity.Length - 1) As Double
		For i As Integer = 0 To condensateLiquidMole.Length - 1
			condensateLiquidMole(i) = condensateLiquidDensity(i) * 1000 / MolecularWeight(i + 6)
		Next

		ReDim condRate3(condensateLiquidMole.Length - 1)
		' Mole fractions of the condensate. When no hydrocarbon condenses, every flux is 0 and
		' each fraction is 0/0 = NaN, but calcCondRateDiff only lets such values reach its result
		' when PresenceOfHC is True.
		For i As Integer = 0 To condRate3.Length - 1
			condRate3(i) = condensateLiquidMole(i) / condensateLiquidMole.Sum
		Next

		ReDim condRate4(condRate3.Length - 1)

		' Mass fractions of the condensate, with the same all-zero behaviour as condRate3.
		For i As Integer = 0 To condRate4.Length - 1
			condRate4(i) = condensateLiquidDensity(i) / condensateLiquidDensity.Sum
		Next

		'Condensation Rate
		Dim condensationMassRate(condRate4.Length - 1) As Double
		For i As Integer = 0 To condensationMassRate.Length - 1
			condensationMassRate(i) = HCcondensationrate(i) / HCcondensationrate.Sum
		Next

		'Overall heat transfer coeffcient due to condensation of gases among themselves
		Dim QcondTotal As Double
		Dim Qdiff As Double = 0
		' Sensible heat from the bulk gas to the interface; positive when Ti is below the bulk
		' temperature.
		Qdiff = Nusselt * (bulkGasTempKelvin - Ti)
		'Condensation of Hydrocarbon mixture

		Dim QcondHCAtTb(LiquidDensity.Length - 1) As Double
		' Latent heat per component: volume flux times liquid density gives mass flux, which is
		' then multiplied by the per-mass heat of vaporization.
		For i As Integer = 0 To QcondHCAtTb.Length - 1
			QcondHCAtTb(i) = HCcondensationrate(i) * LiquidDensity(i) * liqHeatOfVap(i) / 1000000
		Next
		PresenceOfHC = False
		' A summed hydrocarbon rate of 0.0001 or less counts as no hydrocarbon condensation.
		If HCcondensationrate.Sum > 0.0001 Then
			PresenceOfHC = True
		End If

		'condensation of water
		Dim Qcondh2o As Double = CondensationrateH2o * h2oLiqDensity * h2oLiqHeatOfVap / 1000000

		'condensation of MEG
		MEGLiqHeatofVap = If(MassFractionAtTb(12) > MassFractionAtTi(12), MEGHeatOfVaporization(Ti / Tc(12)) / MolecularWeight(12), 1.0E-20)
		' MEG uses a Rackett-type molar density times molar mass, and its heat of vaporization is
		' floored at 1e-20 when not condensing; like water's, its rate keeps its sign.
		Dim MEGLiquidDensity As Object = MEGLiqDensity(Ti) * MolecularWeight(12)
		MEGcondensationrate = Kc(12) * MixedVaporDensityAtmeanT * (MassFractionAtTb(12) - MassFractionAtTi(12)) / MEGLiquidDensity * 1000000
		Dim QcondMEG As Double = MEGcondensationrate * MEGLiquidDensity * MEGLiqHeatofVap / 1000000

		Me.MEGcontentTop = 0
		' MEG share of the combined MEG and water condensation, in percent. Rates of 2 and 8 give
		' 20, and two zero rates give NaN.
		Me.MEGcontentTop = (MEGcondensationrate / (MEGcondensationrate + CondensationrateH2o)) * 100

		' Gas-side total that calcCondRateDiff balances against the outward flux.
		QcondTotal = Qdiff + QcondHCAtTb.Sum + Qcondh2o + QcondMEG

		calculateQtLeft = QcondTotal
	End Function

	''' <summary>
	''' Heat-balance residual at trial Ti: the gas-side flux from calculateQtLeft minus (Ti −
	''' OutsideTempKelvin)·keff. keff mixes dropwise water, film hydrocarbon and MEG coefficients,
	''' each in series with the wall path, weighted by condensation rate. A root is the interfacial
	''' temperature; each call also records Ti and classifies the droplet regime, and p needs at
	''' least one element.
	''' </summary>
	Public Function calcCondRateDiff(ByVal Ti As Double, ByVal p() As Double) As Double


		' This must come first, because it fills condRate3, condRate4 and the liquid property
		' arrays read below.
		Dim QtLeft As Double = calculateQtLeft(Ti, 0)

		Dim latenthumidT As Double = 0
		' Mass-fraction-weighted heat of vaporization of the condensate; only the first six
		' liqHeatOfVap entries are used because condRate4 has six.
		For i As Integer = 0 To condRate4.Length - 1
			latenthumidT += liqHeatOfVap(i) * condRate4(i)
		Next
		Dim sumConThermalCondensationPhase As Double = 0
		For i As Integer = 0 To condRate3.Length - 1

			sumConThermalCondensationPhase += liqThermalConductivity(i) * condRate3(i)
		Next
		Dim sumLiqViscosity As Double = 0

		For i As Integer = 0 To condRate3.Length - 1
			sumLiqViscosity += liqViscosity(i) * condRate3(i)
		Next

		Dim sumDensityMixedCon As Double = 0
		For i As Integer = 0 To condRate3.Length - 1
			sumDensityMixedCon += LiquidDensity(i) * condRate3(i)
		Next

		' Film condensation coefficient of the hydrocarbon mixture,
		' 0.725·(ρl(ρl−ρv)·g·h·k³/(D·μ·ΔT))^0.25 with ΔT = Ti − OutsideTempKelvin; a ΔT of zero
		' makes it infinite.
		Dim lamdac As Double = 0.725 * (sumDensityMixedCon * (sumDensityMixedCon - densityMixedAtTi) * GravitationalConstant * latenthumidT * sumConThermalCondensationPhase ^ 3 / PipeDiameter / sumLiqViscosity / (Ti - OutsideTempKelvin)) ^ 0.25

		'Calculate the Heat transfer coefficient of vapor-liquid interface mass transfer of water
		'Heat transfer coefficient of vapor-liquid interface and mass transfer of water
		'Calculate the water vapor pressure at interface
		Dim H2ONmoleV As Double = Ti / PartialPressureAtTi(3) * 0.08314472 / MolecularWeight(3)
		' Interfacial heat transfer coefficient for water from kinetic theory, using 0.018 kg/mol
		' as molar mass, the squared heat of vaporization and the vapour specific volume.
		Dim lamdaintH2O As Double = 0.05 * (0.018 / 2 / Math.PI / Ti / 8.314) ^ 0.5 * h2oLiqHeatOfVap ^ 2 / Ti / H2ONmoleV


		' The droplet integral uses 1000 steps; each array below has 1001 entries because Dim
		' takes the upper bound.
		Dim maxiteration As Integer = 1000

		Dim sumQofAllCondensate As Double = 0
		Dim dropRadius(maxiteration) As Double
		Dim dTds1(maxiteration) As Double
		Dim dQ(maxiteration) As Double
		Dim dropTemp(maxiteration) As Double


		Dim UInside As Double = 0
		Dim UOutside As Double
		' UOutside takes the same values convectiveterm uses as the outside medium's conductivity:
		' 0.58 for water, a linear fit for air, and 0 for any other environment code.
		If outsideEnvironment = OutsideEnvironmentType.Sea Or outsideEnvironment = OutsideEnvironmentType.River Then
			UOutside = 0.58
		ElseIf outsideEnvironment = OutsideEnvironmentType.Air Then
			UOutside = 7.000000000000001E-05 * OutsideTempKelvin + 0.0245
		End If
		Dim horzLoc As Double = 0

		' p(0) = 1 sizes the soil path from burial depth against water layer and pipe radius. p(0)
		' = 0 uses the soil thickness only for a fully buried pipe, and any other value leaves
		' horzLoc at 0.
		If p(0) = 1 Then
			Dim BurRatio As Double = mCondensationModel.getParameter(NameList.BURIAL_RATIO).getDoubleValue
			Dim rp As Double = mCorrosionCase.getParameter(NameList.SECTION_DIAMETER).getDoubleValue / 2.0
			Dim givenLiquidDepth As Double = mFlowModel.getWaterLayerThickness
			Dim burialDepth As Double = getBurialDepth()

			' The cases in order are: fully buried; liquid below the centreline with burial above
			' it; burial deeper than the liquid. For example, burial 0.3, radius 0.2 and liquid
			' 0.1 with a ratio below 1 give (0.3 − 0.2)/2 = 0.05.
			If BurRatio = 1 Then
				horzLoc = (burialDepth + rp) / 2
			ElseIf (givenLiquidDepth < rp And rp < burialDepth) Then
				horzLoc = (burialDepth - rp) / 2
			ElseIf (burialDepth > givenLiquidDepth) Then
				horzLoc = (burialDepth - givenLiquidDepth) / 2
			End If
		ElseIf p(0) = 0 Then
			If mCondensationModel.getParameter(NameList.BURIAL_RATIO).getDoubleValue = 1 Then
				horzLoc = mCondensationModel.getParameter(NameList.SOIL_THICKNESS).getDoubleValue
			Else
				horzLoc = 0
			End If

		End If

		Dim UOuter As Double
		' Both branches end with UInside = UOuter / R, where R is the series resistance of wall,
		' outside film, soil and any insulation layers, so lamdaT below equals R whatever UOuter
		' is. Without insulation or soil, a wall of 0.01/50 = 0.0002 plus a film of 1/10 = 0.1
		' gives lamdaT = 0.1002.
		If IsNothing(mInsulationThickness) Then
			UOuter = PipeThickness + UOutside / convectiveterm() + horzLoc
			UInside = UOuter / (PipeThickness / Pipe_K + 1 / convectiveterm() + horzLoc / mCorrosionCase.getParameter(NameList.SOIL_CONDUCTIVITY).getDoubleValue)
		Else
			UOuter = (PipeThickness + mInsulationThickness.Sum + horzLoc) + (UOutside / convectiveterm())
			UInside = PipeThickness / Pipe_K + horzLoc / mCorrosionCase.getParameter(NameList.SOIL_CONDUCTIVITY).getDoubleValue + 1 / convectiveterm()
			' Insulation layers add in series, pairing thickness and conductivity by index.
			For i As Integer = 0 To mInsulationThickness.Length - 1
				UInside += mInsulationThickness(i) / mInsulationConductivity(i)
			Next
			UInside = UOuter / UInside
		End If

		Dim lamdaT As Double = UOuter / UInside
		'giving radius values and corresponding temptures
		'THe diameter of the capillary meniscus

		'Effect of Surface Tension
		Dim Kcap As Double = 2 * h2oLiqSurfaceTension * Ti / (h2oLiqHeatOfVap * h2oLiqDensity * Math.Abs(Ti - OutsideTempKelvin))

		'Terminal Radii - Minimum and Maximum Radius of Bubble
		Dim rMin As Double = Kcap
		' The largest radius is 0.6 of the capillary length; for σ = 0.0709 and ρ = 997.2 that is
		' 0.6·√(7.25e-6) ≈ 1.6 mm.
		Dim rMax As Double = 0.6 * (h2oLiqSurfaceTension / h2oLiqDensity / GravitationalConstant) ^ 0.5

		dropRadius(0) = rMin 'm

		' Radii are evenly spaced in log10 between rMin (i = 0) and rMax (i = 1000).
		For i As Integer = 1 To maxiteration

			dropRadius(i) = 10 ^ (Math.Log(rMin) / Math.Log(10) + i * (Math.Log(rMax) - Math.Log(rMin)) / Math.Log(10) / maxiteration) 'm
			' Heat flow through one droplet of radius r. The driving temperature difference, less
			' the curvature depression, is divided by the series resistances of conduction in the
			' drop, the interface and the wall path spread over the drop base; the value is a heat
			' rate despite the array's name.
			dropTemp(i) = (Ti - OutsideTempKelvin - 2 * Ti * h2oLiqSurfaceTension / h2oLiqHeatOfVap / dropRadius(i) / h2oLiqDensity) / (1 / (4 * Math.PI * dropRadius(i) * h2oLiqThermalConductivity(Ti)) + 1 / (2 * Math.PI * dropRadius(i) * dropRadius(i) * lamdaintH2O) + lamdaT / (4 * Math.PI * dropRadius(i) * dropRadius(i))) 'k
			' Population density of droplets of radius r, falling as r^(−2/3) relative to rMax.
			dTds1(i) = 1 / 3 / (Math.PI * dropRadius(i) * dropRadius(i)) * (dropRadius(i) / rMax) ^ (-2 / 3) / rMax
			' Trapezoid rule over r. Entry 0 of dropTemp and dTds1 is never set and stays 0, so
			' the first interval counts only its right end.
			dQ(i) = (dropTemp(i) * dTds1(i) + dropTemp(i - 1) * dTds1(i - 1)) / 2 * (dropRadius(i) - dropRadius(i - 1))
			sumQofAllCondensate += dQ(i)
		Next

		'Overall heat transfer coefficient principal droplet to pipe wall to surrounding media
		Dim UMax As Double = Ti - OutsideTempKelvin
		'SHT to pipe wall to surrounding media
		Dim alphaCon As Double = sumQofAllCondensate / UMax
		' Film coefficient in series with the wall and outside resistance lamdaT.
		Dim kOverall As Double = 1 / (1 / lamdac + lamdaT)
		Dim kHCWater As Double

		'Calculate over overall heat transfer coefficient with condensation rate
		If PresenceOfHC = True Then
			' Rate-weighted mix of film and dropwise coefficients; water 8 with alphaCon 500 and
			' hydrocarbons 2 with kOverall 200 give (200·2 + 8·500)/10 = 440.
			kHCWater = (kOverall * HCcondensationrate.Sum + CondensationrateH2o * alphaCon) / (CondensationrateH2o + HCcondensationrate.Sum)
		Else
			kHCWater = alphaCon
		End If

		Dim kMEG As Double
		' Stays 1 when PresenceofMEG is False so lamdaintMEG keeps a finite divisor; kMEG is then
		' not used in keff.
		Dim MEGNmoleV As Double = 1
		If PresenceofMEG = True Then
			MEGNmoleV = Ti / PartialPressureAtTi(12) * 0.08314472 / MolecularWeight(12)
		End If

		' MEG interfacial coefficient, the same form as water's with MEG's molar mass in kg/mol,
		' then placed in series with lamdaT.
		Dim lamdaintMEG As Double = 0.05 * (MolecularWeight(12) / 1000 / 2 / Math.PI / Ti / 8.314) ^ 0.5 * MEGLiqHeatofVap ^ 2 / Ti / MEGNmoleV
		kMEG = 1 / (1 / lamdaintMEG + lamdaT)

		'H2O&HC&MEG
		Dim keff As Double = 0

		' keff averages the coefficients by condensation rate, so an absent species drops out of
		' the average instead of adding a zero coefficient.
		If PresenceOfHC = True Then
			Dim Ncond As Double = CondensationrateH2o + HCcondensationrate.Sum

			keff = If(PresenceofMEG = True, (kMEG * MEGcondensationrate + Ncond * kHCWater) / (Ncond + MEGcondensationrate), kHCWater)

		Else
			keff = If(PresenceofMEG = True, (kMEG * MEGcondensationrate + CondensationrateH2o * alphaCon) / (CondensationrateH2o + MEGcondensationrate), alphaCon)
		End If

		Dim BTotal As Double = 1 / keff

		' Heat carried from the interface to the surroundings; the residual below is zero when
		' this matches the gas-side flux.
		Dim QfromOutside As Double = (Ti - OutsideTempKelvin) / BTotal

		Dim FundCondTankAt1 As Double
		FundCondTankAt1 = QtLeft - QfromOutside
		' Stored on every call, so after a solve it holds the last trial temperature.
		InterfacialT = Ti

		'===========EXPERIMENTAL SOLUTION TO TELEPHONE LINE COOLING implemented on May 9, 2014

		'Difference between the density of liquid and vapor
		Dim drho As Double = 2 / 3 * Math.PI * h2oLiqDensity * GravitationalConstant - 2 / 3 * Math.PI * MixedVaporDensityAtmeanT * GravitationalConstant
		'carrying capacity of the gas phase
		Dim flowSlope As Double = 0.17278759594743862 * MixedVaporDensityAtmeanT * realGasVelocity ^ 2
		'surface tension
		Dim sur_tension As Double = -2 * Math.PI * h2oLiqSurfaceTension

		'Taylor length scales
		Dim TLCdiameter As Double = (5.53 * h2oLiqSurfaceTension / (2 / 3 * Math.PI * GravitationalConstant * (h2oLiqDensity - MixedVaporDensityAtmeanT))) ^ 0.5 * 1000
		' TLCdiameter is in millimetres, hence the division by 1000 here; TLClevel is the gas
		' velocity that separates stagnant from sliding droplets.
		Dim TLClevel As Double = (3 / 2 * h2oLiqSurfaceTension / (0.34557519189487723 * MixedVaporDensityAtmeanT * TLCdiameter / 1000)) ^ 0.5

		' Below the threshold, mMaxDroplet is the positive root of drho·x² + flowSlope·x +
		' sur_tension = 0, in millimetres. Because sur_tension is negative, the discriminant
		' exceeds flowSlope², so that root is positive.
		If realGasVelocity < TLClevel Then

			mCondensationRegime = CondensationRegimeType.STAGNANT_DROPLET

			mMaxDroplet = (-flowSlope + (flowSlope ^ 2 - 4 * drho * sur_tension) ^ 0.5) / 2 / drho * 1000 'in millimeters

			mTLCWaterFilmVelocity = 0
			Return FundCondTankAt1
		Else
			mCondensationRegime = CondensationRegimeType.SLIDING_DROPLET
			'The max droplet accurately
			mMaxDroplet = (3 / 2 * h2oLiqSurfaceTension) / (2 * flowSlope) * 1000
			' In the sliding branch the maximum droplet size balances surface tension against the
			' gas force flowSlope; mMaxRadius converts it to metres and enlarges it by 10%.
			mMaxRadius = mMaxDroplet / 1000
			'max water layer thickness
			mMaxRadius = 1.1 * mMaxRadius
			' Gas velocity left after subtracting a surface-tension velocity at mMaxRadius; a
			' negative result is replaced by 3.
			Dim gasFieldVelocity As Double = realGasVelocity - (6 * h2oLiqSurfaceTension / (1.3816000000000002 * MixedVaporDensityAtmeanT * mMaxRadius)) ^ 0.5
			If gasFieldVelocity < 0 Then
				gasFieldVelocity = 3
			End If

			mTLCWaterFilmVelocity = gasFieldVelocity

			' Computed as four times an area over a perimeter, built from the half-chord √(D² − (D
			' − h)²) and the angle atan of that over (D − h), with h being mMaxDroplet in metres.
			mTLCDiameter = 4 * (Math.Atan((PipeDiameter ^ 2 - (PipeDiameter - mMaxDroplet / 1000) ^ 2) ^ 0.5 / (PipeDiameter - mMaxDroplet / 1000)) * PipeDiameter ^ 2 - (PipeDiameter ^ 2 - (PipeDiameter - mMaxDroplet / 1000) ^ 2) ^ 0.5 * (PipeDiameter - mMaxDroplet / 1000)) / ((PipeDiameter ^ 2 - (PipeDiameter - mMaxDroplet / 1000) ^ 2) ^ 0.5 * 2 + Math.Atan((PipeDiameter ^ 2 - (PipeDiameter - mMaxDroplet / 1000) ^ 2) ^ 0.5 / (PipeDiameter - mMaxDroplet / 1000)) * PipeDiameter * 2) 'm

			Return FundCondTankAt1

		End If

		'=========== end of the implementation on May 9,2014

	End Function

	''' <summary>
	''' Outside film heat transfer coefficient at OutsideTempKelvin: natural convection for air and
	''' sea, and forced convection at current_wind_velocity for river. Other environment codes give
	''' 0, which is replaced by 1e-20 so the 1/convectiveterm resistance stays finite.
	''' </summary>
	Private Function convectiveterm()
		Dim SurTemp As Double
		Dim mMolarWeightAir As Double = 0.0289
		' Air density by the ideal gas law at 101325 Pa, with molar mass in kg/mol.
		Dim mDensityAir As Double = 101325 * mMolarWeightAir / (8.314 * OutsideTempKelvin)
		Dim mDensityH2O As Double = 0.00002 * (OutsideTempKelvin - 273.15) ^ 3 - 0.006 * (OutsideTempKelvin - 273.15) ^ 2 + 0.0209 * (OutsideTempKelvin - 273.15) + 1000.1
		' Air heat capacity in the same sinh/cosh form as eq107, per kmol, divided by the molar
		' mass in g/mol to give a per-kilogram value.
		Dim mCpAir As Double = (28960.0 + 9390.0 * (3012.0 / OutsideTempKelvin / ((Math.Exp(3012.0 / OutsideTempKelvin) - Math.Exp(-3012.0 / OutsideTempKelvin)) / 2.0)) ^ 2.0 + 7580.0 * (1484.0 / OutsideTempKelvin / ((Math.Exp(1484.0 / OutsideTempKelvin) + Math.Exp(-1484.0 / OutsideTempKelvin)) / 2.0)) ^ 2.0) / (mMolarWeightAir * 1000)
		Dim mCpH2O As Double = h2oLiquidHeatCapacity(OutsideTempKelvin) / MolecularWeight(3)
		Dim mMu_inf As Double = 3.617
		Dim mTk As Double = 97.0
		Dim mReduce_Tempe As Double = OutsideTempKelvin / mTk
		' mOmega_c is a collision-integral fit in the reduced temperature OutsideTempKelvin/mTk,
		' and it sets the air viscosity on the next line.
		Dim mOmega_c As Double = 1.16145 / mReduce_Tempe ^ 0.14874 + 0.52487 / Math.Exp(0.7732 * mReduce_Tempe) + 2.16178 / Math.Exp(2.43787 * mReduce_Tempe)

		Dim mViscosity_air As Double = 0.0000026693 * (mMolarWeightAir * 1000 * OutsideTempKelvin) ^ 0.5 / mOmega_c / mMu_inf / mMu_inf
		Dim mViscosity_H2O As Double = (-0.000002 * (OutsideTempKelvin - 273.15) ^ 3 + 0.0004 * (OutsideTempKelvin - 273.15) ^ 2 - 0.036 * (OutsideTempKelvin - 273.15) +
				1.5781) * 0.001
		Dim mK_thermal_air As Double = 7.000000000000001E-05 * OutsideTempKelvin + 0.0245
		Dim mK_thermal_H2O As Double = 0.58
		Dim mPrandt_No, mPe_O, mGrashof_No As Double
		'for Natural convection of air modeling equations
		If outsideEnvironment = OutsideEnvironmentType.Air Then
			Dim mK_thermal As Double = mK_thermal_air
			mPrandt_No = mViscosity_air * mCpAir / mK_thermal_air
			' Grashof number with expansion coefficient 1/T and the bulk-gas-to-outside
			' temperature difference; 0.53·(Gr·Pr)^0.25·k/D then gives the coefficient.
			mGrashof_No = PipeDiameter ^ 3 * mDensityAir ^ 2 * GravitationalConstant * 1 / OutsideTempKelvin * Math.Abs(bulkGasTempKelvin - OutsideTempKelvin) / mViscosity_air ^ 2
			SurTemp = mK_thermal / PipeDiameter * 0.53 * (mGrashof_No * mPrandt_No) ^ 0.25
			'for Natural convection of water modeling equations
		ElseIf outsideEnvironment = OutsideEnvironmentType.Sea Then
			Dim mK_thermal As Double = mK_thermal_H2O
			mPrandt_No = mViscosity_H2O * mCpH2O / mK_thermal_H2O
			' For sea water the expansion coefficient is a Celsius polynomial taken in absolute
			' value, so it never goes negative.
			mGrashof_No = PipeDiameter ^ 3 * mDensityH2O ^ 2 * GravitationalConstant * Math.Abs(-0.0000002 * (OutsideTempKelvin - 273.15) ^ 2 + 0.00004 * (OutsideTempKelvin - 273.15) - 0.0001) * Math.Abs(bulkGasTempKelvin - OutsideTempKelvin) / mViscosity_H2O ^ 2
			SurTemp = mK_thermal / PipeDiameter * 0.53 * (mGrashof_No * mPrandt_No) ^ 0.25
			'for forced convection modeling equations
		ElseIf outsideEnvironment = OutsideEnvironmentType.River Then
			Dim mK_thermal As Double = mK_thermal_H2O
			Dim mVelocity As Double = current_wind_velocity
			' mPe_O is the Reynolds number of the outside flow, fed into the same
			' 0.023·Re^0.8·Pr^0.4 form used inside the pipe.
			mPe_O = PipeDiameter * mDensityH2O * mVelocity / mViscosity_H2O
			mPrandt_No = mViscosity_H2O * mCpH2O / mK_thermal_H2O
			SurTemp = mK_thermal / PipeDiameter * 0.023 * (mPe_O) ^ 0.8 * (mPrandt_No) ^ 0.4
		End If
		convectiveterm = SurTemp
		If convectiveterm = 0 Then
			convectiveterm = 1.0E-20

		End If
	End Function

	''' <summary>
	''' Soil cover depth from BURIAL_RATIO r. For r &lt; 1 both branches equal D/2·(1 − cos πr),
	''' since cos(π(1 − r)) = −cos πr: r = 0.5 gives D/2 and r = 0.25 about 0.146·D. For r ≥ 1 the
	''' SOIL_THICKNESS parameter is returned.
	''' </summary>
	Public Function getBurialDepth() As Double
		Dim r As Double = mCondensationModel.getParameter(NameList.BURIAL_RATIO).getDoubleValue
		Dim BurialDepth As Double
		If r < 1 Then
			If r <= 0.5 Then
				BurialDepth = mCondensationModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue / 2 * (1 - Math.Cos(Math.PI * r))
			Else
				BurialDepth = mCondensationModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue / 2 * (1 + Math.Cos(Math.PI * (1 - r)))
			End If
		Else 'fixed at 1
			BurialDepth = mCondensationModel.getParameter(NameList.SOIL_THICKNESS).getDoubleValue
		End If
		getBurialDepth = BurialDepth
	End Function
	#Region "properties"
	''' <summary>
	''' Pure-component property correlations, each a fixed-coefficient call into one of the eq10x
	''' forms; temperature is in kelvin, except that this class calls the eq106-based ones with
	''' reduced temperature T/Tc.
	''' </summary>
	Public Function h2sVaporPressure(ByVal T As Double)
		h2sVaporPressure = eq101(T, 85.584, -3839.9, -11.199, 0.018848, 1)
	End Function
	Public Function h2sIdealGasHeatCapacity(ByVal T As Double)
		h2sIdealGasHeatCapacity = eq107(T, 33288, 26086, 913.4, -17979, 949.4)
	End Function
	Public Function h2sVaporViscosity(ByVal T As Double)
		h2sVaporViscosity = eq102(T, 3.9313E-08, 1.0134, 0, 0)
	End Function
	Public Function h2sVapThermalConductivity(ByVal T As Double)
		h2sVapThermalConductivity = eq102(T, 1.381E-07, 1.8379, -352.09, 46041)
	End Function
	'Methane
	Public Function ch4VaporPressure(ByVal T As Double)
		ch4VaporPressure = eq101(T, 39.205, -1324.4, -3.4366, 0.000031019, 2)
	End Function
	Public Function ch4IdealGasHeatCapacity(ByVal T As Double)
		ch4IdealGasHeatCapacity = eq107(T, 33298, 79933, 2086.9, 41602, 991.96)
	End Function
	Public Function ch4VaporViscosity(ByVal T As Double)
		ch4VaporViscosity = eq102(T, 5.2546E-07, 0.59006, 105.67, 0)
	End Function
	Public Function ch4LiqThermalConductivity(ByVal T As Double)
		ch4LiqThermalConductivity = eq100(T, 0.41768, -0.0024528, 0.0000035588, 0, 0)
	End Function
	Public Function ch4VapThermalConductivity(ByVal T As Double)
		ch4VapThermalConductivity = eq102(T, 0.0000083983, 1.4268, -49.654, 0)
	End Function
	'Ethane
	Public Function c2h6IdealGasHeatCapacity(ByVal T As Double)
		c2h6IdealGasHeatCapacity = eq107(T, 44256, 84737, 872.24, 67130, 2430.4)
	End Function
	Public Function c2h6VaporViscosity(ByVal T As Double)
		c2h6VaporViscosity = eq102(T, 2.5906E-07, 0.67988, 98.902, 0)
	End Function
	Public Function c2h6VapThermalConductivity(ByVal T As Double)
		c2h6VapThermalConductivity = eq102(T, 0.000073869, 1.1689, 500.73, 0)
	End Function
	'Propane
	Public Function c3h8LiquidDensity(ByVal T As Double)
		' eq105 yields a molar density here, which calculateQtLeft multiplies by molar mass; the C
		' argument equals propane's Tc.
		c3h8LiquidDensity = eq105(T, 1.3757, 0.27453, 369.83, 0.29359)
	End Function
	Public Function c3h8VaporPressure(ByVal T As Double)
		c3h8VaporPressure = eq101(T, 59.078, -3492.6, -6.0669, 0.000010919, 2)
	End Function
	Public Function c3h8HeatOfVaporization(ByVal T As Double)
		' Takes reduced temperature, so (1 − Tr) must stay non-negative; Ti at Tc gives 0 and
		' above Tc gives NaN.
		c3h8HeatOfVaporization = eq106(T, 29209000.0, 0.78237, -0.77319, 0.39246, 0)
	End Function
	Public Function c3h8LiquidHeatCapacity(ByVal T As Double)
		c3h8LiquidHeatCapacity = eq114(T, 62.983, 113630, 633.21, -873.46)
	End Function
	Public Function c3h8IdealGasHeatCapacity(ByVal T As Double)
		c3h8IdealGasHeatCapacity = eq107(T, 59474, 126610, 844.31, 86165, 2482.7)
	End Function
	Public Function c3h8LiquidViscosity(ByVal T As Double)
		c3h8LiquidViscosity = eq101(T, -17.156, 646.25, 1.1101, -7.3439E-11, 4.0)
	End Function
	Public Function c3h8VaporViscosity(ByVal T As Double)
		c3h8VaporViscosity = eq102(T, 4.9054E-08, 0.90125, 0, 0)
	End Function
	Public Function c3h8LiqThermalConductivity(ByVal T As Double)
		c3h8LiqThermalConductivity = eq100(T, 0.26755, -0.00066457, 0.0000002774, 0, 0)
	End Function
	Public Function c3h8VapThermalConductivity(ByVal T As Double)
		c3h8VapThermalConductivity = eq102(T, -1.12, 0.10972, -9834.6, -7535800.0)
	End Function

	Public Function c3h8SurfaceTension(ByVal T As Double)
		c3h8SurfaceTension = eq106(T, 0.05092, 1.2197, 0, 0, 0)
	End Function
	'iso-Butane 
	Public Function c4h10LiquidDensity(ByVal T As Double)
		c4h10LiquidDensity = eq105(T, 1.0677, 0.27188, 425.12, 0.28688)
	End Function
	Public Function c4h10VaporPressure(ByVal T As Double)
		c4h10VaporPressure = eq101(T, 66.343, -4363.2, -7.046, 0.0000094509, 2)
	End Function
	Public Function c4h10HeatOfVaporization(ByVal T As Double)
		c4h10HeatOfVaporization = eq106(T, 36238000, 0.8337, -0.82274, 0.39613, 0)
	End Function
	Public Function c4h10LiquidHeatCapacity(ByVal T As Double)
		c4h10LiquidHeatCapacity = eq100(T, 191030, -1675, 12.5, -0.03874, 0.000046121)
	End Function
	Public Function c4h10IdealGasHeatCapacity(ByVal T As Double)
		c4h10IdealGasHeatCapacity = eq107(T, 80154, 162420, 841.49, 105750, 2476.1)
	End Function
	Public Function c4h10LiquidViscosity(ByVal T As Double)
		c4h10LiquidViscosity = eq101(T, -7.2471, 534.82, -0.57469, -4.6625E-27, 10)
	End Function
	Public Function c4h10VaporViscosity(ByVal T As Double)
		c4h10VaporViscosity = eq102(T, 0.000000034387, 0.94604, 0, 0)
	End Function
	Public Function c4h10LiqThermalConductivity(ByVal T As Double)
		c4h10LiqThermalConductivity = eq100(T, 0.27349, -0.00071267, 0.00000051555, 0, 0)
	End Function
	Public Function c4h10VapThermalConductivity(ByVal T As Double)
		c4h10VapThermalConductivity = eq102(T, 0.051094, 0.45253, 5455.5, 1979800.0)
	End Function
	Public Function c4h10SurfaceTension(ByVal T As Double)
		c4h10SurfaceTension = eq106(T, 0.05196, 1.2181, 0, 0, 0)
	End Function
	'Isopentane 'n-pentane
	Public Function c5h12LiquidDensity(ByVal T As Double)
		c5h12LiquidDensity = eq105(T, 0.84947, 0.26726, 469.7, 0.27789)
	End Function
	Public Function c5h12VaporPressure(ByVal T As Double)
		c5h12VaporPressure = eq101(T, 78.741, -5420.3, -8.8253, 0.0000096171, 2)
	End Function
	Public Function c5h12HeatOfVaporization(ByVal T As Double)
		c5h12HeatOfVaporization = eq106(T, 39109000, 0.38681, 0, 0, 0)
	End Function
	Public Function c5h12LiquidHeatCapacity(ByVal T As Double)
		c5h12LiquidHeatCapacity = eq100(T, 159080, -270.5, 0.99537, 0, 0)
	End Function
	Public Function c5h12IdealGasHeatCapacity(ByVal T As Double)
		c5h12IdealGasHeatCapacity = eq107(T, 88050, 301100, 1650.2, 189200, 747.6)
	End Function
	Public Function c5h12LiquidViscosity(ByVal T As Double)
		c5h12LiquidViscosity = eq101(T, -53.509, 1836.6, 7.1409, -0.000019627, 2)
	End Function
	Public Function c5h12LiqThermalConductivity(ByVal T As Double)
		c5h12LiqThermalConductivity = eq100(T, 0.2537, -0.000576, 0.000000344, 0, 0)
	End Function
	Public Function c5h12VapThermalConductivity(ByVal T As Double)
		c5h12VapThermalConductivity = eq102(T, -684.4, 0.764, -1055000000.0, 0)
	End Function

	Public Function c5h12SurfaceTension(ByVal T As Double)
		c5h12SurfaceTension = eq106(T, 0.05202, 1.2041, 0, 0, 0)
	End Function
	'n-Hexane
	Public Function c6h14LiquidDensity(ByVal T As Double)        'mathcad c6h14_LiquidDensity(T) 
		c6h14LiquidDensity = eq105(T, 0.70824, 0.26411, 507.6, 0.27537)
	End Function
	Public Function c6h14VaporPressure(ByVal T As Double)
		c6h14VaporPressure = eq101(T, 104.65, -6995.5, -12.702, 0.000012381, 2)
	End Function
	Public Function c6h14HeatOfVaporization(ByVal T As Double)
		c6h14HeatOfVaporization = eq106(T, 44544000, 0.39002, 0, 0, 0)
	End Function
	Public Function c6h14LiquidHeatCapacity(ByVal T As Double)
		c6h14LiquidHeatCapacity = eq100(T, 172120, -183.78, 0.88734, 0, 0)
	End Function
	Public Function c6h14IdealGasHeatCapacity(ByVal T As Double)
		c6h14IdealGasHeatCapacity = eq107(T, 104400, 352300, 1694.6, 236900, 761.6)
	End Function
	Public Function c6h14LiquidViscosity(ByVal T As Double)
		c6h14LiquidViscosity = eq101(T, -56.569, 2140.5, 7.5175, -0.000017676, 2)
	End Function
	Public Function c6h14LiqThermalConductivity(ByVal T As Double)
		c6h14LiqThermalConductivity = eq100(T, 0.22492, -0.0003533, 0, 0, 0)
	End Function 	'When eq103 is used, replace "A - B * Exp(-C * T ^ D)" by eq103(T, A, B, C, D)
	Public Function c6h14VapThermalConductivity(ByVal T As Double)
		c6h14VapThermalConductivity = eq102(T, -650.5, 0.8053, -1412100000.0, 0)
	End Function
	Public Function c6h14SurfaceTension(ByVal T As Double)
		c6h14SurfaceTension = eq106(T, 0.055003, 1.2674, 0, 0, 0)
	End Function
	'n-Heptane
	Public Function c7h16LiquidDensity(ByVal T As Double)
		c7h16LiquidDensity = eq105(T, 0.61259, 0.26211, 540.2, 0.28141)
	End Function
	Public Function c7h16VaporPressure(ByVal T As Double)
		c7h16VaporPressure = eq101(T, 87.829, -6996.4, -9.8802, 0.0000072099, 2)
	End Function
	Public Function c7h16HeatOfVaporization(ByVal T As Double)
		c7h16HeatOfVaporization = eq106(T, 50014000, 0.38795, 0, 0, 0)
	End Function
	Public Function c7h16LiquidHeatCapacity(ByVal T As Double)
		c7h16LiquidHeatCapacity = eq114(T, 61.26, 314410, 1824.6, -2547.9)
	End Function
	Public Function c7h16IdealGasHeatCapacity(ByVal T As Double)
		c7h16IdealGasHeatCapacity = eq107(T, 120150, 400100, 1676.6, 274000, 756.4)
	End Function
	Public Function c7h16LiquidViscosity(ByVal T As Double)
		c7h16LiquidViscosity = eq101(T, -98.159, 3592.6, 14.197, -0.000029555, 2)
	End Function
	Public Function c7h16LiqThermalConductivity(ByVal T As Double)
		c7h16LiqThermalConductivity = eq100(T, 0.215, -0.000303, 0, 0, 0)
	End Function
	Public Function c7h16VapThermalConductivity(ByVal T As Double)
		c7h16VapThermalConductivity = eq102(T, -0.070028, 0.38068, -7049.9, -2400500.0)
	End Function
	Public Function c7h16SurfaceTension(ByVal T As Double)
		c7h16SurfaceTension = eq106(T, 0.054143, 1.2512, 0, 0, 0)
	End Function
	'n-Octane
	Public Function c8h18LiquidDensity(ByVal T As Double)
		c8h18LiquidDensity = eq105(T, 0.5266, 0.25693, 568.7, 0.28571)
	End Function
	Public Function c8h18VaporPressure(ByVal T As Double)
		c8h18VaporPressure = eq101(T, 96.084, -7900.2, -11.003, 0.0000071802, 2)
	End Function
	Public Function c8h18HeatOfVaporization(ByVal T As Double)
		c8h18HeatOfVaporization = eq106(T, 55180000, 0.38467, 0, 0, 0)
	End Function
	Public Function c8h18LiquidHeatCapacity(ByVal T As Double)
		c8h18LiquidHeatCapacity = eq100(T, 224830, -186.63, 0.95891, 0, 0)
	End Function
	Public Function c8h18IdealGasHeatCapacity(ByVal T As Double)
		c8h18IdealGasHeatCapacity = eq107(T, 135540, 443100, 1635.6, 305400, 746.4)
	End Function
	Public Function c8h18LiquidViscosity(ByVal T As Double)
		c8h18LiquidViscosity = eq101(T, -98.805, 3905.5, 14.103, -0.000025112, 2)
	End Function
	Public Function c8h18LiqThermalConductivity(ByVal T As Double)
		c8h18LiqThermalConductivity = eq100(T, 0.2156, -0.00029483, 0, 0, 0)
	End Function
	Public Function c8h18VapThermalConductivity(ByVal T As Double)
		c8h18VapThermalConductivity = eq102(T, -8758.0, 0.8448, -27121000000.0, 0)
	End Function
	Public Function c8h18SurfaceTension(ByVal T As Double)
		c8h18SurfaceTension = eq106(T, 0.052789, 1.2323, 0, 0, 0)
	End Function

	'carbon dioxide
	Public Function co2IdealGasHeatCapacity(ByVal T As Double)
		co2IdealGasHeatCapacity = eq107(T, 29370, 34540, 1428, 26400, 588)
	End Function
	Public Function co2VapThermalConductivity(ByVal T As Double)
		co2VapThermalConductivity = eq102(T, 3.69, -0.3838, 964, 1860000)
	End Function


	'nitrogen
	Public Function n2IdealGasHeatCapacity(ByVal T As Double)
		n2IdealGasHeatCapacity = eq107(T, 29105, 8614.9, 1701.6, 103.47, 909.79)
	End Function
	Public Function n2VapThermalConductivity(ByVal T As Double)
		n2VapThermalConductivity = eq102(T, 0.00033143, 0.7722, 16.323, 373.72)
	End Function
	'water
	Public Function h2oLiquidDensity(ByVal T As Double)
		h2oLiquidDensity = eq100(T, -13.851, 0.64038, -0.0019124, 0.0000018211, 0)
	End Function
	Public Function h2oHeatOfVaporization(ByVal T As Double)
		h2oHeatOfVaporization = eq106(T, 51546000, 0.28402, -0.15843, 0.2375, 0)
	End Function
	Public Function h2oLiquidHeatCapacity(ByVal T As Double)
		h2oLiquidHeatCapacity = eq100(T, 276370, -2090.1, 8.125, -0.014116, 0.0000093701)
	End Function
	Public Function h2oIdealGasHeatCapacity(ByVal T As Double)
		h2oIdealGasHeatCapacity = eq107(T, 33363, 26790, 2610.5, 8896.0, 1169)
	End Function
	Public Function h2oLiquidViscosity(ByVal T As Double)
		h2oLiquidViscosity = eq101(T, -52.843, 3703.6, 5.866, -5.879E-29, 10)

	End Function
	Public Function h2oLiqThermalConductivity(ByVal T As Double)
		' Celsius cubic used for conduction inside each droplet; at 298.15 K it gives −0.0003 −
		' 0.0019 + 0.045 + 0.5627 ≈ 0.6055.
		h2oLiqThermalConductivity = -0.00000002 * (T - 273.15) ^ 3 - 0.000003 * (T - 273.15) ^ 2 + 0.0018 * (T - 273.15) + 0.5627
	End Function
	Public Function h2oVapThermalConductivity(ByVal T As Double)
		h2oVapThermalConductivity = eq102(T, 0.0000062041, 1.3973, 0, 0)
	End Function

	Public Function h2oSurfaceTension(ByVal T As Double)
		h2oSurfaceTension = eq106(T, 0.17766, 2.567, -3.3377, 1.9699, 0)
	End Function

	Public Function MEGIdealGasHeatCapacity(ByVal T As Double)
		MEGIdealGasHeatCapacity = eq107(T, 135540, 443100, 1635.6, 305400, 746.4)
	End Function

	Public Function MEGVapThermalConductivity(ByVal T As Double)
		MEGVapThermalConductivity = eq102(T, -8758, 0.8448, -27121000000, 0)
	End Function

	Public Function MEGLiqThermalConductivity(ByVal T As Double)
		MEGLiqThermalConductivity = 0.088067 + 0.00094712 * T - 0.0000013114 * T ^ 2
	End Function

	Public Function MEGHeatOfVaporization(ByVal T As Double)
		MEGHeatOfVaporization = eq106(T, 83518000, 0.42625, 0, 0, 0)
	End Function

	Public Function MEGSurfaceTension(ByVal T As Double)
		MEGSurfaceTension = 0.01 * (50.206 - 0.089 * (T - 273.15))
	End Function

	Public Function MEGLiqDensity(ByVal T As Double)
		' Same form as eq105 with C = 720 (MEG's Tc) but without its clamp, so T above 720 K
		' raises a negative base to a fractional power and gives NaN.
		MEGLiqDensity = 1.315 / (0.25125 ^ (1 + (1 - T / 720) ^ 0.21868))
	End Function

	'Generic function 100 -  Used in fitting simple polynomial functions
	Public Function eq100(ByVal T As Double, ByVal A As Double, Optional ByVal B As Double = 0.0, Optional ByVal C As Double = 0.0, Optional ByVal D As Double = 0.0, Optional ByVal E As Double = 0.0) As Double
		' Quartic polynomial in T; omitted coefficients default to 0.
		eq100 = A + B * T + C * T ^ 2 + D * T ^ 3 + E * T ^ 4
	End Function
	'Generic function 101 - Used in fitting vapor pressures
	Public Function eq101(ByVal T As Double, ByVal A As Double, Optional ByVal B As Double = 0.0, Optional ByVal C As Double = 0.0, Optional ByVal D As Double = 0.0, Optional ByVal E As Double = 0.0) As Double
		' exp(A + B/T + C·ln T + D·T^E); T must be positive for the logarithm.
		eq101 = Math.Exp(A + B / T + C * Math.Log(T) + D * T ^ E)
	End Function
	'Generic function 102 - Used in polynomial fitting of viscosity and thermal conductivity
	Public Function eq102(ByVal T As Double, ByVal A As Double, Optional ByVal B As Double = 0.0, Optional ByVal C As Double = 0.0, Optional ByVal D As Double = 0.0) As Double
		' A·T^B divided by 1 + C/T + D/T²; with C and D at 0 it reduces to a power law.
		eq102 = A * T ^ B / (1 + C / T + D / (T ^ 2))
	End Function
	'Generic function 103 - Used in fitting vicosity of pure liquids
	Public Function eq103(ByVal T As Double, ByVal A As Double, Optional ByVal B As Double = 0.0, Optional ByVal C As Double = 0.0, Optional ByVal D As Double = 0.0) As Double
		eq103 = A + B * Math.Exp(-C / (T ^ D))
	End Function
	'Generic function 104 - Used in fitting dielectric constant
	Public Function eq104(ByVal T As Double, ByVal A As Double, Optional ByVal B As Double = 0.0, Optional ByVal C As Double = 0.0, Optional ByVal D As Double = 0.0, Optional ByVal E As Double = 0.0) As Double
		eq104 = A + B / T + C / (T ^ 3) + D / (T ^ 8) + E / (T ^ 9)
	End Function
	'Generic function 105 - Modified Rackett equation - Used in fitting saturated liquid volume
	Public Function eq105(ByVal T As Double, ByVal A As Double, Optional ByVal B As Double = 0.0, Optional ByVal C As Double = 0.0, Optional ByVal D As Double = 0.0) As Double
		' Clamping T at C keeps 1 − T/C non-negative, since a negative base to the fractional
		' power D would give NaN.
		If T > C Then T = C
		eq105 = A / (B ^ (1 + (1 - T / C) ^ D))
	End Function
	'Generic function 106 - Watson Equation - Used for calculating heat of vaporization
	Public Function eq106(ByVal T As Double, ByVal A As Double, Optional ByVal B As Double = 0.0, Optional ByVal C As Double = 0.0, Optional ByVal D As Double = 0.0, Optional ByVal E As Double = 0.0) As Double
		' Called with reduced temperature; the exponent is a cubic in that same reduced value.
		eq106 = A * (1 - T) ^ (B + C * T + D * T ^ 2 + E * T ^ 3)
	End Function
	'Generic function 107 - Aly-Lee Equation - Used for calculating heat capacity of an ideal gas
	Public Function eq107(ByVal T As Double, ByVal A As Double, Optional ByVal B As Double = 0.0, Optional ByVal C As Double = 0.0, Optional ByVal D As Double = 0.0, Optional ByVal E As Double = 0.0) As Double
		' Aly-Lee form with sinh and cosh terms in C/T and E/T; T = 0 divides by zero.
		eq107 = A + B * (C / T / Math.Sinh(C / T)) ^ 2 + D * (E / T / Math.Cosh(E / T)) ^ 2
	End Function
	'Generic function 114 - Used for calculating liquid heat capacity
	Public Function eq114(ByVal T As Double, ByVal A As Double, Optional ByVal B As Double = 0.0, Optional ByVal C As Double = 0.0, Optional ByVal D As Double = 0.0) As Double
		' Polynomial with a 1/T term; in this class only the propane and n-heptane liquid heat
		' capacities use it.
		eq114 = A ^ 2 / T + B - 2 * A * C * T - A * D * T ^ 2 - C ^ 2 * T ^ 3 / 3 - C * D * T ^ 4 / 2 - D ^ 2 * T ^ 5 / 5
	End Function
	#End Region
End Class
