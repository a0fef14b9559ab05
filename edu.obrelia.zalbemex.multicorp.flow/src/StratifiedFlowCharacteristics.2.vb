' Computes the stratified gas-liquid state of one pipe section once, in the constructor, and
' serves it through getters. calculate solves for a normalized liquid height with a Solver built
' on this object, whose residuals come from getFunctionValue. From that height it derives areas,
' perimeters, phase velocities, shear stresses and a pressure gradient from the gas-side momentum
' balance. All results live in m_ fields read by the getters, and a failed calculation sets each
' of them to NaN.
Imports edu.obrelia.zalbemex.modeling
Imports edu.obrelia.zalbemex.multicorp.basemodel

<Serializable()> _
Public Class StratifiedFlowCharacteristics
Inherits GasLiquidFlowCharacteristics

Public Sub New(ByVal glf As GasLiquidFlow, ByRef section As edu.obrelia.zalbemex.multicorp.linetopography.PipeSection)
    MyBase.New(glf, section)

    Me.calculate()
End Sub


''' <summary>
''' Any exception is traced and the result fields are set to NaN.
''' </summary>
Public Overrides Sub calculate()
    Try

        Dim g As Double = GRAVACCELERATION, mVSL As Double, mVSG As Double
        Dim RhoG As Double, Ag As Double, SectionInc As Double
        Dim D As Double
        Dim tauG As Double, tauI As Double, AL As Double, SL As Double, SG As Double, SI As Double
        Dim DpDzF As Double, DpDzA As Double, hL As Double, AreaCir As Double
        Dim aFF() As Double, Solver As Solver

        mVSL = mFlowModel.getParameter(globalresources.NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        mVSG = mFlowModel.getParameter(globalresources.NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
        RhoG = mFlowModel.getParameter(globalresources.NameList.GAS_DENSITY).getDoubleValue
        D = mFlowModel.getParameter(globalresources.NameList.SECTION_DIAMETER).getDoubleValue
        SectionInc = mFlowModel.getParameter(globalresources.NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI

        Solver = New Solver(Me)
        ' The height coordinate runs from +1 (empty) to −1 (full). Near-horizontal sections solve
        ' directly between ±0.9995. Steeper ones first scan downward in steps of 0.02 and use the
        ' first bracketing interval.
        If Math.Abs(SectionInc) >= 0 And Math.Abs(SectionInc) < FlowBoundary.cutoffInclination / 180 * Math.PI Then
            Solver.lowbound = 0.9995
            Solver.upbound = -0.9995
            hL = Solver.getSingleSolution
        Else
            Solver.NofMaxSolutions = 1
            Solver.RootFinderStepIncrement = -0.02
            Solver.lowbound = 0.9995
            Solver.upbound = -0.9995
            Solver.findNumberofSolutions(aFF, "Nothing", "Nothing")
            Solver.lowbound = Solver.LowIntervals(0)
            Solver.upbound = Solver.HighIntervals(0)
            hL = Solver.getSingleSolution
        End If

        ' Coordinate to depth: hL = 0 gives D/2, and hL = −0.5 gives 0.75·D.
        m_hL = D * (1 - hL) / 2
        m_Dhl = mGasLiquidModel.getDhlStratified(hL)
        AL = mGasLiquidModel.getALStratified(hL)
        AreaCir = Math.PI * D ^ 2 / 4
        m_Rl = AL / AreaCir
        Ag = mGasLiquidModel.getAGStratified(hL)
        SG = mGasLiquidModel.getSGStratified(hL)
        SL = mGasLiquidModel.getSLStratified(hL)
        SI = mGasLiquidModel.getSiStratified(hL)
        ' In-situ velocities are superficial velocities divided by phase area fractions. For
        ' example, VSG = 1 with gas filling half the pipe gives m_Vg = 2. Here m_Vl is a single
        ' value.
        m_Vg = mVSG * AreaCir / Ag
        m_Vl = mVSL * AreaCir / AL
        m_taul = mGasLiquidModel.getTaulStratified(m_Vl, mGasLiquidModel.getFlowPattern, hL)
        tauG = mGasLiquidModel.getTaugStratified(m_Vg, hL)
        tauI = mGasLiquidModel.getTauiStratified(m_Vg, m_Vl, mGasLiquidModel.getFlowPattern, "Pots2014", hL)
        ' The pressure gradient comes from the gas-phase momentum balance: gas wall and
        ' interfacial shear over the gas area, plus the gas hydrostatic term.
        DpDzF = -(tauG * SG + tauI * SI) / Ag
        DpDzA = -RhoG * g * Math.Sin(SectionInc)
        m_DPtotal = DpDzA + DpDzF
        m_Sl = SL
        m_AK = AL
        m_tauI = tauI
        m_SI = SI

        Trace.WriteLine("Flow Characteristics calculation for stratified flow is finished.")
    Catch ex As Exception
        Trace.WriteLine("Flow Characteristics for stratified flow are not computed correctly!", _
                        TraceEventType.Error.ToString)
        ' NaN in every result lets callers detect a failed calculation.
        m_hL = Double.NaN
        m_Dhl = Double.NaN
        m_Rl = Double.NaN
        m_Vg = Double.NaN
        m_Vl = Double.NaN
        m_taul = Double.NaN
        m_DPtotal = Double.NaN
        m_Sl = Double.NaN
        m_AK = Double.NaN
        m_tauI = Double.NaN
        m_SI = Double.NaN
    End Try


End Sub

''' <summary>
''' Residual for Solver. "Oliemans86H" is a friction-factor equation, and any other name gives the
''' stratified momentum balance at a trial height.
''' </summary>
Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double

    Dim func As Double
    If inputName = "Oliemans86H" Then
        Dim hL As Double, mVL As Double, mVSL As Double, Rhol As Double, mViscL As Double, DL As Double, SectionInc As Double
        Dim Vs As Double, usl As Double, mVi As Double, Eo As Double, Dhl As Double
        Dim REL As Double
        Dim RhoG As Double, mViscG As Double, D As Double, Ks As Double
        RhoG = mFlowModel.getParameter(globalresources.NameList.GAS_DENSITY).getDoubleValue
        mViscG = mFlowModel.getParameter(globalresources.NameList.GAS_VISCOSITY).getDoubleValue
        D = mFlowModel.getParameter(globalresources.NameList.SECTION_DIAMETER).getDoubleValue
        Ks = mFlowModel.getParameter(globalresources.NameList.PIPE_ROUGHNESS).getDoubleValue

        ' Here result is the unknown friction factor, while p(0) is a normalized height used for
        ' film depth and hydraulic diameter.
        hL = result
        mVL = p(0)
        mVSL = p(1)
        RhoL = p(2)
        mViscL = p(3)
        SectionInc = p(4)

        DL = (1 - mVL) / 2 * D
        usl = mVSL * (hL / 2) ^ 0.5
        mVi = mGasLiquidModel.calcInterfacialVel(mVL, SectionInc, "Horizontal")
        Vs = 0.01 * (1 + Math.Tanh(Math.Abs(mVSL - mVi) - 3)) / 2
        ' Effective roughness is the smaller of a film-depth term and Vs, scaled by a constant,
        ' then floored at the pipe roughness Ks.
        Eo = 4.242640687119286 * Math.Min(DL - 5 * mViscL / RhoL / usl, Vs)
        Eo = Math.Max(Eo, Ks)
        Dhl = mGasLiquidModel.getDhgStratified(mVL)
        REL = RhoL * Dhl * mVSL / mViscL
        ' The laminar residual is zero when result = 16/REL. Above 2100 the residual is an
        ' implicit Colebrook-type form with relative roughness 2·Eo/Dhl.
        If REL < 2100 Then
            func = hL - 16 / REL
        Else
            func = 1 / hL ^ 0.5 - 3.48 + 4 * Math.Log10(2 * Eo / Dhl + 9.35 / (hL ^ 0.5 * REL))
        End If
    Else
        ' Velocities at the trial height come from superficial values over the phase areas and
        ' then feed the stratified momentum balance.
        Dim mVSL As Double, mVSG As Double, AT As Double, mAG As Double, mAL As Double
        Dim mVG As Double, mVL As Double, D As Double, hL As Double

        mVSL = mFlowModel.getParameter(globalresources.NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        mVSG = mFlowModel.getParameter(globalresources.NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
        D = mFlowModel.getParameter(globalresources.NameList.SECTION_DIAMETER).getDoubleValue

        hL = result
        AT = Math.PI * D ^ 2 / 4
        mAG = mGasLiquidModel.getAGStratified(hL)
        mAL = mGasLiquidModel.getALStratified(hL)
        mVG = mVSG * AT / mAG
        mVL = mVSL * AT / mAL
        func = mGasLiquidModel.MomBalEqStratified(mVG, mVL, mGasLiquidModel.getFlowPattern, "Nothing", hL)
    End If
    Return func
End Function


Public Overrides Function getLiquidLayerThickness() As Double
    Return m_hL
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

Public Overrides Function getInSituLiquidLayerVelocity() As Double
    Return m_Vl
End Function

''' <summary>
''' Returns the same single m_Vl as getInSituLiquidLayerVelocity.
''' </summary>
Public Overrides Function getInSituLiquidVelocity() As Double
    Return m_Vl
End Function

Public Overrides Function getInSituGasVelocity() As Double
    Return m_Vg
End Function

Public Overrides Function getHydraulicLiqDiameter() As Double
    Return m_Dhl
End Function
Public Overrides Function getLiquidLayerPerimeter() As Double
    Return m_Sl
End Function

Public Overrides Function getLiquidLayerThicknessK() As Double
    Return m_hL
End Function

Public Overrides Function getLiquidLayerAreaK() As Double
    Return m_AK
End Function

Public Overrides Function getInterfacialPerimeter() As Double
    Return m_SI
End Function

Public Overrides Function getInterfacialShearStress() As Double
    Return m_tauI
End Function

Public Overrides Function calcWettingFactor() As Double
    ' Wetted-arc half-angle from m_hL, with no inclination switch. A half-full pipe gives π/2.
    Return Math.Acos(1 - 2 * Me.getLiquidLayerThickness / mFlowModel.getParameter(globalresources.NameList.SECTION_DIAMETER).getDoubleValue)
End Function

Public Overrides Function heatLoss() As Double
    ' Uses the same heat-loss model as slug flow, rebuilt on each call.
    Return (New StratifiedSlugFlowHeatLossModel(Me, mPipeSection)).heatLoss()
End Function


End Class
