' Computes the annular-mist flow state of one pipe section once, at construction, and stores film
' thickness, holdup, velocities, shear stresses, perimeters, areas, entrainment and total pressure
' gradient in fields that the getters return unchanged. calculate uses a stratified-film model for
' near-horizontal sections and an annular-film model otherwise. It finds the film position with a
' Solver that is handed this object together with a keyword naming a branch of getFunctionValue,
' then derives every stored value from that root. fiAM starts nested solves on other
' getFunctionValue branches to get the interfacial friction factor, calcEntrainmentFraction
' supplies the entrained fraction to all of them, and an exception anywhere in calculate leaves
' every field NaN.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
''' <summary>
''' Flow characteristics for annular-mist flow. Heat loss is taken from single phase
''' flow assumption.
''' </summary>
''' <remarks>Oliemans, R.V.A. (1986) The Two Phase Flow of Gas and Liquids in Pipelines. 
''' Doctoral Dissertation. Univsersity of Technology, The Netherlands.
''' </remarks>
<Serializable()> Public Class AnnularMistFlow
    Inherits GasLiquidFlowCharacteristics
    '****************************************************************************************************
    '***** Equation set 4, 'FE', 'VL', and 'VC' must be solved before solving any other equations *******
    '****************************************************************************************************

    Public Sub New(ByVal glf As GasLiquidFlow, ByRef section As PipeSection)
        MyBase.New(glf, section)
        ' m_Vl has two entries: index 0 is the film (layer) velocity and index 1 is the mean
        ' in-situ liquid velocity Vsl/Rl. It must be sized before calculate, which writes both
        ' entries on success and in the Catch.
        ReDim m_Vl(1)
        ' All getters return fields set here. If calculate fails they are NaN.
        calculate()
    End Sub
    ''' <summary>
    ''' Overwrites every result field on each call. The section inclination chooses the branch, and
    ''' both branches first solve for a dimensionless film position before deriving anything from
    ''' it.
    ''' </summary>
    Public Overrides Sub calculate()
        Try
            '******************************************************************************************************
            '***** Constants, parameters, and calculated values from other models *********************************
            '******************************************************************************************************
            Dim Vsl As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
            Dim Vsg As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
            Dim D As Double = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
            ' Full pipe cross-section; e.g. D = 0.1 gives A0 = 0.007854.
            Dim A0 As Double = System.Math.PI * (D ^ 2) / 4
            ' Inclination is read in degrees and converted to radians so that theta can go
            ' straight into Math.Sin; the threshold comparisons below convert their degree limits
            ' in the same way.
            Dim theta As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * System.Math.PI
            Dim rhoL As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
            Dim rhoC As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
            Dim muL As Double = mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
            Dim muC As Double = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue
            Dim g As Double = GRAVACCELERATION
            Dim solverobj As Solver = New Solver(Me)

            ' Because of Abs, upward and downward slopes shallower than
            ' inclinationStratifiedAnnular degrees both take the stratified branch; steeper
            ' sections, including vertical ones, take the annular branch.
            If System.Math.Abs(theta) < GasLiquidFlow.inclinationStratifiedAnnular * Math.PI / 180 Then
                '************************************************************************************************************
                '***************If horizontal to near horizontal, follow volume averaged approach********************
                '************************************************************************************************************
                Dim stratificationAngle As Double
                ' Below cutoffInclination the film root is solved directly over one interval;
                ' between that cutoff and the stratified/annular threshold, a scan first isolates
                ' the first root.
                If System.Math.Abs(theta) >= 0 And System.Math.Abs(theta) < FlowBoundary.cutoffInclination / 180 * Math.PI Then
                    'search for good guess
                    solverobj.lowbound = 0.9998
                    ' The unknown s later becomes the film thickness D*(1-s)/2, so s = 0 means
                    ' half the diameter and s = 0.9998 means 0.0001*D.
                    solverobj.upbound = 0
                    stratificationAngle = solverobj.getSingleSolution("Liquid Film At Pipe Bottom")

                Else
                    'If system.Math.Abs(theta) > cutoffInclination, the initial table building in solver may run into solution once it has already passed a true solution. If theta>cutoff, it stops and gives the last guess as answer, where it had good solution. FindNumberofSolutions
                    'finds the first solution and increments are ok... This works for films so far. Some warning message was generated when I was testing with Volume Averaging earlier
                    solverobj.NofMaxSolutions = 1
                    ' At a step of -0.002, the range from 0.9998 down to -0.5 is about 750 steps.
                    ' Only the first bracket found is kept.
                    solverobj.RootFinderStepIncrement = -0.002
                    solverobj.lowbound = 0.9998
                    solverobj.upbound = -0.5
                    solverobj.findNumberofSolutions(Nothing, "Liquid Film At Pipe Bottom", "Nothing")
                    ' The first bracket from the scan becomes the interval for the final
                    ' single-root solve.
                    solverobj.lowbound = solverobj.LowIntervals(0)
                    solverobj.upbound = solverobj.HighIntervals(0)
                    stratificationAngle = solverobj.getSingleSolution("Liquid Film At Pipe Bottom")
                End If

                ' Entrainment reads only input parameters, so it is the same value the residual
                ' used during the solve.
                m_FE = calcEntrainmentFraction("Display")
                ' s = 0.9 in a 0.1 m pipe gives a film of 0.1*(1-0.9)/2 = 0.005 m.
                m_FilmThickness = D * (1 - stratificationAngle) / 2
                m_Dhl = mGasLiquidModel.getDhlStratified(stratificationAngle)
                Dim Al As Double = mGasLiquidModel.getALStratified(stratificationAngle)
                ' In this branch the K-suffixed area and thickness are copies of the stratified
                ' film area and thickness.
                m_AK = Al
                m_FilmThicknessK = m_FilmThickness
                ' Holdup adds the film area fraction to the entrained liquid's share of the core
                ' flux. For example, Al/A0 = 0.05, Vsl = 0.1, FE = 0.1 and Vsg = 10 give 0.05 +
                ' 0.01/10.01 ≈ 0.051.
                m_Rl = Al / A0 + Vsl * m_FE / (Vsg + Vsl * m_FE)
                m_Vl(1) = Vsl / m_Rl
                ' Only the non-entrained liquid, (1-FE)*Vsl*A0, passes through the film area. With
                ' FE = 0.1 and Al/A0 = 0.05, a Vsl of 0.1 gives 0.1*0.9/0.05 = 1.8.
                m_Vl(0) = Vsl * A0 * (1 - m_FE) / Al
                Dim Ag As Double = mGasLiquidModel.getAGStratified(stratificationAngle)
                ' Gas plus entrained liquid flux is pushed through the gas area. Since FE is
                ' capped at 0.99, the entrained term never exceeds 0.99*Vsl.
                Dim Vg As Double = A0 / Ag * (Vsg + Vsl * m_FE)
                m_Vg = Vg
                Dim Sl As Double = mGasLiquidModel.getSLStratified(stratificationAngle)
                m_Sl = Sl
                Dim Sg As Double = mGasLiquidModel.getSGStratified(stratificationAngle)
                Dim Si As Double = mGasLiquidModel.getSiStratified(stratificationAngle)
                m_SI = Si
                ' Core viscosity and density mix gas and droplets by FE, so the core Reynolds
                ' number and wall friction use mixture properties rather than pure-gas ones.
                Dim muG As Double = mGasLiquidModel.getGasCoreViscosity(Vsg, Vsl, m_FE)
                Dim rhoG As Double = mGasLiquidModel.getGasCoreDensity(Vsg, Vsl, m_FE)
                Dim DhG As Double = mGasLiquidModel.getDhgStratified(stratificationAngle)
                Dim redG As Double = (rhoG * Vg * DhG) / (muG)
                Dim f As Double = mGasLiquidModel.calcFrictionFactor(redG)
                Dim tauGW As Double = 0.5 * f * rhoG * Vg ^ 2
                ' Film wall stress comes from the stratified helper with the "T3" option,
                ' evaluated at the film velocity computed above.
                m_taul = mGasLiquidModel.getTaulStratified(m_Vl(0), "T3", stratificationAngle)
                ' The interfacial friction factor is itself a nested root solve on the
                ' "Oliemans86H" branch, where fiAM recomputes the core velocity from the same
                ' expression as Vg.
                Dim fi As Double = fiAM("Oliemans86H", stratificationAngle, rhoG, muG, m_FE)
                Dim VI As Double = mGasLiquidModel.calcInterfacialVel(stratificationAngle, m_FE, "Horizontal")
                ' Multiplying the slip by its absolute value keeps its sign, so an interface
                ' moving faster than the core would give a negative stress and reverse its
                ' pressure contribution.
                Dim tauI As Double = 0.5 * fi * rhoG * (Vg - VI) * System.Math.Abs(Vg - VI)
                m_tauI = tauI
                ' Core momentum balance: wall and interfacial shear on their perimeters, spread
                ' over the gas area, give the frictional gradient, which is negative for positive
                ' stresses.
                Dim dpfriction As Double = -(tauGW * Sg + tauI * Si) / Ag
                ' Only the core density enters the gravity term, so the film's weight is not part
                ' of this gradient; a positive (upward) theta makes the gradient more negative.
                Dim dpAcc As Double = -rhoG * g * Math.Sin(theta)
                m_DPtotal = dpAcc + dpfriction
            Else
                '************************************************************************************************************
                '*********************Non-Horizontal from second equation set (page 54, Oliemans, 1986)******************
                '************************************************************************************************************
                solverobj.NofMaxSolutions = 1
                solverobj.RootFinderStepIncrement = -0.002
                solverobj.lowbound = 0.9998
                solverobj.upbound = -0.5
                'find first solution and try this new solution
                Dim dummy() As Double
                ' "Nothing" matches no named branch in getFunctionValue, so the scan evaluates the
                ' final annular momentum-balance residual with Y as the unknown.
                solverobj.findNumberofSolutions(dummy, "Nothing", "Nothing")
                solverobj.lowbound = solverobj.LowIntervals(0)
                solverobj.upbound = solverobj.HighIntervals(0)
                Dim filmThicknessFraction As Double = solverobj.getSingleSolution()
                ' As in the horizontal branch, the film thickness is D*(1-Y)/2; e.g. Y = 0.95 in a
                ' 0.2 m pipe gives 0.005 m.
                m_FilmThickness = D * (1.0# - filmThicknessFraction) / 2
                ' FE depends only on input parameters, so computing it after the solve still
                ' matches the value used inside the residual.
                Dim FE As Double = calcEntrainmentFraction("Display")
                m_FE = FE
                m_Rl = mGasLiquidModel.getLiquidHoldUpI2Transition(Vsg, Vsl, filmThicknessFraction, FE)
                m_Vl(1) = Vsl / m_Rl
                ' Film and core velocities come from the same annular helpers the residual used,
                ' so they are consistent with the solved Y.
                m_Vl(0) = mGasLiquidModel.getVFAM(Vsl, FE, filmThicknessFraction)
                Dim Vc As Double = mGasLiquidModel.getVCAM(Vsg, Vsl, FE, filmThicknessFraction)
                m_Vg = Vc
                Dim Dhl As Double = mGasLiquidModel.getDHFAnnularMist(filmThicknessFraction)
                m_Dhl = Dhl
                ' Film Reynolds number on the film hydraulic diameter, using pure liquid
                ' properties; its friction factor sets the wall stress 0.5*fl*rhoL*V^2.
                Dim redl As Double = (rhoL * m_Vl(0) * Dhl) / muL
                Dim fl As Double = mGasLiquidModel.calcFrictionFactor(redl)
                Dim muG As Double = mGasLiquidModel.getGasCoreViscosity(Vsg, Vsl, FE)
                Dim rhoG As Double = mGasLiquidModel.getGasCoreDensity(Vsg, Vsl, FE)
                ' A nested solve of the "Oliemans86V" residual gives the interfacial friction
                ' factor at the solved Y.
                Dim fi As Double = fiAM("Oliemans86V", filmThicknessFraction, rhoG, muG, FE)
                Dim VI As Double = mGasLiquidModel.calcInterfacialVel(filmThicknessFraction, FE, "Vertical")
                Dim tauI As Double = 0.5 * fi * rhoG * (Vc - VI) * System.Math.Abs(Vc - VI)
                m_taul = 0.5 * fl * rhoL * m_Vl(0) ^ 2
                Dim Si As Double = mGasLiquidModel.getSIAMAnnularMist(filmThicknessFraction)
                m_SI = Si
                m_Sl = mGasLiquidModel.getSFAnnularMist()
                Dim Ac As Double = mGasLiquidModel.getACAnnularMist(filmThicknessFraction)
                ' Core force balance: interfacial shear over the core area plus the core weight
                ' component. Unlike the horizontal branch, no wall shear term acts on the core.
                m_DPtotal = -(tauI * Si / Ac + rhoG * g * System.Math.Sin(theta))
                ' The film area is the part of the pipe the core does not occupy.
                Dim AK = A0 - Ac
                m_AK = AK
                m_tauI = tauI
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
            m_Vl(0) = Double.NaN
            m_Vl(1) = Double.NaN
        End Try
    End Sub
    ''' <summary>
    ''' Only the "Display" keyword evaluates the correlation; any other string gives 0 (no
    ''' entrainment). The result depends only on gas velocity, gas viscosity, surface tension and
    ''' the gas/liquid density ratio, and is clamped to the range 0 to 0.99.
    ''' </summary>
    Public Function calcEntrainmentFraction(ByVal Input As String) As Double

        Dim rhoL As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim rhoc As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
        Dim muc As Double = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue
        Dim sig As Double = mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue
        Dim Vsg As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
        Dim FE As Double

        If Input = "Display" Then
            ' Worked example: Vsg = 10, muc = 1.8e-5, sig = 0.072 and rhoc/rhoL = 0.01 give
            ' 10000*10*1.8e-5/0.072*0.1 = 2.5. Subtracting 1.5 leaves 1.0, so FE = 1 - exp(-0.125)
            ' ≈ 0.118. A group below 1.5 makes the exponent positive and FE negative.
            FE = (1 - Math.Exp(-0.125 * (10000 * Vsg * muc / sig * Math.Sqrt(rhoc / rhoL) - 1.5)))
        Else : FE = 0
        End If

        ' Negative results from a small group become 0. The 0.99 cap keeps (1-FE) in the film
        ' velocity above zero.
        If FE < 0 Then FE = 0
        If FE > 0.99 Then FE = 0.99

        Return FE
    End Function


    ''' <summary>
    ''' Residual callback for the Solver: result is the trial unknown, p carries branch-specific
    ''' values, and inputName selects the equation, with any unrecognised name falling to the
    ''' annular film balance. The properties read here are pure gas and liquid values; branches
    ''' needing core mixture properties take them from p or recompute them.
    ''' </summary>
    Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double
        Dim function_val As Double
        Dim Vsl As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        Dim Vsg As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
        Dim rhoL As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim rhoG As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
        Dim muL As Double = mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        Dim muG As Double = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue
        Dim sig As Double = mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue

        Dim Y As Double
        Dim SectionDiameter As Double = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue

        If inputName = "Ambrosini91" Then
            '*************************************************************************************************
            '***************************************Equation 4.101********************************************
            '*************************************************************************************************
            'expressed as [ f(y)=y-x=0 ]
            Dim fi As Double = result
            ' p is filled by fiAM in this order: lambdaG, Y, core velocity, film velocity, core
            ' density.
            Dim lambdaG As Double = p(0)
            Y = p(1)
            Dim ReC As Double
            Dim WeC As Double
            Dim VC As Double = p(2)
            Dim VL As Double = p(3)
            Dim hL As Double
            Dim rhoC As Double = p(4)

            ' Reynolds and Weber numbers use the pure gas density and viscosity on the pipe
            ' diameter, while the interfacial stress below uses the core density from p(4).
            ReC = (rhoG * VC * SectionDiameter) / muG
            WeC = (rhoG * VC ^ 2 * SectionDiameter) / sig
            hL = (1 - Y) * SectionDiameter / 2
            Dim tauI As Double = 0.5 * rhoC * fi * (VC - VL) * System.Math.Abs(VC - VL)
            ' The root is the fi equal to lambdaG times the bracketed correction; the correction
            ' uses the trial fi through tauI, so the equation is implicit.
            function_val = fi - lambdaG * (1 + 13.8 * WeC ^ 0.2 * ReC ^ (-0.6) * (((rhoG / muG) * hL * Math.Sqrt(tauI / rhoG)) - (200) * Math.Sqrt(rhoG / rhoL)))

        ElseIf inputName = "Oliemans86V" Then
            '*************************************************************************************************
            '***************************************Equation 4.50*********************************************
            '*************************************************************************************************
            'expressed as [ f(x)=x-y=0 ]

            Dim roughness As Double = mFlowModel.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue
            ' p is filled by fiAM in this order: Y, core velocity, core density, core viscosity,
            ' FE.
            Dim fi As Double = result
            Y = p(0)
            Dim VC As Double = p(1)
            Dim rhoC As Double = p(2)
            Dim muC As Double = p(3)
            Dim FE As Double = p(4)
            Dim hL As Double = (1 - Y) / 2 * SectionDiameter
            ' The velocity scale VC*sqrt(fi/2) is recomputed for each trial fi, so the roughness
            ' DHF below changes with the unknown.
            Dim Vfam As Double = VC * ((fi / 2) ^ 0.5)
            Dim VI As Double = mGasLiquidModel.calcInterfacialVel(Y, FE, "Vertical")
            Dim u As Double = rhoC * (VC - VI) ^ 2 / sig * hL
            Dim J As Double = 30 / u
            'VF - FEM86V (Frederik, M.H. Ph.D Thesis in Delft University, 1984)
            Dim CRITJ As Double = Math.Max(Math.Min(4.242640687119286, J), 0.1)
            Dim DHF As Double
            ' Film height beyond the viscous layer 5*muG/(rhoG*Vfam) counts as roughness; a
            ' thinner film gives 0, and the next line keeps at least the pipe roughness.
            If hL > 5.0 * muG / rhoG / Vfam Then DHF = CRITJ * (hL - 5.0 * muG / rhoG / Vfam) Else DHF = 0
            DHF = Math.Max(DHF, roughness)
            Dim DHC As Double = mGasLiquidModel.getDHCAnnularMist(Y)
            Dim ReC2 As Double = (rhoC * DHC * VC) / muC
            ' Below ReC2 = 2100 the laminar relation fi = 16/Re is used. Above it, the residual is
            ' the implicit log form with relative roughness 2*DHF/DHC.
            If ReC2 < 2100 Then
                function_val = 16 / ReC2 - fi
            Else : function_val = 1 / fi ^ 0.5 - 3.48 + 4 * Math.Log10(2 * DHF / DHC + 9.35 / (fi ^ 0.5 * ReC2))
            End If
        ElseIf inputName = "Oliemans86H" Then
            '*************************************************************************************************
            '***************************************Equation 4.51*********************************************
            '*************************************************************************************************
            'expressed as [ f(x)=x-y=0 ]

            Dim roughness As Double = mFlowModel.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue
            Dim fi As Double = result
            Y = p(0)
            Dim VC As Double = p(1)
            Dim rhoC As Double = p(2)
            Dim muC As Double = p(3)
            Dim FE As Double = p(4)

            Dim hL As Double = (1 - Y) / 2 * SectionDiameter
            Dim VFAM As Double = VC * ((fi / 2) ^ 0.5)
            Dim VI As Double = mGasLiquidModel.calcInterfacialVel(Y, FE, "Horizontal")
            ' uL rises smoothly from 0 to 0.01 around a slip of 3. |VC-VI| = 3 gives 0.005, a slip
            ' of 0 gives about 0.000025, and a large slip approaches 0.01.
            Dim uL As Double = 0.01 * (1 + Math.Tanh(System.Math.Abs(VC - VI) - 3)) / 2
            Dim DHF As Double
            ' The excess film height is floored at 0, capped at uL and then scaled, so before the
            ' roughness floor DHF is at most 4.242640687119286*0.01 ≈ 0.0424.
            DHF = 4.242640687119286 * System.Math.Min(System.Math.Max(hL - 5.0 * muG / rhoG / VFAM, 0), uL)
            DHF = Math.Max(DHF, roughness)
            ' This horizontal form takes the core hydraulic diameter from the stratified gas
            ' geometry rather than the annular one.
            Dim DHC As Double = mGasLiquidModel.getDhgStratified(Y)
            Dim ReC2 As Double = (rhoC * DHC * VC) / muC
            If ReC2 < 2100 Then
                function_val = fi - 16 / ReC2
            Else : function_val = 1 / fi ^ 0.5 - 3.48 + 4 * Math.Log10(2 * DHF / DHC + 9.35 / (fi ^ 0.5 * ReC2))
            End If
        ElseIf inputName = "Stratified Liquid Layer Thickness" Then
            '*****************************************************************************************
            '**********************calculates area of circular segment*********************************
            '*****************geometry from Weast 68th edition page A-28*********************************
            '*****************************************************************************************

            Dim areaFraction As Double = result ' this is a value between 0 and 1
            Dim areaFracInput As Double = p(0)

            'returns either 2 solutions since area fraction is symmetric about x=1.571. The return function value
            ' goes to zero as a solution when it reaches the user/true value of area fraction. Solver methods assume
            'each interval has just the one solution. Restricting the range of the angle between x=0 and x=1.571 or
            'restricting the range of area fraction sent between 0 and 0.5 to avoid the extra roots. Decided to
            'restrict area fraction range and does not need return function value to be modified. Need to enforce range
            'selection in user input sheet 
            function_val = ((System.Math.Acos(areaFraction) - (areaFraction) * Math.Sqrt(1 - areaFraction ^ 2)) / (System.Math.PI)) - areaFracInput

        ElseIf inputName = "Liquid Film At Pipe Bottom" Then
            ' second is the trial stratification value, the same quantity calculate turns into
            ' film thickness.
            Dim second As Double = result
            Dim beta As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
            ' Entrainment and core properties are recomputed on each evaluation but depend only on
            ' inputs, so they stay constant across the solve.
            Dim FE As Double = calcEntrainmentFraction("Display")
            Dim rhoCore As Double = mGasLiquidModel.getGasCoreDensity(Vsg, Vsl, FE)
            Dim muCore As Double = mGasLiquidModel.getGasCoreViscosity(Vsg, Vsl, FE)
            Dim AG0 As Double = Math.PI * SectionDiameter ^ 2 / 4
            Dim FAG As Double = mGasLiquidModel.getAGStratified(second)

            'find the ratio of gas cross sectional area to pipe cross sectional area
            ' the outside ratio corresponds to (As assuming constant flow cross section)/(A0)

            Dim AG As Double = AG0 / FAG * (Vsg + Vsl * FE)

            Dim AL As Double = mGasLiquidModel.getALStratified(second)
            ' AL0 likewise matches calculate's film velocity, (1-FE)*Vsl*A0/AL, and is passed to
            ' the wall-stress helper.
            Dim AL0 As Double = Vsl * AG0 / AL * (1 - FE)

            Dim SL As Double = mGasLiquidModel.getSLStratified(second)
            Dim SG As Double = mGasLiquidModel.getSGStratified(second)
            Dim Si As Double = mGasLiquidModel.getSiStratified(second)
            Dim dpAcc As Double
            Dim dpFredL As Double
            Dim dpFredG As Double
            Dim DhG As Double = mGasLiquidModel.getDhgStratified(second)
            Dim redG As Double = rhoCore * AG * DhG / muCore
            Dim f As Double = mGasLiquidModel.calcFrictionFactor(redG)
            dpFredG = 1 / 2 * f * rhoCore * (AG) ^ 2
            Dim tauL As Double = mGasLiquidModel.getTaulStratified(AL0, "T3", second)
            Dim fiG As Double = fiAM("Oliemans86H", second, rhoCore, muCore, FE)
            Dim VI As Double = mGasLiquidModel.calcInterfacialVel(second, FE, "Horizontal")
            ' The interfacial term keeps the sign of the slip between AG and VI, as in calculate.
            dpFredL = 1 / 2 * fiG * rhoCore * (AG - VI) * System.Math.Abs(AG - VI)
            dpAcc = (rhoL - rhoCore) * GRAVACCELERATION * Math.Sin(beta)
            ' Residual of the combined film and core momentum balances: film wall stress per film
            ' area, minus core wall stress per gas area, minus interfacial stress acting on both
            ' sides, plus the density difference times the gravity component.
            function_val = tauL * SL / AL - dpFredG * SG / FAG - dpFredL * Si * (1 / AL + 1 / FAG) + dpAcc

        Else
            Dim kword As String
            Dim g As Double = GRAVACCELERATION
            Dim beta As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
            ' Y is the trial unknown. kword is fixed to "Oliemans86V", so the vertical friction
            ' factor is used at every inclination that reaches this branch.
            Y = result
            Dim FE As Double = calcEntrainmentFraction("Display")
            Dim rhoC As Double = mGasLiquidModel.getGasCoreDensity(Vsg, Vsl, FE)
            Dim muC As Double = mGasLiquidModel.getGasCoreViscosity(Vsg, Vsl, FE)
            'requires annular flow distribution equation set for given conditions to solve it
            Dim VC As Double = mGasLiquidModel.getVCAM(Vsg, Vsl, FE, Y)
            Dim VL2 As Double = mGasLiquidModel.getVFAM(Vsl, FE, Y)
            Dim DHL As Double = mGasLiquidModel.getDHFAnnularMist(Y)
            Dim REL As Double = rhoL * VL2 * DHL / muL
            Dim F As Double = mGasLiquidModel.calcFrictionFactor(REL)

            kword = "Oliemans86V"

            Dim fi As Double = fiAM(kword, Y, rhoC, muC, FE)

            ' interfacial velocity
            Dim VI As Double = mGasLiquidModel.calcInterfacialVel(Y, FE, "Vertical")

            'interfacial stress
            Dim tauI As Double = 0.5 * fi * rhoC * (VC - VI) * System.Math.Abs(VC - VI)

            Dim taul As Double = 0.5 * F * rhoL * VL2 ^ 2

            Dim SL As Double = mGasLiquidModel.getSFAnnularMist()
            Dim SI As Double = mGasLiquidModel.getSIAMAnnularMist(Y)
            Dim AF As Double = mGasLiquidModel.getAFAnnularMist(Y)
            Dim AC As Double = mGasLiquidModel.getACAnnularMist(Y)

            ' Same structure as the stratified residual, using annular film and core areas; for a
            ' vertical upward section sin(beta) = 1, so the gravity term is (rhoL - rhoC)*g.
            function_val = taul * SL / AF - tauI * SI * (1 / AF + 1 / AC) + (rhoL - rhoC) * g * Math.Sin(beta)

        End If

        Return function_val
    End Function

    ''' <summary>
    ''' Returns the interfacial friction factor chosen by Kword. "Gomez99" is explicit, while the
    ''' other three named keywords each solve the matching getFunctionValue branch, passing a
    ''' five-element array. Any other keyword leaves the Double return value at 0.
    ''' </summary>
    Public Function fiAM(ByVal Kword As String, ByVal Y As Double, ByVal rhoC As Double, ByVal muC As Double, ByVal FE As Double) As Double
        ' Inputs here come from mGasLiquidModel, whereas the other methods read them from
        ' mFlowModel.
        Dim D As Double = mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        Dim VSl As Double = mGasLiquidModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        Dim VSG As Double = mGasLiquidModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
        Dim rhoL As Double = mGasLiquidModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim rhoG As Double = mGasLiquidModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
        Dim muL As Double = mGasLiquidModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        Dim muG As Double = mGasLiquidModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue

        'Film Reynolds Number
        Dim DHF As Double = mGasLiquidModel.getDHFAnnularMist(Y)
        Dim VL2 As Double = mGasLiquidModel.getVFAM(VSl, FE, Y)
        ' ReL is used only by the "Gomez99" branch; VL2 is also packed for "Ambrosini91".
        Dim ReL As Double = (rhoL * VL2 * DHF) / muL

        If Kword = "Gomez99" Then
            Dim theta As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
            Dim coreVel As Double = mGasLiquidModel.getVSCAM(VSG, VSl, FE)
            Dim reG As Double = (rhoC * D * coreVel) / muC
            Dim reSG = (rhoG * VSG * D) / muG
            Dim lambdaG As Double = 0.046 * reG ^ (-0.2)
            Dim tmp As Double = 0.707 * ReL ^ 0.5
            Dim C2 As Double = 0.0379 * ReL ^ 0.9
            Dim dp21 = ((((tmp ^ 2.5) + (C2 ^ 2.5)) ^ 0.4)) / (reSG ^ (0.9)) * (muL / muG) * Math.Sqrt(rhoG / rhoL)
            Dim c3 As Double = 1 + 850 * dp21
            ' c4 grows as the film thickens, i.e. as Y falls: Y = 0.9 gives 1 + 300*0.05 = 16.
            Dim c4 As Double = 1 + 300 * (1 - Y) / 2
            ' Blends the two corrections by inclination: theta = 0 gives c3*lambdaG, and a
            ' vertical section gives c4*lambdaG.
            fiAM = ((c3 * (Math.Cos(theta)) ^ 2) + (c4 * (Math.Sin(theta)) ^ 2)) * lambdaG
        ElseIf Kword = "Oliemans86V" Then
            Dim VC As Double = mGasLiquidModel.getVCAM(VSG, VSl, FE, Y)
            Dim solverobj As Solver = New Solver(Me)
            Dim tmp(4) As Double
            tmp(0) = Y
            tmp(1) = VC
            tmp(2) = rhoC
            tmp(3) = muC
            tmp(4) = FE
            Dim REC As Double = (rhoG * VC * D) / muG
            ' lambdaG = 0.046*Re^-0.2 uses pure gas properties and only sets the lower search
            ' bound. Re = 1e5 gives 0.0046 and a bound of 0.00046; the upper bound is fixed at 1.
            Dim lambdaG As Double = 0.046 * REC ^ (-0.2)
            solverobj.lowbound = lambdaG * 0.1
            solverobj.upbound = 1
            ' The array order must match the p indices read in the "Oliemans86V" branch of
            ' getFunctionValue.
            fiAM = solverobj.getSingleSolution(tmp, Kword)
        ElseIf Kword = "Oliemans86H" Then
            Dim A0 As Double = (Math.PI * D ^ 2) / 4
            Dim Ag As Double = mGasLiquidModel.getAGStratified(Y)
            ' Core velocity over the stratified gas area, the same expression calculate uses for
            ' Vg.
            Dim VG As Double = A0 / Ag * (VSG + VSl * FE)
            Dim solverobj As Solver = New Solver(Me)
            Dim tmp(4) As Double
            tmp(0) = Y
            tmp(1) = VG
            tmp(2) = rhoC
            tmp(3) = muC
            tmp(4) = FE
            Dim REG As Double = (rhoG * VG * D) / muG
            Dim lambdaG86H As Double = 0.046 * REG ^ (-0.2)
            solverobj.lowbound = lambdaG86H * 0.1
            solverobj.upbound = 1
            fiAM = solverobj.getSingleSolution(tmp, Kword)
        ElseIf Kword = "Ambrosini91" Then
            Dim VC As Double = mGasLiquidModel.getVCAM(VSG, VSl, FE, Y)
            Dim REC As Double = (rhoG * VC * D) / muG
            Dim lambdaG91 As Double = 0.046 * REC ^ (-0.2)
            Dim solverobj As Solver = New Solver(Me)
            Dim tmp(4) As Double
            tmp(0) = lambdaG91
            tmp(1) = Y
            tmp(2) = VC
            tmp(3) = VL2
            tmp(4) = rhoC
            ' Unlike the Oliemans keywords, the lower bound here is lambdaG itself, which is the
            ' value fi takes when the residual's correction term vanishes.
            solverobj.lowbound = lambdaG91
            solverobj.upbound = 1
            fiAM = solverobj.getSingleSolution(tmp, Kword)

        End If

    End Function

    ''' <summary>
    ''' Builds a new single-phase heat-loss model on this object and section at every call; film and
    ''' entrainment results do not enter it.
    ''' </summary>
    Public Overrides Function heatLoss() As Double
        Trace.Write("Assumption is that annular flow heat loss is the same as for single phase flow")
        Dim heatLosson As SinglePhaseHeatLossModel
        heatLosson = New SinglePhaseHeatLossModel(Me, mPipeSection)
        Return heatLosson.heatLoss
    End Function
    Public Overrides Function getLiquidLayerThickness() As Double
        Return m_FilmThickness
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

    ''' <summary>
    ''' Returns the film velocity (index 0), as opposed to the mean liquid velocity Vsl/Rl returned
    ''' by getInSituLiquidVelocity.
    ''' </summary>
    Public Overrides Function getInSituLiquidLayerVelocity() As Double
        Return m_Vl(0)
    End Function

    Public Overrides Function getInSituLiquidVelocity() As Double
        Return m_Vl(1)
    End Function

    Public Overrides Function getInSituGasVelocity() As Double
        Return m_Vg
    End Function
    ''' <summary>
    ''' Both calculate branches set this equal to the film thickness. getLiquidLayerAreaK returns Al
    ''' in the stratified branch and A0 minus the core area in the annular branch.
    ''' </summary>
    Public Overrides Function getLiquidLayerThicknessK() As Double
        Return m_FilmThicknessK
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

    Public Overrides Function getLiquidLayerPerimeter() As Double
        Return m_Sl
    End Function

    ''' <summary>
    ''' Returns an angle in radians: pi for steep sections, otherwise acos(1 - 2h/D) from the stored
    ''' film thickness h. h = 0 gives 0 and h = D/2 gives pi/2, and a failed calculate (NaN
    ''' thickness) gives NaN. The inclination is compared in degrees, the same unit as the
    ''' threshold.
    ''' </summary>
    Public Overrides Function calcWettingFactor() As Double
        Dim theta As Double

        If System.Math.Abs(mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue) > GasLiquidFlow.inclinationStratifiedAnnular Then
            theta = Math.PI
        Else : theta = Math.Acos(1.0# - (2.0# * getLiquidLayerThickness()) / mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue)
        End If

        Return theta
    End Function

    Public Overrides Function getEntrainmentFraction() As Double
        Return m_FE
    End Function

    Public Overrides Function getHydraulicLiqDiameter() As Double
        Return m_Dhl
    End Function

End Class
