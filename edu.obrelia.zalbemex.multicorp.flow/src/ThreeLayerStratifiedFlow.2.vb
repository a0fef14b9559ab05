' Solves three-layer stratified gas, oil and water flow in a circular pipe section for its two
' interface heights. gowMomentum turns a pair of heights into wall perimeters, chords, layer
' areas, in-situ velocities, friction factors and shear stresses. It leaves two momentum-balance
' residuals, funcF and funcG, in shared fields. calFlowCharacteristic scans the lower height
' upward and, for each value, bisects on the upper height using funcF, keeping the pair with the
' smallest residual norm. It then reruns gowMomentum at that pair so the fields the getters copy
' describe it; calculate must run before the getters return solved values.
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.basemodel

<Serializable()> Public Class ThreeLayerStratifiedFlow
    Inherits FlowCharacteristics

    'Args: h: cross section height, k:oil/gas height
    Private Sub gowMomentum(ByVal k As Double, ByVal h As Double)
        'Note: Dimension of h, SL, SG and Si are all meters
        Dim SL1, SL, SI, AO, APW, AL, Dhw, Dho, Dhg, tauO, tauOW, fiw, fio, fig, gravF, gravG, _
         ReLh, ReOh, ReGh, ReL, ReO As Double
        'get parameters by param keys
        Dim D As Double = getParamValue(NameList.SECTION_DIAMETER)
        ' Diameter comes through the three-phase lookup below, every other property straight from
        ' mFlowModel; ia is in degrees.
        Dim ia As Double = (mFlowModel.getParamValue(NameList.SECTION_INCLINATION))
        Dim VSW As Double = (mFlowModel.getParamValue(NameList.SUPERFICIAL_WATER_VELOCITY))
        Dim VSO As Double = (mFlowModel.getParamValue(NameList.SUPERFICIAL_OIL_VELOCITY))
        Dim VSG As Double = (mFlowModel.getParamValue(NameList.SUPERFICIAL_GAS_VELOCITY))
        Dim pw As Double = (mFlowModel.getParamValue(NameList.WATER_DENSITY))
        Dim muW As Double = (mFlowModel.getParamValue(NameList.WATER_VISCOSITY))
        Dim po As Double = (mFlowModel.getParamValue(NameList.OIL_DENSITY))
        Dim muO As Double = (mFlowModel.getParamValue(NameList.OIL_VISCOSITY))
        Dim pg As Double = (mFlowModel.getParamValue(NameList.GAS_DENSITY))
        Dim muG As Double = (mFlowModel.getParamValue(NameList.GAS_VISCOSITY))

        ' Wall perimeter above height k: k = D/2 gives D*acos(0) = pi*D/2, k = 0 gives the whole
        ' circumference and k = D gives zero.
        SG = D * Math.Acos(2 * k / D - 1)
        ' Wall perimeter below height h, so SL, the oil layer's wall, is whatever perimeter
        ' remains.
        SL1 = D * Math.PI - D * Math.Acos(2 * h / D - 1)

        SL = D * Math.PI - SG - SL1
        ' Chord lengths across the pipe at k (gas-oil interface) and at h (oil-water interface,
        ' since sin(pi - x) = sin x).
        SI1 = D * Math.Sin(SG / D)
        SI = D * Math.Sin((D * Math.PI - SL1) / D)

        AO = Math.PI / 4 * D ^ 2
        ' Segment areas use perimeter/D as the half-angle; for k = D/2, AG = 0.25*D^2*(pi/2 - 0),
        ' half the cross-section.
        AG = 0.25 * D ^ 2 * (SG / D - Math.Cos(SG / D) * Math.Sin(SG / D))
        AL = 0.25 * D ^ 2 * (SL1 / D - Math.Cos(SL1 / D) * Math.Sin(SL1 / D))
        ' The oil area is what the gas and water segments leave, and RL is the holdup of both
        ' liquids together.
        APW = AO - AG - AL
        RL = (APW + AL) / AO
        ' In-situ velocity is superficial velocity scaled by full area over layer area, so a layer
        ' of zero area gives an infinite velocity.
        UW = VSW * AO / AL
        UO = VSO * AO / APW
        UG = VSG * AO / AG
        ' Superficial Reynolds numbers only pick the laminar or turbulent branch; the
        ' hydraulic-diameter numbers feed the friction factors.
        ReL = pw * VSW * D / muW
        ReO = po * VSO * D / muO
        Dim ReG As Double = pg * VSG * D / muG
        ' Each interface chord joins the hydraulic diameter of the layer below it when oil is at
        ' least as fast as gas, otherwise of the layer above it.
        If UO >= UG Then
            Dhw = 4 * AL / (SL1 + SI)
            Dho = 4 * APW / (SL + SI1)
            Dhg = 4 * AG / (SG)
        Else
            Dhw = 4 * AL / (SL1)
            Dho = 4 * APW / (SL + SI)
            Dhg = 4 * AG / (SG + SI1)
        End If

        ReLh = pw * UW * Dhw / muW
        ReOh = po * UO * Dho / muO
        ReGh = pg * UG * Dhg / muG

        ' 16/Re is the laminar Fanning factor, evaluated with the hydraulic Reynolds number.
        If ReL < 2000.0# Then
            fiw = 16 / ReLh
        Else
            fiw = flowModel.calcFrictionFactor(ReLh)
        End If

        If ReO < 2000.0# Then
            fio = 16 / ReOh
        Else
            fio = flowModel.calcFrictionFactor(ReOh)
        End If

        If ReG < 2000.0# Then
            fig = 16 / ReGh
        Else
            fig = flowModel.calcFrictionFactor(ReGh)
        End If

        ' Index 0 carries the gas wall factor for smooth interfaces, index 1 the constant used for
        ' wavy interfaces in small pipes.
        Dim fIfI As Double() = {fig, 0.0142}

        TauW = fiw * 0.5 * pw * UW ^ 2
        tauO = fio * 0.5 * po * UO ^ 2
        tauG = fig * 0.5 * pg * UG ^ 2

        ' The interfacial stress is chosen by the flow pattern name, with the oil velocity as the
        ' liquid velocity.
        tauI1 = getTaui1Stratified(UG, UO, flowModel.getFlowPattern(), fIfI, h, ReGh)

        ' Signed by the oil-water slip, with the factor floored at 0.0142.
        tauOW = (Math.Max(fio, 0.0142)) * 0.5 * po * (UO - UW) * Math.Abs(UO - UW)
        ' Gravity acts through density differences across each interface, using the sine of the
        ' inclination in degrees.
        gravF = (pg - po) * GRAVACCELERATION * Math.Sin(ia * Math.PI / 180)
        gravG = (po - pw) * GRAVACCELERATION * Math.Sin(ia * Math.PI / 180)
        ' Each residual subtracts two adjacent layer balances divided by their areas, so the
        ' shared pressure gradient cancels; funcF covers gas and oil, funcG oil and water.
        funcF = tauG * SG / AG - tauO * SL / APW + tauI1 * SI1 * (1 / APW + 1 / AG) - tauOW * SI / APW + gravF
        funcG = tauO * SL / APW - TauW * SL1 / AL + tauOW * SI * (1 / APW + 1 / AL) - tauI1 * SI1 / APW + gravG
        Dhl = Dhw
    End Sub

    Public Overrides Sub calculate()
        calFlowCharacteristic()
    End Sub

    ''' <summary>
    ''' Outer scan over the lower height, inner bisection on the upper height; the best pair is kept
    ''' by residual norm.
    ''' </summary>
    Private Sub calFlowCharacteristic()
        Dim hOW As Double
        Dim hG As Double
        'note it is a reasonable assumption that the top gas phase is smooth

        Dim hStep As Double = 0.0002
        ' Serves both as the bisection tolerance on percent change and as the funcG stopping test.
        Dim resit As Double = 0.000001
        Dim count As Integer
        Dim hD As Double


        'Itterative solution method (applicable for all souders and methodologies that use the (Zuber & Findly 1965) equations)
        'Set inital Guess
        Dim MaxIterations() As Integer = {10, 100, 1000, 10000}
        Dim D As Double = getParamValue(NameList.SECTION_DIAMETER)
        Dim ia As Double = (mFlowModel.getParamValue(NameList.SECTION_INCLINATION))
        ' Incremented before first use, so the first height tried is 0.0008 m.
        Dim minhG As Double = 0.0006
        Dim FuncNorm As Double
        Dim BestNorm As Double = 1000000
        AO_min = 1000000000.0
        ' If no scan step converges, hI and hG stay 0 for the final evaluation.
        Dim hI As Double = 0.0

        Do
            minhG = minhG + hStep
            Dim hGL As Double = minhG 'initial guess for i1
            ' The upper height is bracketed between the current lower height and the full
            ' diameter.
            Dim hUL As Double = D 'initial guess for i2
            Dim iteration As Double = 1
            Dim Answ As Double = 0
            Dim converged As Boolean = False

            Dim newi3 As Double
            Dim ea As Double
            Dim g3L As Double
            Dim g3U As Double

            Do While (True)
                ' ea is the percent change of the midpoint; the first pass, with Answ = 0, gives
                ' 100.
                newi3 = (hUL + hGL) / 2 'update estimate of root
                If ((hUL + hGL) / 2) <> 0 Then
                    ea = Math.Abs((newi3 - Answ) / newi3) * 100
                End If

                gowMomentum(newi3, minhG) 'and solution to model equation
                g3U = (funcF)

                gowMomentum(hGL, minhG)
                g3L = (funcF) 'evaluate lower bound

                ' A sign change between lower bound and midpoint keeps the root in the lower half.
                If g3L * g3U < 0 Then
                        hUL = newi3
                ElseIf g3L * g3U > 0 Then
                        hGL = newi3
                Else
                    ' An exact zero ends the bisection as converged.
                    ea = 0
                End If

                If ea <= resit Then
                    converged = True
                    Exit Do
                End If

                ' Limits shift left as each is passed: {10,100,1000,10000} becomes {100,...} after
                ' 10, {1000,10000} after 100, and the loop quits unconverged past 1000.
                If iteration > MaxIterations(0) Then 'loop because we have not converged yet

                    If UBound(MaxIterations) <> 1 Then
                        For count = 0 To UBound(MaxIterations) - 1 Step 1
                            MaxIterations(count) = MaxIterations(count + 1)
                        Next

                        ReDim Preserve MaxIterations(UBound(MaxIterations) - 1)

                    Else
                        converged = False
                        Exit Do
                    End If
                End If

                Answ = newi3
                iteration = iteration + 1

            Loop

            If converged Then
                hD = newi3

                ' Re-evaluated at the root so funcF and funcG belong to it.
                gowMomentum(hD, minhG)

                'end of i1 loop
                'you have found a root
                FuncNorm = Math.Sqrt(funcF ^ 2 + funcG ^ 2)
                If (Math.Abs(FuncNorm) < Math.Abs(BestNorm)) Then
                    BestNorm = FuncNorm
                    hI = hD
                    hG = minhG
                End If
            End If

            ' The scan stops at the diameter when inclined over 5 degrees, otherwise at two thirds
            ' of it, or earlier once the last evaluated funcG is within resit.
            If ia > 5 Then
                hOW = D
            Else
                hOW = D * 2 / 3
            End If


        Loop Until (Math.Abs(funcG) < resit Or minhG >= hOW)

        ' Rerun at the best pair so every shared field read below matches it.
        gowMomentum(hI, hG)

        ' The liquid layer thickness is the scanned lower height; the upper height is reported as
        ' the water and oil thickness.
        m_hL = hG
        m_kL = hI
        m_Rl = RL
        m_Vl = UW
        m_Vg = UG
        m_taul = TauW
        m_Dhl = Dhl
        ' Pressure gradient from the gas layer: wall plus interfacial shear force per unit gas
        ' area.
        m_DPtotal = -(tauG * SG + tauI1 * SI1) / AG

    End Sub

    Public Overrides Function getLiquidLayerThickness() As Double
        Return m_hL
    End Function

    Public Overrides Function getWaterAndOilLayerThickness() As Double
        Return m_kL
    End Function

    Public Overrides Function heatLoss() As Double
        ' A new heat-loss model is built on this object and the pipe section for every call.
        Return New StratifiedSlugFlowHeatLossModel(Me, mPipeSection).heatLoss()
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
    ''' Interfacial shear from the flow pattern; any unmatched pattern leaves fi1 at 0, giving zero
    ''' stress.
    ''' </summary>
    Function getTaui1Stratified(ByVal Vg As Double, ByVal Vl As Double, ByVal BoundaryName As String, ByVal fIfI() As Double, ByVal h As Double, ByVal Reg As Double) As Double
        'dim vars
        Dim D As Double = getParamValue(NameList.SECTION_DIAMETER)
        Dim fi1 As Double
        Dim pg As Double
        'get parameters by param keys
        pg = (mFlowModel.getParamValue(NameList.GAS_DENSITY))

        If BoundaryName = "T1" Or BoundaryName = "T3" Or BoundaryName = NameList.FLOW_PATTERN_STRATIFIED_WAVY Then
            ' Pipes at least this wide use the roughness-based factor for wavy patterns; smaller
            ' ones use the constant in fIfI(1).
            If D >= 0.1281938 Then
                fi1 = fiST(Reg, "Baker88", h, Vl)
            Else
                fi1 = fIfI(1)
            End If
        ElseIf BoundaryName = "T2" Or BoundaryName = NameList.FLOW_PATTERN_STRATIFIED_SMOOTH Then
            fi1 = fIfI(0)
        End If

        Return 0.5 * fi1 * pg * (Vg - Vl) * Math.Abs(Vg - Vl)
    End Function

    ''' <summary>
    ''' Only "Baker88" computes a factor from interface roughness; any other keyword returns 0.0142.
    ''' </summary>
    Function fiST(ByVal Re As Double, ByVal Kword As String, ByVal h As Double, ByVal Vl As Double) As Double
        'dim vars
        Dim WaterDen As Double
        Dim kepa As Double
        Dim AirDen As Double
        Dim VisW As Double
        Dim D As Double
        Dim sig As Double
        'get parameters by param keys
        WaterDen = (mFlowModel.getParamValue(NameList.WATER_DENSITY))
        AirDen = (mFlowModel.getParamValue(NameList.GAS_DENSITY))
        VisW = (mFlowModel.getParamValue(NameList.WATER_VISCOSITY))
        D = getParamValue(NameList.SECTION_DIAMETER)
        sig = (mFlowModel.getParamValue(NameList.GAS_LIQUID_SURFACE_TENSION))
        If Kword = "Baker88" Then
            ' Roughness comes from gas and water density, water viscosity, surface tension and
            ' liquid velocity, with a different law above Wp = 0.005.
            Dim Wp As Double = AirDen / WaterDen * (VisW * Vl / sig) ^ 2
            If Wp <= 0.005 Then
                kepa = 34 * sig / (AirDen * Vl ^ 2)
            Else
                kepa = 170 * sig * (Wp ^ 0.3) / (AirDen * Vl ^ 2)
            End If

            ' The lower bound is applied first, so the upper bound wins if 0.25*sqrt(h/D) falls
            ' below 0.0003.
            If kepa <= 0.0003 Then
                kepa = 0.0003
            End If

            If kepa >= 0.25 * Math.Sqrt(h / D) Then
                kepa = 0.25 * Math.Sqrt(h / D)
            End If

            ' Log10 needs a positive argument; otherwise the constant 0.0142 is used. The quarter
            ' matches the Fanning scale of 16/Re.
            If kepa / D / 3.7 - 4.518 / Re * Math.Log10((kepa / D / 3.7) ^ 1.11 + 6.9 / Re) > 0.0 Then
                fiST = 1 / (4 * (-2 *
                                Math.Log10(kepa / D / 3.7 - 4.518 / Re * Math.Log10((kepa / D / 3.7) ^ 1.11 + 6.9 / Re))) ^ 2)
            Else
                fiST = 0.0142
            End If
        Else
            fiST = 0.0142
        End If

    End Function

    ''' <summary>
    ''' Tries the liquid-liquid model first, then the gas-liquid one; mFlowModel must be a
    ''' ThreePhaseFlow, or CType throws.
    ''' </summary>
    Public Function getParamValue(ByVal paraName As String) As Double
        Dim three As ThreePhaseFlow = CType(mFlowModel, ThreePhaseFlow)
        Dim param As Parameter = three.getLiquidLiquidModel.getParameter(paraName)
        If param Is Nothing Then
            param = three.getGasLiquidModel.getParameter(paraName)
        End If

        ' Throws if neither model has the key.
        Return param.getDoubleValue()

    End Function

    ''' <summary>
    ''' Half-angle of the wetted arc: a thickness of D/2 gives acos(0) = pi/2.
    ''' </summary>
    Public Overrides Function calcWettingFactor() As Double
        Return Math.Acos(1 - 2 * getLiquidLayerThickness() /
                        mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue())
    End Function

End Class
