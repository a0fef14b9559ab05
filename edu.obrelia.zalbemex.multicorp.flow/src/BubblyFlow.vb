' Computes bubbly-flow characteristics for one pipe section once, at construction. calculate
' solves for the liquid holdup with a Solver that runs on this object's own getFunctionValue. It
' then derives holdup-weighted density and viscosity, the Reynolds number, friction factor, phase
' velocities, wall shear and pressure gradient. These go into fields that the getters return
' unchanged. Any exception inside calculate sets every cached field to NaN.
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.util.plot
Imports System.Math
<Serializable> Public Class BubblyFlow
    Inherits GasLiquidFlowCharacteristics

    ' A class designed to store calculated values
    Private m_Rl, m_Vg, m_Vl, m_DPtotal, m_hL, m_taul As Double

    Public Sub New(ByVal glf As GasLiquidFlow, ByRef section As PipeSection)
        MyBase.New(glf, section)
        calculate()
    End Sub

    Public Overrides Sub calculate()
        Dim DP1, DP2, rho_mix, mu_mix, Re, Vm, f As Double
        Try
            Dim Usl As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue ' The super velocity of water(liquid)
            Dim Vsg As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue ' The super velocity of gas
            Dim RhoL As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
            Dim Rhog As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
            Dim muL As Double = mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
            Dim mug As Double = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue
            Dim D As Double = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
            Dim Ang As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
            ' Passing Me makes the solver search for a root of getFunctionValue below, with the
            ' liquid holdup as the unknown.
            Dim mobjBSolver As New Solver(Me)
            Vm = Vsg + Usl ' area averaged velocity, m/s (ft/sec) 'the case without slip ratio calculation
            Dim VslOverVm As Double = Usl / Vm
            ' Upward sections bracket the holdup between the no-slip fraction Usl/Vm and 0.999,
            ' other sections between a tenth of it and it; Usl = 1 and Vsg = 0.25 give Vm = 1.25,
            ' so [0.8, 0.999] upward and [0.08, 0.8] otherwise.
            If Ang > 0 Then
                mobjBSolver.lowbound = VslOverVm
                mobjBSolver.upbound = 0.999
            Else
                mobjBSolver.lowbound = VslOverVm / 10
                mobjBSolver.upbound = VslOverVm
            End If
            m_Rl = mobjBSolver.getSingleSolution
            ' Density and viscosity are weighted by the solved holdup, not by the no-slip
            ' fraction.
            rho_mix = (1.0 - m_Rl) * Rhog + m_Rl * RhoL  'rho_mix equals homogeneous density when Noslip is used
            mu_mix = (1 - m_Rl) * mug + m_Rl * muL   ' viscosity_mix equals homogeneous viscosity when Noslip is used
            Re = rho_mix * Vm * D / mu_mix

            f = mGasLiquidModel.calcFrictionFactor(Re) ' friction factor, non dimensional

            ' Each in-situ velocity divides a superficial velocity by the area fraction its phase
            ' occupies, so a holdup of exactly 0 or 1 makes one of them infinite.
            m_Vg = Vsg / (1.0 - m_Rl)
            m_Vl = Usl / m_Rl
            Re = rho_mix * Vm * D / mu_mix

            f = mGasLiquidModel.calcFrictionFactor(Re)
            m_taul = 0.5 * rho_mix * f * Vm ^ 2

            DP1 = -rho_mix * GRAVACCELERATION * Sin(Ang)

            ' 4/D turns wall shear into a pressure gradient for a round pipe: the perimeter πD
            ' over the area πD²/4.
            DP2 = -4 * m_taul / D
            m_DPtotal = DP1 + DP2

            ' With no separate layer, the liquid height is the full diameter, which both
            ' layer-thickness getters return.
            m_hL = D ' The height of liquid layer in this case is becoming invalidate
            Trace.WriteLine("Flow Characteristics calculation for bubble flow is finished.")
        Catch ex As Exception
            ' On any exception the fields are set to NaN so the getters do not report them as
            ' valid results.
            m_Rl = Double.NaN
            m_Vg = Double.NaN
            m_Vl = Double.NaN
            m_DPtotal = Double.NaN
            m_hL = Double.NaN
            m_taul = Double.NaN
            Trace.WriteLine("Flow Characteristics for bubble flow is not computed correctly!", TraceEventType.Error.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Residual whose root is the liquid holdup RG: the in-situ gas velocity vsg/(1−RG), minus ki
    ''' times the mixture velocity, minus the rise term Vring·sin(theta)·√RG.
    ''' </summary>
    Public Overrides Function getFunctionValue(result As Double, p() As Double, inputName As String) As Double
        Dim ki, usl, vsg, NOSloprat, OnMinusVring, Vring, vcrita, theta, RG, RLmu As Double
        usl = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        vsg = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
        theta = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
        Dim RhoL As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim Rhog As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
        Dim Sigma As Double = mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue

        ' For a horizontal section sin(theta) is 0 and ki is 1, so the root is RG = usl/(usl +
        ' vsg), the no-slip fraction, which is the upper end of calculate's bracket for that case.
        If theta > 0 Then ' Angled flow
            ki = 1.15 ' recomended model constant
        Else
            ki = 1.0
        End If
        RG = result
        NOSloprat = vsg + usl
        Vring = 1.53 * ((RhoL - Rhog) * GRAVACCELERATION * Sigma / (RhoL ^ 2)) ^ 0.25
        Return (vsg / (1 - RG)) - ki * (NOSloprat) - (Vring * Sin(theta) * Sqrt(RG))
    End Function

    Public Overrides Function getLiquidLayerThickness() As Double
        Return m_hL
    End Function
    Public Overrides Function getWallLiquidShearStress() As Double
        Return m_taul
    End Function

    Public Overrides Function getTotalPressureDrop() As Double
        Return m_DPtotal
    End Function
    Public Overrides Function getLiquidHoldUp() As Double

        Return m_Rl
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

    ''' <summary>
    ''' The whole section is liquid-wetted, so the hydraulic diameter is D and the area is πD²/4.
    ''' </summary>
    Public Overrides Function getHydraulicLiqDiameter() As Double
        Return mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
    End Function
    Public Overrides Function getLiquidLayerAreaK() As Double
        Return PI * mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue ^ 2 / 4
    End Function

    Public Overrides Function getLiquidLayerThicknessK() As Double
        Return m_hL
    End Function

    Public Overrides Function heatLoss() As Double
        ' Add all ambiguities about liquid layer and gas layer

        Trace.Write("Need to implement function heatLoss in Bubble Flow")
        Return Double.NaN

    End Function

End Class
