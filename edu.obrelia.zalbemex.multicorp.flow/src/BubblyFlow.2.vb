' Computes steady bubbly gas-liquid flow in one pipe section. The constructor runs calculate,
' which reads velocities, fluid properties, diameter and inclination from the flow model. It
' solves for liquid holdup with a Solver built on this object, bounded around the no-slip holdup,
' and getFunctionValue supplies the holdup residual. From the holdup it derives mixture density
' and viscosity, friction, in-situ velocities, wall shear and pressure gradient, and stores them
' in inherited fields. The getters return those fields or recompute values from the diameter, so
' they reflect the last calculate run; any exception sets every result field to NaN.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports System.Math

''' <summary>
''' Bubbly flow model
''' </summary>
''' <remarks></remarks>
<Serializable()> Public Class BubblyFlow
    Inherits GasLiquidFlowCharacteristics

    ''' <summary>
    ''' Results are computed during construction; failures are traced and leave the results NaN.
    ''' </summary>
    Public Sub New(ByVal glf As GasLiquidFlow, ByRef section As PipeSection)
        MyBase.New(glf, section)
        Me.calculate()
    End Sub


    Public Overrides Sub calculate()
        Try
            Dim dpdx_g As Double
            Dim dpdx_fg As Double
            Dim rho_m As Double ' mixture density
            Dim c_m As Double ' mixture viscosity
            Dim N_Re As Double ' Reynolds number
            Dim Vm As Double ' Mixture velocity
            Dim f As Double ' Friction factor

            Dim Vsl As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
            Dim Vsg As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
            Dim rho_l As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
            Dim rho_g As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
            Dim c_l As Double = mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
            Dim c_g As Double = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue
            Dim diameter As Double = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
            ' Inclination arrives in degrees and is converted to radians, so 30 degrees gives
            ' 0.5236 rad, whose sine of 0.5 scales the gravity term. Only positive values take the
            ' upward branches here and in getFunctionValue.
            Dim incl As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * PI

            Dim solver As New Solver(Me)

            Vm = Vsg + Vsl
            ' If both superficial velocities are zero this is 0/0, which in Double arithmetic
            ' yields NaN rather than an exception.
            Dim lambda As Double = Vsl / Vm ' no-slip liquid holdup

            ' The bounds bracket the holdup. Upward sections search from lambda up to 0.999, which
            ' keeps 1 - Rl nonzero; other sections search from a tenth of lambda up to lambda.
            ' With Vsl = 1 and Vsg = 1, lambda = 0.5 gives [0.5, 0.999] upward and [0.05, 0.5]
            ' otherwise.
            If incl > 0 Then
                solver.lowbound = lambda
                solver.upbound = 0.999
            Else
                solver.lowbound = lambda / 10
                solver.upbound = lambda
            End If

            m_Rl = solver.getSingleSolution()

            ' Holdup-weighted averages: with Rl = 0.6, rho_l = 1000 and rho_g = 10, rho_m = 0.4*10
            ' + 0.6*1000 = 604.
            rho_m = (1 - m_Rl) * rho_g + m_Rl * rho_l
            c_m = (1 - m_Rl) * c_g + m_Rl * c_l

            N_Re = rho_m * Vm * diameter / c_m
            f = mGasLiquidModel.calcFrictionFactor(N_Re)

            ' Each in-situ velocity is the superficial velocity divided by that phase's area
            ' fraction, so Vsg = 1, Vsl = 1 and Rl = 0.6 give Vg = 2.5 and Vl of about 1.67.
            m_Vg = Vsg / (1 - m_Rl)
            m_Vl = Vsl / m_Rl

            N_Re = rho_m * Vm * diameter / c_m
            f = mGasLiquidModel.calcFrictionFactor(N_Re)

            ' Average wall shear stress
            m_taul = 0.5 * rho_m * f * Vm ^ 2

            ' The pressure gradient is gravity plus friction, where -4*tau/D is the force balance
            ' over a full circular section; both terms are negative for upward flow.
            dpdx_g = -rho_m * GRAVACCELERATION * Math.Sin(incl)
            dpdx_fg = -4 * m_taul / diameter
            m_DPtotal = dpdx_g + dpdx_fg

            ' Liquid occupies the whole cross section, so the layer thickness is the diameter.
            m_hL = diameter

            Trace.WriteLine("Flow Characteristics calculation for bubble flow is finished.")
        Catch ex As Exception
            Trace.WriteLine("Flow Characteristics for bubble flow is not computed correctly!", TraceEventType.Error.ToString)
            m_Rl = Double.NaN
            m_Vg = Double.NaN
            m_Vl = Double.NaN
            m_taul = Double.NaN
            m_DPtotal = Double.NaN
            m_hL = Double.NaN
        End Try
    End Sub

    ''' <summary>
    ''' Returns the holdup-equation residual for a trial holdup passed as result; p and inputName
    ''' are not read. It is zero when the gas in-situ velocity Vsg/(1-Rl) equals C0*Vm plus
    ''' V_0*sin(incl)*sqrt(Rl). In a horizontal section C0 = 1 and the sine is 0, so the root is Rl
    ''' = Vsl/Vm, the no-slip holdup.
    ''' </summary>
    Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double
        Dim C0 As Double ' distribution coefficient
        Dim Vm As Double ' Mixture velocity
        Dim Rl As Double ' Liquid holdup
        Dim V_0 As Double ' Bubble rise velocity

        Dim Vsl As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        Dim Vsg As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
        Dim incl As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * PI
        Dim rho_l As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim rho_g As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
        Dim sigma As Double = mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue

        If incl > 0 Then
            C0 = 1.15
        Else
            C0 = 1
        End If

        Rl = result
        Vm = Vsg + Vsl

        ' V_0 depends only on fluid properties, not on the trial holdup, so it is the same for
        ' every evaluation.
        V_0 = 1.53 * ((rho_l - rho_g) * GRAVACCELERATION * sigma / (rho_l ^ 2)) ^ 0.25

        Return Vsg / (1 - Rl) - C0 * Vm - V_0 * Math.Sin(incl) * Math.Sqrt(Rl)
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

    ''' <summary>
    ''' Both liquid-velocity getters return m_Vl, because this model stores no separate layer
    ''' velocity.
    ''' </summary>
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

    ''' <summary>
    ''' Full-pipe area pi*D^2/4, so D = 0.1 gives about 0.00785.
    ''' </summary>
    Public Overrides Function getLiquidLayerAreaK() As Double
        Return PI * mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue ^ 2 / 4
    End Function

    Public Overrides Function getLiquidLayerThicknessK() As Double
        Return m_hL
    End Function

    Public Overrides Function heatLoss() As Double
        Trace.Write("Need to implement function heatLoss in Bubble Flow")
        Return Double.NaN
    End Function
End Class
