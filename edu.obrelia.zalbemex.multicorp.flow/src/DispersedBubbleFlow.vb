' Computes dispersed-bubble flow results for one pipe section from the flow model's parameters and
' returns them through the overridden getters. The constructor runs calculate at once. calculate
' gets the holdup from calcLiquidHoldup, which passes this object to a Solver as the Solvable, so
' getFunctionValue and calcDeltaVel are driven to zero over holdup. The holdup weights mixture
' density and viscosity, which give the Reynolds number, friction factor, wall shear and pressure
' gradient. Results are kept in the m_ fields, which the getters return as they are.
Imports edu.obrelia.zalbemex.modeling.globalresources

<Serializable()> Public Class DispersedBubbleFlow
    Inherits GasLiquidFlowCharacteristics


    Private m_Rl As Double
    Private m_Vg As Double
    Private m_Vl As Double
    Private m_taul As Double
    Private m_DPtotal As Double
    Private m_hL As Double

    Public Sub New(ByVal glf As GasLiquidFlow, ByRef section As linetopography.PipeSection)
        MyBase.New(glf, section)
        calculate()
    End Sub

    Public Overrides Sub calculate()
        Try
            Dim p1, p2 As Double

            Dim vsl As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue()
            Dim vsg As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue()
            Dim rhoL As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue()
            Dim rhoG As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue()
            Dim uL As Double = mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
            Dim uG As Double = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue()
            Dim id As Double = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
            ' The inclination is stored in degrees and converted to radians here; calcDeltaVel
            ' does the same conversion.
            Dim ang As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue() / 180 * Math.PI

            Dim vsm As Double = vsg + vsl
            ' ep here is the no-slip liquid fraction, while calcDeltaVel uses the gas fraction
            ' under the same name.
            Dim ep = vsl / (vsl + vsg)
            m_Rl = calcLiquidHoldup(vsg, vsl)

            Dim rhoM As Double = (1 - m_Rl) * rhoG + m_Rl * rhoL
            Dim uM As Double = (1 - m_Rl) * uG + m_Rl * uL

            Dim Re As Double = rhoM * vsm * id / uM


            Dim f As Double = mGasLiquidModel.calcFrictionFactor(Re)

            ' For example, vsl = vsg = 1 with holdup 0.4 gives vsm = 2, a gas velocity of 1.667
            ' and a liquid velocity of 2.5.
            m_Vg = vsm * (1 - ep) / (1 - m_Rl)

            m_Vl = vsm * ep / m_Rl
            m_taul = 0.5 * f * rhoM * vsm ^ 2

            ' The liquid is treated as filling the bore, matching getHydraulicLiqDiameter and
            ' getLiquidLayerAreaK, which also use the full pipe.
            m_hL = id

            ' The total gradient is a gravity part -rhoM*g*sin(ang) plus a wall friction part
            ' -4*tau/id.
            p1 = -rhoM * GRAVACCELERATION * Math.Sin(ang)

            p2 = -4 * m_taul / id

            m_DPtotal = p1 + p2
            Trace.WriteLine("Flow Characteristics calculation for dispersed bubble flow is finished.")
        Catch ex As Exception
            ' On a failure the fields are set to NaN so the getters do not report them as valid
            ' results.
            Trace.WriteLine("Flow Characteristics for dispersed bubble flow are not computed correctly!", TraceEventType.Error.ToString)
            m_Rl = Double.NaN
            m_Vg = Double.NaN
            m_Vl = Double.NaN
            m_taul = Double.NaN
            m_DPtotal = Double.NaN
            m_hL = Double.NaN
        End Try
    End Sub

    Public Function calcDeltaVel(ByVal Usg As Double, ByVal Usl As Double, ByVal Rl As Double) As Double
        Dim g = GRAVACCELERATION
        Dim id As Double = mFlowModel.getParamValue(NameList.SECTION_DIAMETER)
        Dim ang As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue() / 180 * Math.PI
        Dim rhoL As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim rhoG As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue()
        Dim sigma As Double = mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue()
        Dim vsm As Double = Usg + Usl
        ' epL is the gas holdup 1 - Rl. In a horizontal pipe the residual is zero when epL equals
        ' the gas fraction, so the root is the no-slip holdup Usl/(Usl+Usg).
        Dim ep = Usg / (Usl + Usg)
        Dim epL = 1 - Rl
        Dim vd As Double = 1.53 * ((rhoL - rhoG) * g * sigma / rhoL ^ 2) ^ 0.25
        Dim deltaU = vsm * ((epL * (1 - ep) - ep * (1 - epL)) / (epL * (1 - epL))) + vd * Math.Sin(ang)
        Return deltaU
    End Function

    Public Function calcLiquidHoldup(ByVal Usg As Double, ByVal Usl As Double) As Double
        Dim ep = Usl / (Usl + Usg)
        Dim sol As New basemodel.Solver(Me)
        Dim p(1), hl As Double
        p(0) = Usg
        p(1) = Usl
        ' The search runs from 1% of the no-slip liquid fraction up to 0.99, and p is ordered
        ' (Usg, Usl) to match getFunctionValue.
        sol.lowbound = 0.01 * ep
        sol.upbound = 0.99
        hl = sol.getSingleSolution(p)
        Return hl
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
        Return mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
    End Function

    Public Overrides Function getLiquidLayerAreaK() As Double
        Return Math.PI * mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue() ^ 2 / 4

    End Function

    Public Overrides Function getLiquidLayerThicknessK() As Double
        Return m_hL
    End Function
    Public Overrides Function heatLoss() As Double
        ' Heat loss is handed to a SinglePhaseHeatLossModel built from this object and its pipe
        ' section.
        Dim hf As New SinglePhaseHeatLossModel(Me, mPipeSection)
        Return hf.heatLoss()
    End Function
    ''' <summary>
    ''' The Solver's trial value is the holdup Rl, and p supplies the fixed superficial velocities.
    ''' </summary>
    Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double
        Dim Usg As Double = p(0)
        Dim Usl As Double = p(1)
        Dim Rl As Double = result
        Return calcDeltaVel(Usg, Usl, Rl)
    End Function
End Class
