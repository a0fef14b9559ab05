' Computes solids transport in oil-water-solid pipe flow on top of the oil-water model.
' calculating reads the case parameters, stores the flow pattern and, depending on the flow model
' setting, phase-wetting results and the calcSolDep outcome, which setSolDepStatus turns into
' labels. calcSolDep must call decideCarrierFluid first, because that call fills the carrierfluid,
' waterholdup and Dhs fields that calcSolDep then reads. The water layer thickness comes from a
' Solver that calls back getFunctionValue, which runs llMomentum2 and returns funcF. getPlotSeries
' sweeps a solids concentration by mixture velocity grid through calcSolDep or calcSolDepRange and
' groups the points into colored series, one set per velocity row.
Option Explicit On
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.util.plot
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports System.Math

''' <summary>
''' The model to calculate the oil-water solid flow.
''' </summary>
''' <remarks>
''' DO NOT MODIFY THIS CLASS FILE WITHOUT SERIOUS CONSIDERATION.
''' </remarks>
Public Class OilWaterSolidWWPRCI
	Inherits OilWaterWWPRCI
	Implements Solvable
	''' <summary>
	''' Fraction of the pipe cross-section held by the water layer. It is set only when
	''' decideCarrierFluid picks water as the carrier, and calcSolDep reads it in that case.
	''' </summary>
	Private waterholdup As Double
	''' <summary>
	''' Set on every decideCarrierFluid call to "water" or "oil-water mix" and read by calcSolDep
	''' right after.
	''' </summary>
	Private carrierfluid As String
	''' <summary>
	''' Copy of the section diameter, stored at the end of decideCarrierFluid and used by calcSolDep
	''' as the length scale h.
	''' </summary>
	Private Dhs As Double
	''' <summary>
	''' Hydraulic diameter of the water layer, computed by llMomentum2 and capped at the pipe
	''' diameter.
	''' </summary>
	Private DW As Double

	Private _currentFlowMap As String
	Public Property CurrentFlowMap As String
		Get
			CurrentFlowMap = _currentFlowMap
		End Get
		Set
			_currentFlowMap = Value
		End Set
	End Property

	''' <summary>
	''' Binds the model to a case and sets the model name.
	''' </summary>
	Public Sub New(ByVal c As AbstractCase)
		MyBase.New(c)
		mModelName = NameList.MODEL_NAME_OIL_WATER_SOLID_WW_TALVAVIK
	End Sub
	''' <summary>
	''' Parameterless form used by newClone, which attaches the case afterwards through
	''' setCorrosionCase.
	''' </summary>
	Public Sub New()
		mModelName = NameList.MODEL_NAME_OIL_WATER_SOLID_WW_TALVAVIK
	End Sub

	''' <summary>
	''' Builds the flow map by classifying every grid point (x = solids concentration fraction, y =
	''' mixture velocity) and returns one series per class per velocity row, plus an optional
	''' control point.
	''' </summary>
	Public Overrides Function getPlotSeries() As ArrayList

		Dim NofX As Integer
		Dim NofY As Integer
		' Resolution setting 0 gives 100x100 points, 2 gives 400x300, and any other value gives
		' 200x150.
		Select Case CType(DataController.getSettingValueByName("Flow Map Resolution"), Integer)
			Case 0
				NofX = 100
				NofY = 100
			Case 2
				NofX = 400
				NofY = 300
			Case Else
				NofX = 200
				NofY = 150
		End Select

		' When a range parameter is named, each grid point is evaluated at that parameter's upper
		' and lower bounds instead of at its single value.
		Dim ParameterOfRange As String = Me.getParameter("Range Parameter").getStringValue
		Dim UpperBound As Double = Me.getParameter("Upper Bound").getDoubleValue
		Dim LowerBound As Double = Me.getParameter("Lower Bound").getDoubleValue

		Dim x As Integer
		Dim y As Integer
		Dim pm As Double
		Dim xm, ym As Double

		Dim XLowerBound As Double = Me.getParameter("X Lower Bound").getDoubleValue
		Dim XUpperBound As Double = Me.getParameter("X Upper Bound").getDoubleValue
		Dim YLowerBound As Double = Me.getParameter("Y Lower Bound").getDoubleValue
		Dim YUpperBound As Double = Me.getParameter("Y Upper Bound").getDoubleValue

		' A Y lower bound of 0.1 or less is snapped to 0, so the velocity axis starts at zero.
		If YLowerBound <= 0.1 Then
			YLowerBound = 0
		End If

		Dim rhos As Double = Me.getParameter(NameList.SOLIDS_DENSITY).getDoubleValue
		Dim ds As Double = Me.getParameter(NameList.SOLIDS_SIZE).getDoubleValue
		' Degrees to radians, e.g. 30 becomes 0.5236.
		Dim Beta As Double = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue * PI / 180.0
		Dim pipetype As String = Me.getParameter(NameList.PIPE_TYPE).getStringValue
		Dim rhoo As Double = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
		Dim rhow As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
		Dim muo As Double = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
		Dim muw As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
		Dim Ews As Double = Me.getParameter(NameList.WATER_CUT).getDoubleValue
		Dim IP As Double = Me.getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue

		'some variable
		Dim listOffSeries As New ArrayList
		Dim xDep As New ArrayList
		Dim xEnt As New ArrayList
		Dim xMixture As New ArrayList


		For y = 0 To NofY - 1 'create a lists of point and put them into different series by y (velocity)
			xDep = New ArrayList
			xEnt = New ArrayList
			xMixture = New ArrayList

			' Linear interpolation over the rows. For example, bounds 0 to 3 with 150 rows give a
			' step of 3/149 ≈ 0.0201 m/s, and row 149 lands exactly on 3.
			ym = YLowerBound + (YUpperBound - YLowerBound) / (NofY - 1) * y
			For x = 0 To NofX - 1
				xm = XLowerBound + (XUpperBound - XLowerBound) / (NofX - 1) * x

				Dim solDep As Object

				' Builds parallel upper and lower lists in the argument order of calcSolDep,
				' without pipe type and bend angle. calcSolDepRange reads them by index 0 to 10,
				' so this order must not change, and the name list itself is not read there. Only
				' solids density, solids size, oil density, water density, oil viscosity and water
				' cut can be ranged; the other entries always carry their fixed value.
				If ParameterOfRange.Length > 0 Then
					Dim namearray As New List(Of String)
					Dim uarray As New List(Of Double)
					Dim larray As New List(Of Double)

					namearray.Add("rhos")
					If ParameterOfRange = NameList.SOLIDS_DENSITY Then
						uarray.Add(UpperBound)
						larray.Add(LowerBound)
					Else
						uarray.Add(rhos)
						larray.Add(rhos)
					End If
					namearray.Add("Ess")
					uarray.Add(xm)
					larray.Add(xm)
					namearray.Add("ds")
					If ParameterOfRange = NameList.SOLIDS_SIZE Then
						uarray.Add(UpperBound)
						larray.Add(LowerBound)
					Else
						uarray.Add(ds)
						larray.Add(ds)
					End If
					namearray.Add("Beta")
					uarray.Add(Beta)
					larray.Add(Beta)
					namearray.Add("rhoo")
					If ParameterOfRange = NameList.OIL_DENSITY Then
						uarray.Add(UpperBound)
						larray.Add(LowerBound)
					Else
						uarray.Add(rhoo)
						larray.Add(rhoo)
					End If
					namearray.Add("rhow")
					If ParameterOfRange = NameList.WATER_DENSITY Then
						uarray.Add(UpperBound)
						larray.Add(LowerBound)
					Else
						uarray.Add(rhow)
						larray.Add(rhow)
					End If
					namearray.Add("muo")
					If ParameterOfRange = NameList.OIL_VISCOSITY Then
						uarray.Add(UpperBound)
						larray.Add(LowerBound)
					Else
						uarray.Add(muo)
						larray.Add(muo)
					End If
					namearray.Add("muw")
					uarray.Add(muw)
					larray.Add(muw)
					namearray.Add("Ews")
					If ParameterOfRange = NameList.WATER_CUT Then
						uarray.Add(UpperBound)
						larray.Add(LowerBound)
					Else
						uarray.Add(Ews)
						larray.Add(Ews)
					End If
					namearray.Add("IP")
					uarray.Add(IP)
					larray.Add(IP)
					namearray.Add("Um")
					uarray.Add(ym)
					larray.Add(ym)

					' A point whose bounds disagree comes back as class 2.
					solDep = calcSolDepRange(namearray, uarray, larray)
				Else
					' Bend angle 0 keeps the over-bend correction from changing the result.
					solDep = calcSolDep(rhos, xm, ds, Beta, pipetype, rhoo, rhow, muo, muw, Ews, IP, ym, 0)
				End If

				' Recomputes xm and scales it to percent to match the X axis label, e.g. 0.02
				' becomes 2.
				pm = XLowerBound + x * (XUpperBound - XLowerBound) / (NofX - 1)
				pm = pm * 100


				' The first element picks the list: 0, 1 or 2. The value 10 from calcSolDepRange
				' falls to Case Else and is only traced.
				Select Case solDep(0)
					Case 0
						xDep.Add(New Point2D(pm, YLowerBound + y * (YUpperBound - YLowerBound) / (NofY - 1)))
					Case 1
						xEnt.Add(New Point2D(pm, YLowerBound + y * (YUpperBound - YLowerBound) / (NofY - 1)))
					Case 2
						xMixture.Add(New Point2D(pm, YLowerBound + y * (YUpperBound - YLowerBound) / (NofY - 1)))
					Case Else
						Trace.WriteLine("Not a valid value", TraceEventType.Warning.ToString)
				End Select
			Next

			'create series with proper color
			If xDep.Count > 0 Then
				' The row index is appended to the name so that each row's series is distinct.
				' Empty lists produce no series.
				Dim s As New Series(xDep, NameList.SOLIDS_DEPOSITION + y.ToString)
				s.LineColor = System.Drawing.Color.Crimson
				listOffSeries.Add(s)
			End If

			If xEnt.Count > 0 Then
				Dim s As New Series(xEnt, NameList.SOLIDS_ENTRAINMENT + y.ToString)
				s.LineColor = System.Drawing.Color.YellowGreen
				listOffSeries.Add(s)
			End If

			If xMixture.Count > 0 Then
				Dim s As New Series(xMixture, NameList.SOLIDS_MIXTURE + y.ToString)
				s.LineColor = System.Drawing.Color.MediumPurple
				listOffSeries.Add(s)
			End If
		Next

		' The case's current operating point is added as a marker only when it lies inside both
		' axis ranges, with the concentration compared in percent.
		Dim tempusL As Double = Me.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue
		Dim tempsca As Double = Me.getParameter(NameList.SOLIDS_CONCENTRATION).getDoubleValue * 100.0

		If tempusL >= YLowerBound AndAlso tempusL <= YUpperBound _
			AndAlso tempsca >= XLowerBound * 100.0 AndAlso tempsca <= XUpperBound * 100.0 Then
			Dim pos As New ArrayList
			pos.Add(New Point2D(tempsca, tempusL))
			Dim ps As New Series(pos, NameList.CONTROL_POINT)
			ps.LineColor = System.Drawing.Color.DarkSlateGray
			listOffSeries.Add(ps)
		End If

		'Return listOffSeries
		Return listOffSeries

	End Function

	''' <summary>
	''' set the values of minsolDep and maxsolDep
	''' </summary>
	''' <remarks></remarks>
	Function calcSolDepRange(ByVal params As List(Of String), ByVal u As List(Of Double), ByVal l As List(Of Double)) As Integer()

		' Runs calcSolDep once with every upper value and once with every lower value, using the
		' stored pipe type and no bend angle, and keeps element 0 of each. If both are 0 the
		' result is {0,0}; both 1 gives {1,0}; one 0 and one 1 gives {2,0}; anything else gives
		' {10,0}. For example, a density range where the upper value yields 1 and the lower yields
		' 0 is plotted as a mixture point.
		Dim minsolDep, maxsolDep As Double

		minsolDep = calcSolDep(u(0), u(1), u(2), u(3), Me.getParameter(NameList.PIPE_TYPE).getStringValue _
				, u(4), u(5), u(6), u(7), u(8), u(9), u(10), 0.0)(0)
		maxsolDep = calcSolDep(l(0), l(1), l(2), l(3), Me.getParameter(NameList.PIPE_TYPE).getStringValue _
				, l(4), l(5), l(6), l(7), l(8), l(9), l(10), 0.0)(0)


		'Compare maxsolDep and minsolDep to determine the range
		If (minsolDep = 0.0 And maxsolDep = 0.0) Then
			' A two-element array that defaults to zeros.
			Return New Integer(1) {}
		ElseIf (minsolDep = 1.0 And maxsolDep = 1.0) Then
			Return New Integer(1) {1, 0}
		ElseIf ((minsolDep = 0.0 And maxsolDep = 1.0) Or (minsolDep = 1.0 And maxsolDep = 0.0)) Then
			Return New Integer(1) {2, 0}
		Else
			Return New Integer(1) {10, 0}
		End If

	End Function

	''' <summary>
	'''	Retrieves the name of the flow map name.
	'''	</summary>
	'''	<returns>the name of the flow map name</returns>
	Public Overrides Function getPlotName() As String
		' The plot title names the map and its two axes.
		Return NameList.SOLID_TRANSPORT_MAP & " (" & NameList.MIXTURE_VELOCITY & " vs. " & NameList.SOLIDS_CONCENTRATION & ")"
	End Function

	Public Overrides Function getPlotXAxisName() As String
		' X axis label shown in percent; the model itself keeps the concentration as a fraction.
		Return Me.getParameter(NameList.SOLIDS_CONCENTRATION).toCommentsString(Unit.PERCENTAGE)
	End Function

	Public Overrides Function getPlotYAxisName() As String
		Return Me.getParameter(NameList.MIXTURE_VELOCITY).toCommentsString(Unit.METER_PER_SECOND)
	End Function

	Public Overrides Function getPlotXAxisParam() As AbstractParameter
		Return Me.getParameter(NameList.SOLIDS_CONCENTRATION)
	End Function

	Public Overrides Function getPlotYAxisParam() As AbstractParameter
		Return Me.getParameter(NameList.MIXTURE_VELOCITY)
	End Function

	''' <summary>
	''' With input type 1, the superficial velocities are derived from mixture velocity and water
	''' cut (Um 2, cut 0.3 gives water 0.6 and oil 1.4). With type 0, the reverse runs: 0.6 and 1.4
	''' give a cut of 0.3 and Um 2.0. Other values change nothing.
	''' </summary>
	Private Sub syncVelocityRelateParameters()
		Dim VelInputMethod As Integer = Me.getParameter(NameList.VELOCITY_INPUT_TYPE). _
		  getIntegerValue
		Select Case VelInputMethod
			Case 1
				Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue( _
				  Me.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue * _
				  Me.getParameter(NameList.WATER_CUT).getDoubleValue)
				Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue( _
				 Me.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue * _
				 (1 - Me.getParameter(NameList.WATER_CUT).getDoubleValue))
			Case 0
				Me.getParameter(NameList.WATER_CUT).setValue( _
				Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue / _
				 (Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue + _
				   Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue))
				Me.getParameter(NameList.MIXTURE_VELOCITY).setValue( _
				  Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue + _
				   Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue)
		End Select
	End Sub

	''' <summary>
	''' Order matters: the inversion point is resolved before IP is read, and the flow pattern is
	''' stored before calcSolDep, which reuses the stored label instead of its own Froude test.
	''' </summary>
	Public Overrides Sub calculating()

		Dim rhos As Double
		Dim ds As Double
		Dim pipetype As String
		Dim Beta As Double
		Dim rhoo, rhow, Ews, Um, muo, muw, sigmaow, Dh As Double
		Dim solDep() As Integer
		Dim rhom, mum As Double
		Dim IP, k As Double

		' Just some fluid properties
		checkOilWaterDensity()

		' Start marker in the trace output.
		Trace.WriteLine("Calculation of oil-water flow started.", _
					TraceEventType.Start.ToString)

		' Input type 1 replaces the stored inversion point with a computed one, before it is read
		' below.
		Dim iptype As Integer = Me.getParameter("Inversion Point Input").getIntegerValue
		If iptype = 1 Then
			Me.getParameter(NameList.OIL_WATER_INVERSION_POINT).setValue(calcPhaseInversion)
		End If

		IP = Me.getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue
		rhoo = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
		muo = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
		rhow = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
		muw = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
		sigmaow = Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
		Dim wettability As Integer = Me.getParameter("Internal Pipe Wettability").getIntegerValue
		Dh = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
		' Inclination converted from degrees to radians.
		Beta = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue * PI / 180.0
		k = Me.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue
		Um = Me.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue
		Ews = Me.getParameter(NameList.WATER_CUT).getDoubleValue
		Dim FlowModel As String = Me.getParameter(NameList.TALVAVIK_FLOW_MODEL).getStringValue

		'find flow pattern
		Dim FlowMap As Integer = CType(calcFlowPattern(Um, Ews, IP, rhoo, muo, rhow, muw, sigmaow, Dh, k, Beta, wettability), Integer)
		Me.getParameter(NameList.FLOW_PATTERN).setValue(getFlowPatternLabel(FlowMap))

		Dim flowmapResult As String = Me.getParameter(NameList.FLOW_PATTERN).getStringValue
		' Element 0 of the returned array is the water layer velocity and element 1 is the wall
		' shear stress in the water layer.
		Dim calcFlowChar As Double() = calcFlowCharfromFlowPattern(flowmapResult)
		Me.getParameter(NameList.WATER_LAYER_VELOCITY).setValue(calcFlowChar(0))
		Me.getParameter(NameList.WSS_IN_WATER_LAYER).setValue(calcFlowChar(1))

		' The flow model string picks the blocks; "Phase Wetting and Solids Deposition" runs both.
		If FlowModel = "Phase Wetting" Or FlowModel = "Phase Wetting and Solids Deposition" Then
			Dim InfoArray As Integer() = calcPhaseWetting(Um, Ews, IP, rhoo, muo, rhow, muw, sigmaow, Dh, k, Beta, wettability)
			setPhaseWettingAndMechanism(InfoArray) 'postprocess of set status

			'calculate the Re and Fr number
			rhom = rhoo * (1 - Ews) + rhow * Ews
			mum = calcMixViscosity(Ews, muo)
			Dim Remix As Double = Um * Dh * rhom / mum
			Me.getParameter(NameList.OIL_WATER_REYNOLDS_NUMBER).setValue(Remix)
			' Densimetric Froude number. For example, oil 800, water 1000, Dh 0.1 and Um 1 give
			' sqrt(4/9.81/0.1) ≈ 2.02.
			Dim Fr As Double = Sqrt(rhoo / Abs(rhow - rhoo) / GRAVACCELERATION / Dh) * Um
			Me.getParameter(NameList.OIL_WATER_FROUDE_NUMBER).setValue(Fr)

			'calculation
			Dim Et0 As Double = calcMeanEnergyDis(Um, Ews, rhoo, muo, rhow, Dh, k)
			' Mean energy dissipation feeds the maximum droplet size correlation.
			Dim dmax As Double = calcMaxDropSize(sigmaow, rhoo, muo, rhow, muw, Et0, Ews)

			'calcaulate the water concentration and critical water-wetting velocity
			Dim WaterConcBot As Double
			Dim WW As String = Me.getParameter(NameList.WETTING_PHASE).getStringValue
			' The bottom water concentration is computed only for oil wetting; any other wetting
			' phase stores 1.0.
			If (WW = NameList.PHASE_WETTING_OILWETTING) Then
				WaterConcBot = calcWaterConcSingle(Um, Ews, rhoo, muo, rhow, muw, sigmaow, Beta, Dh, k)
			Else
				WaterConcBot = 1.0
			End If
			Me.getParameter(NameList.WATER_CONCENTRATION_BOTTOM).setValue(WaterConcBot)

			'calculate the critical water-wetting velocity
			Dim calcCritWW As Double = calcCritWWVel(Ews, IP, rhoo, muo, rhow, muw, sigmaow, Dh, k, Beta, wettability)
			' Ratio of the actual to the critical velocity, e.g. Um 1.5 against a critical 1.0
			' gives 1.5.
			Me.getParameter(NameList.CRITICAL_VELOCITY_RATIO_WATERWETTING).setValue(Um / calcCritWW)
			Me.getParameter(NameList.CRITICAL_MIXTURE_VELOCITY).setValue(calcCritWW)
		End If

		If FlowModel = "Solids Deposition" Or FlowModel = "Phase Wetting and Solids Deposition" Then
			' Solids concentration is a fraction here.
			Dim ca As Double = Me.getParameter(NameList.SOLIDS_CONCENTRATION).getDoubleValue
			rhos = Me.getParameter(NameList.SOLIDS_DENSITY).getDoubleValue
			ds = Me.getParameter(NameList.SOLIDS_SIZE).getDoubleValue
			pipetype = Me.getParameter(NameList.PIPE_TYPE).getStringValue
			' Bend angle in radians; it only matters for the "Over Bend Section" pipe type.
			Dim BetaRel As Double = Me.getParameter(NameList.BEND_ANGLE).getDoubleValue * PI / 180.0
			' calcSolDep returns four values (flag, carrier flag, velocity ratio, critical
			' velocity); only the first two are kept as integers here, and the ratio is stored
			' separately.
			ReDim solDep(1)
			Dim tmp() As Double = calcSolDep(rhos, ca, ds, Beta, pipetype, rhoo, rhow, muo, muw, Ews, IP, Um, BetaRel)
			solDep(0) = CInt(tmp(0))
			solDep(1) = CInt(tmp(1))
			'calculate sol dep related parameter
			Me.getParameter(NameList.CRITICAL_VELOCITY_RATIO_SOLIDS).setValue(tmp(2))

			'postprocess the solids deposition and carrier fluid
			setSolDepStatus(solDep)
		End If
		' Hook run after all results are set.
		afterCalculation()

		' The completion message is traced under both the stop and information categories.
		Dim s As String = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, Me.DisplayName)
		Trace.WriteLine(s, TraceEventType.Stop.ToString)
		Trace.WriteLine(s, TraceEventType.Information.ToString)
	End Sub

	''' <summary>
	''' Returns the larger of two estimates. Urms uses the inclination factor sin β + 0.6 cos β,
	''' floored at 1e-6. vcri is a concentration-dependent correlation with fixed Cd 1 and epsilon
	''' 0.95.
	''' </summary>
	Public Function calcCritSolDepVel(ByVal rhos As Double, _
									  ByVal RelEss As Double, _
									  ByVal ds As Double, _
									  ByVal rhocar As Double, _
									  ByVal mucar As Double, _
									  ByVal Dh As Double, _
									  ByVal Beta As Double, _
									  ByVal pipetype As String, _
									  ByVal BetaRel As Double)

		Dim vcri As Double
		Dim epsilon As Double = 0.95
		Dim Cd As Double = 1
		Dim G As Double = GRAVACCELERATION
		'finding the critical velocity
		Dim Urms As Double
		Dim vmin As Double
		Dim FF As Double = 0.6

		Urms = 1.786 * ((G * (rhos - rhocar) * ds * _
			Max(0.000001, (Sin(Beta) + FF * _
			Cos(Beta)))) ^ 0.555) * Dh ^ 0.111 / (mucar ^ 0.111) / (rhocar ^ 0.444)

		' When the Urms Reynolds number is laminar (below 2100), a laminar stress estimate
		' replaces it. If that estimate would itself reach 2100, Urms becomes the velocity for Re
		' exactly 2100; for example, mucar 0.001, Dh 0.1 and rhocar 1000 give 0.021 m/s.
		If Urms * rhocar * Dh / mucar < 2100 Then
			Dim StressList As Double = 0.00817 * G * (rhos - rhocar) * ds * Max(0.000001, (Sin(Beta) + FF * Cos(Beta))) * Dh / mucar
			If StressList * rhocar * Dh / mucar >= 2100.0 Then
				Urms = 2100.0 * mucar / Dh / rhocar
			Else
				Urms = StressList
			End If
		End If

		' Particle size is clamped to 20 µm through 4 mm for the vcri correlation only; Urms above
		' used the unclamped size. The caller's value is unaffected because ds is passed ByVal.
		If ds < 0.00002 Then
			ds = 0.00002
		ElseIf ds > 0.004 Then
			ds = 0.004
		End If

		' The factors RelEss^0.1536 and (1 - RelEss)^0.3564 make vcri zero at concentration 0 or
		' 1, so the result then falls back to Urms.
		vcri = Cd * 1.85 * RelEss ^ 0.1536 * (1 - RelEss) ^ 0.3564 * _
		   (G * (rhos - rhocar)) ^ 0.545 * Dh ^ 0.468 * ds ^ 0.167 * _
			   epsilon ^ 0.3 / (mucar ^ 0.09 * rhocar ^ 0.455)

		'minimum velocity only apply to mix layer flows, just by assuming Beta given is 90 degree, get vertical velocity
		vmin = Max(0.000001, (Sin(Beta) + FF * Cos(Beta)) / FF) ^ 0.5

		' The larger estimate wins.
		vcri = Max(vcri, Urms)

		Return vcri
	End Function

	''' <summary>
	''' Twice the settling velocity from calcSettlingVel2, used for steep sections.
	''' </summary>
	Public Function calcCritSolVertVel(ByVal rhos As Double, _
									   ByVal ds As Double, _
									   ByVal rhocar As Double, ByVal mucar As Double)

		Dim vs As Double
		Dim vcri As Double
		Dim epsilon As Double = 2 '2 used to reduced the effect of particles

		vs = calcSettlingVel2(ds, rhocar, mucar, rhos, 1.0)
		vcri = epsilon * vs

		Return vcri
	End Function

	''' <summary>
	''' Only stratified flow can make water the carrier. That happens when the solved water layer
	''' height exceeds max(2 mm, 6 ds), so ds 0.5 mm gives a 3 mm threshold. The holdup is then the
	''' circular segment area over the pipe area.
	''' </summary>
	Public Sub decideCarrierFluid(ByVal flowpattern As String, _
										 ByVal Ess As Double, _
										 ByVal ds As Double, _
										 ByVal Um As Double, _
										 ByVal Ews As Double, _
										 ByVal rhow As Double, _
										 ByVal rhoo As Double, _
										 ByVal muo As Double, _
										 ByVal muw As Double)

		Dim hw, Area, waterArea As Double
		Dim tmp1 As Double
		Dim Dh As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue

		If flowpattern = "Stratified Flow" Then
			'get water layer thickness
			hw = calcWaterLayerThickness3(Um, Ews, rhow, rhoo, muo, muw)
			Dim Ebound As Double = 0.002 '2mm

			If hw > Max(Ebound, 6 * ds) Then
				carrierfluid = "water"
				' Acos gives the segment half angle θ, and tmp1/Dh recovers it. The segment area
				' is Dh²/4·(θ - cosθ·sinθ), so hw = Dh/2 gives θ = π/2 and a holdup of 0.5.
				tmp1 = Dh * Acos(1 - 2 * hw / Dh)
				Area = PI * Dh ^ 2 / 4
				waterArea = 1.0 / 4.0 * Dh ^ 2 * (tmp1 / Dh - Cos(tmp1 / Dh) * Sin(tmp1 / Dh))
				waterholdup = waterArea / Area
			Else
				carrierfluid = "oil-water mix"
			End If
		Else
			carrierfluid = "oil-water mix"
		End If
		' Stored on every path, because calcSolDep always reads it.
		Dhs = Dh
	End Sub

	''' <summary>
	''' Returns [0] a flag set to 1 when the critical velocity vs is below the compared velocity,
	''' [1] 1 for water and 0 for oil as the carrier, [2] the velocity ratio, and [3] vs.
	''' </summary>
	Private Function calcSolDep(ByVal rhos As Double, _
					   ByVal Ess As Double, _
					   ByVal ds As Double, _
					   ByVal Beta As Double, _
					   ByVal pipetype As String, _
					   ByVal rhoo As Double, _
					   ByVal rhow As Double, _
					   ByVal muo As Double, _
					   ByVal muw As Double, _
					   ByVal Ews As Double, _
				   ByVal IP As Double, _
				   ByVal Um As Double, _
				   ByVal BetaRel As Double) As Double()

		Dim solDep(3) As Double
		Dim Fl As Double
		Dim h As Double
		Dim flowpattern As String
		Dim vcri, rhoFw, Ved As Double

		'if calculation.. determine
		If Me.getParameter(NameList.FLOW_PATTERN).getStringValue = Nothing Then
			'decide flow pattern
			Dim G As Double = GRAVACCELERATION
			Dim Dh As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
			Dim Fr As Double = Sqrt(rhoo / ((rhow - rhoo) * G * Dh * Cos(Beta))) * Um
			Dim FrLim As Double = 1.25

			If Fr < FrLim And Abs(Beta) < PI / 4 Then
				flowpattern = "Stratified Flow"
			Else
				flowpattern = "Not Stratified Flow"
			End If
		Else
			flowpattern = Me.getParameter(NameList.FLOW_PATTERN).getStringValue
		End If

		'then, decide the carrier fluid
		decideCarrierFluid(flowpattern, Ess, ds, Um, Ews, rhow, rhoo, muo, muw)

		h = Dhs
		' With water as the carrier, the compared velocity is the actual water layer velocity,
		' e.g. cut 0.3, Um 1 and holdup 0.25 give 1.2 m/s.
		If carrierfluid = "water" Then
			solDep(1) = 1
			rhoFw = rhow
			Fl = muw
			Dim Uw As Double = Ews * Um
			Ved = Ess
			vcri = Uw / waterholdup
		Else
			' With a mixed carrier, the continuous phase follows the water cut against the
			' inversion point: below it, oil density and the oil-based mixture viscosity are used;
			' otherwise water's.
			If Ews < IP Then
				solDep(1) = 0
				rhoFw = rhoo
				Fl = calcMixViscosity(Ews, muo)
			Else
				solDep(1) = 1
				rhoFw = rhow
				Fl = calcMixViscosity(1 - Ews, muw)
			End If
			Ved = Ess
		End If

		Dim vsW As Double
		Dim vs As Double
		' The settling-based velocity always uses the continuous phase, whichever carrier was
		' chosen.
		If Ews < IP Then
			vsW = calcCritSolVertVel(rhos, ds, rhoo, calcMixViscosity(Ews, muo))
		Else
			vsW = calcCritSolVertVel(rhos, ds, rhow, calcMixViscosity(1 - Ews, muw))
		End If

		' Up to 85° the correlation path runs, followed by the bend correction, the laminar floor
		' and the inclination blend; steeper sections use the settling-based value alone.
		If Beta <= (PI * 85 / 180) Then
			vs = calcCritSolDepVel(rhos, Ved, ds, rhoFw, Fl, h, Beta, pipetype, BetaRel)
			Dim Cd As Double 'first deal with the abstract of kinds of bends
			If pipetype = "Over Bend Section" Then
				' For over bends, BetaC = 1 - (0.008 + 148.3/Re) times the bend angle in degrees,
				' floored at 1e-6, and Cd = 1/√BetaC. For example, Re 1e5 and a 10° bend give
				' BetaC 0.905 and Cd ≈ 1.051.
				Dim BetaC As Double = Max(0.000001, 1 - (0.008 + 148.3 / (rhoFw * vs * h / Fl)) * Abs(BetaRel) * 180 / PI)
				Cd = 1 / (BetaC ^ 0.5)
			Else
				Cd = 1.0
			End If
			vs *= Cd

			Dim Remix As Double = rhoFw * vs * h / Fl
			' Only for h above 0.2 m, a laminar Reynolds number lifts vs to the value giving Re
			' 2100.
			If Remix < 2100.0 And h > 0.2 Then
				vs = 2100.0 * Fl / rhoFw / h
			End If

			' Up to 45° vs is scaled by cos β. Beyond that it blends with the settling velocity,
			' e.g. at 60° it becomes 0.5·vs + 0.866·vsW.
			If Beta <= PI / 4 Then
				vs *= Cos(Beta)
			Else
				vs = vs * Cos(Beta) + vsW * Sin(Beta)
			End If
		Else
			vs = vsW
		End If

		'critical velocity ratio calculation
		If carrierfluid = "water" Then
			If vs < vcri Then
				solDep(0) = 1 'deposition
			Else
				solDep(0) = 0
			End If
			solDep(2) = vcri / vs
		Else
			If vs < Um Then
				solDep(0) = 1
			Else
				solDep(0) = 0
			End If
			solDep(2) = Um / vs
		End If

		solDep(3) = vs
		Return solDep
	End Function

	''' <summary>
	''' Flag 0 in element 0 stores the SOLIDS_DEPOSITION label and any other value stores
	''' SOLIDS_ENTRAINMENT; element 1 maps 0 to "Oil" and anything else to "Water".
	''' </summary>
	Private Sub setSolDepStatus(ByVal solDep() As Integer)
		If solDep(0) = 0 Then
			Me.getParameter(NameList.SOLIDS_TRANSPORT).setValue(NameList.SOLIDS_DEPOSITION)
		Else
			Me.getParameter(NameList.SOLIDS_TRANSPORT).setValue(NameList.SOLIDS_ENTRAINMENT)
		End If

		If solDep(1) = 0 Then
			Me.getParameter(NameList.SOLIDS_CARRIER_FLUID).setValue("Oil")
		Else
			Me.getParameter(NameList.SOLIDS_CARRIER_FLUID).setValue("Water")
		End If
	End Sub

	''' <summary>
	''' Solves for the water layer height between 1e-5 and 0.99999·Dh. The input key "solids" routes
	''' solver callbacks to llMomentum2, with xparam in the order getFunctionValue unpacks. Below
	''' the cutoff inclination one direct solve is made; otherwise a scan in steps of Dh/1000 finds
	''' the first bracketing interval, and the solve runs inside it.
	''' </summary>
	Function calcWaterLayerThickness3(ByVal Um As Double, ByVal Ews As Double, ByVal rhow As Double, _
									  ByVal rhoo As Double, ByVal muo As Double, ByVal muw As Double) As Double

		Dim s As New Solver(Me)

		Dim Dh As Double = CType(Me.getParamValue(NameList.SECTION_DIAMETER), Double)
		Dim Beta As Double = CType(Me.getParamValue(NameList.SECTION_INCLINATION) * PI / 180, Double)

		Dim h As Double
		Dim xparam(5) As Double
		xparam(0) = Um
		xparam(1) = Ews
		xparam(2) = rhow
		xparam(3) = rhoo
		xparam(4) = muo
		xparam(5) = muw

		If (Abs(Beta) >= 0.0 And Abs(Beta) < (FlowBoundary.cutoffInclination / 180 * PI)) Then

			s.lowbound = CType(0.00001, Object)
			s.upbound = CType(0.99999 * Dh, Object)

			h = s.getSingleSolution(xparam, "solids")

		Else

			s.NofMaxSolutions = CType(1, Object)
			s.RootFinderStepIncrement = Dh / (1000.0)

			s.lowbound = CType(0.00001, Object)
			s.upbound = CType(0.99999 * Dh, Object)

			s.findNumberofSolutions(xparam, "solids", "Nothing")

			s.lowbound = CType(s.LowIntervals(0), Object)
			s.upbound = CType(s.HighIntervals(0), Object)

			h = s.getSingleSolution(xparam)
		End If

		Return h


	End Function


	''' <summary>
	''' Computes the stratified two-layer momentum residual for height h. halfAngle is the water
	''' wetted perimeter Dh·θ, halfAngleb the oil perimeter, and wetCircLimit the interface chord
	''' Dh·sin θ.
	''' </summary>
	Protected Sub llMomentum2(ByVal h As Double, ByVal Um As Double, ByVal Ews As Double, ByVal rhow As Double, ByVal rhoo As Double, ByVal muo As Double, ByVal muw As Double)

		Dim Dh As Double = CType(Me.getParamValue(NameList.SECTION_DIAMETER), Double)
		Dim Beta As Double = CType(Me.getParamValue(NameList.SECTION_INCLINATION) * PI / 180, Double)

		Dim Uw As Double = Um * Ews
		Dim Uo As Double = Um - Uw

		Dim halfAngle1, vo, vw As Double
		Dim halfAngle As Double = Dh * Acos(1 - 2 * h / Dh)
		Dim halfAngleb As Double = PI * Dh - halfAngle
		Dim wetCircLimit As Double = Dh * Sin(halfAngle / Dh)

		Dim CrossArea As Double = PI * Dh ^ 2 / 4
		Dim waterArea As Double = 1.0 / 4.0 * Dh ^ 2 * (halfAngle / Dh - Cos(halfAngle / Dh) * Sin(halfAngle / Dh))
		Dim oilArea As Double = CrossArea - waterArea

		' In-situ velocities are the superficial velocities times the total area over the phase
		' area.
		vw = Uw * CrossArea / waterArea
		vo = Uo * CrossArea / oilArea

		' The interface is added to the hydraulic perimeter of the phase more than 10% faster.
		' Within 10%, neither phase gets it and the interfacial shear is zero.
		If vw > vo * 1.1 Then
			DW = 4 * waterArea / (halfAngle + wetCircLimit)
			halfAngle1 = 4 * oilArea / halfAngleb
		ElseIf vo > vw * 1.1 Then
			DW = 4 * waterArea / halfAngle
			halfAngle1 = 4 * oilArea / (halfAngleb + wetCircLimit)
		Else
			DW = 4 * waterArea / halfAngle
			halfAngle1 = 4 * oilArea / halfAngleb
		End If

		If DW > Dh Then
			DW = Dh
		End If

		If halfAngle1 > Dh Then
			halfAngle1 = Dh
		End If


		' Layer Reynolds numbers feed the friction factors; wall shear is ½·ρ·f·v².
		Dim Rew As Double = rhow * vw * DW / muw
		Dim ReO As Double = rhoo * vo * halfAngle1 / muo
		Dim CdfW, Cdf0, Cdw As Double
		Dim FI, TauO As Double
		CdfW = calcFrictionFactor(Rew)
		Cdf0 = calcFrictionFactor(ReO)
		TauW = 1 / 2 * rhow * CdfW * vw ^ 2
		TauO = 1 / 2 * rhoo * Cdf0 * vo ^ 2

		If vw > vo * 1.1 Then 'calculate CdW
			Cdw = CdfW
			' The interfacial shear uses the faster phase's density and friction factor; its sign
			' follows vo - vw and its size the squared velocity difference.
			FI = 1 / 2 * rhow * Cdw * (vo - vw) * Abs(vo - vw)
		ElseIf vo > vw * 1.1 Then
			Cdw = Cdf0
			FI = 1 / 2 * rhoo * Cdw * (vo - vw) * Abs(vo - vw)
		Else
			FI = 0.0
		End If

		' Gravity term from the density difference along the pipe axis.
		Dim dw_do As Double = (rhoo - rhow) * GRAVACCELERATION * Sin(Beta)
		Dim TauIFw As Double = -(TauW * halfAngle - FI * wetCircLimit) / waterArea
		Dim TauIFo As Double = -(rhow * GRAVACCELERATION * Sin(Beta))
		Dim TauIF As Double = TauIFw + TauIFo
		' Combined layer momentum balance with the pressure gradient eliminated; the solver seeks
		' the h at which it is zero.
		funcF = TauO * halfAngleb / oilArea + FI * wetCircLimit * (1 / oilArea + 1 / waterArea) - TauW * halfAngle / waterArea + dw_do
	End Sub


	''' <summary>
	''' The new instance is bound to parent when one is given, otherwise to this model's own case.
	''' </summary>
	Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel

		Dim m As New OilWaterSolidWWPRCI()
		If (parent Is Nothing) Then
			m.setCorrosionCase(getCorrosionCase)
		Else
			m.setCorrosionCase(parent)
		End If

		Return m
	End Function

	Public Overrides Function getDescId() As String
		Return NameList.OIL_WATER_FLOW_DESC_TALVAVIK
	End Function

	''' <summary>
	''' Solver callback. "solids" unpacks p in the order set by calcWaterLayerThickness3; other
	''' names use the inherited llMomentum. Either way, the value returned is the funcF that the
	''' called routine just set.
	''' </summary>
	Public Overrides Function getFunctionValue(ByVal result As Double, _
									 ByVal p() As Double, ByVal inputName As String) As Double Implements Solvable.getFunctionValue
		Dim h As Double = result
		If inputName = "solids" Then
			llMomentum2(h, p(0), p(1), p(2), p(3), p(4), p(5))
		Else
			llMomentum(h)
		End If
		Return funcF
	End Function
End Class
