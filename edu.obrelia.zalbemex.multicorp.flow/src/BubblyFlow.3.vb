' Computes bubbly gas-liquid flow results from the flow model's parameters. The constructor runs
' calculate, which has a Solver, given Me, look for up to three liquid holdup roots of
' getFunctionValue. calculate then picks one root and derives mixture properties, friction factor,
' in-situ velocities, wall shear stress and total pressure gradient into inherited fields. The
' getters return those stored fields, except hydraulic diameter and layer area, which are
' recomputed from the section diameter on each call. On any exception the stored fields are set to
' NaN.
Option Strict On
Imports System.Math
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources

''' <summary>
''' bubbly flow characteristics class
''' </summary>
<Serializable()> _
Public Class BubblyFlow
    Inherits GasLiquidFlowCharacteristics


    ''' <summary>
    ''' Constructor receiving GasLiquidFlow object reference
    ''' </summary>
    ''' <param name="glf">the gas-liquid flow</param>
    Public Sub New(ByVal glf As GasLiquidFlow, ByRef section As PipeSection)
        MyBase.New(glf, section)
        ' Results are filled only here, so parameter changes made after construction need another
        ' calculate call before the getters reflect them.
        Me.calculate()
    End Sub

    Public Overrides Sub calculate()
        Try
            'get the variable values of bubbly flow field
            Dim vSl As Double = CDbl(mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue)
            Dim vSg As Double = CDbl(mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue)
            Dim rol As Double = CDbl(mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue)
            Dim rog As Double = CDbl(mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue)
            Dim mul As Double = CDbl(mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue)
            Dim mug As Double = CDbl(mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue)
            Dim d As Double = CDbl(mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue)
            Dim inclination As Double = CDbl(mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue) / 180 * PI

            'We'll Fit Our Numerical Value into BubblyFlowSolver()
            'BubblyFlowSolver Needs to Have A Minimum Liquid in a Pipe or it Breaks Down For Obviouse Reason
            Dim vm, mcg, roc, req As Double
            Dim ZG, FG, Z As Double
            Dim BubblyFlowRL() As Double

            'Evaluate Liquid Holdup Using the Partial Momentum Equation***
            Dim solver As New Solver(Me)
            ' The upper bound of 0.995 keeps 1 - RL in getFunctionValue's vSg / (1 - RL) away from
            ' zero.
            solver.lowbound = 0.0
            solver.upbound = 0.995
            solver.NofMaxSolutions = 3
            BubblyFlowRL = solver.getMultipleSolutions

            ' The array is read from index 1: with one or two roots the first is used, with three
            ' the middle one at index 2; any other count leaves m_Rl at its prior value.
            If UBound(BubblyFlowRL) = 1 Then
                'Liquid Holdup is Well Behaved
                m_Rl = BubblyFlowRL(1)
            ElseIf UBound(BubblyFlowRL) = 2 Then
                m_Rl = BubblyFlowRL(1)
            ElseIf UBound(BubblyFlowRL) = 3 Then
                m_Rl = BubblyFlowRL(2)
            End If

            'Set up Pressure Gradients
            vm = (vSg + vSl)

            ' Density and viscosity are holdup-weighted averages, e.g. RL 0.8, rol 1000, rog 10
            ' gives 0.2*10 + 0.8*1000 = 802.
            roc = (1 - m_Rl) * rog + m_Rl * rol
            mcg = (1 - m_Rl) * mug + m_Rl * mul
            req = roc * vm * d / mcg
            FG = mGasLiquidModel.calcFrictionFactor(req)

            'Setting up Pressure Gradients
            m_Vg = vSg / (1 - m_Rl)
            ' A holdup of 0 makes this a Double division by zero, which yields infinity rather
            ' than throwing.
            m_Vl = vSl / m_Rl

            ' The gravity term ZG is negative for upward inclination, and the friction term Z is
            ' negative for a positive friction factor; their sum is stored as the total pressure
            ' gradient.
            ZG = -roc * GRAVACCELERATION * Sin(inclination)
            Z = -2 * FG * roc * vm ^ 2 / d
            m_DPtotal = ZG + Z

            ' The layer thickness is taken as the whole diameter, and both getLiquidLayerThickness
            ' and getLiquidLayerThicknessK return it.
            m_hL = d
            m_taul = 1 / 2 * roc * FG * vm ^ 2
            Trace.WriteLine("Flow Characteristics calculation for bubbly flow is finished.")
        Catch ex As Exception
            ' Only the fields set in the Try block are reset to NaN here, so getters report NaN
            ' instead of mixed values.
            Trace.WriteLine("Flow Characteristics for bubbly flow is not computed correctly! " & ex.Message, TraceEventType.Error.ToString)
            m_Rl = Double.NaN
            m_Vg = Double.NaN
            m_Vl = Double.NaN
            m_taul = Double.NaN
            m_DPtotal = Double.NaN
            m_hL = Double.NaN
        End Try
    End Sub


    Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double

        Dim rm, Dco, a, b As Double
        Dim vSl As Double = CDbl(mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue)
        Dim vSg As Double = CDbl(mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue)
        Dim inclination As Double = CDbl(mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue) / 180 * PI
        Dim rol As Double = CDbl(mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue)
        Dim rog As Double = CDbl(mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue)
        Dim o As Double = CDbl(mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue)
        Dim RL As Double = result

        'Define Parameters of Model
        a = 1.15
        b = vSg + vSl
        ' Dco depends only on the phase densities, surface tension and gravity, not on the holdup
        ' being tried.
        Dco = 1.53 * ((rol - rog) * GRAVACCELERATION * o / rol ^ 2) ^ 0.25

        ' The residual is zero where the gas in-situ velocity equals a*vm plus the inclination
        ' term; e.g. horizontal with vSg = vSl = 1 gives 1/(1 - RL) = 2.3, so RL ≈ 0.565.
        rm = vSg / (1 - RL) - (a * b) - (Dco * Sin(inclination) * Sqrt(RL))

        Return rm
    End Function

    ''' <summary>
    ''' To Get the thickness of the liquid layer
    ''' </summary>
    Public Overrides Function getLiquidLayerThickness() As Double
        Return Me.m_hL
    End Function

    Public Overrides Function getWallLiquidShearStress() As Double
        Return Me.m_taul
    End Function

    Public Overrides Function getTotalPressureDrop() As Double
        Return Me.m_DPtotal
    End Function

    Public Overrides Function getLiquidHoldUp() As Double
        Return Me.m_Rl
    End Function

    ' Calculated By calculate Subroutine***

    ''' <summary>
    ''' In-Situ Liquid Velocity
    ''' </summary>
    Public Overrides Function getInSituLiquidVelocity() As Double
        Return Me.m_Vl
    End Function

    ''' <summary>
    ''' In-Situ Gas Velocity
    ''' </summary>
    Public Overrides Function getInSituGasVelocity() As Double
        Return Me.m_Vg
    End Function

    Public Overrides Function getHydraulicLiqDiameter() As Double
        ' Recomputed from the section diameter on each call rather than stored by calculate.
        Return CDbl(mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue)
    End Function

    Public Overrides Function getLiquidLayerAreaK() As Double
        Dim d As Double = CDbl(mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue)
        ' The full pipe cross-section area, d = 0.1 giving about 0.00785.
        Return PI * d ^ 2 / 4
    End Function

    Public Overrides Function getLiquidLayerThicknessK() As Double
        Return m_hL
    End Function

    Public Overrides Function heatLoss() As Double
        Trace.Write("Need to implement  function heatLoss in BubblyFlow")

        ' Callers receive NaN here rather than a heat loss value.
        Return Double.NaN
    End Function
End Class
