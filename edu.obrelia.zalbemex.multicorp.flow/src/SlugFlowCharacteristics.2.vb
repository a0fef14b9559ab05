' Computes the steady slug-flow state of one pipe section once, in the constructor, and serves it
' through getters. calculate reads fluid and section parameters from mFlowModel and derives the
' mixture velocity, the slug-front velocity and the slug-body holdup. It then uses a
' stratified-film or an annular-film geometry, depending on inclination, and runs root searches
' through a Solver built on this object. getFunctionValue supplies the residuals for those
' searches, selected by a name string. Every result is kept in m_ fields that the getters only
' read, so calculate must finish before any getter is meaningful.
Imports edu.obrelia.zalbemex.modeling
Imports edu.obrelia.zalbemex.multicorp.basemodel

<Serializable()> _
Partial Public Class SlugFlowCharacteristics
Inherits GasLiquidFlowCharacteristics


Public Sub New(ByVal glf As GasLiquidFlow, ByRef section As edu.obrelia.zalbemex.multicorp.linetopography.PipeSection)
    MyBase.New(glf, section)
    ' m_Vl holds four velocities: index 0 is the mixture (slug body), 1 the slug front, 2 the
    ' liquid film and 3 the mean in-situ liquid velocity. The array must exist before calculate
    ' writes into it.
    ReDim m_Vl(3)
    Me.calculate()
End Sub

''' <summary>
''' Any exception is only traced. Fields written before the failure keep their new values and the
''' rest keep what they already held; nothing is marked NaN here.
''' </summary>
Public Overrides Sub calculate()
    Try
        Dim g As Double = GRAVACCELERATION, mVSL As Double, mVSG As Double
        Dim RhoG As Double, SectionInc As Double, D As Double
        Dim mAreaCir As Double, RhoL As Double, mViscL As Double
        Dim mReL As Double, mFrq As Double, mViscG As Double, mFrL As Double

        mVSL = mFlowModel.getParameter(globalresources.NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        mVSG = mFlowModel.getParameter(globalresources.NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
        SectionInc = mFlowModel.getParameter(globalresources.NameList.SECTION_INCLINATION).getDoubleValue
        D = mFlowModel.getParameter(globalresources.NameList.SECTION_DIAMETER).getDoubleValue
        mAreaCir = Math.PI * D ^ 2 / 4
        RhoL = mFlowModel.getParameter(globalresources.NameList.WATER_DENSITY).getDoubleValue
        RhoG = mFlowModel.getParameter(globalresources.NameList.GAS_DENSITY).getDoubleValue
        ' SectionInc is reloaded here in radians, so every later Sin, Cos and comparison works in
        ' radians.
        SectionInc = mFlowModel.getParameter(globalresources.NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
        Dim mSig As Double = mFlowModel.getParameter(globalresources.NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue
        mViscL = mFlowModel.getParameter(globalresources.NameList.WATER_VISCOSITY).getDoubleValue
        mViscG = mFlowModel.getParameter(globalresources.NameList.GAS_VISCOSITY).getDoubleValue

        Dim Co As Double, VCyl As Double, VG As Double, VL As Double
        Dim D_theta As Double, Re_theta As Double
        Dim Theta As Double, ThetaF As Double
        Dim ALF As Double, AlphaF As Double, VLF As Double, Betalength As Double
        Dim TauL As Double, rhoFilm As Double, FricFact_F As Double
        Dim FricFactor_F As Double, FricFact_I As Double
        Dim tauLSlugFront As Double, ReFilmSF As Double, ReLSF As Double
        Dim mViscFilm As Double, Za As Double, Zb As Double, Zf As Double, interfaceTau As Double
        Dim TauiF As Double, SL_F As Double, SI_F As Double
        Dim ipa() As Double, rl_LS As Double, rg_LS As Double
        Dim Solver As Solver
        Dim hL As Double, hL_F As Double

        Dim supslugspeed, supslugfreqterm1, supslugfreqterm2 As Double
        'MAIN CALCULATION
        'SLUG FLOW

        VCyl = mVSG + mVSL
        ' The mixture Reynolds number uses liquid properties, and together with the mixture Froude
        ' number it selects Co and the drift form. Example: D = 0.1 and VCyl = 4 give Fr ≈ 4.04,
        ' which is above 3.5, so only the Sin drift term remains.
        mReL = VCyl * D * RhoL / mViscL
        mFrL = VCyl / Math.Sqrt(g * D)
        ' For upward sections, Co is 2 for laminar mixtures, 1.05 plus an inclination share for Fr
        ' ≤ 3.5, and 1.2 otherwise. Level and downward sections use 1.05.
        If SectionInc > 0 Then
            If mReL < 2100 Then
                Co = 2
            ElseIf mFrL <= 3.5 Then
                Co = 1.05 + 0.15 * Math.Sin(SectionInc) ^ 2
            Else
                Co = 1.2
            End If
        Else
            Co = 1.05
        End If
        ' Front velocity is Co times the mixture velocity plus a drift scaled by sqrt(gD·Δρ/ρL).
        ' At high Froude number the Cos part is dropped, so a horizontal high-Fr slug has VL =
        ' Co·VCyl.
        If mFrL <= 3.5 Then
            VL = Co * VCyl + Math.Sqrt(g * D * (RhoL - RhoG) / RhoL) * _
                    (0.54 * Math.Cos(SectionInc) + 0.35 * Math.Sin(SectionInc))
        Else
            VL = Co * VCyl + Math.Sqrt(g * D * (RhoL - RhoG) / RhoL) * 0.35 * Math.Sin(SectionInc)
        End If

        m_Vl(0) = VCyl
        m_Vl(1) = VL
        ' Slug-body holdup falls as mixture velocity rises and is floored at 1 − VSG/(2·VCyl).
        ' Example: VSG = 2 and VSL = 2 give VCyl = 4 and 1/(1+0.462^1.39) ≈ 0.745, below the floor
        ' of 0.75, so rl_LS = 0.75. A VCyl of zero divides by zero in the floor.
        rl_LS = 1 / (1 + (VCyl / 8.66) ^ 1.39)

        If rl_LS < 1 - mVSG / VCyl / 2 Then
            rl_LS = 1 - mVSG / VCyl / 2
        End If
        rg_LS = 1 - rl_LS
        ' Both Theta and ThetaF equal the mixture velocity. ThetaF drives the slug-body Reynolds
        ' number and wall shear below.
        ThetaF = VCyl
        Theta = VCyl
        Solver = New Solver(Me)

        ' For purely Horizontal or inclined
        If Math.Abs(SectionInc) < GasLiquidFlow.inclinationStratifiedAnnular * Math.PI / 180 Then


            'Calculate Hl of the Elong - bubble
            ReDim ipa(3)
            ipa(0) = VL
            ipa(1) = Theta
            ipa(2) = VCyl
            ipa(3) = rl_LS
            ' This branch treats the film as a stratified layer. Solver works on a coordinate from
            ' about +1 (empty) to −1 (full). Below the cutoff the root is solved directly between
            ' ±0.995; above it, a downward scan in steps of 0.02 brackets the first sign change,
            ' and that interval becomes the new bounds.
            If Math.Abs(SectionInc) >= 0 And Math.Abs(SectionInc) < FlowBoundary.cutoffInclination / 180 * Math.PI Then
                Solver.lowbound = 0.995
                Solver.upbound = -0.995
                hL_F = Solver.getSingleSolution(ipa)
            Else
                Solver.NofMaxSolutions = 1
                Solver.RootFinderStepIncrement = -0.02
                Solver.lowbound = 0.99995
                Solver.upbound = -0.995
                Solver.findNumberofSolutions(ipa, "Nothing", "Nothing")
                Solver.lowbound = Solver.LowIntervals(0)
                Solver.upbound = Solver.HighIntervals(0)
                hL_F = Solver.getSingleSolution(ipa)
            End If

            'Calculate liquid layer velocity
            ALF = mGasLiquidModel.getALStratified(hL_F)
            AlphaF = ALF / mAreaCir
            ' Film depth is taken from the coordinate: x = 0.2 gives 0.4·D.
            hL = D * (1 - hL_F) / 2
            m_hLfilm = hL
            ' A liquid mass balance relative to the moving front gives the film velocity. Example:
            ' VL = 5, VCyl = 4, rl_LS = 0.75 and AlphaF = 0.3 give 5·(1−2.5) + 4·2.5 = 2.5.
            VLF = VL * (1 - rl_LS / AlphaF) + VCyl * rl_LS / AlphaF
            m_Vl(2) = VLF ' velocity of liquid film 
            m_Vl(0) = VCyl '  Slug Velocity
            m_Vl(1) = VL   ' Slug Front Velocity
            ' The same balance for gas gives the bubble velocity. With the numbers above, VG = 5 +
            ' (4−5)·0.25/0.7 ≈ 4.64. AlphaF of 1 divides by zero.
            VG = VL + (VCyl - VL) * (1 - rl_LS) / (1 - AlphaF)
            m_Vg = VG
            ' Betalength is the slug-body share of a unit cell, taken from the gas balance. A
            ' negative value is replaced by 0.5 in this branch only.
            Betalength = 1 - (mVSG - VCyl * (1 - rl_LS)) / (VG * (1 - AlphaF) - VCyl * (1 - rl_LS)) 'relative slug length
            If Betalength < 0 Then Betalength = 0.5
            m_Betalength = Betalength
            ' Mean holdup weights slug-body and film holdups by their length shares, and m_Vl(3)
            ' divides VSL by it.
            m_Rl = rl_LS * Betalength + AlphaF * (1 - Betalength)
            m_Vl(3) = mVSL / m_Rl

            ReDim ipa(0)
            ipa(0) = m_Rl
            Solver.lowbound = 0.995
            Solver.upbound = -0.995
            ' This second solve finds the coordinate whose circular-segment area fraction equals
            ' m_Rl, so m_hL is an equivalent stratified depth. For example, m_Rl = 0.5 gives x = 0
            ' and m_hL = D/2.
            hL = Solver.getSingleSolution(ipa, "Stratified Liquid Layer Thickness")

            m_hL = (1 - hL) / 2 * D
            m_Dhl = mGasLiquidModel.getDhlStratified(hL)
            ' Slug-body density and viscosity are weighted by the slug gas fraction. One friction
            ' factor uses the mixture velocity for m_taul, and a second uses the front velocity
            ' for m_taulsf.
            rhoFilm = (1 - rg_LS) * RhoL + rg_LS * RhoG
            mViscFilm = (1 - rg_LS) * mViscL + rg_LS * mViscG
            ReLSF = rhoFilm * ThetaF * D / mViscFilm
            TauL = mGasLiquidModel.calcFrictionFactor(ReLSF)
            m_taul = 0.5 * TauL * rhoFilm * ThetaF ^ 2
            ReFilmSF = rhoFilm * VL * D / mViscFilm
            FricFact_F = mGasLiquidModel.calcFrictionFactor(ReFilmSF)
            tauLSlugFront = 0.5 * FricFact_F * rhoFilm * VL ^ 2
            m_taulsf = tauLSlugFront
            ' Za (gravity) and Zb (wall friction) cover the slug body, weighted by Betalength. Zf
            ' covers the film region, weighted by 1 − Betalength.
            Za = -g * Math.Sin(SectionInc) * rhoFilm * Betalength
            Zb = -4 * m_taul / D * Betalength
            SL_F = mGasLiquidModel.getSLStratified(hL_F)
            ' TauiF holds the film's wall liquid shear from getTaulStratified, while interfaceTau
            ' is the interfacial shear. Zf adds the interfacial force and subtracts the wall
            ' force, both per film area.
            TauiF = mGasLiquidModel.getTaulStratified(VLF, mGasLiquidModel.getFlowPattern, hL_F)
            SI_F = mGasLiquidModel.getSiStratified(hL_F)
            interfaceTau = mGasLiquidModel.getTauiStratified(m_Vg, VLF, mGasLiquidModel.getFlowPattern, "Nothing", hL_F)
            Zf = (-g * Math.Sin(SectionInc) * RhoL + (interfaceTau * SI_F - TauiF * SL_F) / ALF) * (1 - Betalength)
            m_DPtotal = Za + Zb + Zf
        Else ' for steeply inclined and vertical flow
            ReDim ipa(3)
            ipa(0) = VL
            ipa(1) = Theta
            ipa(2) = VCyl
            ipa(3) = rl_LS

            ' Steep and vertical sections treat the film as annular. A finer downward scan, in
            ' steps of 0.002 from near +1 to 0, brackets the first root of the "Vertical Flow"
            ' residual before solving.
            Solver.NofMaxSolutions = 1
            Solver.RootFinderStepIncrement = -0.002
            Solver.lowbound = 0.999998
            Solver.upbound = 0
            Solver.findNumberofSolutions(ipa, "Vertical Flow", "Nothing")
            Solver.lowbound = Solver.LowIntervals(0)
            Solver.upbound = Solver.HighIntervals(0)
            Dim hL_vertical As Double = Solver.getSingleSolution(ipa, "Vertical Flow")
            ALF = mGasLiquidModel.getAFAnnularMist(hL_vertical)
            AlphaF = ALF / mAreaCir
            hL = D * (1 - hL_vertical) / 2
            m_hLfilm = hL
            VLF = VL * (1 - rl_LS / AlphaF) + VCyl * rl_LS / AlphaF
            m_Vl(2) = VLF ' velocity of liquid film 
            m_Vl(0) = VCyl '  Slug Velocity
            m_Vl(1) = VL   ' Slug Front Velocity
            VG = VL + (VCyl - VL) * (1 - rl_LS) / (1 - AlphaF)
            m_Vg = VG
            Betalength = 1 - (mVSG - VCyl * (1 - rl_LS)) / (VG * (1 - AlphaF) - VCyl * (1 - rl_LS)) 'relative slug length
            m_Betalength = Betalength
            m_Rl = rl_LS * Betalength + AlphaF * (1 - Betalength)
            m_Vl(3) = mVSL / m_Rl
            ' For an annular film of area fraction m_Rl, the core radius ratio is √(1−m_Rl). For
            ' example, m_Rl = 0.19 gives alpha = 0.9 and m_hL = 0.05·D.
            Dim alpha As Double = Math.Sqrt(1 - m_Rl)
            m_hL = D * (1 - alpha) / 2
            m_Dhl = mGasLiquidModel.getDHFAnnularMist(alpha)
            rhoFilm = (1 - rg_LS) * RhoL + rg_LS * RhoG
            mViscFilm = (1 - rg_LS) * mViscL + rg_LS * mViscG
            ReLSF = rhoFilm * ThetaF * D / mViscFilm
            TauL = mGasLiquidModel.calcFrictionFactor(ReLSF)
            m_taul = 0.5 * TauL * rhoFilm * ThetaF ^ 2
            ReFilmSF = rhoFilm * VL * D / mViscFilm
            FricFact_F = mGasLiquidModel.calcFrictionFactor(ReFilmSF)
            tauLSlugFront = 0.5 * FricFact_F * rhoFilm * VL ^ 2
            m_taulsf = tauLSlugFront
            Za = -g * Math.Sin(SectionInc) * rhoFilm * Betalength
            Zb = -4 * m_taul / D * Betalength
            SL_F = mGasLiquidModel.getSFAnnularMist
            SI_F = mGasLiquidModel.getSIAMAnnularMist(hL_vertical)

            D_theta = mGasLiquidModel.getDHFAnnularMist(hL_vertical)
            Re_theta = RhoL * System.Math.Abs(VLF) * D_theta / mViscL
            ' The interfacial friction factor is fixed. Both shears use v·|v|, so their signs
            ' follow the gas-film relative velocity and the film velocity.
            FricFact_I = 0.0142
            FricFactor_F = mGasLiquidModel.calcFrictionFactor(Re_theta)
            interfaceTau = 0.5 * FricFact_I * RhoG * (VG - VLF) * System.Math.Abs(VG - VLF)
            TauiF = 0.5 * FricFactor_F * RhoL * VLF * System.Math.Abs(VLF)
            Zf = (-g * Math.Sin(SectionInc) * RhoL + (interfaceTau * SI_F - TauiF * SL_F) / ALF) * (1 - Betalength)
            m_DPtotal = Za + Zb + Zf
        End If

        ' Frequency adds a Cos-weighted horizontal term and an |Sin|-weighted inclined term, both
        ' built from VSL/(gD)·(19.75/VCyl + VCyl). The sum is multiplied by 60 and capped at 180.
        supslugspeed = 0.8428 * (mVSL / (g * D) * (19.75 / VCyl + VCyl)) ^ 0.25
        supslugfreqterm1 = (0.0226 * ((mVSL / (g * D) * (19.75 / VCyl + VCyl)) ^ 1.2)) * Math.Cos(SectionInc)
        supslugfreqterm2 = supslugspeed * (Math.Abs(Math.Sin(SectionInc)))
        mFrq = supslugfreqterm1 + supslugfreqterm2
        mFrq = Math.Min(mFrq * 60, 180)
        m_SlugFreq = mFrq
        ' These stored values cover slug-body holdup, film perimeter, film wall shear, the area
        ' equivalent to the mean holdup, and the film area.
        m_RlLS = rl_LS
        m_Sl = SL_F
        m_taulF = TauiF
        m_AK = mAreaCir * m_Rl
        m_AlF = ALF

        Trace.WriteLine("Flow Characteristics calculation for slug flow is finished.")
    Catch ex As Exception
        Trace.WriteLine("Flow Characteristics for slug flow are not computed correctly!", _
                        TraceEventType.Error.ToString)
    End Try


End Sub
''' <summary>
''' Residual for Solver. "Stratified Liquid Layer Thickness" subtracts p(0) from the segment area
''' fraction at result, and "Vertical Flow" evaluates the vertical film momentum balance. Any other
''' name, including "Nothing", evaluates the stratified film momentum balance with result as the
''' film coordinate.
''' </summary>
Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double
    Dim func As Double
    If inputName = "Stratified Liquid Layer Thickness" Then
        Dim rl_F As Double = result
        Dim hF As Double = p(0)
        func = (Math.Acos(rl_F) - rl_F * Math.Sqrt(1.0 - rl_F ^ 2)) / Math.PI - hF
    ElseIf inputName = "Vertical Flow" Then
        Dim hF As Double = result
        Dim rl_LS As Double = p(0)
        Dim Theta As Double = p(1)
        Dim VCyl As Double = p(2)
        Dim VL As Double = p(3)
        func = mGasLiquidModel.MomBalEqSlugLiqFilmVert(rl_LS, Theta, VCyl, VL, _
            mGasLiquidModel.getFlowPattern, hF)
    Else
        Dim rl_F As Double = result
        Dim rl_LS As Double = p(0)
        Dim Theta As Double = p(1)
        Dim VCyl As Double = p(2)
        Dim VL As Double = p(3)
        func = mGasLiquidModel.MomBalEqSlugLiqFilm(rl_LS, Theta, VCyl, VL, _
            mGasLiquidModel.getFlowPattern, rl_F)
    End If

    Return func
End Function

#Region "Functions that search for the range when root exists"


''' <summary>
''' Steps from a by dx, evaluating the film momentum balance, until neighbouring values change sign
''' or x2 reaches b. It returns x1 and x2, with the third element left at 0. If no sign change
''' occurs, the last pair is returned anyway, so it need not contain a root.
''' </summary>
Public Overloads Function getRootSearch(ByVal p As Double(), ByVal a As Double, ByVal b As Double, _
                                        ByVal dx As Double) As Double()
    Dim y1, y2, x1, x2 As Double, rl_LS As Double, Theta As Double
    Dim VCyl As Double, VL As Double
    Dim intervals(2) As Double
    rl_LS = p(0)
    Theta = p(1)
    VCyl = p(2)
    VL = p(3)
    x1 = a
    y1 = mGasLiquidModel.MomBalEqSlugLiqFilm(rl_LS, Theta, VCyl, VL, mGasLiquidModel.getFlowPattern, x1)
    x2 = a + dx
    y2 = mGasLiquidModel.MomBalEqSlugLiqFilm(rl_LS, Theta, VCyl, VL, mGasLiquidModel.getFlowPattern, x2)
    Do While y1 * y2 > 0
        x1 = x2

        y1 = y2
        x2 = x1 + dx
        If x2 >= b Then
            Exit Do
        End If
        y2 = mGasLiquidModel.MomBalEqSlugLiqFilm(rl_LS, Theta, VCyl, VL, mGasLiquidModel.getFlowPattern, x2)
    Loop

    intervals(0) = x1
    intervals(1) = x2
    Return intervals
End Function

#End Region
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
Public Overrides Function getWallLiquidShearStressSlugFront() As Double
    Return m_taulsf
End Function

''' <summary>
''' Returns the mixture velocity, the same value as getSlugCylinderVelocity.
''' </summary>
Public Overrides Function getInSituLiquidLayerVelocity() As Double
    Return m_Vl(0)
End Function

Public Overrides Function getInSituLiquidVelocity() As Double
    Return m_Vl(3)
End Function

Public Overrides Function getInSituLiquidFilmVelocity() As Double
    Return m_Vl(2)
End Function

Public Overrides Function getInSituLiquidVelocitySlugFront() As Double
    Return m_Vl(1)
End Function

Public Overrides Function getLiquidFilmThickness() As Double
    Return m_hLfilm
End Function

Public Overrides Function getInSituGasVelocity() As Double
    Return m_Vg
End Function

Public Overrides Function getHydraulicLiqDiameter() As Double
    Return m_Dhl
End Function

Public Overrides Function getSlugFrequency() As Double
    Return m_SlugFreq
End Function

Public Overrides Function getSlugCylinderVelocity() As Double
    Return m_Vl(0)
End Function

Public Overrides Function getLiquidHoldUpSlug() As Double
    Return m_RlLS
End Function

''' <summary>
''' Returns the same m_hL as getLiquidLayerThickness.
''' </summary>
Public Overrides Function getLiquidLayerThicknessK() As Double
    Return m_hL
End Function

Public Overrides Function getLiquidLayerAreaK() As Double
    Return m_AK
End Function

Public Overrides Function getLiquidFilmArea() As Double
    Return m_AlF
End Function

Public Overrides Function getLiquidLayerPerimeter() As Double
    Return m_Sl
End Function

Public Overrides Function getWallLiquidShearStressFilm() As Double
    Return m_taulF
End Function
''' <summary>
''' Builds a fresh heat-loss model from this object and the section on every call.
''' </summary>
Public Overrides Function heatLoss() As Double
    Return (New StratifiedSlugFlowHeatLossModel(Me, mPipeSection)).heatLoss()
End Function

''' <summary>
''' Inclination is compared in degrees here. acos(1−2h/D) gives π/2 for a half-full pipe and π for a
''' full one, so returning π at steep inclination treats the wall as fully wetted.
''' </summary>
Public Overrides Function calcWettingFactor() As Double
    Dim alpha As Double
    If Math.Abs(mFlowModel.getParameter(globalresources.NameList.SECTION_INCLINATION).getDoubleValue) >= GasLiquidFlow.inclinationStratifiedAnnular Then
        alpha = Math.PI 'alpha is the wet angle.
    Else
        alpha = Math.Acos(1 - 2 * Me.getLiquidLayerThicknessK / _
                                   mFlowModel.getParameter(globalresources.NameList.SECTION_DIAMETER).getDoubleValue)
    End If
    Return alpha
End Function

Public Overrides Function getRelativeSlugLength() As Double
    Return m_Betalength
End Function

End Class
