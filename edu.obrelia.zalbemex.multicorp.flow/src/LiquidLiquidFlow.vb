Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.util.plot

''' <summary>
''' This class controls the calculations and communicates with GUI classes
''' </summary>
''' <remarks></remarks>
<Serializable()> Public Class LiquidLiquidFlow
    Inherits AbstractLiquidFlowModel
    Implements edu.obrelia.zalbemex.modeling.observer.ParameterValueChangeListener

    Public m_CriticalVelocity As Double ' This is superficial flow rate
    Public m_CriticalMixtureVelocity As Double ' This is in pipe mixture critical velocity
    Public m_FE As Double
    Public m_OilLayerVelocity As Double
    Public m_WallShearStress_WaterLayer As Double
    Public m_DPTotal As Double

    Public Sub New(ByVal c As edu.obrelia.zalbemex.multicorp.basemodel.AbstractCase)
        MyBase.New(c)
        mModelName = NameList.MODEL_NAME_LIQUID_LIQUID_MODEL
    End Sub

#Region "Constructors"

    Public Sub New()
        mModelName = NameList.MODEL_NAME_LIQUID_LIQUID_MODEL
    End Sub
#End Region


    ' declaring the local variables

    Dim h As Double
    ''' <summary>
    ''' UW, UO, TauW, TauO, DPtotal and funcF are overwritten by every llMomentum call. Read
    ''' them only straight after a call made with the thickness you want.
    ''' </summary>
    Dim UW As Double
    Dim UO As Double
    Dim TauW As Double
    Dim TauO As Double
    Dim DPtotal As Double
    Dim funcF As Double

    Public Overrides Function getFlowType() As Integer
        Return 2
    End Function

    Public Overrides Sub setupParamsDependency()

        ' A CORROSION_TYPE of 0 stops setup with an exception. Listeners and velocity syncing
        ' are wired only for a nonzero type.
        If Me.getCorrosionCase().getParameter(NameList.CORROSION_TYPE).getIntegerValue <> 0 Then
            Me.setLogicOfVelocityInputType()
        Else
            Throw New Exception("Chemical composition is not available. Please select corrosion type! ")
        End If


    End Sub

    Public Sub setLogicOfVelocityInputType()
        Dim vp As OptionParameter = Me.getParameter(NameList.VELOCITY_INPUT_TYPE)

        ' This hooks the input-type option first, then applies the listener state for the
        ' current mode, then brings the dependent values in line.
        AddHandler vp.optionChanged, AddressOf Me.listenToVelocityChange
        listenToVelocityChange()
        syncVelocityRelateParameters()
    End Sub

    Public Sub listenToVelocityChange()
        Dim iv As Integer = Me.getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue
        Dim wcp As Parameter = Me.getParameter(NameList.WATER_CUT)
        Dim vop As Parameter = Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY)
        Dim vwp As Parameter = Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY)
        Select Case iv
            ' Mode 1 (mixture velocity and water cut) derives Vso and Vsw, so this model stops
            ' listening to them. Mode 0 treats them as inputs and listens.
            Case 1
                'mixture_velocity is being updated by sync function. it should not response to other parameter's change
                vop.removeListener(Me)
                vwp.removeListener(Me)
            Case 0
                vop.registerListener(Me)
                vwp.registerListener(Me)
        End Select
    End Sub

    Public Sub syncVelocityRelateParameters()
        Select Case Me.getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue
            Case 1
                ' Example: Vm = 2 m/s and water cut 0.25 give Vsw = 0.5 and Vso = 1.5 m/s.
                Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(Me.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue * Me.getParameter(NameList.WATER_CUT).getDoubleValue, True, True)
                Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue(Me.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue * (1 - Me.getParameter(NameList.WATER_CUT).getDoubleValue), True, True)
            ' Water cut is Vsw / (Vsw + Vso). When both are zero, this is 0/0, and the stored
            ' water cut becomes NaN.
            Case 0
                ' SUperficial Water velocity << >> WAter cut
                Me.getParameter(NameList.WATER_CUT).setValue(Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue / (Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue + Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue), True, True)
                Me.getParameter(NameList.MIXTURE_VELOCITY).setValue(Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue + Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue, True, False)
        End Select
    End Sub

    ''' <summary>
    ''' Mode 1 returns the stored water cut. Mode 0 derives it from the superficial velocities,
    ''' with the same NaN when both are zero. Any other mode value returns 0.
    ''' </summary>
    Public Overrides Function getWaterCut() As Double
        Dim Wateroilratio As Double
        Dim superficialoilvelocity As Double
        Dim wcRet As Double
        Select Case Me.getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue
            Case 1
                wcRet = Me.getParameter(NameList.WATER_CUT).getDoubleValue
            Case 0

                Wateroilratio = Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
                superficialoilvelocity = Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue

                ' calculating the water-oil ratio
                wcRet = Wateroilratio / (superficialoilvelocity + Wateroilratio)
        End Select
        Return wcRet
    End Function

    ''' <summary>
    ''' Any input type other than 0 or 1 returns 0, as do the other velocity getters below.
    ''' </summary>
    Public Function getMixtureVelocity() As Double
        Dim mv As Double
        Select Case Me.getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue
            Case 1
                mv = Me.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue
            Case 0
                mv = Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue + Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue
        End Select
        Return mv
    End Function

    Public Overrides Function getSuperficialWaterVelocity() As Double
        Dim Vsw As Double
        Select Case Me.getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue
            Case 1
                Vsw = Me.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue * Me.getParameter(NameList.WATER_CUT).getDoubleValue
            Case 0
                Vsw = Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        End Select
        Return Vsw
    End Function
    Public Overrides Function getSuperficialOilVelocity() As Double
        Dim Vso As Double
        Select Case Me.getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue
            Case 1
                Vso = Me.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue * (1.0 - Me.getParameter(NameList.WATER_CUT).getDoubleValue)
            Case 0
                Vso = Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue
        End Select
        Return Vso
    End Function

    Public Function getWettingFactor() As Double

        Return Me.getParameter(NameList.WETTING_FACTOR).getDoubleValue

    End Function

    Public Overrides Function getMixtureDensity() As Double

        ' Example: water cut 0.3, oil 850 and water 1000 kg/m3 give 0.7*850 + 0.3*1000 = 895
        ' kg/m3.
        Dim rhoo As Double = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim rhow As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
        ' calculating the density
        ' density of mixture of water & oil, rho_mix
        Return (1 - Me.getWaterCut) * rhoo + Me.getWaterCut * rhow

    End Function

    Public Function getMixtureViscosity() As Double
        Dim muoil As Double = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
        Dim muwater As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        Dim Phaseinversionpont As Double = Me.getPhaseInversion
        ' Below inversion the oil is continuous. Example at water cut 0.2: muoil * 0.8^-2.5,
        ' about 1.747 * muoil.
        If Me.getWaterCut < Phaseinversionpont Then
            Return muoil * (1.0 - Me.getWaterCut) ^ (-2.5)
        Else
            Return muwater * (Me.getWaterCut) ^ (-2.5)
        End If
    End Function

    Private Function getPhaseInversion() As Double

        Dim muoil As Double = Me.getParamValue(NameList.OIL_VISCOSITY)
        Dim muwater As Double = Me.getParamValue(NameList.WATER_VISCOSITY)


        ' Equal viscosities give 0.5. Oil 10 times as viscous gives 0.5 - 0.1088 = 0.3912, and
        ' 100 times gives 0.2824. A less viscous oil moves the point above 0.5.
        Return 0.5 - 0.1088 * Math.Log10(muoil / muwater)

    End Function

    ''' <summary>
    ''' Bisection for theta in [1e-5, pi] with (2*theta - sin 2*theta)/(2*pi) = waterCut. The
    ''' right side runs from 0 to 1, and 0.5 gives theta of about pi/2. A waterCut outside (0,
    ''' 1) has no sign change, so theta drifts to the pi end. The result is the midpoint, to
    ''' within 1e-4 rad.
    ''' </summary>
    Public Function getWettingAngle(waterCut As Double) As Double
        Dim Thetastart As Double = 0.00001
        Dim Thetaend As Double = Math.PI
        Dim funcstart As Double
        Dim funcside As Double
        Dim theta As Double
        Do
            funcstart = waterCut - (2 * Thetastart - Math.Sin(2 * Thetastart)) / 2 / Math.PI
            theta = (Thetastart + Thetaend) / 2
            funcside = waterCut - (2 * theta - Math.Sin(2 * theta)) / 2 / Math.PI

            If funcstart * funcside < 0 Then
                Thetaend = theta
            Else
                Thetastart = theta
            End If
        Loop Until (Math.Abs(Thetaend - Thetastart) < 0.0001)
        Return theta
    End Function

    ''' <summary>
    '''  This function is to calculate critical velocity
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub calCriticalEntrainmentVelocity()
        ' variable declaration and assignment
        Dim iswc As Double = Me.getWaterCut

        ' Bisection for the root of getCritVel on [1e-10, 10] m/s, to a width of 1e-4. If the
        ' residual has no sign change in the range, velstart keeps moving up and the result
        ' converges to the 10 m/s end.
        Dim velstart As Double = 0.0000000001
        Dim velend As Double = 10
        Dim velmid As Double
        Dim funcstart As Double
        Dim funcmid As Double
        ' below calculation is to generate oil-water-flowmap 
        ' bisection method 
        Do
            funcstart = Me.getCritVel(velstart)
            velmid = (velstart + velend) / 2
            funcmid = Me.getCritVel(velmid)
            If funcstart * funcmid < 0.0 Then
                velend = velmid
            Else
                velstart = velmid
            End If
        Loop Until (Math.Abs(velend - velstart) < 0.0001)
        m_CriticalVelocity = velmid

        If iswc < Me.getPhaseInversion Then
            ' The ratio uses the superficial velocity of the continuous phase: oil below
            ' inversion, water above. Example: Vso = 1, Vc = 4 gives 0.5.
            m_FE = (Me.getSuperficialOilVelocity / m_CriticalVelocity) ^ (1.0 / 2)
            ' Converts the critical superficial velocity of the continuous phase to a mixture
            ' velocity. Example: Vc = 0.6 m/s at water cut 0.4 gives 0.6 / (1 - 0.4) = 1.0
            ' m/s.
            m_CriticalMixtureVelocity = m_CriticalVelocity / (1 - iswc)
        Else
            m_FE = (Me.getSuperficialWaterVelocity / m_CriticalVelocity) ^ (1.0 / 2)
            m_CriticalMixtureVelocity = m_CriticalVelocity / iswc
        End If

    End Sub

    'vel_temp : initial guess of critical velocity
    'crit_size : calculated critical size by using WEASEL

    Private Function getCritVel(ByVal veltemp As Double)
        ' variable declaration and assignment
        Dim muoil As Double = Me.getParamValue(NameList.OIL_DENSITY)
        Dim rhooil As Double = Me.getParamValue(NameList.OIL_VISCOSITY)
        Dim muwater As Double = Me.getParamValue(NameList.WATER_DENSITY)
        Dim rhowater As Double = Me.getParamValue(NameList.WATER_VISCOSITY)
        Dim iswc As Double = Me.getWaterCut
        Dim Phaseinversionpont As Double = Me.getPhaseInversion
        Dim Veltemp1 As Double
        Dim criticalsize As Double
        Dim Figurefrac As Double
        Dim densitygt As Double
        Dim viscositygt As Double

        ' calculating and choosing the critical velocity  
        If iswc < Phaseinversionpont Then
            ' Below the phase inversion point oil is the continuous phase; otherwise water is.
            ' muoil holds OIL_DENSITY and rhooil holds OIL_VISCOSITY here, so densitygt and
            ' viscositygt get density and viscosity in that order.
            Veltemp1 = veltemp
            Figurefrac = 1 - iswc
            densitygt = muoil
            viscositygt = rhooil
        Else
            Veltemp1 = veltemp
            Figurefrac = iswc
            densitygt = muwater
            viscositygt = rhowater
        End If
        criticalsize = getCriticalSize(Veltemp1, Figurefrac, densitygt, viscositygt)
        getCritVel = criticalsize


    End Function

    'vel_cont : initial guess of critical velocity
    'frac_cont :oil/water cut
    'rho_cont :density of lighter phase
    'visc_cont: viscosity of lighter phase
    'crit_size : calculated critical size by using WEASEL
    Private Function getCriticalSize(ByVal vel_cont As Double, ByVal frac_cont As Double, _
                        ByVal rho_cont As Double, ByVal visc_cont As Double) As Double
        ' variable declaration and assignment
        Dim cv As Double = 1.0 'drag coefficiet for drag force
        Dim ft As Double = 0.4 ' thin film factor
        Dim fc As Double = 30 '  3-Phase constant parameter Fc= 3-30
        Dim secdiam As Double = Me.getParamValue(NameList.SECTION_DIAMETER)
        Dim secinc As Double = Me.getParamValue(NameList.SECTION_INCLINATION)
        Dim muoil As Double = Me.getParamValue(NameList.OIL_DENSITY)
        Dim rhooil As Double = Me.getParamValue(NameList.OIL_VISCOSITY)
        Dim muwater As Double = Me.getParamValue(NameList.WATER_DENSITY)
        Dim rhowater As Double = Me.getParamValue(NameList.WATER_VISCOSITY)
        Dim tension As Double = Me.getParamValue(NameList.OIL_WATER_INTERFACIAL_TENSION)
        ' This reads the stored WATER_CUT rather than getWaterCut. The two agree after
        ' syncVelocityRelateParameters has run in either input mode.
        Dim iswc As Double = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        ' gamma is the half-angle of a layer whose area fraction equals the water cut.
        Dim gamma As Double = Me.getWettingAngle(iswc)
        Dim tethaw As Double = Me.getParamValue(NameList.CONTACT_ANGLE)

        ' variables used in this function only
        Dim mixturedensity As Double
        Dim weberfactor As Double
        Dim phasebalance As Double
        Dim densitydiff As Double
        Dim Fd As Double
        Dim tethass As Double
        Dim fcentrain1 As Double
        Dim fcentrain2 As Double
        Dim critcalsize As Double



        ' calculating the 3-phasae depending on the phase inversion

        mixturedensity = muwater * iswc + (1.0 - iswc) * muoil
        ' frac_cont is the continuous-phase fraction. A value of 0 divides by zero here and in
        ' phasebalance.
        weberfactor = mixturedensity / rho_cont / frac_cont
        ' Example: water cut 0.2 below inversion gives frac_cont = 0.8 and phasebalance =
        ' 0.25.
        phasebalance = (1.0 - frac_cont) / frac_cont
        densitydiff = Math.Abs(muwater - muoil)
        ' Generalized WEASEL(1988) slug catcher theory
        '       * Fc = friction value
        '       * Fd = drag value
        '       * Fb = buoyancy value
        '       * rof = ratio of intermediate film thickness to interfacial tension
        '       * cratio = ratio of bubble diameter to pipe diameter
        '       * fcatchies equation 4 or 5
        '       * fcatchie = 12*interfacial tension/diameter/density_difference/g and K
        '       * fcatchie = Max ratio of bubble size to pipe diameter maximum bubble
        '       * size for settling from WEASEL equation 15

        'critical entrainment velocity

        'Reynolds number
        'Units: None
        'Calculate the friction factor per WEASEL lambda boundary model(line 04390)
        Dim Re = rho_cont * secdiam * vel_cont / visc_cont
        Dim cf = MyBase.calcFrictionFactor(Re)
        ' Fd grows without bound as the inclination nears 90 degrees, because the cosine tends
        ' to zero.
        Fd = vel_cont ^ 2 / secdiam / 9.8 / Math.Cos(secinc * Math.PI / 180)
        fcentrain1 = secdiam * (3.0 / 8.0) * cf * (rho_cont / densitydiff) * Fd

        'Maximum bubble size

        'If the bubble can move against the pipe inclination it is included in slugcat
        If Math.Abs(secinc) <= 45 Then
            tethass = secinc
        ElseIf Math.Abs(secinc) > 45 Then
            tethass = 90 - secinc
        End If
        ' The bubble-size limit uses the absolute cosine of tethass. This way, inclinations
        ' steeper than 45 degrees, including negative ones mapped past 90, still give a
        ' positive root.
        fcentrain2 = secdiam * (ft * tension / densitydiff / 9.8 / secdiam ^ 2 / Math.Abs(Math.Cos(tethass * Math.PI / 180))) ^ (1 / 2)

        'Filtration coefficient
        If fcentrain1 <= fcentrain2 Then
            ' The smaller of the two sizes limits entrainment.
            critcalsize = fcentrain1
        Else
            critcalsize = fcentrain2
        End If


        ' Solution for critical entrainment diameter
        getCriticalSize = ((critcalsize * 2) * vel_cont ^ 3 * cf / secdiam * weberfactor) ^ ((2.0 / 3.0)) - _
                  (phasebalance * tension / rho_cont) * cv * ((6.0 / critcalsize) - (4.0 * Math.Sin(gamma) / (1.0 - frac_cont) / Math.PI / secdiam)) - _
                    (phasebalance * tension / rho_cont) * fc * (4.0 * gamma * Math.Cos(tethaw * Math.PI / 180) / (1.0 - frac_cont) / Math.PI / secdiam)

    End Function

    ''' <summary>
    ''' there are three differnt situations :
    ''' 1. stratified flow
    ''' 2. water-in-oil dispersed flow
    ''' 3. oil-in-water dispersed flow
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub calThreePhaseWetting()
        ' variable declaration and assignment
        Dim muoil As Double = Me.getParamValue(NameList.OIL_DENSITY)
        Dim rhooil As Double = Me.getParamValue(NameList.OIL_VISCOSITY)
        Dim muwater As Double = Me.getParamValue(NameList.WATER_DENSITY)
        Dim rhowater As Double = Me.getParamValue(NameList.WATER_VISCOSITY)
        Dim iswc As Double = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        ' The velocities are derived from MIXTURE_VELOCITY and the stored WATER_CUT, whatever
        ' the input type.
        Dim velo As Double = Me.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue * (1.0 - iswc)
        Dim velw As Double = Me.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue * iswc
        Dim secdiam As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        Dim tension As Double = Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim secinc As Double = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue
        Dim densitydiff As Double = Math.Abs(muwater - muoil)

        Dim cf As Double
        Dim velt As Double
        Dim Figurefrac As Double
        Dim densitygt As Double
        Dim viscositygt As Double
        Dim mixturedens As Double
        Dim weberfactor As Double
        Dim Rest As Double
        Dim tethass As Double

        Dim cv As Double = 6 'drag coefficient for slug catcher
        ' This uses the water layer thickness left by the last run. After a dispersed result
        ' it is NaN or the diameter, and Math.Min with NaN returns NaN, so the tests below
        ' fail and flow is labelled stratified.
        Dim thicklayer = Me.getParameter(NameList.WATER_LAYER_THICKNESS).getDoubleValue
        Dim fd, fcatchie1, fcatchie2, ft, vc, re, oil_rof As Double

        ' Continuous-phase selection follows the same inversion rule as getCritVel. muoil and
        ' muwater hold densities here and rhooil and rhowater hold viscosities.
        If iswc < Me.getPhaseInversion Then
            velt = velo
            Figurefrac = 1.0 - iswc
            densitygt = muoil
            viscositygt = rhooil
        Else
            velt = velw
            Figurefrac = iswc
            densitygt = muwater
            viscositygt = rhowater
        End If

        'weber number

        mixturedens = muwater * iswc + (1.0 - iswc) * muoil
        weberfactor = mixturedens / densitygt / Figurefrac


        'Reynolds number

        Rest = densitygt * velt * secdiam / viscositygt

        'Calculate the friction factor per WEASEL lambda boundary model(line 04390)

        cf = MyBase.calcFrictionFactor(Rest)

        'Maximum bubble condition
        If Math.Abs(secinc) <= 45 Then
            tethass = secinc
        ElseIf Math.Abs(secinc) > 45 Then
            tethass = 90 - secinc
        End If

        ' fcatchie changed for no inclination
        fd = 2 * cf * mixturedens * velt ^ 3 / secdiam / densitygt / Figurefrac
        fcatchie1 = 0.375 * cf * densitygt * velt ^ 2 / densitydiff / GRAVACCELERATION / Math.Cos(secinc / 180 * Math.PI)
        fcatchie2 = (0.4 * tension / Math.Abs(muwater - muoil) / GRAVACCELERATION / Math.Abs(Math.Cos(tethass * Math.PI / 180))) ^ (0.5)

        ' ft is the smaller of the turbulence-limited and settling-limited sizes, both as
        ' fractions of the diameter.
        ft = Math.Min(fcatchie1, fcatchie2)


        ' ROF and VC solution depends on OR or MR
        ' calculation the ROF Value

        Dim oilrofstart As Double = 0.0000000001
        ' Bisection for the entrained size on [1e-10, 0.1], to a width of 1e-4. With that
        ' range it stops after about ten halvings.
        Dim oilrofend As Double = 0.1
        Dim oilrofmid As Double
        Dim funcstart As Double
        Dim funcmid As Double
        ' Slot order is fixed and getFunctionValue reads it positionally: velocity, density,
        ' fraction, viscosity, drag coefficient.
        Dim mixtureCc(4) As Double
        mixtureCc(0) = velt
        mixtureCc(1) = densitygt
        mixtureCc(2) = Figurefrac
        mixtureCc(3) = viscositygt
        mixtureCc(4) = cv

        ' using bisection method to calculate rof
        Do
            funcstart = Me.getFunctionValue(oilrofstart, mixtureCc)
            oilrofmid = (oilrofstart + oilrofend) / 2
            funcmid = Me.getFunctionValue(oilrofmid, mixtureCc)
            If funcstart * funcmid < 0.0 Then
                oilrofend = oilrofmid
            Else
                oilrofstart = oilrofmid
            End If
        Loop Until (Math.Abs(oilrofend - oilrofstart) < 0.0001)

        oil_rof = oilrofmid

        'critical entrainment velocity

        vc = 2.2206 * cv ^ (-0.6) * (densitygt / tension) ^ (-0.6) * ((1.0 - Figurefrac) / Figurefrac) ^ (0.6) * (fd / 2) ^ (-0.4)

        Dim velmix As Double = Me.getParamValue(NameList.MIXTURE_VELOCITY)
        Dim visc As Double = Me.getMixtureViscosity()
        re = velmix * mixturedens * secdiam / visc
        ' This uses (muwater - muoil) without Abs. If the oil is denser, the root is NaN, fr >
        ' 1 is false, and flow is stratified.
        Dim fr As Double = velmix * Math.Sqrt(muoil / (muwater - muoil) / GRAVACCELERATION / secdiam)

        If iswc < Me.getPhaseInversion Then
            ' Water-in-oil dispersion also needs turbulent mixture flow (Re > 2100) and fr >
            ' 1. Oil-in-water needs only the size test.
            If (oil_rof < Math.Min(ft, (thicklayer / 3))) And (re > 2100) And (fr > 1) Then
                ' condition for the water-in-oil dispersed
                Me.getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_WATER_IN_OIL_DISPERSED)
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_OILWETTING)
            Else
                Me.getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED)
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING)
            End If
        Else
            If oil_rof < Math.Min(ft, (thicklayer / 3)) Then
                ' condition for the oil-in-water dispersed
                Me.getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_OIL_IN_WATER_DISPERSED)
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING)
            Else
                ' condition for the stratified flow pattern                
                Me.getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED)
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING)
            End If
        End If
    End Sub

    ''' <summary>
    ''' result is the trial size. p follows the slot order set in calThreePhaseWetting.
    ''' </summary>
    Public Function getFunctionValue(ByVal result As Double, ByVal p() As Double) As Double

        ' variable declaration and assignment
        Dim muoil As Double = Me.getParamValue(NameList.OIL_DENSITY)
        Dim rhooil As Double = Me.getParamValue(NameList.OIL_VISCOSITY)
        Dim muwater As Double = Me.getParamValue(NameList.WATER_DENSITY)
        Dim rhowater As Double = Me.getParamValue(NameList.WATER_VISCOSITY)
        Dim iswc As Double = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim secdiam As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        Dim tension As Double = Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim secinc As Double = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue
        Dim densitydiff As Double = Math.Abs(muwater - muoil)

        'parameters
        Dim denwater As Double
        Dim vel As Double = result
        ' denwater receives p(0), the velocity; viscon the density; phaseb the fraction; den
        ' the viscosity. The formulas below rely on that mapping.
        denwater = p(0)
        Dim viscon As Double = p(1)
        Dim phaseb As Double = p(2)
        Dim den As Double = p(3)
        Dim cv As Double = p(4)
        Dim fc As Double = 30

        'variables
        Dim disterm As Double
        Dim rhsterm As Double
        Dim contangle As Double
        Dim tethaw As Double
        Dim mixdens As Double
        Dim rest As Double
        Dim ft As Double
        contangle = Me.getWettingAngle(phaseb)
        tethaw = Me.getParamValue(NameList.CONTACT_ANGLE)

        ' computing the stratified flow pattern

        ' weber number for gas phase
        mixdens = muwater * iswc + (1.0 - iswc) * muoil
        'Reynolds number 

        rest = viscon * denwater * secdiam / den

        'Calculate the friction factor per WEASEL lambda boundary model(line 04390)

        Dim cf = MyBase.calcFrictionFactor(rest)
        ft = mixdens / viscon / phaseb

        ' applying equation 4 in weasel 1988
        rhsterm = vel * 2 * denwater ^ 3 * cf / secdiam * ft

        ' applying equation 5 in weasel 1988       
        disterm = (1.0 - phaseb) / phaseb * tension / viscon * (6 / vel - 4 * Math.Sin(contangle) / (1.0 - phaseb) / Math.PI / secdiam) + _
        (1.0 - phaseb) / phaseb * tension / viscon * fc * 4 * contangle * Math.Cos(tethaw * Math.PI / 180) / (1.0 - phaseb) / Math.PI / secdiam

        ' A fractional power of a negative base gives NaN. rhsterm stays non-negative for
        ' positive size, velocity and friction factor.
        getFunctionValue = cv * rhsterm ^ (2.0 / 3.0) - disterm

    End Function


    Private Sub calFlowPattern()

        '' variable declaration and assignment

        Dim vso As Double

        vso = Me.getSuperficialOilVelocity()

        'This part is checking the stratified inversion!!!

        'source function
        'velcweasel refer to the subroutine wfcrita VELC
        'vels comes from subroutine channel VELS

        If Me.getWaterCut < Me.getPhaseInversion Then
            'check if the wcs is less than gps line number 11286
            If (Me.getSuperficialOilVelocity() / m_CriticalVelocity) > 0.99 Then
                ' Ratio above 0.99 means the continuous phase moves fast enough to keep the
                ' other phase entrained. If m_CriticalVelocity is 0, the ratio is infinite and
                ' the flow is labelled dispersed.
                Me.getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_WATER_IN_OIL_DISPERSED)
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_OILWETTING)
            Else
                Me.getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED)
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING)
            End If
        Else
            If (Me.getSuperficialWaterVelocity() / m_CriticalVelocity) > 0.99 Then
                Me.getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_OIL_IN_WATER_DISPERSED)
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING)
            Else
                ' condition for the stratified flow pattern
                Me.getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED)
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Evaluates the stratified two-layer model for a water layer of thickness h, with 0 &lt; h
    ''' &lt; d. Results go into the fields UW, UO, TauW, TauO, DPtotal and funcF rather than a
    ''' return value. funcF is the combined momentum residual and is zero at the equilibrium
    ''' thickness. An h outside [0, d] puts the Math.Acos argument out of range, and every
    ''' output becomes NaN.
    ''' </summary>
    Private Sub llMomentum(ByVal h As Double)

        Dim d As Double = Me.getParamValue(NameList.SECTION_DIAMETER)
        Dim theta As Double = Me.getParamValue(NameList.SECTION_INCLINATION) * Math.PI / 180

        Dim Vso As Double = Me.getSuperficialOilVelocity
        Dim Vsw As Double = Me.getSuperficialWaterVelocity
        Dim rhoo As Double = Me.getParamValue(NameList.OIL_DENSITY)
        Dim muoil As Double = Me.getParamValue(NameList.OIL_VISCOSITY)
        Dim rhow As Double = Me.getParamValue(NameList.WATER_DENSITY)
        Dim muwater As Double = Me.getParamValue(NameList.WATER_VISCOSITY)

        ' p is the wall arc wetted by water and equals d times the half-angle. Sw is the
        ' interface chord and Aw is the circular-segment area. Worked example for h = d/2:
        ' half-angle = pi/2, p = pi*d/2, Sw = d, and Aw = pi*d^2/8, half the pipe.
        Dim p, S, Sw, Ao As Double 'wetted vars
        Dim Ao_simplified, Aw_simplified, Tauwi, Dh_w, Dh_o As Double

        ' perimeter wetted by the water layer

        p = d * Math.Acos(1.0 - 2.0 * h / d)

        ' perimeter wetted by the oil

        S = (Math.PI * d) - p
        ' width of the water-oil interface
        Sw = (d * Math.Sin(p / d))

        ' total cross-section
        Ao_simplified = (Math.PI * d ^ 2.0 / 4)
        ' area of the water layer
        Aw_simplified = (d ^ 2.0 / 4) * ((p / d) - (Math.Cos(p / d) * Math.Sin(p / d)))
        ' area of the oil layer
        Ao = Ao_simplified - Aw_simplified

        ' average velocity of individual phases
        ' equation 5
        UW = Vsw * Ao_simplified / Aw_simplified
        ' Each phase velocity is its superficial velocity scaled by total area over layer
        ' area. Example: Vsw = 0.5 m/s with h = d/2 gives UW = 1.0 m/s.
        UO = Vso * Ao_simplified / Ao

        ' hydraulic diameters depend on the faster phase
        If UW > UO * 1.1 Then
            ' A phase more than 10% faster than the other counts the interface in its own
            ' hydraulic perimeter, and the slower phase does not. Within 10%, neither does,
            ' and Tauwi is set to zero below.
            Dh_w = 4.0 * Aw_simplified / (p + Sw)
            Dh_o = 4.0 * Ao / S
        ElseIf UO > UW * 1.1 Then
            Dh_w = 4.0 * Aw_simplified / p
            Dh_o = 4.0 * Ao / (S + Sw)
        Else
            Dh_w = 4.0 * Aw_simplified / p
            Dh_o = 4.0 * Ao / S
        End If
        ' it cannot be greater than secdiam
        If Dh_w > d Then
            ' The caps keep hydraulic diameters at or below the pipe diameter. This matters
            ' for thin or nearly full layers, where 4A/P can exceed d.
            Dh_w = d
        End If
        If Dh_o > d Then
            Dh_o = d
        End If

        ' reynolds number

        Dim Rew, Reo, fricw, frico, fricwi As Double

        Rew = rhow * UW * Dh_w / muwater
        Reo = rhoo * UO * Dh_o / muoil

        fricw = MyBase.calcFrictionFactor(Rew)
        frico = MyBase.calcFrictionFactor(Reo)

        ' tau , shear stress for water and oil phases
        TauW = 1 / 2 * rhow * fricw * UW ^ 2.0
        TauO = 1 / 2 * rhoo * frico * UO ^ 2.0

        ' for the interfacial stress , tauwi
        If UW > UO * 1.1 Then
            fricwi = fricw
            ' (UO - UW)*|UO - UW| keeps the sign of the slip, so Tauwi is negative when water
            ' is the faster phase. The density and friction factor come from the faster phase.
            Tauwi = 1 / 2 * rhow * fricwi * (UO - UW) * Math.Abs(UO - UW)
        ElseIf UO > UW * 1.1 Then
            fricwi = frico
            Tauwi = 1 / 2 * rhoo * fricwi * (UO - UW) * Math.Abs(UO - UW)
        Else
            Tauwi = 0.0
        End If

        'momentum balance of the water layer
        Dim tauwp As Double = -(TauW * p - Tauwi * Sw) / Aw_simplified
        ' DPtotal is the pressure gradient from the water-layer balance alone: wall drag minus
        ' interfacial drag over Aw, plus the hydrostatic term. Upflow (theta > 0) makes it
        ' more negative.
        Dim momconslw As Double = -rhow * GRAVACCELERATION * Math.Sin(theta)
        DPtotal = tauwp + momconslw

        'combined momentum balance of both layers
        funcF = TauO * S / Ao + Tauwi * Sw * (1 / Ao + 1 / Aw_simplified) - TauW * p / Aw_simplified + _
                (rhoo - rhow) * GRAVACCELERATION * Math.Sin(theta)

    End Sub

    ''' <summary>
    ''' This function returns the pressure drop in kg/s2/m2 or pascals/m at any given condition.
    ''' </summary>
    ''' 
    ''' <param name="vel">Superficail water velocity (m/s)</param>
    ''' 
    ''' <returns>Mixture pressure drop (Pa)</returns>
    ''' 
    ''' <remarks></remarks>

    Public Function getPressureDrop(ByVal vel As Double)

        Dim theta As Double = Me.getParamValue(NameList.SECTION_INCLINATION)
        Dim d As Double = Me.getParamValue(NameList.SECTION_DIAMETER)
        Dim den As Double = Me.getMixtureDensity
        Dim visc As Double = Me.getMixtureViscosity
        Dim Re As Double
        Dim fric As Double
        Dim g As Double = GRAVACCELERATION
        Dim hydroP As Double
        Dim frictP As Double
        Dim totalDp As Double

        'Calculate the friction factor per WEASEL lambda boundary model(line 04390)

        Re = den * vel * d / visc
        fric = MyBase.calcFrictionFactor(Re)
        ' theta is in degrees. Upflow gives a negative hydrostatic gradient. Example: 900
        ' kg/m3 vertical upflow gives -8829 Pa/m.
        hydroP = -den * g * Math.Sin(theta * Math.PI / 180)
        ' The friction term is the wall shear stress 0.5*f*rho*v^2 times 4/D.
        frictP = -2.0 * fric * den * vel ^ 2.0 / d
        totalDp = hydroP + frictP
        getPressureDrop = totalDp
    End Function

    Private Sub calFlowCharacteristic()

        ' variables assignment and delcaration
        Dim seg_diameter As Double
        Dim incang As Double
        Dim mix_density As Double


        seg_diameter = Me.getParamValue(NameList.SECTION_DIAMETER)
        incang = Me.getParamValue(NameList.SECTION_INCLINATION)
        mix_density = Me.getMixtureDensity
        'This part is checking the stratified inversion!!!


        Me.mFlowCharacteristics = New SinglePhaseCharacteristics(Me, mCorrosionCase.getCurrentSection)

        ' This is the same 0.99 ratio test as in calFlowPattern, so keep the two in step. A
        ' different threshold would label a case dispersed while solving it as stratified.
        ' m_CriticalVelocity must already be computed.
        If Me.getWaterCut < Me.getPhaseInversion Then
            'check if the wcs is less than gps line number 11286
            If (Me.getSuperficialOilVelocity() / m_CriticalVelocity) > 0.99 Then

                m_OilLayerVelocity = Me.getMixtureVelocity()
                ' In water-in-oil dispersed flow there is no water layer, so velocity and
                ' thickness are NaN and the wall shear stress is NaN too. Downstream readers
                ' must tolerate NaN.
                Me.getParameter(NameList.WATER_LAYER_VELOCITY).setValue(Double.NaN)
                Me.getParameter(NameList.WATER_LAYER_THICKNESS).setValue(Double.NaN)
                m_DPTotal = Me.getPressureDrop(Me.getMixtureVelocity())
                Me.getParameter(NameList.PRESSURE_DROP).setValue(m_DPTotal)
                Me.getParameter(NameList.PRESSURE_GRADIENT).setValue(m_DPTotal)
                m_WallShearStress_WaterLayer = Double.NaN
                Exit Sub
            End If
        Else
            If (Me.getSuperficialWaterVelocity() / m_CriticalVelocity) > 0.99 Then

                m_OilLayerVelocity = Me.getMixtureVelocity()
                Me.getParameter(NameList.WATER_LAYER_VELOCITY).setValue(Me.getMixtureVelocity)
                ' In oil-in-water dispersed flow, water fills the pipe, so the thickness is
                ' reported as the full diameter.
                Me.getParameter(NameList.WATER_LAYER_THICKNESS).setValue(seg_diameter)
                m_DPTotal = Me.getPressureDrop(Me.getMixtureVelocity())
                Me.getParameter(NameList.PRESSURE_DROP).setValue(m_DPTotal)
                Me.getParameter(NameList.PRESSURE_GRADIENT).setValue(m_DPTotal)
                ' This is the wall shear stress from the force balance tau = (-dp/dx -
                ' rho*g*sin) * D/4. Combined with getPressureDrop it reduces to tau =
                ' 0.5*f*rho*v^2.
                m_WallShearStress_WaterLayer = (-m_DPTotal - mix_density * GRAVACCELERATION * Math.Sin(incang * Math.PI / 180)) * seg_diameter / 4
                Me.getParameter(NameList.WSS_IN_WATER_LAYER).setValue(m_WallShearStress_WaterLayer)
                Exit Sub
            End If

        End If
        ' The search range is 0.001 m up to 0.99 d. A root outside that range is not detected,
        ' and the loop still ends at the nearest bound.
        Dim rootstart As Double ' rootstart = lowest possible value of water layer thickness
        Dim rootend As Double ' rootend = highest possible value of water layer thickness
        Dim rootmid As Double ' rootmid = estimate of actual water layer thickness
        Dim funcstart As Double ' value of F at rootend
        Dim funcend As Double ' value of F at rootmid


        rootstart = 0.001
        rootend = Me.getParamValue(NameList.SECTION_DIAMETER) * 0.99

        ' using bisection method to calculate water layer thickness
        Do While Math.Abs((rootend - rootstart) / 2) > 0.00001 Or funcstart = 0 Or funcend = 0
            ' Bisection on the residual between the current upper bound rootend and rootmid. A
            ' sign change keeps [rootmid, rootend]; otherwise the upper half is dropped.
            ' funcstart and funcend start at 0, so the loop always runs at least once. An
            ' exact zero keeps it going until the width limit is met.
            Me.llMomentum(rootend)
            funcstart = Me.funcF
            rootmid = (rootstart + rootend) / 2
            Me.llMomentum(rootmid)
            funcend = Me.funcF
            If funcstart * funcend < 0 Then
                rootstart = rootmid
            ElseIf funcstart * funcend > 0 Then
                rootend = rootmid
            ElseIf funcstart = 0 Then
                rootend = rootmid
            Else
                rootstart = rootmid
            End If
        Loop
        ' The midpoint of the last iteration is taken as the water layer thickness, accurate
        ' to about 1e-5 m.
        h = rootmid
        Me.getParameter(NameList.WATER_LAYER_THICKNESS).setValue(h)
        ' This recomputes the layer fields at h, so the reported velocity, wall shear stress
        ' and pressure gradient all belong to the same thickness.
        Me.llMomentum(h)
        Me.getParameter(NameList.WATER_LAYER_VELOCITY).setValue(UW)
        m_OilLayerVelocity = UO
        m_WallShearStress_WaterLayer = Me.TauW
        Me.getParameter(NameList.WSS_IN_WATER_LAYER).setValue(m_WallShearStress_WaterLayer)
        m_DPTotal = Me.DPtotal
        Me.getParameter(NameList.PRESSURE_DROP).setValue(m_DPTotal)
        Me.getParameter(NameList.PRESSURE_GRADIENT).setValue(m_DPTotal)
        ' The characteristics object is built once before the branches, so early exits still
        ' have one. It is rebuilt here after the layer results are written.
        Me.mFlowCharacteristics = New SinglePhaseCharacteristics(Me, mCorrosionCase.getCurrentSection)
    End Sub
    Private Function getWaterVelocityforInversion(ByVal oilvel As Double) As Double

        ' Vsw that puts the water cut exactly at inversion: Vsw/(Vsw+Vso) = PI. Example: PI =
        ' 0.4 and Vso = 1.2 give Vsw = 0.8. PI = 1 would divide by zero.
        Return oilvel * Me.getPhaseInversion / (1 - Me.getPhaseInversion)

    End Function

    Public Overrides Function getPlotSeries() As System.Collections.ArrayList

        ' These writes run on every call, including when a cached map is returned below.
        Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue(Me.getSuperficialOilVelocity)
        Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(Me.getSuperficialWaterVelocity)
        Me.getParameter(NameList.WATER_CUT).setValue(Me.getWaterCut)
        Me.getParameter(NameList.MIXTURE_VELOCITY).setValue(Me.getMixtureVelocity, True, False)

        ' A cached series list for this map type is returned without recomputation. It does
        ' not follow later changes to fluid properties unless flowMaps is cleared.
        If flowMaps.ContainsKey(Me.FlowMapType) Then
            Me.notifyStateListeners()
            Return flowMaps(Me.FlowMapType)
        End If

        Dim seriesList As System.Collections.ArrayList = Me.getPlotSeriesforFlowMap(Me.FlowMapType)
        Me.notifyStateListeners()
        If flowMaps.ContainsKey(Me.FlowMapType) Then
            flowMaps(Me.FlowMapType) = seriesList
        Else
            flowMaps.Add(Me.FlowMapType, seriesList)
        End If

        Return seriesList
    End Function

    Public Overrides Function getPlotName() As String
        If Me.FlowMapType = Basemodel.FlowModel.FlowMapStyle.WC_VS_MV Then
            Return NameList.FLOW_REGIME_MAP & " (" & NameList.MIXTURE_VELOCITY & " vs. " & NameList.WATER_CUT & ")"
        Else
            Return NameList.FLOW_REGIME_MAP & " (" & NameList.SUPERFICIAL_OIL_VELOCITY & " vs. " & NameList.SUPERFICIAL_WATER_VELOCITY & ")"
        End If
    End Function

    Public Overrides Function getPlotXAxisName() As String
        Return MyBase.getPlotXAxisName()
    End Function

    Public Overrides Function getPlotYAxisName() As String
        If Me.FlowMapType = Basemodel.FlowModel.FlowMapStyle.WC_VS_MV Then
            ' The water-cut map plots water cut times 100, so the axis is labelled in percent.
            Return Me.getParameter(NameList.WATER_CUT).toCommentsString(util.units.Unit.PERCENTAGE)
        Else
            Return MyBase.getPlotYAxisName()
        End If
    End Function
    Public Overrides Function getPlotXAxisParam() As AbstractParameter

        If Me.FlowMapType = Basemodel.FlowModel.FlowMapStyle.WC_VS_MV Then
            Return Me.getParameter(NameList.MIXTURE_VELOCITY)
        Else
            Return Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY)
        End If

    End Function

    Public Overrides Function getPlotYAxisParam() As AbstractParameter

        If Me.FlowMapType = Basemodel.FlowModel.FlowMapStyle.WC_VS_MV Then
            Return Me.getParameter(NameList.WATER_CUT)
        Else
            Return Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY)
        End If

    End Function

    ''' <summary>
    ''' The curves are built by varying the water cut through the model's own parameters. Every
    ''' value touched here is saved first and written back before the operating point is read.
    ''' </summary>
    Private Function getPlotSeriesforFlowMap(ByVal fms As Basemodel.FlowModel.FlowMapStyle) As System.Collections.ArrayList
        ' fMapStyle = 0 - VELSO_VELSW plot , = 1 - VELMIX_ISWC plot

        ' variable declaration and assignment
        Dim plotSeries As New System.Collections.ArrayList
        Dim plotSer As Series

        Dim iswc As Double
        Dim vel As Double
        Dim velmix As Double
        Dim velso As Double
        Dim velsw As Double
        Dim vswwater As Double


        'save current values to restore at the end
        Dim VIN_TYPE As Integer = Me.getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue
        ' These are saved through the getters, so they hold effective values for the current
        ' input type, not just what is stored.
        Dim CUR_Vwp As Double = Me.getSuperficialWaterVelocity
        Dim CUR_Vop As Double = Me.getSuperficialOilVelocity
        Dim CUR_WC As Double = Me.getWaterCut
        Dim CUR_Vm As Double = Me.getMixtureVelocity

        'changing the velocity input type to mixture velocity and water cut
        'changes to WC and Vm will get propagated to Vsw and Vso, but changes to Vso won't propagate to Vsw    
        Me.getParameter(NameList.VELOCITY_INPUT_TYPE).setValue(VelTypes.MIXTURE_VEL)

        'WATER IN OIL CALCULATIONS first
        'oil not wetted at zero WC and at inversion water should be wetted
        vel = 0
        vswwater = 0

        'array to save plots along a streamline before changing ot plot style
        Dim foilastc As New System.Collections.ArrayList

        ' Steps down from inversion toward zero water cut. With a floating-point step, the
        ' exact last point depends on rounding.
        For iswc = Me.getPhaseInversion To 0.001 Step -0.005

            'set the water cut and make sure the mix vel is constant
            Me.getParameter(NameList.WATER_CUT).setValue(iswc, False, True)

            'calculate Vsw and Vso - dependent on VIN_TYPE
            Me.calCriticalEntrainmentVelocity()
            ' Below inversion the critical velocity is on the oil side. Vsw is then set to
            ' give the current water cut at that Vso.
            velso = m_CriticalVelocity

            velsw = (velso * iswc / (1.0 - iswc))

            'calculating the critical & oil wetting transition
            'start with critical velocity line for changing inverison point

            If fms = basemodel.FlowModel.FlowMapStyle.VSW_VS_VSO Then
                'case vsw_vs_vso
                foilastc.Add(New Point2D(velso, velsw))
            Else
                'case wc_vs_vm
                foilastc.Add(New Point2D(m_CriticalMixtureVelocity, iswc * 100))
            End If
        Next iswc

        'add another point for corvergence to axis
        If fms = basemodel.FlowModel.FlowMapStyle.VSW_VS_VSO Then
            'case vsw_vs_vso
            foilastc.Add(New Point2D(0.01, 0.000001))
        Else
            'case wc_vs_vm
            foilastc.Add(New Point2D(0.001, 0.01))
        End If

        'WATER WETTED CALCULATIONS NOW
        'initialize oil-in-water critical velocity 
        Dim waslow As New System.Collections.ArrayList

        ' Steps up from inversion toward a water-cut-only flow. Above inversion the critical
        ' velocity is on the water side.
        For iswc = Me.getPhaseInversion To 0.998 Step 0.01
            'set the water cut
            Me.getParameter(NameList.WATER_CUT).setValue(iswc)

            'set up the critical entrainment water line for the changing inversion point
            'calculate Vsw and Vso - dependent on VIN_TYPE
            Me.calCriticalEntrainmentVelocity()
            velsw = m_CriticalVelocity
            ' Example: Vsw = 0.6 at water cut 0.75 gives Vso = 0.2.
            velso = (velsw * (1.0 - iswc) / iswc)

            If fms = basemodel.FlowModel.FlowMapStyle.VSW_VS_VSO Then
                'case vsw_vs_vso
                waslow.Add(New Point2D(velso, velsw))
            Else
                'case wc_vs_vm
                waslow.Add(New Point2D(m_CriticalMixtureVelocity, iswc * 100))
            End If
        Next iswc

        'add another point for corvergence to axis
        If fms = basemodel.FlowModel.FlowMapStyle.VSW_VS_VSO Then
            'case vsw_vs_vso
            waslow.Add(New Point2D(0.000001, 0.01))
        Else
            'case wc_vs_vm
            waslow.Add(New Point2D(0.001, 99.99))
        End If
        'put the water-in-oil case in the plot series
        plotSer = New Series(foilastc, NameList.W_IN_O, Series.SeriesStyle.Line_Only)
        plotSer.LineColor = System.Drawing.Color.Green
        plotSeries.Add(plotSer)

        'put the oil-in-water case in the plot series 
        plotSer = New Series(waslow, NameList.O_IN_W, Series.SeriesStyle.Line_Only)
        plotSer.LineColor = System.Drawing.Color.Red
        plotSeries.Add(plotSer)

        ' changing the water cut to inversion (dynamically) 
        'set water cut to inversion
        Me.getParameter(NameList.WATER_CUT).setValue(Me.getPhaseInversion)

        'for this situation there's no wetting criterion for critical velocity
        'and max bubble at inversion

        'as water cut is constant at inversion - Vm is an independent variable
        'calculate Vsw and Vso - dependent on VIN_TYPE

        Me.calCriticalEntrainmentVelocity()
        ' This is evaluated at the inversion water cut set just above. velsw is the critical
        ' superficial velocity there.
        velsw = Me.m_CriticalVelocity
        velmix = Me.m_CriticalMixtureVelocity
        Dim criticalvelpara As New System.Collections.ArrayList
        If fms = basemodel.FlowModel.FlowMapStyle.VSW_VS_VSO Then
            ' The inversion line starts at the critical velocity and extends to three times
            ' it. A zero critical velocity gives a single point.
            For vel = velsw To 3 * velsw Step 0.1
                criticalvelpara.Add(New Point2D(vel, getWaterVelocityforInversion(vel)))
            Next
        Else
            For vel = velmix To 10 Step 0.1
                criticalvelpara.Add(New Point2D(vel, Me.getPhaseInversion * 100))
            Next
        End If

        plotSer = New Series(criticalvelpara, NameList.O_IN_W_W_IN_O, Series.SeriesStyle.Line_Only)
        plotSer.LineColor = System.Drawing.Color.Blue
        plotSeries.Add(plotSer)


        'reset original settings
        Me.getParameter(NameList.VELOCITY_INPUT_TYPE).setValue(VIN_TYPE)
        ' The input type is restored first, so the later writes propagate under the user's
        ' mode.
        Me.getParameter(NameList.WATER_CUT).setValue(CUR_WC)
        Me.getParameter(NameList.MIXTURE_VELOCITY).setValue(CUR_Vm, True, False)
        Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(CUR_Vwp)
        Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue(CUR_Vop)

        'Operating condtition
        Dim operpoint As New System.Collections.ArrayList
        ' The operating point is read after restoring, so it reflects the user's condition
        ' rather than the last map step.
        If fms = basemodel.FlowModel.FlowMapStyle.VSW_VS_VSO Then
            operpoint.Add(New Point2D(Me.getSuperficialOilVelocity, Me.getSuperficialWaterVelocity))
        Else
            operpoint.Add(New Point2D(Me.getMixtureVelocity, Me.getWaterCut * 100))
        End If
        plotSer = New Series(operpoint, NameList.OPERATING_CONDITION, Series.SeriesStyle.Discrete_Points)
        plotSer.LineColor = System.Drawing.Color.Black
        plotSeries.Add(plotSer)

        Return plotSeries

    End Function

    ''' <summary>
    ''' This routine calculates Flowpattern,Fraction/Holdups, LiquidHoldup, 
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub calculating()
        MyBase.calculating()
        System.Diagnostics.Trace.WriteLine("Calculation Of oil-water flow started.", TraceEventType.Start.ToString)
        ' Order matters. calFlowPattern and calFlowCharacteristic both divide by
        ' m_CriticalVelocity, which only calCriticalEntrainmentVelocity sets.
        Me.calCriticalEntrainmentVelocity()
        Me.calFlowPattern()
        Me.calFlowCharacteristic()

        Me.afterCalculation()
        Dim mesg As String = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, MyBase.DisplayName)
        System.Diagnostics.Trace.WriteLine(mesg, TraceEventType.Stop.ToString)
        System.Diagnostics.Trace.WriteLine(mesg, TraceEventType.Information.ToString)


    End Sub

    Protected Overrides Sub collectOutputValues()

        'colect all values which are to be used by other models.
        ' so after calculation if you want to make some value visible to gui but not necessarily to other model.
        ' you can set that value directly in respective parameter without collecting here.

        ' such values should be collected here.

        Me.getParameter(NameList.CRITICAL_MIXTURE_VELOCITY).setValue(m_CriticalMixtureVelocity)
        ' The flow rate is derived from the critical mixture velocity set by the last
        ' calculation.
        Me.getParameter(NameList.CRITICAL_MIXTURE_FLOW_RATE).setValue(convertLiqVel(m_CriticalMixtureVelocity))
        Me.getParameter(NameList.OIL_LAYER_VELOCITY).setValue(m_OilLayerVelocity)
        Me.getParameter(NameList.WSS_IN_WATER_LAYER).setValue(m_WallShearStress_WaterLayer)
        Me.getParameter(NameList.PRESSURE_DROP).setValue(m_DPTotal)
        Me.getParameter(NameList.PRESSURE_GRADIENT).setValue(m_DPTotal)
    End Sub

    Public Overrides Sub afterCalculation()
        MyBase.afterCalculation()
        System.Diagnostics.Trace.WriteLine("Calculation Of oil-water flow Is done.", TraceEventType.Stop.ToString)
    End Sub

    Public Sub onParamValueChanged(ByRef sender As AbstractParameter) Implements edu.obrelia.zalbemex.modeling.observer.ParameterValueChangeListener.onParamValueChanged
        If sender.ParamName = NameList.WATER_CUT Or _
            sender.ParamName = NameList.MIXTURE_VELOCITY Or _
            sender.ParamName = NameList.SUPERFICIAL_OIL_VELOCITY Or _
            sender.ParamName = NameList.SUPERFICIAL_WATER_VELOCITY Then
        End If
    End Sub

    Public Sub markOutOfSoftLimits(ByVal resultOfCheck As String) Implements edu.obrelia.zalbemex.modeling.observer.ParameterValueChangeListener.markOutOfSoftLimits

    End Sub

    Public Overrides Function newClone(ByRef parent As edu.obrelia.zalbemex.modeling.basemodel.AbstractModel) As edu.obrelia.zalbemex.modeling.basemodel.AbstractModel
        Dim nmodel As New LiquidLiquidFlow
        ' With no parent the clone shares this model's case. Otherwise the parent is converted
        ' to AggregateModel, which fails at run time for any other model type.
        If parent Is Nothing Then
            nmodel.setCorrosionCase(Me.getCorrosionCase())
        Else
            Dim newparent As edu.obrelia.zalbemex.modeling.basemodel.AggregateModel = parent
            nmodel.setCorrosionCase(newparent)
            parent = newparent
        End If
        Return nmodel
    End Function

    Public Overrides Function getDescId() As String
        Return NameList.OIL_WATER_FLOW_DESC
    End Function

End Class
