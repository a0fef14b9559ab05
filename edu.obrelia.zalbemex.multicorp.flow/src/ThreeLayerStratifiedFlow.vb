' Solves a three-layer stratified pipe flow for two interface heights. It then exposes the
' resulting holdup, velocities, wall shear stress, hydraulic diameter and pressure gradient
' through the overridden getters. The constructor runs calculate, which drives
' calFlowCharacteristic: an outer march over the lower height with an inner bisection on the upper
' height. Each probe calls gowMomentum, which writes geometry, velocities, shear stresses and the
' residuals funcF and funcG into class fields, so those fields describe only the latest call. The
' best pair found is evaluated once more before its results are copied into the m_ fields.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.basemodel

<Serializable()> Public Class ThreeLayerStratifiedFlow
	Inherits FlowCharacteristics

#Region "Member variables"

	''' <summary>
	''' m_hL holds the lower height from the outer march and m_kL the upper height from bisection;
	''' only calFlowCharacteristic sets them.
	''' </summary>
	Private m_hL, m_kL, m_Rl, m_taul As Double

	Private m_Vl As Double
	Private m_Vg As Double
	Private m_Dhl As Double
	Private Dhl As Double

#End Region

	Dim m_DPtotal As Double
	Dim AO_min As Double

	''' <summary>
	''' Takes an upper height k and a lower height h measured from the pipe bottom; callers pass the
	''' bisection midpoint as k and the marching value as h. Results go to shared fields, not a
	''' return value.
	''' </summary>
	Private Sub gowMomentum(ByVal k As Double, ByVal h As Double)
		Dim SO, SW, SI, AT, AO, AW, co, cw, dw, fg, fo, fw As Double
		Dim tauo, tauI, Reg, Reo, Rew, divg, divo, divw As Double

		Dim D As Double
		Dim Inc As Double

		' D is read through the local getParamValue, which tries the liquid-liquid model first,
		' while Inc and fluid properties come straight from mFlowModel.
		D = Me.getParamValue(NameList.SECTION_DIAMETER)
		Inc = mFlowModel.getParamValue(NameList.SECTION_INCLINATION)
		Dim VsW As Double
		' Water superficial velocity m/s
		Dim VsO As Double
		' Oil superficial velocity m/s
		Dim VsG As Double
		' Gas superficial velocity m/s

		Dim RhoW As Double
		' Water density kg/m3
		Dim muW As Double
		' Water viscosity pa.s
		Dim RhoO As Double
		' Oil density kg/m3
		Dim muO As Double
		' Oil viscosity pa.s
		Dim RhoG As Double
		' Gas density kg/m3
		Dim muG As Double
		' Gas viscosity pa.s

		VsW = mFlowModel.getParamValue(NameList.SUPERFICIAL_WATER_VELOCITY)
		VsO = mFlowModel.getParamValue(NameList.SUPERFICIAL_OIL_VELOCITY)
		VsG = mFlowModel.getParamValue(NameList.SUPERFICIAL_GAS_VELOCITY)
		RhoW = mFlowModel.getParamValue(NameList.WATER_DENSITY)
		muW = mFlowModel.getParamValue(NameList.WATER_VISCOSITY)
		RhoO = mFlowModel.getParamValue(NameList.OIL_DENSITY)
		muO = mFlowModel.getParamValue(NameList.OIL_VISCOSITY)
		RhoG = mFlowModel.getParamValue(NameList.GAS_DENSITY)
		muG = mFlowModel.getParamValue(NameList.GAS_VISCOSITY)


		' Example D = 0.1, k = 0.05: acos(0) = π/2, so SG ≈ 0.157, SI1 = 0.1 and AG ≈ 0.00393,
		' half of AT ≈ 0.00785. SG is the arc above k and falls to 0 at k = D; SO is the arc below
		' h.
		SG = D * Math.Acos(2 * k / D - 1)
		SO = Math.PI * D - D * Math.Acos(2 * h / D - 1)
		SW = Math.PI * D - SG - SO
		SI1 = D * Math.Sin(SG / D)
		' sin(π − SO/D) equals sin(SO/D), so SI is the chord at height h, just as SI1 is the chord
		' at height k.
		SI = D * Math.Sin((Math.PI * D - SO) / D)
		AT = 0.25 * Math.PI * D ^ 2
		AG = 0.25 * D ^ 2 * (SG / D - Math.Cos(SG / D) * Math.Sin(SG / D))
		AO = 0.25 * D ^ 2 * (SO / D - Math.Cos(SO / D) * Math.Sin(SO / D))
		AW = AT - AG - AO
		RL = (AW + AO) / AT
		' Each superficial velocity is scaled by AT over the area paired with it here; a zero area
		' yields Infinity or NaN in Double arithmetic rather than an exception.
		UW = VsW * AT / AO
		UO = VsO * AT / AW
		UG = VsG * AT / AG
		Rew = RhoW * VsW * D / muW
		Reo = RhoO * VsO * D / muO
		Reg = RhoG * VsG * D / muG
		' Whether UO reaches UG decides which layer's hydraulic diameter includes each interface
		' chord.
		If (UO >= UG) Then
			cw = 4 * AO / (SO + SI)
			co = 4 * AW / (SW + SI1)
			dw = 4 * AG / SG
		Else
			cw = 4 * AO / SO
			co = 4 * AW / (SW + SI)
			dw = 4 * AG / (SG + SI1)
		End If


		divw = RhoW * UW * cw / muW
		divo = RhoO * UO * co / muO
		divg = RhoG * UG * dw / muG

		' The laminar switch tests the superficial Reynolds number, but the factor itself uses the
		' in-situ value divw, built from the hydraulic diameter.
		If Rew < 2000 Then
			fw = 16 / divw
		Else
			fw = MyBase.flowModel.calcFrictionFactor(divw)
		End If


		If Reo < 2000 Then
			fo = 16 / divo
		Else
			fo = MyBase.flowModel.calcFrictionFactor(divo)
		End If

		If Reg < 2000 Then
			fg = 16 / divg
		Else
			fg = MyBase.flowModel.calcFrictionFactor(divg)
		End If


		' Index 0 carries the gas wall factor and index 1 the constant 0.0142; getTaui1Stratified
		' chooses between them by flow pattern.
		Dim fIfI(1) As Double

		fIfI(0) = fg
		fIfI(1) = 0.0142

		TauW = fw * 0.5 * RhoW * UW ^ 2
		tauo = fo * 0.5 * RhoO * UO ^ 2
		tauG = fg * 0.5 * RhoG * UG ^ 2

		tauI1 = getTaui1Stratified(UG, UO, MyBase.flowModel.getFlowPattern(), fIfI, h, divg)

		' Writing (UO − UW)·|UO − UW| keeps the sign of the slip, so the stress reverses with the
		' relative velocity; the factor is floored at 0.0142.
		tauI = Math.Max(fo, 0.0142) * 0.5 * RhoO * (UO - UW) * Math.Abs(UO - UW)

		' Funcao F
		funcF = tauG * SG / AG - tauo * SW / AW + tauI1 * SI1 * (1 / AW + 1 / AG) _
					- tauI * SI / AW + (RhoG - RhoO) * GRAVACCELERATION * Math.Sin(Inc * Math.PI / 180)

		' Funcao G
		funcG = tauo * SW / AW - TauW * SO / AO + tauI * SI * (1 / AW + 1 / AO) _
					- tauI1 * SI1 / AW + (RhoO - RhoW) * GRAVACCELERATION * Math.Sin(Inc * Math.PI / 180)

		' Calculo diametro hidraulico do liquido
		Dhl = cw
	End Sub

	''' <summary>
	''' calculate runs inside the constructor, so every getter returns solved values right after
	''' construction.
	''' </summary>
	Public Sub New(ByVal flow As FlowModel, ByRef section As linetopography.PipeSection)
		MyBase.New(flow, section)
		calculate()
	End Sub

	Public Overrides Sub calculate()
		calFlowCharacteristic()
	End Sub

	Private Sub calFlowCharacteristic()
		Dim a, b As Double

		Dim k, v1, v2 As Double
		Dim tol As Double = 0.0002
		Dim eps As Double = 0.000001
		Dim iterf1, iterf2, iterf3 As Double
		Dim iterMax As Integer
		Dim MIterc As Integer()

		' MIterc is created once, outside the outer loop, so its shrinking carries over to later
		' outer steps.
		MIterc = New Integer() {10, 100, 1000, 10000}

		Dim j As Double
		Dim m As Double
		Dim k_B As Double
		Dim h_B As Double
		Dim Sol As Double
		Dim OBJ As Double
		Dim funcFa, funcFb, AO_B, hL_max As Double

		' Diametro da secao
		Dim D As Double = Me.getParamValue(NameList.SECTION_DIAMETER)

		' Flow inclination in angles
		Dim Inc As Double = mFlowModel.getParamValue(NameList.SECTION_INCLINATION)

		' tol is added before use, so the first pass uses k = 0.0008. v1 starts at 1e6, so any
		' converged residual replaces it.
		k = 0.0006
		v1 = 1 * 10 ^ 6
		v2 = 1000
		' initial value in case of calculation failure
		AO_min = 1 * 10 ^ 9
		' If no bisection converges, OBJ and Sol stay 0 and the final evaluation uses 0 for both
		' heights.
		OBJ = 0
		iterf2 = 0
		iterf3 = 0

		Do
			k = k + tol
			a = k
			b = D
			iterf1 = 1
			h_B = 0
			Dim converged As Boolean = False
			Do
				m = (b + a) / 2
				' Skipping the relative-change step when the midpoint is zero avoids dividing by
				' m.
				If ((b + a) / 2 = 0) Then
					GoTo 3
				End If
				' k_B is the percent change of the midpoint since the previous pass; h_B starts at
				' 0, so the first pass gives 100.
				k_B = Math.Abs((m - h_B) / m) * 100
3:					gowMomentum(m, k)
				' funcFa is funcF at the midpoint and funcFb at the lower end a. A sign change
				' keeps the root in [a, m]; otherwise the search moves to [m, b].
				funcFa = funcF
				' Funcao F
				gowMomentum(a, k)
				funcFb = funcF
				If ((funcFa * funcFb) < 0) Then
					b = m
				ElseIf ((funcFa * funcFb) > 0) Then
					a = m
				Else
					' An exact zero product forces convergence at this midpoint.
					k_B = 0
				End If
				If (k_B <= eps) Then
					converged = True
					Exit Do
				ElseIf (iterf1 > MIterc(0)) Then
					If (UBound(MIterc) = 1) Then
						converged = False
						Exit Do
					Else
						For iterMax = 0 To UBound(MIterc) - 1
							MIterc(iterMax) = MIterc(iterMax + 1)
						Next iterMax
						ReDim Preserve MIterc(UBound(MIterc) - 1)
					End If
				End If
				h_B = m
				iterf1 = iterf1 + 1
			Loop
			If converged Then
				j = m
				gowMomentum(j, k)
				' The Euclidean norm of both residuals ranks candidates; only the smallest so far
				' is kept, as OBJ (upper height) and Sol (lower height).
				AO_B = Math.Sqrt((funcF ^ 2 + funcG ^ 2))
				If (Math.Abs(AO_B) < Math.Abs(v1)) Then
					v1 = AO_B : iterf3 = funcF : iterf2 = funcG : OBJ = j : Sol = k
				End If
			End If
			' Inc is in degrees. Above 5 the march may reach the full diameter; otherwise it stops
			' at two thirds of it.
			If (Inc > 5) Then
				hL_max = D
			Else
				hL_max = D * 2 / 3
			End If
			' funcG comes from the last gowMomentum call: the midpoint evaluation when the
			' bisection converged, otherwise the call at the lower bound a.
			If (Math.Abs(funcG) < eps Or k >= hL_max) Then
				Exit Do
			End If
		Loop
		' Later probes overwrote the shared fields, so the best pair is re-evaluated before its
		' values are copied out.
		gowMomentum(OBJ, Sol)
		m_hL = Sol
		m_kL = OBJ
		m_Rl = RL
		m_Vl = UW
		m_Vg = UG
		m_taul = TauW
		m_Dhl = Dhl


		' Cálculo da perda de pressão por unidade de comprimento
		m_DPtotal = -(tauG * SG + tauI1 * SI1) / AG
	End Sub

	Public Overrides Function getLiquidLayerThickness() As Double
		Return m_hL
	End Function

	Public Overrides Function getWaterAndOilLayerThickness() As Double
		Return m_kL
	End Function

	Public Overrides Function heatLoss() As Double
		' A new heat-loss model is built on every call and reads this object's current results.
		Dim lossModel As HeatLossModel = New StratifiedSlugFlowHeatLossModel(Me, mPipeSection)
		Return lossModel.heatLoss()
	End Function

	Public Overrides Function getTotalPressureDrop() As Double
		Return m_DPtotal
	End Function

	Public Overrides Function getLiquidHoldUp() As Double
		Return m_Rl
	End Function

	Public Overrides Function getWallLiquidShearStress() As Double
		Return m_taul
	End Function

	Public Overrides Function getInSituLiquidVelocity() As Double
		Return m_Vl
	End Function

	Public Overrides Function getInSituGasVelocity() As Double
		Return m_Vg
	End Function

	Public Overrides Function getHydraulicLiqDiameter() As Double
		Return m_Dhl
	End Function

	''' <summary>
	''' Scratch fields written by gowMomentum and read after it; they hold only the latest call's
	''' values.
	''' </summary>
	Dim RL, tauG, SG, AG As Double
	Dim tauI1, SI1 As Double

#Region "friction factors"

	''' <summary>
	''' If BoundaryName matches none of the listed patterns, fi keeps its default 0 and the returned
	''' stress is 0.
	''' </summary>
	Public Function getTaui1Stratified(ByVal Vg As Double, ByVal Vl As Double, ByVal BoundaryName As String, ByVal fIfI As Double(), ByVal h As Double, ByVal Reg As Double) As Double

		Dim fi, DPHI As Double

		'Diametro
		Dim D As Double = Me.getParamValue(NameList.SECTION_DIAMETER)
		' Densidade do gás (kg/m3)
		Dim RhoG As Double = mFlowModel.getParamValue(NameList.GAS_DENSITY)

		'selecao do fator de atrito
		If BoundaryName = "T1" Or BoundaryName = "T3" Or BoundaryName = NameList.FLOW_PATTERN_STRATIFIED_WAVY Then
			' Liquido
			If D >= 0.1281938 Then
				' Pipes below the 0.1281938 diameter threshold use fIfI(1) instead of the
				' correlation.
				fi = fiST(Reg, "Baker88", h, Vl)
			Else
				fi = fIfI(1)
			End If
		ElseIf BoundaryName = "T2" Or BoundaryName = NameList.FLOW_PATTERN_STRATIFIED_SMOOTH Then
			fi = fIfI(0)
		End If

		' Signed form, as with the oil–water stress, so the stress follows the direction of Vg −
		' Vl.
		DPHI = 0.5 * fi * RhoG * (Vg - Vl) * Math.Abs(Vg - Vl)


		Return DPHI
	End Function


	''' <summary>
	''' Retorna o fator de atrito interfacial para escoamento estratificado
	''' </summary>
	''' <param name="Re">Numero de Reynolds</param>
	''' <param name="Kword">Nome da correlação</param>
	''' <param name="h">altura do liquido estratificado (m)</param>
	''' <param name="Vl">Velocidade do liquido estratificado (m/s)</param>
	''' <returns>Fator de atrito</returns>
	Public Function fiST(ByVal Re As Double, ByVal Kword As String, ByVal h As Double, ByVal Vl As Double) As Double
		Dim f, kp As Double

		Dim rhoL As Double = mFlowModel.getParamValue(NameList.WATER_DENSITY)
		Dim rhoG As Double = mFlowModel.getParamValue(NameList.GAS_DENSITY)
		Dim mu_w As Double = mFlowModel.getParamValue(NameList.WATER_VISCOSITY)

		Dim D As Double = Me.getParamValue(NameList.SECTION_DIAMETER)
		Dim sigma As Double = mFlowModel.getParamValue(NameList.GAS_LIQUID_SURFACE_TENSION)

		If Kword = "Baker88" Then
			' Comparing kp with 0.005 selects which of the two expressions gives f.
			kp = (rhoG / rhoL) * ((mu_w * Vl / sigma) ^ 2)
			If kp <= 0.005 Then
				f = 34 * sigma / (rhoG * (Vl ^ 2))
			Else
				f = 170 * sigma * (kp ^ 0.3) / (rhoG * (Vl ^ 2))
			End If

			' The clamps apply in order: a floor of 0.0003, then a cap of 0.25·sqrt(h/D). For
			' example, h/D = 0.04 caps f at 0.05, and a cap below the floor wins.
			If f <= 0.0003 Then
				f = 0.0003
			End If

			If f >= 0.25 * Math.Sqrt(h / D) Then
				f = 0.25 * Math.Sqrt(h / D)
			End If

			' The clamped f, divided by D and 3.7, sits in the roughness slot of an explicit
			' Colebrook-type expression. The result is divided by 4 to match the 16/Re scale of
			' the laminar factors; a non-positive log argument returns 0.0142.
			If (f / D / 3.7 - (4.518 / Re) * Math.Log10((f / D / 3.7) ^ 1.11 + 6.9 / Re)) > 0 Then
				' Calculo do fator de atrito modificado
				Return 1 / (4 * (-2 * Math.Log10(f / D / 3.7 - (4.518 / Re) * Math.Log10((f / D / 3.7) ^ 1.11 + 6.9 / Re))) ^ 2)
			Else
				Return 0.0142
			End If
		Else
			Return 0.0142
		End If
	End Function

	''' <summary>
	''' Looks in the liquid-liquid model first, then the gas-liquid model. CType throws if
	''' mFlowModel is not a ThreePhaseFlow, and a name found in neither raises a
	''' NullReferenceException on getDoubleValue.
	''' </summary>
	Public Function getParamValue(ByVal paraName As String) As Double
		Dim threePhaseModel As ThreePhaseFlow = CType(mFlowModel, ThreePhaseFlow)
		Dim aParameter As edu.obrelia.zalbemex.modeling.param.Parameter = threePhaseModel.getLiquidLiquidModel().getParameter(paraName)
		If aParameter Is Nothing Then
			aParameter = threePhaseModel.getGasLiquidModel().getParameter(paraName)
		End If
		Return aParameter.getDoubleValue()
	End Function

#End Region

	Public Overrides Function calcWettingFactor() As Double
		' Uses m_hL, the lower height. theta runs from 0 at hL = 0 to π at hL = D; for example, hL
		' = D/2 gives π/2.
		Dim theta As Double = Math.Acos(1 - 2 * Me.getLiquidLayerThickness() / mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue())
		Return theta
	End Function

	''' <summary>
	''' Residuals of the two momentum balances from the latest gowMomentum call;
	''' calFlowCharacteristic seeks heights where both vanish.
	''' </summary>
	Dim funcF, funcG As Double
	Dim UO, UG, UW As Double

	Dim TauW As Double

End Class
