' Computes the stratified gas-liquid flow state of one pipe section. The constructor runs
' calculate at once. calculate reads the superficial velocities, gas density, diameter and
' inclination from the flow model and has a Solver find the interface position xi at which the
' residual from getFunctionValue is zero. From that xi it derives the layer geometry, in-situ
' velocities, shear stresses and pressure gradient. The results are kept in private fields that
' the getter overrides only read back, so they reflect the inputs at the last calculate call.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports System.Math
Imports System.Diagnostics
Imports edu.obrelia.zalbemex.modeling.globalresources

<Serializable()> _
Public Class StratifiedFlowCharacteristics
    Inherits GasLiquidFlowCharacteristics

    Private m_hL As Double
    Private m_Rl As Double
    Private m_DPtotal As Double
    Private m_Vg As Double
    Private m_Vl As Double
    Private m_taul As Double
    Private m_Dhl As Double
    Private m_Sl As Double
    Private m_SI As Double
    ''' <summary>
    ''' Holds the liquid cross-section area AL, returned by getLiquidLayerAreaK.
    ''' </summary>
    Private m_AK As Double
    Private m_tauI As Double

    Sub New(ByVal glf As GasLiquidFlow, ByRef section As PipeSection)
        MyBase.new(glf, section)
        ' Runs calculate immediately, so each getter holds either results or NaN as soon as the
        ' object exists.
        calculate()
    End Sub

    Public Overrides Sub calculate()
        Dim DPg As Double
        Dim DPs As Double
        Dim xi As Double
        Dim AL As Double
        Dim ATotal As Double
        Dim AG As Double
        Dim SG As Double
        Dim SL As Double
        Dim SI As Double
        Dim taug As Double
        Dim tauI As Double
        Dim Vsl As Double
        Dim Vgc As Double
        Dim rhog As Double
        Dim D As Double
        Dim incli As Double
        Dim solv As Solver
        Dim inputs() As Double = Nothing

        Try
            Vsl = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
            Vgc = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
            rhog = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
            D = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
            ' Inclination arrives in degrees and is converted to radians here; the cutoff
            ' comparison below converts cutoffInclination the same way.
            incli = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * PI

            solv = New Solver(Me)
            ' Near-horizontal sections solve for xi directly, with bounds given from high (0.9995)
            ' to low (-0.9995). The other branch first scans downward in steps of 0.02 for at most
            ' one root bracket, then solves only inside LowIntervals(0) to HighIntervals(0).
            If Abs(incli) >= 0 And Abs(incli) < FlowBoundary.cutoffInclination / 180 * PI Then
                solv.lowbound = 0.9995
                solv.upbound = -0.9995
                xi = solv.getSingleSolution()
            Else
                solv.NofMaxSolutions = 1
                solv.RootFinderStepIncrement = -0.02
                solv.lowbound = 0.9995
                solv.upbound = -0.9995

                solv.findNumberofSolutions(inputs, "Nothing", "Nothing")

                solv.lowbound = solv.LowIntervals(0)
                solv.upbound = solv.HighIntervals(0)
                xi = solv.getSingleSolution()
            End If

            ' xi = 1 gives no liquid and xi = -1 a full pipe; for D = 0.1 and xi = 0.2, hL =
            ' 0.1*0.8/2 = 0.04.
            m_hL = D * (1 - xi) / 2
            m_Dhl = mGasLiquidModel.getDhlStratified(xi)
            AL = mGasLiquidModel.getALStratified(xi)
            ATotal = PI * D ^ 2 / 4
            ' Holdup is the liquid share of the cross-section, AL/ATotal.
            m_Rl = AL / ATotal '2.14
            AG = mGasLiquidModel.getAGStratified(xi)
            SG = mGasLiquidModel.getSGStratified(xi)
            SL = mGasLiquidModel.getSLStratified(xi)
            SI = mGasLiquidModel.getSiStratified(xi)

            ' Superficial velocities become in-situ ones by dividing by each phase's area share:
            ' Vsl = 0.5 with holdup 0.25 gives m_Vl = 0.5/0.25 = 2.0.
            m_Vg = Vgc * ATotal / AG '2.18
            m_Vl = Vsl * ATotal / AL '2.19
            m_taul = mGasLiquidModel.getTaulStratified(m_Vl, mGasLiquidModel.getFlowPattern, xi)
            taug = mGasLiquidModel.getTaugStratified(m_Vg, xi)
            tauI = mGasLiquidModel.getTauiStratified(m_Vg, m_Vl, mGasLiquidModel.getFlowPattern, "Pots2014", xi)

            ' Gas wall shear over SG plus interfacial shear over SI, per unit gas area, gives the
            ' frictional gradient; the minus sign turns positive shear into a pressure drop.
            DPs = (-(taug * SG + tauI * SI)) / AG '2.41

            ' Gravity term of the gas column: zero for a horizontal section, negative for a
            ' positive (upward) inclination.
            DPg = -rhog * GRAVACCELERATION * Sin(incli)

            ' The total is the gas-phase pressure gradient, frictional plus gravitational.
            m_DPtotal = DPg + DPs

            m_Sl = SL
            m_AK = AL
            m_tauI = tauI
            m_SI = SI

            Trace.WriteLine("Flow Characteristics calculation for stratified flow is finished.")

        Catch e As Exception
            ' Any exception sets every result to NaN, so the getters report an invalid state
            ' instead of values left from an earlier run.
            Trace.WriteLine("Flow Characteristics for stratified flow are not computed correctly!", TraceEventType.Error.ToString)
            m_hL = Double.NaN
            m_Rl = Double.NaN
            m_DPtotal = Double.NaN
            m_Vg = Double.NaN
            m_Vl = Double.NaN
            m_taul = Double.NaN
            m_Dhl = Double.NaN
            m_Sl = Double.NaN
            m_SI = Double.NaN
            m_AK = Double.NaN
            m_tauI = Double.NaN
        End Try
    End Sub

    ''' <summary>
    ''' Residual that the Solver drives to zero. With "Oliemans86H", result is a trial gas friction
    ''' factor f and p holds H, Vsg, gas density, gas viscosity and Vsl in that order. Any other
    ''' name treats result as a trial interface position and returns the stratified momentum balance
    ''' at the in-situ velocities it implies.
    ''' </summary>
    Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double
        If inputName = "Oliemans86H" Then

            'function equation from Oliemans86
            Dim H As Double
            Dim D As Double
            Dim Dg As Double
            Dim f As Double
            Dim Vint As Double
            Dim Vinterface As Double
            Dim fi As Double
            Dim rho As Double
            Dim mu As Double
            Dim RR As Double
            Dim Vsg As Double
            Dim Vsl As Double
            rho = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue()
            mu = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue()
            D = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
            RR = mFlowModel.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue()
            f = result

            H = p(0)
            Vsg = p(1)
            ' The density and viscosity read from the parameters above are replaced by p(2) and
            ' p(3), so the caller's values are the ones used.
            rho = p(2)
            mu = p(3)
            Vsl = p(4)
            Dg = (1.0 - H) / 2 * D

            ' Vint = Vsg*sqrt(f/2), a friction-velocity form built from the trial f.
            Vint = Vsg * (f / 2) ^ 0.5

            Vinterface = mGasLiquidModel.calcInterfacialVel(H, Vsl, "Horizontal")

            ' fi rises smoothly from near 0 to 0.01 as the slip |Vsg - Vinterface| grows; at a
            ' slip of 3, tanh(0) = 0 gives 0.005.
            fi = 0.01 * (1 + Tanh(Abs(Vsg - Vinterface) - 3)) / 2

            Dim tmo As Double = 4.242640687119286
            Dim Ddroplet As Double = tmo * Min(Dg - 5 * mu / rho / Vint, fi)

            ' The roughness length used below is never smaller than the pipe roughness RR.
            Ddroplet = Max(Ddroplet, RR)

            Dim DhG As Double = mGasLiquidModel.getDhgStratified(H)

            Dim ReSubG As Double
            ReSubG = rho * DhG * Vsg / mu
            ' The gas Reynolds number on the gas hydraulic diameter chooses the law. Below 2100
            ' the residual is the laminar relation f = 16/Re; otherwise it is an implicit
            ' turbulent relation in f.
            If ReSubG < 2100 Then

                Return f - 16 / ReSubG 'COrigan(1987)

            Else

                Return 1 / (f ^ 0.5) - 3.48 + 4 * Log10(2 * Ddroplet / DhG + 9.35 / (f ^ 0.5 * ReSubG)) 'COrigan(1987)

            End If
        Else
            Dim Vsl As Double
            Dim Vsg As Double
            Dim D As Double
            Dim HL As Double
            Dim AG As Double
            Dim AL As Double
            Vsl = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue()
            Vsg = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue()
            D = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
            HL = result

            Dim ATotal As Double = PI * D ^ 2 / 4
            AG = mGasLiquidModel.getAGStratified(HL)
            AL = mGasLiquidModel.getALStratified(HL)

            ' Converted to in-situ velocities with the area shares of the trial HL, matching what
            ' calculate does after solving.
            Vsg = Vsg * ATotal / AG
            Vsl = Vsl * ATotal / AL

            Return mGasLiquidModel.MomBalEqStratified(Vsg, Vsl, mGasLiquidModel.getFlowPattern(), "Nothing", HL)
        End If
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
        Return m_Dhl
    End Function

    Public Overrides Function getLiquidLayerPerimeter() As Double
        Return m_Sl
    End Function

    Public Overrides Function getLiquidLayerThicknessK() As Double
        Return m_hL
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

    Public Overrides Function calcWettingFactor() As Double
        Dim Br As Double
        ' Acos(1 - 2hL/D) is the half-angle of the wetted arc: hL = 0 gives 0, hL = D/2 gives π/2
        ' and hL = D gives π.
        Br = Acos(1 - 2 * getLiquidLayerThickness() / mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue())
        Return Br
    End Function

    Public Overrides Function heatLoss() As Double
        ' A new heat loss model is built on each call around this object, so it reads the current
        ' getter values.
        Dim hm As HeatLossModel = New StratifiedSlugFlowHeatLossModel(Me, mPipeSection) 'define HeatLossModel
        Return hm.heatLoss()
    End Function

End Class
