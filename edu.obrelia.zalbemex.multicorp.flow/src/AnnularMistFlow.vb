' Computes steady annular-mist gas-liquid flow in one pipe section: film thickness, liquid
' hold-up, entrainment fraction, phase velocities, shear stresses, perimeters and the total
' pressure gradient. The constructor runs calculate at once. For shallow inclinations calculate
' treats the film as a layer at the pipe bottom, and otherwise as a ring around a drop-laden core.
' It hands a named residual to a Solver built on this object, which calls back into
' getFunctionValue, where inputName selects the equation. The interfacial friction factor is
' itself an implicit root, so fiAM starts nested Solvers that call getFunctionValue too. Results
' are held in private fields that the overriding getters return unchanged, or as NaN if calculate
' threw.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources

<System.Serializable()> _
Public Class AnnularMistFlow
Inherits GasLiquidFlowCharacteristics
''' <summary>
''' Results of calculate, read back by the getters; all are set on success or all set to NaN in the
''' Catch.
''' </summary>
Private m_FilmThickness, m_Rl, m_DPtotal As Double
Private m_FE, m_Vg, m_taul, m_Dhl As Double
Private m_Sl, m_FilmThicknessK, m_AK, m_tauI, m_SI As Double
''' <summary>
''' Index 0 holds the liquid film velocity and index 1 the mean in-situ liquid velocity, Vsl divided
''' by hold-up.
''' </summary>
Private m_Vl As Double()

''' <summary>
''' Runs calculate immediately, so every getter already returns a computed value, or NaN, once
''' construction ends.
''' </summary>
Sub New(ByVal glf As GasLiquidFlow, ByRef section As linetopography.PipeSection)
    MyBase.New(glf, section)
    ' ReDim m_Vl(1) gives indices 0 and 1, and calculate writes both, so this must run before it.
    ReDim m_Vl(1)
    calculate()
End Sub

Overrides Sub calculate()
    Try
        Dim Vsl, Vsg, D, A, inclination, rhoL, rhoG, muL, muG, g As Double
        Vsl = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        Vsg = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
        D = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        A = Math.PI * D ^ 2 / 4
        ' Inclination arrives in degrees and is converted to radians; the degree thresholds below
        ' are converted the same way before comparing.
        inclination = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
        rhoL = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
        rhoG = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
        muL = mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        muG = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue
        g = GRAVACCELERATION
        'This checks to see if the flow is near horizontal or near vertical and sets the startup guess accordingly
        Dim solve As New Solver(Me)
        ' Below the stratified/annular threshold the film is treated as a layer at the pipe
        ' bottom, using stratified geometry functions of the unknown s1; at or above it, the film
        ' is a ring around the core.
        If Math.Abs(inclination) < GasLiquidFlow.inclinationStratifiedAnnular * Math.PI / 180 Then
            Dim s1 As Double
            ' Below the cutoff the root is sought in one pass over the bracket from 0.9998 down to
            ' 0; the other shallow cases first scan for a sign change.
            If Math.Abs(inclination) >= 0 And Math.Abs(inclination) < FlowBoundary.cutoffInclination / 180 * (Math.PI) Then
                solve.lowbound = 0.9998
                solve.upbound = 0
                s1 = solve.getSingleSolution("Liquid Film At Pipe Bottom")
            Else
                solve.NofMaxSolutions = 1
                ' The scan walks from 0.9998 toward -0.5 in steps of -0.002, about 750 steps,
                ' keeping at most one bracketing interval, whose ends become the bounds of the
                ' final solve.
                solve.RootFinderStepIncrement = -0.002
                solve.lowbound = 0.9998
                solve.upbound = -0.5
                ' The second argument names the residual branch of getFunctionValue, here the
                ' film-at-bottom momentum balance.
                solve.findNumberofSolutions(Nothing, "Liquid Film At Pipe Bottom", "Nothing")
                solve.lowbound = solve.LowIntervals(0)
                solve.upbound = solve.HighIntervals(0)
                s1 = solve.getSingleSolution("Liquid Film At Pipe Bottom")
            End If
            ' Entrainment comes from gas and liquid properties only, so it does not depend on s1.
            m_FE = calcEntrainmentFraction("Display")
            ' s1 = 1 gives zero film; for example, s1 = 0.9 gives a thickness of 0.05 D.
            m_FilmThickness = D * (1 - s1) / 2
            m_Dhl = mGasLiquidModel.getDhlStratified(s1)
            Dim AL As Double
            AL = mGasLiquidModel.getALStratified(s1)

            m_AK = AL
            m_FilmThicknessK = m_FilmThickness
            ' Hold-up adds the film area fraction to the no-slip volume fraction of entrained
            ' drops in the core. Example: AL/A = 0.05, Vsl = 0.1, FE = 0.2 and Vsg = 10 give 0.05
            ' + 0.02/10.02, about 0.052.
            m_Rl = AL / A + Vsl * m_FE / (Vsg + Vsl * m_FE)
            m_Vl(1) = Vsl / m_Rl
            ' Film velocity carries only the non-entrained share (1 - FE) of the superficial
            ' liquid flux, through the film area AL.
            m_Vl(0) = Vsl * A * (1 - m_FE) / AL
            Dim AG, VG, SL, SG, SI, DhG As Double
            AG = mGasLiquidModel.getAGStratified(s1)
            ' The core carries the gas plus the entrained liquid through area AG, so its velocity
            ' uses Vsg + Vsl*FE.
            VG = A / AG * (Vsg + Vsl * m_FE)
            m_Vg = VG
            SL = mGasLiquidModel.getSLStratified(s1)
            m_Sl = SL
            SG = mGasLiquidModel.getSGStratified(s1)
            SI = mGasLiquidModel.getSiStratified(s1)
            m_SI = SI

            Dim reynoldsG, rhoC, muC, FG As Double
            ' Core density and viscosity mix gas with entrained drops and feed the core Reynolds
            ' number and both core stresses.
            muC = mGasLiquidModel.getGasCoreViscosity(Vsg, Vsl, m_FE)
            rhoC = mGasLiquidModel.getGasCoreDensity(Vsg, Vsl, m_FE)
            DhG = mGasLiquidModel.getDhgStratified(s1)
            reynoldsG = rhoC * VG * DhG / muC
            FG = mGasLiquidModel.calcFrictionFactor(reynoldsG)
            Dim tauG As Double
            tauG = 0.5 * FG * rhoC * VG ^ 2
            m_taul = mGasLiquidModel.getTaulStratified(m_Vl(0), "T3", s1)
            Dim figa, VI, tauI, dPs, dPelev As Double
            figa = fiAM("Oliemans86H", s1, rhoC, muC, m_FE)
            VI = mGasLiquidModel.calcInterfacialVel(s1, m_FE, "Horizontal")
            ' Writing the stress as (VG - VI)*|VG - VI| keeps its sign with the relative velocity:
            ' positive when the core outruns the interface.
            tauI = 0.5 * figa * rhoC * (VG - VI) * Math.Abs(VG - VI)
            m_tauI = tauI
            ' The core momentum balance sets the gradient: wall and interfacial stresses times
            ' their perimeters over the core area, plus the core weight term on the next line.
            dPs = -(tauG * SG + tauI * SI) / AG
            dPelev = -rhoC * g * Math.Sin(inclination)
            m_DPtotal = dPelev + dPs
        Else
            Dim s As Double
            solve.NofMaxSolutions = 1
            solve.RootFinderStepIncrement = -0.002
            solve.lowbound = 0.9998
            solve.upbound = -0.5
            ' The residual name "Nothing" matches no named branch, so getFunctionValue falls
            ' through to its final film-ring balance.
            solve.findNumberofSolutions(Nothing, "Nothing", "Nothing")
            solve.lowbound = solve.LowIntervals(0)
            solve.upbound = solve.HighIntervals(0)
            s = solve.getSingleSolution()
            m_FilmThickness = D * (1 - s) / 2
            Dim FEtemp As Double = calcEntrainmentFraction("Display")
            m_FE = FEtemp
            'VL is not really needed but VG is needed

            m_Rl = mGasLiquidModel.getLiquidHoldUpI2Transition(Vsg, Vsl, s, FEtemp)
            ' Mean in-situ liquid velocity uses the hold-up set on the line above, as in the other
            ' branch.
            m_Vl(1) = Vsl / m_Rl

            m_Vl(0) = mGasLiquidModel.getVFAM(Vsl, FEtemp, s)
            Dim VG As Double
            VG = mGasLiquidModel.getVCAM(Vsg, Vsl, FEtemp, s)
            m_Vg = VG

            Dim DhF As Double
            DhF = mGasLiquidModel.getDHFAnnularMist(s)
            m_Dhl = DhF
            Dim reynoldsF, FF As Double
            ' The film Reynolds number uses liquid properties, film velocity and the film
            ' hydraulic diameter; its friction factor sets the wall shear further down.
            reynoldsF = rhoL * m_Vl(0) * DhF / muL
            FF = mGasLiquidModel.calcFrictionFactor(reynoldsF)
            Dim rhoC, muC As Double
            muC = mGasLiquidModel.getGasCoreViscosity(Vsg, Vsl, FEtemp)
            rhoC = mGasLiquidModel.getGasCoreDensity(Vsg, Vsl, FEtemp)

            Dim figa, VI, tauI, SI As Double
            figa = fiAM("Oliemans86V", s, rhoC, muC, FEtemp)
            Dim intvel As Double
            intvel = mGasLiquidModel.calcInterfacialVel(s, FEtemp, "Vertical")
            VI = intvel
            tauI = 0.5 * figa * rhoC * (VG - VI) * Math.Abs(VG - VI)
            m_taul = 0.5 * FF * rhoL * m_Vl(0) ^ 2
            SI = mGasLiquidModel.getSIAMAnnularMist(s)
            Dim AC As Double
            AC = mGasLiquidModel.getACAnnularMist(s)
            ' In this geometry the core does not touch the wall, so only interfacial shear over SI
            ' and the core weight enter the pressure gradient.
            m_DPtotal = -tauI * SI / AC - rhoC * g * Math.Sin(inclination)
            Dim AL As Double
            ' Film area is whatever the core leaves of the pipe cross-section.
            AL = A - AC
            m_AK = AL
            m_tauI = tauI
            ' The liquid perimeter is the film wall perimeter and the interfacial perimeter
            ' is that of the core.
            m_Sl = mGasLiquidModel.getSFAnnularMist()
            m_SI = SI
            m_FilmThicknessK = m_FilmThickness
        End If
        Trace.WriteLine("Flow Characteristics calculation for annular mist flow finished.")
    Catch ex As Exception
        ' On a failure the fields are set to NaN so the getters do not report them as valid
        ' results.
        Trace.WriteLine("WARNING: Flow Characteristics for annular mist flow failed to calculate! " + ex.Message, TraceEventType.Error.ToString)
        m_FilmThickness = Double.NaN
        m_Rl = Double.NaN
        m_DPtotal = Double.NaN
        m_FE = Double.NaN
        m_Vg = Double.NaN
        m_taul = Double.NaN
        m_Dhl = Double.NaN
        m_Sl = Double.NaN
        m_FilmThicknessK = Double.NaN
        m_AK = Double.NaN
        m_tauI = Double.NaN
        m_SI = Double.NaN
        ' Both velocity slots are cleared, so film and mean liquid velocity also report NaN.
        m_Vl(0) = Double.NaN
        m_Vl(1) = Double.NaN
    End Try
End Sub
''' <summary>
''' Returns the fraction of liquid carried as drops in the core. Any Input other than "Display"
''' gives 0, and the result is clamped to 0..0.99.
''' </summary>
Function calcEntrainmentFraction(ByVal Input As String) As Double
    Dim rhoL, rhoG, muG, sigma, Vsg As Double
    rhoL = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
    rhoG = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
    muG = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue
    sigma = mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue
    Vsg = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
    Dim FE As Double
    If Input = "Display" Then
        ' Example: if the bracketed group equals 9.5, the exponent is -1 and FE = 1 - e^-1, about
        ' 0.632. A group below 1.5 makes FE negative, which the clamp turns into 0.
        FE = 1 - Math.Exp(-0.125 * (10000 * Vsg * muG / sigma * Math.Sqrt(rhoG / rhoL) - 1.5))
    Else
        FE = 0
    End If
    If FE < 0 Then
        FE = 0
    ElseIf FE > 0.99 Then
        FE = 0.99
    End If
    Return FE
End Function
''' <summary>
''' Residuals for the Solver, chosen by inputName: result is the trial unknown and p carries fixed
''' inputs packed by the caller. Unmatched names, including "Nothing", reach the final film-ring
''' branch.
''' </summary>
Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double
    Dim Vsl, Vsg, rhoL, rhoG, muL, muG, sigma As Double
    Vsl = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
    Vsg = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
    rhoL = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
    rhoG = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
    muL = mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
    muG = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue
    sigma = mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue
    Dim D As Double
    D = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
    If inputName = "Ambrosini91" Then
        Dim d5, d6, FEplnt As Double
        Dim VL, VG, figa, tauI As Double
        ' Here the unknown is a friction factor; the residual is zero when it equals p(0) times
        ' the bracketed correction.
        d5 = result
        d6 = p(0)
        FEplnt = p(1)
        VL = p(2)
        VG = p(3)
        figa = p(4)
        tauI = 0.5 * figa * d5 * (VL - VG) * Math.Abs(VL - VG)
        Dim reynoldsL, weberL As Double
        reynoldsL = rhoG * VL * D / muG
        weberL = rhoG * VL ^ 2 * D / sigma
        Dim upleq0, qAlso As Double
        ' (1 - p(1))*D/2 is the same thickness form calculate uses for the film.
        qAlso = (1 - FEplnt) * D / 2 'Liquid Film thickness in liquid drop deposition
        upleq0 = d5 - d6 * (1 + 13.8 * weberL ^ 0.2 * reynoldsL ^ (-0.6) * (rhoG / muG * qAlso * Math.Sqrt(tauI / rhoG) - 200 * Math.Sqrt(rhoG / rhoL)))
        Return upleq0
    ElseIf inputName = "Oliemans86V" Then
        Dim uG, d4, VG, FE, Kavg, viscWater, viscDeltaV, hDPHVT, values As Double
        Dim dh, muc As Double
        Dim rhoc, fia, reat, fis, vi, ud, wu As Double
        values = mFlowModel.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue
        ' The unknown is the interfacial friction factor; p(0) is the film position variable, from
        ' which dh is the film thickness (1 - p(0))*D/2.
        d4 = result
        VG = p(0)
        uG = p(1)
        rhoc = p(2)
        muc = p(3)
        FE = p(4)
        dh = (1 - VG) / 2 * D
        ' uG*sqrt(f/2) is a friction velocity, which scales the viscous length 5*muG/rhoG
        ' subtracted from the film thickness below.
        fia = uG * Math.Pow((d4 / 2), 0.5)
        vi = mGasLiquidModel.calcInterfacialVel(VG, FE, "Vertical")
        reat = rhoc * Math.Pow((uG - vi), 2) / sigma * dh
        fis = 30 / reat
        ' The multiplier is clamped between 0.1 and the fixed upper constant before it scales the
        ' film-thickness excess.
        wu = Math.Max(Math.Min(4.242640687119286, fis), 0.1)
        If dh > 5 * muG / rhoG / fia Then
            ud = wu * (dh - (5 * muG / rhoG / fia))
        Else
            ud = 0
        End If
        ' The effective roughness never drops below the pipe roughness parameter.
        ud = (Math.Max(ud, values))
        hDPHVT = mGasLiquidModel.getDHCAnnularMist(VG)
        viscWater = muc
        viscDeltaV = (rhoc * hDPHVT * uG) / viscWater
        ' Below 2100 the residual vanishes at the laminar value f = 16/Re; above it, at the root
        ' of a Colebrook-style relation in 1/sqrt(f) that uses ud as the roughness.
        If viscDeltaV < 2100 Then
            Kavg = (16 / viscDeltaV) - d4
        Else
            Kavg = (1 / (Math.Pow(d4, 0.5)) - 3.48 + 4 * Math.Log10(2 * ud / hDPHVT + 9.35 / (Math.Pow(d4, 0.5) * viscDeltaV)))
        End If
        Return Kavg
    ElseIf inputName = "Oliemans86H" Then
        Dim d4, uG, VG, Kavg, viscWater, viscDeltaV, hDPHVT, values As Double
        Dim dh, muc, FE As Double
        Dim rhoc, fia, fis, VI, ud, wu As Double
        values = mFlowModel.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue
        d4 = result
        VG = p(0)
        uG = p(1)
        rhoc = p(2)
        muc = p(3)
        FE = p(4)
        dh = (1 - VG) / 2 * D
        fia = uG * Math.Pow((d4 / 2), 0.5)
        VI = mGasLiquidModel.calcInterfacialVel(VG, FE, "Horizontal")
        ' fis rises smoothly from 0 to 0.01 with the slip speed, reaching 0.005 when |uG - VI|
        ' equals 3.
        fis = 0.01 * (1 + Math.Tanh(Math.Abs(uG - VI) - 3.0)) / 2
        wu = 4.242640687119286
        ' Unlike the vertical form, the viscous-length excess is clipped at 0 and capped at fis
        ' before scaling by the constant.
        ud = wu * Math.Min(Math.Max(dh - 5 * muG / rhoG / fia, 0.0), fis)
        ud = Math.Max(ud, values)
        hDPHVT = mGasLiquidModel.getDhgStratified(VG)
        viscWater = muc
        viscDeltaV = (rhoc * hDPHVT * uG) / viscWater
        If viscDeltaV < 2100 Then
            ' The sign is reversed from the vertical branch, but the laminar root is still f =
            ' 16/Re.
            Kavg = d4 - (16 / viscDeltaV)
        Else
            Kavg = (1 / (Math.Pow(d4, 0.5)) - 3.48 + 4 * Math.Log10(2 * ud / hDPHVT + 9.35 / (Math.Pow(d4, 0.5) * viscDeltaV)))
        End If
        Return Kavg
    ElseIf inputName = "Stratified Liquid Layer Thickness" Then
        Dim hL As Double
        Dim qaltheta, Y As Double
        hL = result
        qaltheta = p(0)
        ' The first term is the segment fraction for a dimensionless level hL in -1..1: hL = 0
        ' gives 0.5, hL = 1 gives 0 and hL = -1 gives 1. So p(0) = 0.5 has its root at hL = 0.
        Y = (Math.Acos(hL) - hL * Math.Sqrt(1 - hL ^ 2)) / Math.PI - qaltheta
        Return Y
    ElseIf inputName = "Liquid Film At Pipe Bottom" Then
        Dim hL, A, AL, SI, SL, tauL, tauG, tauI, SG, FE, rhoC, muC, AG, inclination As Double
        Dim VG, VL As Double
        inclination = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
        hL = result
        ' Entrainment, core properties and the area split are rebuilt for each trial hL the same
        ' way calculate builds them after the solve.
        FE = calcEntrainmentFraction("Display")
        rhoC = mGasLiquidModel.getGasCoreDensity(Vsg, Vsl, FE)
        muC = mGasLiquidModel.getGasCoreViscosity(Vsg, Vsl, FE)
        A = Math.PI * D ^ 2 / 4
        AG = mGasLiquidModel.getAGStratified(hL)
        AL = mGasLiquidModel.getALStratified(hL)
        VG = A / AG * (Vsg + Vsl * FE)
        VL = Vsl * A / AL * (1 - FE)
        SL = mGasLiquidModel.getSLStratified(hL)
        SG = mGasLiquidModel.getSGStratified(hL)
        SI = mGasLiquidModel.getSiStratified(hL)
        Dim reynoldsG, FG, DhG As Double
        DhG = mGasLiquidModel.getDhgStratified(hL)
        reynoldsG = rhoC * VG * DhG / muC
        FG = mGasLiquidModel.calcFrictionFactor(reynoldsG)
        tauG = 0.5 * FG * rhoC * VG ^ 2
        tauL = mGasLiquidModel.getTaulStratified(VL, "T3", hL)
        Dim figa, VI As Double
        figa = fiAM("Oliemans86H", hL, rhoC, muC, FE)
        VI = mGasLiquidModel.calcInterfacialVel(hL, FE, "Horizontal")
        tauI = 0.5 * figa * rhoC * (VG - VI) * Math.Abs(VG - VI)
        ' Subtracting the core momentum balance from the film balance removes the shared pressure
        ' gradient; the root is the hL at which both layers see the same gradient.
        Return tauL * SL / AL - tauG * SG / AG - tauI * SI * (1 / AL + 1 / AG) + (rhoL - rhoC) * GRAVACCELERATION * Math.Sin(inclination)
    Else
        Dim hL, inclination, g, FE, rhoC, muC, UC, fic As Double
        Dim surfEnergy As String
        Dim reynoldsF, FF As Double
        Dim DhF, up, AC, AF, SF, tauF As Double
        inclination = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
        g = GRAVACCELERATION
        hL = result
        FE = calcEntrainmentFraction("Display")
        rhoC = mGasLiquidModel.getGasCoreDensity(Vsg, Vsl, FE)
        muC = mGasLiquidModel.getGasCoreViscosity(Vsg, Vsl, FE)
        ' Core and film velocities depend on the trial hL through the ring geometry.
        UC = mGasLiquidModel.getVCAM(Vsg, Vsl, FE, hL)
        'This assumes that VL is superficial liquid velocity
        up = mGasLiquidModel.getVFAM(Vsl, FE, hL)
        DhF = mGasLiquidModel.getDHFAnnularMist(hL)
        reynoldsF = rhoL * up * DhF / muL
        FF = mGasLiquidModel.calcFrictionFactor(reynoldsF)
        surfEnergy = "Oliemans86V"
        fic = fiAM(surfEnergy, hL, rhoC, muC, FE)
        Dim vi, tauI As Double
        vi = mGasLiquidModel.calcInterfacialVel(hL, FE, "Vertical")
        tauI = 0.5 * fic * rhoC * (UC - vi) * Math.Abs(UC - vi)
        tauF = 0.5 * FF * rhoL * up ^ 2
        SF = mGasLiquidModel.getSFAnnularMist()
        Dim SIC As Double
        SIC = mGasLiquidModel.getSIAMAnnularMist(hL)
        AF = mGasLiquidModel.getAFAnnularMist(hL)
        AC = mGasLiquidModel.getACAnnularMist(hL)
        ' The same combined balance as the film-at-bottom case, but the core has no wall term, so
        ' only film wall shear, interfacial shear and the density-difference weight remain.
        Return (tauF * SF / AF) - (tauI * SIC * (1 / AF + 1 / AC)) + (rhoL - rhoC) * g * Math.Sin(inclination)
    End If
End Function
''' <summary>
''' Interfacial friction factor chosen by Kword: Gomez99 is explicit, and the other branches solve a
''' getFunctionValue residual with a nested Solver. An unmatched Kword returns 0, the default of the
''' return variable.
''' </summary>
Function fiAM(ByVal Kword As String, ByVal Y As Double, ByVal rhoC As Double, ByVal muC As Double, ByVal FE As Double) As Double
    Dim D, Gsl, Gsg, rhoL, rhoG, muL, muG As Double
    ' Parameters are read through mGasLiquidModel here, not mFlowModel; Gsl and Gsg hold the
    ' superficial liquid and gas velocities.
    D = mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
    Gsl = mGasLiquidModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
    Gsg = mGasLiquidModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
    rhoL = mGasLiquidModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
    rhoG = mGasLiquidModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
    muL = mGasLiquidModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
    muG = mGasLiquidModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue
    Dim DhF, vf, reynoldsF As Double
    DhF = mGasLiquidModel.getDHFAnnularMist(Y)
    vf = mGasLiquidModel.getVFAM(Gsl, FE, Y)
    reynoldsF = rhoL * vf * DhF / muL
    Dim FG As Double
    If Kword = "Gomez99" Then
        Dim inclination As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
        Dim VSC, reynoldsC, fencorrect, frcorrect, FCC As Double
        Dim R1, R2, reynoldsL As Double
        VSC = mGasLiquidModel.getVSCAM(Gsg, Gsl, FE)
        reynoldsC = rhoC * D * VSC / muC
        reynoldsL = rhoG * Gsg * D / muG
        ' Smooth-pipe base 0.046 Re^-0.2 on the core Reynolds number.
        FG = 0.046 * reynoldsC ^ (-0.2)
        fencorrect = ((0.707 * (reynoldsF) ^ 0.5) ^ 2.5 + (0.0379 * (reynoldsF) ^ 0.9) ^ 2.5) ^ 0.4 / reynoldsL ^ 0.9 * (muL / muG) * Math.Sqrt(rhoG / rhoL)
        R1 = 1 + 850 * fencorrect
        R2 = 1 + 300 * (1 - Y) / 2
        ' Weights R1 by cos² and R2 by sin² of the inclination, so horizontal uses only R1 and
        ' vertical only R2. Example at 90 degrees with Y = 0.98: R2 = 1 + 300*0.01 = 4, giving
        ' four times the base.
        frcorrect = R1 * (Math.Cos(inclination) ^ 2) + R2 * (Math.Sin(inclination) ^ 2)
        FCC = frcorrect * FG
        fiAM = FCC
        Return fiAM
    ElseIf Kword = "Oliemans86V" Then
        Dim VG As Double
        Dim reynoldsC, FI0 As Double
        Dim p(4) As Double
        VG = mGasLiquidModel.getVCAM(Gsg, Gsl, FE, Y)
        Dim solv As Solver = New Solver(Me)
        p(0) = Y
        p(1) = VG
        p(2) = rhoC
        p(3) = muC
        p(4) = FE
        reynoldsC = rhoG * VG * D / muG
        FI0 = 0.046 * reynoldsC ^ (-0.2)
        ' The bracket runs from a tenth of the smooth-pipe value up to 1. Example: a Reynolds
        ' number of 100000 gives FI0 = 0.0046 and a low bound of 0.00046.
        solv.lowbound = FI0 * 0.1
        solv.upbound = 1
        fiAM = solv.getSingleSolution(p, "Oliemans86V")
    ElseIf Kword = "Oliemans86H" Then
        Dim VG, FI0 As Double
        Dim p(4) As Double
        Dim A, AG As Double
        A = Math.PI * D ^ 2 / 4
        AG = mGasLiquidModel.getAGStratified(Y)
        ' Core velocity uses the stratified gas area, as in the shallow branch of calculate.
        VG = (A / AG * (Gsg + (Gsl * FE)))
        Dim solv As Solver = New Solver(Me)
        p(0) = Y
        p(1) = VG
        p(2) = rhoC
        p(3) = muC
        p(4) = FE
        Dim reynoldsC As Double
        reynoldsC = rhoG * VG * D / muG
        FI0 = 0.046 * reynoldsC ^ (-0.2)
        solv.lowbound = FI0 * 0.1
        solv.upbound = 1
        fiAM = solv.getSingleSolution(p, "Oliemans86H")
    ElseIf Kword = "Ambrosini91" Then
        Dim Vair, FI0, reynoldsV As Double
        Dim p(4) As Double
        Vair = mGasLiquidModel.getVCAM(Gsg, Gsl, FE, Y)
        reynoldsV = rhoG * Vair * D / muG
        FI0 = 0.046 * reynoldsV ^ (-0.2)
        Dim solv As Solver = New Solver(Me)
        ' Packs the base factor, film position, core velocity, film velocity and core density, in
        ' that order; this bracket starts at the base factor itself rather than a tenth of it.
        p(0) = FI0
        p(1) = Y
        p(2) = Vair
        p(3) = vf
        p(4) = rhoC
        solv.lowbound = FI0
        solv.upbound = 1
        fiAM = solv.getSingleSolution(p, "Ambrosini91")
    End If
    Return fiAM
End Function
Overrides Function heatLoss() As Double
    Dim ht As HeatLossModel
    ' Heat loss is delegated to a single-phase model built on this object and its pipe section.
    Trace.Write("Assumption is that annular flow heat loss is the same as for single phase flow")
    Dim fc As FlowCharacteristics = Me
    ht = New SinglePhaseHeatLossModel(fc, mPipeSection)
    Return ht.heatLoss()
End Function
Overrides Function getLiquidLayerThickness() As Double
    Return m_FilmThickness
End Function
Overrides Function getTotalPressureDrop() As Double
    Return m_DPtotal
End Function
Overrides Function getLiquidHoldUp() As Double
    Return m_Rl
End Function
Overrides Function getWallLiquidShearStress() As Double
    Return m_taul
End Function
Overrides Function getInSituLiquidLayerVelocity() As Double
    ' Film velocity (index 0), not the mean liquid velocity.
    Return m_Vl(0)
End Function
Overrides Function getInSituLiquidVelocity() As Double
    ' Mean in-situ liquid velocity, Vsl divided by hold-up.
    Return m_Vl(1)
End Function
Overrides Function getInSituGasVelocity() As Double
    Return m_Vg
End Function
''' <summary>
''' The K getters return the film thickness and film area that calculate stored, unchanged.
''' </summary>
Overrides Function getLiquidLayerThicknessK() As Double
    Return m_FilmThicknessK
End Function
Overrides Function getLiquidLayerAreaK() As Double
    Return m_AK
End Function
Overrides Function getInterfacialPerimeter() As Double
    Return m_SI
End Function
Overrides Function getInterfacialShearStress() As Double
    Return m_tauI
End Function
Overrides Function getLiquidLayerPerimeter() As Double
    Return m_Sl
End Function
Overrides Function calcWettingFactor() As Double
    Dim theta As Double
    Dim inclination As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue
    ' Inclination stays in degrees here, matching the threshold. Returns π above the threshold,
    ' otherwise acos(1 - 2h/D); since h = D(1 - s1)/2 this equals acos(s1), so h = D/4 gives π/3.
    If Math.Abs(inclination) > GasLiquidFlow.inclinationStratifiedAnnular Then theta = Math.PI Else theta = Math.Acos(1 - 2 * getLiquidLayerThickness() / mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue)
    Return theta
End Function
Overrides Function getEntrainmentFraction() As Double
    Return m_FE
End Function
Overrides Function getHydraulicLiqDiameter() As Double
    Return m_Dhl
End Function
End Class
