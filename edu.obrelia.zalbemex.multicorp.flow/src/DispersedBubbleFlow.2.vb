' Computes dispersed bubble gas-liquid flow in one pipe section. The constructor runs calculate,
' which reads fluid and section parameters, gets liquid holdup from calcLiquidHoldup, and then
' stores mixture properties, friction, in-situ velocities, wall shear and pressure gradient in
' inherited fields; any exception sets them all to NaN. calcLiquidHoldup hands Usg and Usl to a
' Solver built on this object as a two-element array. getFunctionValue unpacks that array and
' evaluates calcDeltaVel, so the order Usg then Usl must agree in both places. The getters return
' stored fields or recompute values from the diameter.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports System.Math

''' <summary>
''' Dispersed bubble flow model
''' </summary>
''' <remarks></remarks>
<Serializable()> Public Class DispersedBubbleFlow
    Inherits GasLiquidFlowCharacteristics

    ''' <summary>
    ''' Runs calculate at once, so the result fields are set when construction returns.
    ''' Exceptions are caught and traced inside calculate, so construction never throws. On
    ''' failure all result fields are set to NaN.
    ''' </summary>
    Public Sub New(ByVal glf As GasLiquidFlow, ByRef section As PipeSection)
        MyBase.New(glf, section)
        Me.calculate()
    End Sub


    Public Overrides Sub calculate()
        Try 'this calculation can use class such as glf
            Dim Vsg As Double ' Superficial gas velocity
            Dim Vsl As Double ' Superficial liquid velocity
            Dim Vm As Double ' Mixture velocity
            Dim rho_g As Double ' gas density
            Dim rho_l As Double ' liquid density
            Dim rho_m As Double ' mixture density
            Dim c_l As Double ' liquid viscosity
            Dim c_g As Double ' gas viscosity
            Dim c_m As Double ' mixture viscosity
            Dim diameter As Double ' pipe diameter
            Dim incl As Double ' pipe inclination (radian)

            Vsl = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
            Vsg = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
            rho_l = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
            rho_g = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
            c_l = mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
            c_g = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue
            diameter = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
            incl = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * PI

            Dim lambda As Double ' mixture holdup

            Vm = Vsg + Vsl

            ' The no-slip liquid fraction here serves only to split Vm back into superficial
            ' velocities for the in-situ velocities below.
            lambda = Vsl / (Vsl + Vsg)
            m_Rl = calcLiquidHoldup(Vsg, Vsl)
            rho_m = (1 - m_Rl) * rho_g + m_Rl * rho_l

            c_m = (1 - m_Rl) * c_g + m_Rl * c_l

            Dim N_Re As Double 'Reynolds number
            Dim f As Double 'Frictional Factor


            N_Re = rho_m * Vm * diameter / c_m

            f = mGasLiquidModel.calcFrictionFactor(N_Re)


            ' Vm*(1-lambda) is Vsg and Vm*lambda is Vsl, so each in-situ velocity is superficial
            ' velocity over phase fraction. For example, Vsl = 1, Vsg = 3 and Rl = 0.25 give Vg =
            ' 3/0.75 = 4 and Vl = 1/0.25 = 4.
            m_Vg = Vm * (1 - lambda) / (1 - m_Rl)
            m_Vl = Vm * lambda / m_Rl ' Gregory


            ' Average wall shear stress
            m_taul = 0.5 * f * rho_m * Vm ^ 2

            ' Liquid fills the cross section, so its thickness is the diameter.
            m_hL = diameter

            Dim dpdx_g As Double
            Dim dpdx_fg As Double

            ' The gravity term uses the holdup-weighted density, and the friction term -4*tau/D
            ' comes from a force balance on the full circular section.
            dpdx_g = -rho_m * GRAVACCELERATION * Math.Sin(incl)
            dpdx_fg = -4 * m_taul / diameter
            m_DPtotal = dpdx_g + dpdx_fg

            Trace.WriteLine("Flow Characteristics calculation for dispersed bubble flow is finished.")

        Catch ex As Exception
            Trace.WriteLine("Flow Characteristics for dispersed bubble flow are not computed correctly!", TraceEventType.Error.ToString)
            m_Rl = Double.NaN
            m_Vg = Double.NaN
            m_Vl = Double.NaN
            m_taul = Double.NaN
            m_hL = Double.NaN
            m_DPtotal = Double.NaN
        End Try
    End Sub

    ''' <summary>
    ''' Returns the residual for a trial holdup Rl. Ug is the no-slip gas fraction and Ul the trial
    ''' gas fraction, so the first term reduces to Vm*(Ul - Ug)/(Ul*(1 - Ul)), which is the in-situ
    ''' liquid velocity minus the in-situ gas velocity. The root is where gas outruns liquid by
    ''' V_0*sin(incl); in a horizontal section it is Rl = 1 - Ug. Rl of 0 or 1 makes the denominator
    ''' zero.
    ''' </summary>
    Public Function calcDeltaVel(ByVal Usg As Double, ByVal Usl As Double, ByVal Rl As Double) As Double

        Dim H As Double = GRAVACCELERATION
        Dim diameter As Double = mFlowModel.getParamValue(NameList.SECTION_DIAMETER)
        Dim incl As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * PI
        Dim rho_l As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim rho_g As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
        Dim sigma As Double = mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue

        Dim Vm As Double = Usg + Usl

        Dim Ug As Double = Usg / (Usl + Usg)
        Dim Ul As Double = 1 - Rl

        Dim V_0 As Double

        V_0 = 1.53 * ((rho_l - rho_g) * H * sigma / (rho_l ^ 2)) ^ 0.25

        calcDeltaVel = Vm * ((Ul * (1 - Ug) - Ug * (1 - Ul)) / (Ul * (1 - Ul))) + V_0 * Math.Sin(incl)

    End Function


    Public Function calcLiquidHoldup(ByVal Usg As Double, ByVal Usl As Double) As Double
        ' Using bisection root finding method

        Dim alpha As Double
        alpha = Usl / (Usl + Usg)

        Dim solver As New Solver(Me)
        ' The order matters: getFunctionValue reads p(0) as Usg and p(1) as Usl.
        Dim parameters(1) As Double
        parameters(0) = Usg
        parameters(1) = Usl

        ' The lower bound scales with the no-slip liquid fraction. Usl = 1 and Usg = 3 give alpha
        ' = 0.25 and a range of [0.0025, 0.99], which stays inside (0, 1) where calcDeltaVel's
        ' denominator is nonzero.
        solver.lowbound = 0.01 * alpha
        solver.upbound = 0.99
        Return solver.getSingleSolution(parameters)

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

    Public Overrides Function getInSituLiquidVelocity() As Double
        Return m_Vl
    End Function

    Public Overrides Function getInSituGasVelocity() As Double
        Return m_Vg
    End Function

    Public Overrides Function getHydraulicLiqDiameter() As Double
        Return mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
    End Function

    Public Overrides Function getLiquidLayerAreaK() As Double
        Dim diameter As Double = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        Return PI * diameter ^ 2 / 4
    End Function

    Public Overrides Function getLiquidLayerThicknessK() As Double
        Return m_hL
    End Function

    Public Overrides Function heatLoss() As Double
        ' Uses the same single-phase heat-loss model as SinglePhaseCharacteristics, built on this
        ' object and its section.
        Return New SinglePhaseHeatLossModel(Me, mPipeSection).heatLoss()
    End Function

    ''' <summary>
    ''' p is the array built in calcLiquidHoldup, result is the trial holdup, and inputName is not
    ''' read.
    ''' </summary>
    Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double
        Dim Usg As Double
        Dim Usl As Double
        Dim Rl As Double

        Rl = result

        Usg = p(0)
        Usl = p(1)

        Return calcDeltaVel(Usg, Usl, Rl)

    End Function
End Class
