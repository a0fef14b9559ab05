Option Strict On
Imports System.Math
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources

''' <summary>
''' annular mist flow characteristics class
''' </summary>
<Serializable()> _
Public Class AnnularMistFlow
    Inherits GasLiquidFlowCharacteristics

    ''' <summary>
    ''' constructor receiving GasLiquidFlow object reference
    ''' </summary>
    ''' <param name="glf">the gas-liquid flow</param>
    Public Sub New(ByVal glf As GasLiquidFlow, ByRef section As PipeSection)
        MyBase.New(glf, section)
        ' Runs the whole solve inside the constructor. Every parameter read by calculate must
        ' already be available to the base class when the object is built.
        Me.calculate()
    End Sub

    ''' <summary>
    ''' solve annular mist flow equations implicitly for liquid holdup Rl first. Then get all other parameters
    ''' </summary>
    Public Overrides Sub calculate()
        Try
            'Solve annular mist flow equations implicitly for liquid holdup Rl first. Then get all other parameters
            'get input variable values of annular mist flow field
            Dim vSl As Double = CDbl(mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue)
            Dim vSg As Double = CDbl(mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue)
            Dim d As Double = CDbl(mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue)
            Dim Ap As Double = PI * d ^ 2 / 4
            Dim inclination As Double = CDbl(mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue) / 180 * PI

            'get parameter values of the phase
            Dim rol As Double = CDbl(mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue)
            Dim rog As Double = CDbl(mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue)
            Dim mul As Double = CDbl(mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue)
            Dim mug As Double = CDbl(mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue)
            Dim g As Double = GRAVACCELERATION

            'declare variables that will be used in calculation throughout function AnnularFlowR1
            Dim Rl, rogc, vcam, dhl, recam, fe, dpfi, taul, AG, AL, SI, ksi As Double

            'Implicit numeric method of use here is bisection method as provided by class solver
            Dim solver As New Solver(Me)
            ' The bracket is given high to low, so holdup is searched between 0.5 and 0.9998.
            solver.lowbound = 0.9998
            solver.upbound = 0.5
            'Liquid Holdup
            Rl = solver.getSingleSolution

            'Final Entrainment Fraction
            Dim noneEF As Double = calcEntrainmentFraction("None")
            ' Only m_FE uses the "Display" fraction, which has no inclination factor. Every
            ' velocity, density and stress here uses noneEF. The two are equal only for a
            ' vertical pipe, so the reported entrainment differs from the one used in the
            ' balance.
            Me.m_FE = calcEntrainmentFraction("Display")

            'Save Rl
            Me.m_Rl = mGasLiquidModel.getLiquidHoldUpI2Transition(vSg, vSl, Rl, noneEF)

            'Save Vf
            Me.m_Vl = mGasLiquidModel.getVFAM(vSl, noneEF, Rl)

            'Calculate Vc
            vcam = mGasLiquidModel.getVCAM(vSg, vSl, noneEF, Rl)

            'Save Vc
            Me.m_Vg = vcam

            'Save HydLiqD
            dhl = mGasLiquidModel.getDHFAnnularMist(Rl)
            Me.m_Dhl = dhl

            'Calculate Frictional Factor
            recam = (rol * Me.m_Vl * dhl) / (mul)
            Dim flm As Double = mGasLiquidModel.calcFrictionFactor(recam)

            'Calulate GasCore Dens and Velocity
            Dim mugc As Double = mGasLiquidModel.getGasCoreViscosity(vSg, vSl, noneEF)
            dpfi = mGasLiquidModel.getGasCoreDensity(vSg, vSl, noneEF)

            'Input into parameters and determine friction factor
            ksi = fiAM("Gomez99", Rl, dpfi, mugc, noneEF)

            'Friction Factor from GasCore to Film on Interface
            Dim fi As Double = 0.5 * ksi * dpfi * (vcam - Me.m_Vl) * Abs(vcam - Me.m_Vl)

            'Determine Taul
            Me.m_taul = 0.5 * flm * rol * Me.m_Vl ^ 2

            SI = mGasLiquidModel.getSIAMAnnularMist(Rl)
            AG = mGasLiquidModel.getACAnnularMist(Rl)

            'Determine Total Pressure Drop
            m_DPtotal = -fi * SI / AG - dpfi * g * Sin(inclination)

            'Additional parameters of interest not asked by the interface, but helpful for other operations
            m_Sl = mGasLiquidModel.getSFAnnularMist()
            ' Pipe area outside the gas core. It feeds the segment solve below and
            ' getLiquidLayerAreaK.
            Dim AK As Double = Ap - AG
            m_AK = AK
            m_tauI = fi
            m_SI = SI

            ' 1.5271630954950381 rad is 87.5 degrees. Below that tilt the film thickness comes
            ' from the stratified segment solve, so even slightly inclined pipes use it. Near
            ' vertical the film is a uniform ring.
            If (Abs(inclination) < 1.5271630954950381) Then
                'For nonhorizontal case
                'Equation set where AL=Function:  where AL is unknown, must solve AL first.

                Dim AK2A As Double() = {AK / Ap} 'set the solver.Solver input 
                solver.lowbound = 0.9995
                solver.upbound = 0
                ' Solves (acos(x) - x*sqrt(1-x^2))/PI = AK/Ap, the area fraction of a circular
                ' segment. For example, AK/Ap = 0.5 gives x = 0, so the thickness is (1-0)/2*d
                ' = d/2.
                Dim TauC As Double = solver.getSingleSolution(AK2A, "Stratified Liquid Layer Thickness")

                m_FilmThickness = (1 - TauC) / 2 * d
                m_FilmThicknessK = m_FilmThickness
            Else
                ' Uniform film: d = 0.1 and Rl = 0.9 give 0.1*0.1/2 = 0.005.
                m_FilmThickness = d * (1 - Rl) / 2
                m_FilmThicknessK = m_FilmThickness

            End If
            Trace.WriteLine("Flow Characteristics calculation for annular mist flow finished.")
        Catch ex As Exception
            ' The failure is traced and the fields are set to NaN, so no object is left
            ' holding a partly updated mix of values.
            Trace.WriteLine("WARNING: Flow Characteristics for annular mist flow failed to calculate! " + ex.Message, TraceEventType.Error.ToString)
            Me.m_FE = Double.NaN
            Me.m_Rl = Double.NaN
            Me.m_Vl = Double.NaN
            Me.m_Vg = Double.NaN
            Me.m_Dhl = Double.NaN
            Me.m_taul = Double.NaN
            Me.m_DPtotal = Double.NaN
            Me.m_Sl = Double.NaN
            Me.m_AK = Double.NaN
            Me.m_tauI = Double.NaN
            Me.m_SI = Double.NaN
            Me.m_FilmThickness = Double.NaN
            Me.m_FilmThicknessK = Double.NaN
        End Try
    End Sub

    ''' <summary>
    ''' Returns a residual that the solver drives to zero, with result as the unknown. inputName
    ''' picks the equation and p carries that branch's extra inputs. Any unmatched name,
    ''' including an empty one, falls to the holdup momentum balance.
    ''' </summary>
    Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double

        Dim vSl As Double = CDbl(mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue)
        Dim vSg As Double = CDbl(mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue)
        Dim rol As Double = CDbl(mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue)
        Dim rog As Double = CDbl(mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue)
        Dim mul As Double = CDbl(mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue)
        Dim mug As Double = CDbl(mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue)
        Dim o As Double = CDbl(mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue)
        Dim Rl As Double
        Dim d As Double = CDbl(mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue)

        If inputName = "InterfacialFriction" Then
            'Equation for the interfacial friction factor
            Dim FfiS, Exp1, Exp2, ReF As Double
            Dim ksi As Double = result

            ' Layout of p: 0 base friction factor, 1 holdup, 2 core velocity, 3 film velocity,
            ' 4 core density (fiAM passes rhoC in that slot).
            Dim fi As Double = p(0)
            Rl = p(1)
            Dim vcam As Double = p(2)
            Dim vfam As Double = p(3)
            Dim taub As Double = p(4)

            Exp1 = rog * vcam * d / mug
            Exp2 = rog * vcam ^ 2 * d / o
            ReF = (1 - Rl) * d / 2
            'Friction factor calculated by annular flow model of 1999 by Gomez
            FfiS = 13.8 * (Exp2 ^ 0.2) * (Exp1 ^ -0.6)
            ' ksi appears inside the interfacial shear here, so the equation is implicit in
            ' ksi and needs the solver.
            Dim ShiFFA As Double = rog / mug * ReF * Sqrt(0.5 * taub * ksi * (vcam - vfam) * Abs(vcam - vfam) / rog) - 200 * Sqrt(rog / rol)

            Return ksi - fi * (1 + FfiS * ShiFFA)

        ElseIf inputName = "EntrainmentFraction" Then
            Dim ksi2 As Double = result
            Dim Rec, Ref As Double

            Rl = p(0)

            Ref = rol * vSl * d / mul
            Rec = rog * vSg ^ 2 * d / o * ((rol - rog) / rog) ^ (1 / 3)
            Return ksi2 - Tanh(7.25 * 10 ^ -7 * Rec ^ 1.25 * Ref ^ 0.25)

        ElseIf inputName = "Stratified Liquid Layer Thickness" Then 'Stratified Liquid Layer Thickness
            'Equation to get minimum film thickness for stratified flow
            Dim Ak2a As Double = p(0)

            Return (Acos(result) - result * Sqrt(1 - result ^ 2)) / PI - Ak2a

        ElseIf inputName = "Liquid Film At Pipe Bottom" Then
            ' result is the stratified geometry variable passed to every get*Stratified call.
            ' The interfacial friction factor is fixed at 0.0142 and entrainment uses the
            ' "Display" form.
            Dim taulc As Double = result
            Dim inclination As Double = CDbl(mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue) / 180 * PI

            Dim entrainmentFraction As Double = calcEntrainmentFraction("Display")
            'Comp Input Parameters
            Dim dgc As Double = mGasLiquidModel.getGasCoreDensity(vSg, vSl, entrainmentFraction)
            Dim mugc As Double = mGasLiquidModel.getGasCoreViscosity(vSg, vSl, entrainmentFraction)
            Dim a As Double = PI * d ^ 2 / 4

            'Comp Areas
            Dim ag As Double = mGasLiquidModel.getAGStratified(taulc)
            Dim al As Double = mGasLiquidModel.getALStratified(taulc)

            'Comp Superfical Velocities
            Dim vsgs As Double = (a / ag) * (vSg + vSl * entrainmentFraction)
            Dim vsls As Double = vSl * a / al * (1 - entrainmentFraction)

            'Calculate Perimeters
            Dim sl As Double = mGasLiquidModel.getSLStratified(taulc)
            Dim sg As Double = mGasLiquidModel.getSGStratified(taulc)
            Dim si As Double = mGasLiquidModel.getSiStratified(taulc)

            'Determine Gas Core Hydraulic Dia. and Frictional Factor
            Dim dhgc As Double = mGasLiquidModel.getDhgStratified(taulc)
            Dim recg As Double = dgc * vsgs * dhgc / mugc
            Dim FG As Double = mGasLiquidModel.calcFrictionFactor(recg)
            Dim taug As Double = 1 / 2 * FG * dgc * vsgs ^ 2

            'Determine Interfacial Friction Factor and Tau Interfacial
            Dim taul As Double = mGasLiquidModel.getTaulStratified(vsls, "T3", taulc)
            Dim FI As Double = 0.0142
            Dim taui As Double = 1 / 2 * FI * rog * (vsgs - vsls) * Abs(vsgs - vsls)

            'Check Results
            Return ((taul * sl / al) - (taug * sg / ag) - (taui * si * (1 / al + 1 / ag)) + (rol - dgc) * GRAVACCELERATION * Sin(inclination))

        Else 'calc Liquid Holdup
            Dim inclination As Double = CDbl(mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue) / 180 * PI
            Dim g As Double = GRAVACCELERATION

            ' Combined film and core momentum balance: film wall shear minus interfacial shear
            ' over both areas, plus buoyancy from the density difference along the
            ' inclination.
            Rl = result

            ' Must use the same "None" fraction as calculate. Otherwise the holdup found here
            ' would not match the velocities and stresses stored afterwards.
            Dim entrainmentFraction As Double = calcEntrainmentFraction("None")
            Dim KLFiAM As String = "Gomez99"
            Dim dpfi, mugc, vcam, vfam, dhl, req, fifil, fi, Taul, SF, SI, AF, AC As Double

            'Comp dpfi, mugc, vcam, vfam, dhl, req, fifil
            dpfi = mGasLiquidModel.getGasCoreDensity(vSg, vSl, entrainmentFraction)
            mugc = mGasLiquidModel.getGasCoreViscosity(vSg, vSl, entrainmentFraction)
            vcam = mGasLiquidModel.getVCAM(vSg, vSl, entrainmentFraction, Rl)
            vfam = mGasLiquidModel.getVFAM(vSl, entrainmentFraction, Rl)
            dhl = mGasLiquidModel.getDHFAnnularMist(Rl)
            req = rol * vfam * dhl / mul
            Dim fc As Double = mGasLiquidModel.calcFrictionFactor(req)
            fifil = fiAM(KLFiAM, Rl, dpfi, mugc, entrainmentFraction)

            'Solve Shear Stress iFace In Terms of Force Densities and Area

            'Friction Factor from GasCore to Film on Interface
            fi = 0.5 * fifil * dpfi * (vcam - vfam) * Abs(vcam - vfam)
            Taul = 0.5 * fc * rol * vfam ^ 2

            'Save Perimeters and solve sum of all all areas
            SF = mGasLiquidModel.getSFAnnularMist()
            SI = mGasLiquidModel.getSIAMAnnularMist(Rl)
            AF = mGasLiquidModel.getAFAnnularMist(Rl)
            AC = mGasLiquidModel.getACAnnularMist(Rl)

            'Determine Total Momentum Equation
            Return (Taul * SF / AF) - (fi * SI * (1 / AF + 1 / AC)) + (rol - dpfi) * g * Sin(inclination)

        End If

    End Function

    ''' <summary>
    ''' Kword selects the correlation. Any other string leaves fiAM unassigned, so it returns 0.
    ''' </summary>
    Public Function fiAM(ByVal Kword As String, ByVal Y As Double, ByVal rhoC As Double, ByVal muC As Double, ByVal FE As Double) As Double
        'Get Physical Properties
        Dim d As Double = CDbl(mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue)
        Dim vSwater As Double = CDbl(mGasLiquidModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue)
        Dim vSgas As Double = CDbl(mGasLiquidModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue)
        Dim rol As Double = CDbl(mGasLiquidModel.getParameter(NameList.WATER_DENSITY).getDoubleValue)
        Dim rog As Double = CDbl(mGasLiquidModel.getParameter(NameList.GAS_DENSITY).getDoubleValue)
        Dim mul As Double = CDbl(mGasLiquidModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue)
        Dim mug As Double = CDbl(mGasLiquidModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue)
        'Get Film Hydraulic Dia, Velocity and Reynolds
        Dim dhl As Double = mGasLiquidModel.getDHFAnnularMist(Y)
        Dim vfam As Double = mGasLiquidModel.getVFAM(vSwater, FE, Y)
        Dim ref As Double = rol * vfam * dhl / mul

        Dim vscam, rec, reg, FG, PSI, fi, FGR As Double

        'Find Solution to Correlations
        If Kword = "Gomez99" Then
            'No Solution Needs to be Solved numerically with trial and error
            Dim inclination As Double = CDbl(mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue) / 180 * PI

            vscam = mGasLiquidModel.getVSCAM(vSgas, vSwater, FE)

            Dim Exp1, Exp2, Exp3 As Double

            Exp1 = rhoC * d * vscam / muC
            Exp3 = rog * vSgas * d / mug

            ' Smooth-pipe factor 0.046*Re^-0.2. Re = 100000 gives 0.046*0.1 = 0.0046.
            Exp2 = (0.046 * (Exp1 ^ (-0.2)))
            PSI = ((0.707 * ref ^ 0.5) ^ 2.5 + (0.0379 * ref ^ 0.9) ^ 2.5) ^ 0.4 / Exp3 ^ 0.9 * (mul / mug) * Sqrt(rog / rol)

            'Vega Et. Al Model
            FG = 1 + 850 * PSI
            'Gribben Et. Al Model
            FGR = 1 + 300 * (1 - Y) / 2

            ' PSI is reused as a blend: horizontal (cos^2 = 1) uses the Vega factor only and
            ' vertical uses the Gribben factor only. At 45 degrees each gets 0.5.
            PSI = FG * Cos(inclination) ^ 2 + FGR * Sin(inclination) ^ 2

            'Find Friction Factor
            fi = PSI * Exp2
            fiAM = fi

        ElseIf Kword = "Ambrosini91" Then

            Dim vcam As Double = mGasLiquidModel.getVCAM(vSgas, vSwater, FE, Y)
            rec = rog * vcam * d / mug
            Dim Exp2 As Double = (0.046 * (rec ^ (-0.2)))

            Dim FINum As Double() = {Exp2, Y, vcam, vfam, rhoC}
            'initialize the solver
            Dim solver As New Solver(Me)
            ' The single-phase value is the lower bound, so the interfacial factor is never
            ' sought below it or above 1.
            solver.lowbound = Exp2
            solver.upbound = 1
            ' Get solution
            fi = solver.getSingleSolution(FINum, "InterfacialFriction")

            fiAM = fi
        End If

    End Function

    ''' <summary>
    ''' overridden from GasLiquidFlowCharacteristics. Calculate the heat loss in annular mist flow section
    ''' </summary>
    ''' <returns>total heat loss due to friction in the gas-liquid flow section</returns>
    Public Overrides Function heatLoss() As Double
        'annular flow will fill pipe cross-section so like single phase flow
        Trace.Write("Assumption is that annular flow heat loss is the same as for single phase flow")
        'create a new instance of single phase heat loss class
        Dim sphlm As New SinglePhaseHeatLossModel(Me, mPipeSection)
        ' The single-phase heat loss model is reused for the whole section.
        Return sphlm.heatLoss
    End Function

    Public Overrides Function getLiquidLayerThickness() As Double
        Return Me.m_FilmThickness
    End Function

    Public Overrides Function getTotalPressureDrop() As Double
        Return Me.m_DPtotal
    End Function

    Public Overrides Function getLiquidHoldUp() As Double
        Return m_Rl
    End Function

    ' Calculated By calculate Subroutine***

    Public Overrides Function getWallLiquidShearStress() As Double
        Return Me.m_taul
    End Function

    Public Overrides Function getInSituLiquidVelocity() As Double
        Return Me.m_Vl
    End Function

    Public Overrides Function getInSituGasVelocity() As Double
        Return Me.m_Vg
    End Function

    Public Overrides Function getLiquidLayerThicknessK() As Double
        Return Me.m_FilmThicknessK
    End Function

    Public Overrides Function getLiquidLayerAreaK() As Double
        Return Me.m_AK
    End Function

    Public Overrides Function getInterfacialPerimeter() As Double
        Return Me.m_SI
    End Function

    Public Overrides Function getInterfacialShearStress() As Double
        Return Me.m_tauI
    End Function

    Public Overrides Function getLiquidLayerPerimeter() As Double
        Return Me.m_Sl
    End Function

    'Input as Strings are of Form "None" or "Display"
    Public Function calcEntrainmentFraction(ByVal Input As String) As Double
        Dim inclination As Double = CDbl(mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue) * PI / 180
        Dim d As Double = CDbl(mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue)
        Dim rol As Double = CDbl(mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue)
        Dim rog As Double = CDbl(mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue)
        Dim mul As Double = CDbl(mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue)
        Dim mug As Double = CDbl(mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue)
        Dim sigma As Double = CDbl(mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue)
        Dim vSg As Double = CDbl(mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue)
        Dim vSl As Double = CDbl(mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue)
        Dim g As Double = GRAVACCELERATION

        'Final Entrainment Fraction
        Dim noneEF As Double

        If Input = "Display" Then
            noneEF = (1 - Exp(-(((0.125 * (10000 * vSg * mug / sigma * Sqrt(rog / rol) - 1.5))))))
        Else
            'Gomez 99 Model
            Dim KLAngle As Double = Sin(inclination) ^ 2
            ' Scaled by sin^2 of the inclination, so a horizontal pipe gets zero entrainment
            ' and a vertical one gets the full value.
            noneEF = (1 - Exp(-(((0.125 * (10000 * vSg * mug / sigma * Sqrt(rog / rol) - 1.5)))))) * KLAngle

        End If

        'Just Adds a limit... once again, code does strange things at higher values
        If noneEF < 0.0 Then
            ' The expression goes negative when 10000*vSg*mug/sigma*sqrt(rog/rol) < 1.5. The
            ' 0.99 cap always leaves at least 1% of the liquid in the film.
            noneEF = 0.0
        ElseIf noneEF > 0.99 Then
            noneEF = 0.99
        End If

        Return noneEF

    End Function

    ''' <summary>
    ''' the entrainment fraction
    ''' </summary>
    ''' <remarks>overrides the same funciton in the base class</remarks>
    Public Overrides Function getEntrainmentFraction() As Double
        Return Me.m_FE
    End Function

    Public Overrides Function getHydraulicLiqDiameter() As Double
        Return Me.m_Dhl
    End Function
End Class
