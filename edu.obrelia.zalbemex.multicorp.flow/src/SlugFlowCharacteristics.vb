Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources


'
'   Last updated on 08/10/08
'
' slug flow characteristics
<Serializable()>
Public Class SlugFlowCharacteristics : Inherits GasLiquidFlowCharacteristics

    ''' <summary>
    ''' All results are computed once, by calculate() from the constructor. The getters only
    ''' return these fields, so after a failed calculation they hold NaN.
    ''' </summary>
    Private m_Vg As Double ' In situ gas velocity
    ''' <summary>
    ''' Index 0 is the slug body (mixture) velocity, 1 the slug front velocity, 2 the film
    ''' velocity and 3 vsl divided by the average holdup. The getters below depend on this
    ''' order.
    ''' </summary>
    Private m_Vl() As Double = New Double(3) {} ' liquid velocities
    Private m_taul As Double ' wall liquid shear stress
    Private m_taulsf As Double ' wall shear stress in slug front
    Private m_Rl As Double ' average liquid holdup
    Private m_DPtotal As Double ' total pressure drop, pascal
    Private m_SlugFreq As Double ' Slug frequency, 1/min
    Private m_hL As Double ' Liquid layer thickness
    Private m_hLfilm As Double 'Liquid layer thickness inside film
    Private m_Dhl As Double 'liquid hydraulic diameter
    Private m_RlLS As Double 'liquid holdup in the slug

    Private m_AK As Double 'cross-sectional area occupied by liquid
    Private m_Sl As Double ' wetted perimeter for liquid phase
    Private m_taulF As Double ' wall shear stress in liquid film
    Private m_AlF As Double 'cross-sectional area occupied by liquid film
    Private m_Betalength As Double ' slug relative length

    Sub New(ByVal glf As GasLiquidFlow, ByRef section As multicorp.linetopography.PipeSection)
        MyBase.New(glf, section)
        ' calculate() catches its own exceptions, so construction succeeds even when the flow
        ' solution fails.
        calculate()
    End Sub

    Public Overrides Sub calculate()
        Try
            Dim C0, DPgrav, DPfrict, DPfilm, VSM, Vtb, Vbub, ReSlug, ReSF, CLK, RLK, RlF, aF, VlF, Vg, Vm, Vl, Betalf As Double
            Dim DenSlug, VisSlug, fSlug, fSF, AlF, Dfsf, hLnorm, hLnormVert As Double
            Dim g As Double = GRAVACCELERATION ' acceleration due to gravity, m/s^2
            Dim vsl As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue ' INPUT superficial liquid velocity, m/s
            Dim vsg As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue ' INPUT superficial gas velocity, m/s
            Dim beta As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue ' INPUT inclination angle, degrees
            Dim db As Double = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue ' INPUT pipe diameter, m
            Dim Dm As Double = Math.PI * db ^ 2 / 4 ' pipe cross-sectional area, m^2
            Dim DenL As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue ' liquid density, kg/m^3
            Dim DenG As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue ' gas density, kg/m^3
            ' This reads the same inclination parameter as beta, converted to radians; e.g. 30
            ' degrees gives 0.5236.
            Dim theta As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI ' inclination angle, radians
            Dim sigmal As Double = mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue ' gas-liquid surface tension
            Dim VisL As Double = mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue ' liquid viscosity
            Dim VisG As Double = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue ' gas viscosity
            VSM = vsg + vsl ' mixture velocity, m/s
            Dim solParams As Double()
            Dim TaulF, TauI, Sl, Si As Double
            ' Liquid properties are combined with the mixture velocity; e.g. 2 m/s, 0.1 m,
            ' 1000 kg/m^3 and 0.001 Pa s give 200000.
            Dim [ReM] As Double = VSM * db * DenL / VisL ' mixture Reynolds number
            ' e.g. 2 m/s in a 0.1 m pipe gives 2 / 0.990 = 2.02.
            Dim FroudeM As Double = VSM / Math.Sqrt(g * db) ' mixture Froude number

            ' distribution coefficient
            If theta > 0 Then
                ' This is reached only for upward flow; horizontal and downward flow always
                ' take C0 = 1.05. Below Reynolds 2100 the laminar value 2 is used.
                If [ReM] < 2100 Then
                    C0 = 2
                ElseIf FroudeM <= 3.5 Then
                    C0 = 1.05 + 0.15 * Math.Sin(theta) ^ 2
                Else
                    C0 = 1.2
                End If
            Else
                C0 = 1.05
            End If

            ' slug front (translational) velocity, m/s
            If FroudeM <= 3.5 Then
                ' Below Froude 3.5 the drift term keeps a horizontal part. Above it only the
                ' inclined part remains, so horizontal high-Froude flow has Vtb = C0 * VSM.
                ' Example: horizontal, 0.1 m, negligible gas density, VSM = 2 gives 1.05 * 2 +
                ' 0.990 * 0.54 = 2.635 m/s.
                Vtb = C0 * VSM + Math.Sqrt(g * db * (DenL - DenG) / DenL) * (0.54 * Math.Cos(theta) + 0.35 * Math.Sin(theta))
            Else
                Vtb = C0 * VSM + Math.Sqrt(g * db * (DenL - DenG) / DenL) * 0.35 * Math.Sin(theta)
            End If
            ' Both branches below assign these again.
            m_Vl(0) = VSM ' In situ liquid layer velocity, m/s
            m_Vl(1) = Vtb ' In situ liquid slug front velocity, m/s

            ' bubble rise velocity, m/s
            Vbub = 1.53 * ((DenL - DenG) * g * sigmal / DenL ^ 2) ^ 0.25

            ' liquid holdup in the slug body
            CLK = 1 / (1 + (VSM / 8.66) ^ 1.39)
            ' The floor is the midpoint between the no-slip liquid fraction vsl/VSM and 1; vsl
            ' = vsg = 1 m/s gives 0.75. The correlation gives 0.885 at VSM = 2, so the floor
            ' is not applied there.
            If CLK < 1 - vsg / VSM / 2 Then CLK = 1 - vsg / VSM / 2
            ' CLK is the slug body liquid holdup (stored as m_RlLS), so RLK is its gas
            ' fraction.
            RLK = 1 - CLK

            Vl = VSM
            Vm = VSM
            Dim rootSolver As New Solver(Me)
            Dim FreqInclined, FreqHorizontal, SlugFreq As Double

            ' The same threshold, in degrees, selects full wetting in calcWettingFactor, so
            ' film geometry and wetting factor follow the same split.
            If Math.Abs(theta) < GasLiquidFlow.inclinationStratifiedAnnular * Math.PI / 180 Then
                ' stratified film region
                solParams = New Double(3) {}
                ' These are forwarded by position to the momentum balance. getFunctionValue
                ' names the slots vsl, vsg, db and beta, but the order Vtb, Vm, VSM, CLK is
                ' what counts.
                solParams(0) = Vtb
                solParams(1) = Vm
                solParams(2) = VSM
                solParams(3) = CLK
                ' Only the cutoff inclination decides here. The search runs downward from near
                ' 1 (no film) toward -1 (film filling the pipe), hence lowbound lies above
                ' upbound.
                If Math.Abs(theta) >= 0 And Math.Abs(theta) < FlowBoundary.cutoffInclination / 180 * Math.PI Then
                    rootSolver.lowbound = 0.995
                    rootSolver.upbound = -0.995
                    hLnorm = rootSolver.getSingleSolution(solParams)
                Else
                    ' Above the cutoff a stepped scan finds the first sign change, and the
                    ' final solve is confined to that bracket.
                    rootSolver.NofMaxSolutions = 1
                    rootSolver.RootFinderStepIncrement = -0.02
                    rootSolver.lowbound = 0.99995
                    rootSolver.upbound = -0.995
                    ' "Nothing" matches neither named case in getFunctionValue, so this
                    ' evaluates MomBalEqSlugLiqFilm.
                    rootSolver.findNumberofSolutions(solParams, "Nothing", "Nothing")
                    rootSolver.lowbound = rootSolver.LowIntervals(0)
                    rootSolver.upbound = rootSolver.HighIntervals(0)
                    hLnorm = rootSolver.getSingleSolution(solParams)
                End If
                AlF = mGasLiquidModel.getALStratified(hLnorm)
                RlF = AlF / Dm ' holdup in liquid-film filled part
                ' e.g. hLnorm = 0.8 in a 0.1 m pipe gives a 0.01 m film.
                Dfsf = db * (1 - hLnorm) / 2 ' liquid film thickness, m
                m_hLfilm = Dfsf
                aF = 1 - RlF
                ' Liquid flow relative to the moving front is the same in slug body and film:
                ' CLK (Vtb - VSM) = RlF (Vtb - VlF). Vtb = 2.635, VSM = 2, CLK = 0.885 and RlF
                ' = 0.3 give 0.762 m/s.
                VlF = Vtb * (1 - CLK / RlF) + VSM * CLK / RlF ' liquid film velocity, m/s
                m_Vl(2) = VlF ' In situ liquid film velocity, m/s
                m_Vl(0) = VSM
                m_Vl(1) = Vtb
                ' This is the same balance for gas: (1 - CLK)(Vtb - VSM) = (1 - RlF)(Vtb -
                ' Vg).
                Vg = Vtb + (VSM - Vtb) * (1 - CLK) / (1 - RlF) ' in situ gas velocity, m/s
                m_Vg = Vg
                ' This follows from vsg = Betalf VSM (1 - CLK) + (1 - Betalf) Vg (1 - RlF).
                ' Betalf is the slug body share of one slug unit.
                Betalf = 1 - (vsg - VSM * (1 - CLK)) / (Vg * (1 - RlF) - VSM * (1 - CLK)) ' relative length of slug
                ' a negative relative slug length falls back to half
                If Betalf < 0 Then Betalf = 0.5
                m_Betalength = Betalf
                ' This is a length-weighted average; e.g. CLK 0.885, RlF 0.3 and Betalf 0.4
                ' give 0.534.
                m_Rl = CLK * Betalf + RlF * (1 - Betalf)
                m_Vl(3) = vsl / m_Rl ' In situ liquid slug body velocity, m/s
                ' A one-element array with this inputName makes getFunctionValue match the
                ' circular-segment area fraction to the average holdup. Holdups below about
                ' 0.0002 or above about 0.9998 have no root within these bounds.
                solParams = New Double(0) {}
                solParams(0) = m_Rl
                rootSolver.lowbound = 0.995
                rootSolver.upbound = -0.995
                Dim hLnormLayer As Double = rootSolver.getSingleSolution(solParams, "Stratified Liquid Layer Thickness")
                ' e.g. m_Rl = 0.5 gives hLnormLayer = 0, a layer of half the diameter.
                m_hL = (1 - hLnormLayer) / 2 * db ' Liquid layer thickness, m
                m_Dhl = mGasLiquidModel.getDhlStratified(hLnormLayer) ' liquid hydraulic diameter
                ' Since RLK = 1 - CLK this is CLK DenL + (1 - CLK) DenG, and viscosity is
                ' mixed the same way.
                DenSlug = (1 - RLK) * DenL + RLK * DenG ' slug density, kg/m^3
                VisSlug = (1 - RLK) * VisL + RLK * VisG ' slug viscosity
                ReSlug = DenSlug * Vl * db / VisSlug
                fSlug = mGasLiquidModel.calcFrictionFactor(ReSlug)
                ' Vl equals VSM, so slug body shear uses the mixture velocity, while the front
                ' shear below uses Vtb.
                m_taul = 0.5 * fSlug * DenSlug * Vl ^ 2
                ReSF = DenSlug * Vtb * db / VisSlug
                fSF = mGasLiquidModel.calcFrictionFactor(ReSF)
                m_taulsf = 0.5 * fSF * DenSlug * Vtb ^ 2
                ' Slug body terms are weighted by Betalf and the film term by 1 - Betalf,
                ' averaging over one slug unit. 4/db is the perimeter-to-area ratio of the
                ' full pipe.
                DPgrav = -g * Math.Sin(theta) * DenSlug * Betalf
                DPfrict = -4 * m_taul / db * Betalf
                Sl = mGasLiquidModel.getSLStratified(hLnorm)
                TaulF = mGasLiquidModel.getTaulStratified(VlF, mGasLiquidModel.getFlowPattern(), hLnorm)
                Si = mGasLiquidModel.getSiStratified(hLnorm)
                TauI = mGasLiquidModel.getTauiStratified(Vg, VlF, mGasLiquidModel.getFlowPattern(), "Nothing", hLnorm)
                ' Film momentum is liquid weight plus interfacial force minus wall force, per
                ' unit film area.
                DPfilm = (-g * Math.Sin(theta) * DenL + (TauI * Si - TaulF * Sl) / AlF) * (1 - Betalf)
                m_DPtotal = DPgrav + DPfrict + DPfilm ' total pressure gradient
            Else
                ' annular film region
                solParams = New Double(3) {}
                solParams(0) = Vtb
                solParams(1) = Vm
                solParams(2) = VSM
                solParams(3) = CLK
                rootSolver.NofMaxSolutions = 1
                ' The scan is finer than the stratified one and runs down to 0. The solved
                ' value is a core-to-pipe diameter ratio, and it is used that way for film
                ' thickness and hydraulic diameter below.
                rootSolver.RootFinderStepIncrement = -0.002
                rootSolver.lowbound = 0.999998
                rootSolver.upbound = 0
                rootSolver.findNumberofSolutions(solParams, "Vertical Flow", "Nothing")
                rootSolver.lowbound = rootSolver.LowIntervals(0)
                rootSolver.upbound = rootSolver.HighIntervals(0)
                hLnormVert = rootSolver.getSingleSolution(solParams, "Vertical Flow")
                AlF = mGasLiquidModel.getAFAnnularMist(hLnormVert)
                RlF = AlF / Dm ' holdup in liquid-film filled part
                Dfsf = db * (1 - hLnormVert) / 2 ' liquid film thickness, m
                m_hLfilm = Dfsf
                aF = 1 - RlF
                VlF = Vtb * (1 - CLK / RlF) + VSM * CLK / RlF ' liquid film velocity, m/s
                m_Vl(2) = VlF
                m_Vl(0) = VSM
                m_Vl(1) = Vtb
                Vg = Vtb + (VSM - Vtb) * (1 - CLK) / (1 - RlF) ' in situ gas velocity, m/s
                m_Vg = Vg
                Betalf = 1 - (vsg - VSM * (1 - CLK)) / (Vg * (1 - RlF) - VSM * (1 - CLK)) ' relative length of slug
                ' A negative relative slug length falls back to half, as in the stratified branch.
                If Betalf < 0 Then Betalf = 0.5
                m_Betalength = Betalf
                m_Rl = CLK * Betalf + RlF * (1 - Betalf)
                m_Vl(3) = vsl / m_Rl
                ' A liquid annulus of holdup m_Rl surrounds a gas core with diameter ratio
                ' sqrt(1 - m_Rl). For example, 0.19 gives 0.9, a 5 mm annulus in a 0.1 m pipe.
                Dim coreRatio As Double = Math.Sqrt(1 - m_Rl)
                m_hL = db * (1 - coreRatio) / 2
                m_Dhl = mGasLiquidModel.getDHFAnnularMist(coreRatio)
                DenSlug = (1 - RLK) * DenL + RLK * DenG
                VisSlug = (1 - RLK) * VisL + RLK * VisG
                ReSlug = DenSlug * Vl * db / VisSlug
                fSlug = mGasLiquidModel.calcFrictionFactor(ReSlug)
                m_taul = 0.5 * fSlug * DenSlug * Vl ^ 2
                ReSF = DenSlug * Vtb * db / VisSlug
                fSF = mGasLiquidModel.calcFrictionFactor(ReSF)
                m_taulsf = 0.5 * fSF * DenSlug * Vtb ^ 2
                DPgrav = -g * Math.Sin(theta) * DenSlug * Betalf
                DPfrict = -4 * m_taul / db * Betalf
                Sl = mGasLiquidModel.getSFAnnularMist()
                Si = mGasLiquidModel.getSIAMAnnularMist(hLnormVert)
                Dim fi, fLF As Double
                Dim DhF As Double = mGasLiquidModel.getDHFAnnularMist(hLnormVert)
                ' Abs keeps the Reynolds number positive when the film flows backward.
                Dim ReLF As Double = DenL * Math.Abs(VlF) * DhF / VisL
                fi = 0.0142 ' interfacial friction factor
                fLF = mGasLiquidModel.calcFrictionFactor(ReLF)
                ' v * |v| keeps the sign, so both stresses reverse with the relative flow
                ' direction.
                TauI = 0.5 * fi * DenG * (Vg - VlF) * Math.Abs(Vg - VlF)
                TaulF = 0.5 * fLF * DenL * VlF * Math.Abs(VlF)
                DPfilm = (-g * Math.Sin(theta) * DenL + (TauI * Si - TaulF * Sl) / AlF) * (1 - Betalf)
                m_DPtotal = DPgrav + DPfrict + DPfilm ' total pressure gradient
            End If

            ' slug frequency
            FreqInclined = 0.8428 * (vsl / (g * db) * (19.75 / VSM + VSM)) ^ 0.25
            ' e.g. vsl = 1 m/s, db = 0.1 m and VSM = 2 m/s give a base of 1.019 * 11.875 =
            ' 12.10 and 0.45 per second.
            FreqHorizontal = 0.0226 * (vsl / (g * db) * (19.75 / VSM + VSM)) ^ 1.2
            ' Horizontal flow uses only FreqHorizontal and vertical flow only FreqInclined.
            ' Downward slopes count like upward ones via Abs.
            SlugFreq = FreqHorizontal * Math.Cos(theta) + FreqInclined * Math.Abs(Math.Sin(theta))
            ' The factor 60 converts per second to per minute; the cap of 180 per minute is
            ' three per second.
            SlugFreq = Math.Min(SlugFreq * 60, 180)
            m_SlugFreq = SlugFreq ' Slug frequency, 1/min
            m_RlLS = CLK ' slug liquid holdup
            ' Both branches set Sl, TaulF and AlF, so these hold for either film geometry.
            m_Sl = Sl
            m_taulF = TaulF
            m_AK = Dm * m_Rl
            m_AlF = AlF
            Trace.WriteLine("Flow Characteristics calculation for slug flow is finished.")
        Catch e As Exception
            ' The exception is only traced, not rethrown; the fields are set to NaN so the getters
            ' do not report them as valid results.
            Trace.WriteLine("Flow Characteristics for slug flow are not computed correctly!", TraceEventType.Error.ToString)
            m_Vg = Double.NaN
            m_taul = Double.NaN
            m_taulsf = Double.NaN
            m_Rl = Double.NaN
            m_DPtotal = Double.NaN
            m_SlugFreq = Double.NaN
            m_hL = Double.NaN
            m_hLfilm = Double.NaN
            m_Dhl = Double.NaN
            m_RlLS = Double.NaN
            m_AK = Double.NaN
            m_Sl = Double.NaN
            m_taulF = Double.NaN
            m_AlF = Double.NaN
            m_Betalength = Double.NaN
            For i As Integer = 0 To m_Vl.Length - 1
                m_Vl(i) = Double.NaN
            Next
        End Try
    End Sub


    ' added for solver
    Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double
        ' inputName selects the equation: the layer-thickness case takes p(0) as target
        ' holdup, and the others forward p(0) to p(3) unchanged.
        Dim vsl, vsg, db, beta As Double
        Dim result_InverseABS As Double

        If inputName = "Stratified Liquid Layer Thickness" Then
            Dim result_slope As Double
            result_slope = result
            Dim ApipeL As Double
            ApipeL = p(0)

            ' This is the segment area fraction for normalized level h: 0 at h = 1, 0.5 at h =
            ' 0 and 1 at h = -1.
            Return (Math.Acos(result_slope) - result_slope * Math.Sqrt(1 - (result_slope) ^ 2)) / Math.PI - ApipeL

        ElseIf inputName = "Vertical Flow" Then
            Dim result_vertical As Double
            result_vertical = result
            vsl = p(0)
            vsg = p(1)
            db = p(2)
            beta = p(3)
            Return mGasLiquidModel.MomBalEqSlugLiqFilmVert(vsl, vsg, db, beta, mGasLiquidModel.getFlowPattern, result_vertical)
        Else
            result_InverseABS = result
            vsl = p(0)
            vsg = p(1)
            db = p(2)
            beta = p(3)
            Return mGasLiquidModel.MomBalEqSlugLiqFilm(vsl, vsg, db, beta, mGasLiquidModel.getFlowPattern, result_InverseABS)
        End If

    End Function

    ''' <summary>
    ''' Steps from a by dx until the function changes sign, then returns the last two points,
    ''' earlier first. If b is reached first, the pair has no sign change and the second point
    ''' may lie at or past b without being evaluated. MomBalEqSlugLiqFilm is used regardless of
    ''' flow geometry.
    ''' </summary>
    Public Function getRootSearch(ByVal p() As Double, ByVal a As Double, ByVal b As Double, ByVal dx As Double) As Double()

        Dim result As Double() = New Double(2) {}
        Dim a_0, b_0, fa, fb As Double

        Dim vsl, vsg, db, beta As Double

        ' solution to the momentum balance equation 

        vsl = p(0)
        vsg = p(1)
        db = p(2)
        beta = p(3)

        b_0 = a
        fa = mGasLiquidModel.MomBalEqSlugLiqFilm(vsl, vsg, db, beta, mGasLiquidModel.getFlowPattern, b_0)
        a_0 = a + dx
        fb = mGasLiquidModel.MomBalEqSlugLiqFilm(vsl, vsg, db, beta, mGasLiquidModel.getFlowPattern, a_0)
        While (fa * fb > 0)
            b_0 = a_0
            fa = fb
            a_0 = b_0 + dx
            If a_0 >= b Then
                Exit While
            End If
            fb = mGasLiquidModel.MomBalEqSlugLiqFilm(vsl, vsg, db, beta, mGasLiquidModel.getFlowPattern, a_0)
        End While

        ' result(0) and result(1) now has effective range for solutions
        result(0) = b_0
        result(1) = a_0

        Return result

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

    Public Overrides Function getWallLiquidShearStressSlugFront() As Double
        Return m_taulsf
    End Function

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
    ''' <summary>
    ''' Returns the same value as getInSituLiquidLayerVelocity, the mixture velocity.
    ''' </summary>
    Public Overrides Function getSlugCylinderVelocity() As Double
        Return m_Vl(0)
    End Function

    Public Overrides Function getLiquidHoldUpSlug() As Double
        Return m_RlLS
    End Function

    ''' <summary>
    ''' Returns the same value as getLiquidLayerThickness.
    ''' </summary>
    Public Overrides Function getLiquidLayerThicknessK() As Double
        Return m_hL
    End Function

    ''' <summary>
    ''' This is pipe area times average holdup, not the film area.
    ''' </summary>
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
    Public Overrides Function heatLoss() As Double
        Dim heatLossModel As HeatLossModel
        ' A new heat loss model is built on every call.
        heatLossModel = New StratifiedSlugFlowHeatLossModel(Me, mPipeSection)
        Return heatLossModel.heatLoss
    End Function
    Public Overrides Function calcWettingFactor() As Double
        Dim beta As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue()
        If (Math.Abs(beta) >= GasLiquidFlow.inclinationStratifiedAnnular) Then
            Return Math.PI
        Else
            ' This is the half-angle subtended by the liquid layer, in radians. Half the
            ' diameter gives pi/2 and a full pipe gives pi, which is also the annular value.
            Return Math.Acos(1 - 2 * getLiquidLayerThicknessK() / mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue())
        End If
    End Function
    Public Overrides Function getRelativeSlugLength() As Double
        Return m_Betalength
    End Function

End Class
