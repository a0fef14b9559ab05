Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports System.Math
Imports edu.obrelia.zalbemex.multicorp.constitutiverelation

''' <summary>
''' DispersedBubbleFlow represents the dispersed bubble flow characteristics.
''' </summary>
<Serializable()> _
Public Class DispersedBubbleFlow
    Inherits GasLiquidFlowCharacteristics
#Region "Primary Variables"

#Region "Quantities Related to Two-phase Pressrue Gradient Calculation"
#End Region

#Region "Quantities Related to Pressure Gradient Components"
    'variables can be used to show the pressure drop for each component if necessary
#End Region

#End Region

#Region "Primary Methods"


    ''' <summary>
    ''' constructor
    ''' </summary>
    ''' <param name="glf">Gas-liquid flow</param>
    ''' <param name="section">Pipe section</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal glf As GasLiquidFlow, ByRef section As PipeSection)

        ' calculate runs in the constructor, so the getters return values fixed when the
        ' object is built. The base constructor must set up the flow and gas-liquid models
        ' first, because calculate reads them.
        MyBase.New(glf, section)
        calculate()

    End Sub


    ''' <summary>
    ''' implementation of methods in InterfaceFlowCharacteristics
    ''' , i.e., calculate all variables that can be used to show characteristics for this flow pattern
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub calculate()

        ' Any exception is traced and the fields are set to NaN, so callers do not go on with
        ' values from a failed run.
        Try
            '---------------------------------------------------------------------------------------------------------
            '                                       Define local Variables
            '---------------------------------------------------------------------------------------------------------
            Dim DPacceleration As Double, DPfriction As Double
            Dim Usm As Double
            Dim RhoM As Double, ViscosityM As Double

            '---------------------------------------------------------------------------------------------------------
            '                                        Read known variables
            '   Read the known variables that have been passed from other models or are known from the problem set up
            '---------------------------------------------------------------------------------------------------------
            Dim Usl As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue()
            Dim Usg As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue()
            Dim Rhol As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue()
            Dim RhoG As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue()
            Dim Visl As Double = mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
            Dim VisG As Double = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue()
            Dim D As Double = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
            ' Inclination arrives in degrees and is turned into radians for Sin; 90 degrees
            ' gives PI / 2.
            Dim xita As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue() / 180 * PI

            '--------------------------------------------------------------------------------------------------------
            '                                        Calculate intermediate variables
            '  Calculate the intermediate variables which are the proceeding variables for the calculation of 
            ' the final solutions for the primary variables
            '--------------------------------------------------------------------------------------------------------
            Usm = Usg + Usl
            ' No-slip liquid fraction; Usl 1 and Usg 3 give 0.25. With both velocities zero
            ' this is NaN rather than an exception, so the Catch does not see it.
            Dim RlNoSlip As Double = Usl / (Usl + Usg)
            ' Holdup must be solved before the mixture properties, which are weighted by it
            ' rather than by the no-slip fraction.
            m_Rl = calcLiquidHoldup(Usg, Usl)
            ' With Rl 0.4, liquid density 1000 and gas density 50, this gives 0.6 * 50 + 0.4 *
            ' 1000 = 430.
            RhoM = (1 - m_Rl) * RhoG + m_Rl * Rhol
            ViscosityM = (1 - m_Rl) * VisG + m_Rl * Visl
            Dim [ReM] As Double = RhoM * Usm * D / ViscosityM
            Dim f As Double = mGasLiquidModel.calcFrictionFactor([ReM])

            '--------------------------------------------------------------------------------------------------------
            '                                        Calculate Final solutions
            '                      Calculate the values of primary variables to be solved for 
            '--------------------------------------------------------------------------------------------------------
            m_Vg = Usm * (1 - RlNoSlip) / (1 - m_Rl)
            ' In-situ liquid velocity reduces to Usl / Rl, and the gas velocity above reduces
            ' to Usg / (1 - Rl). With Usl 1, Usg 3 and Rl 0.4 they are 2.5 and 5.
            m_Vl = Usm * RlNoSlip / m_Rl
            ' In VB the / operator divides as Double, so 1 / 2 is 0.5. Wall shear uses the
            ' mixture density and the total superficial velocity.
            m_taul = 1 / 2 * f * RhoM * Usm ^ 2
            ' The mixture fills the whole cross-section, so the layer thickness equals the
            ' diameter.
            m_hL = D

            ' Gravity term with mixture density; an upward section (positive angle) makes it
            ' negative.
            DPacceleration = -RhoM * GRAVACCELERATION * Sin(xita)
            ' Wall shear times perimeter PI * D, over area PI * D^2 / 4, gives 4 * tau / D.
            DPfriction = -4 * m_taul / D
            m_DPtotal = DPacceleration + DPfriction

            Trace.WriteLine("Flow Characteristics calculation for dispersed bubble flow is finished.")

        Catch ex As Exception
            Trace.WriteLine("Flow Characteristics for dispersed bubble flow are not computed correctly!", TraceEventType.Error.ToString())
            m_Rl = Double.NaN
            m_Vg = Double.NaN
            m_Vl = Double.NaN
            m_taul = Double.NaN
            m_hL = Double.NaN
            m_DPtotal = Double.NaN
        End Try

    End Sub

    ''' <summary>
    ''' Calculate the delta velocity for dispersed bubble flow
    ''' </summary>
    ''' <param name="Usg"></param>
    ''' <param name="Usl"></param>
    ''' <param name="Rl"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function calcDeltaVel(ByVal Usg As Double, ByVal Usl As Double, ByVal Rl As Double) As Double
        ' Residual for the holdup solver. It reduces to Usl / Rl - Usg / (1 - Rl) + Vb *
        ' Sin(xita), which is zero when the gas outruns the liquid by the component of bubble
        ' rise velocity along the pipe. Rl equal to 0 or 1 divides by zero.
        Dim g As Double = GRAVACCELERATION
        Dim D As Double = mFlowModel.getParamValue(NameList.SECTION_DIAMETER)
        Dim xita As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue() / 180 * PI
        Dim Rhol As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim RhoG As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue()
        Dim sLG As Double = mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue()


        Dim Usm As Double = Usg + Usl
        Dim Rg As Double = Usg / (Usl + Usg)
        Dim gama As Double = 1 - Rl
        ' Bubble rise velocity 1.53 * (deltaRho * g * sigma / RhoL^2)^0.25. For a horizontal
        ' section Sin is 0, so this term drops out of the residual.
        Dim Vg As Double = 1.53 * ((Rhol - RhoG) * g * sLG / (Rhol) ^ 2) ^ (1 / 4)


        Return (Usm) * ((gama * (1 - Rg) - Rg * (1 - gama)) / (gama * (1 - gama))) + Vg * Sin(xita)
    End Function

    ''' <summary>
    ''' Calculate the gas liquid fraction for dispersed bubble flow
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function calcLiquidHoldup(ByVal Usg As Double, ByVal Usl As Double) As Double

        Dim Rl As Double
        Dim RlNoSlip As Double = Usl / (Usl + Usg)

        Dim slv As New Solver(Me)
        ' param(1) declares two elements. getFunctionValue reads them by position, p(0) as Usg
        ' and p(1) as Usl, so this order must stay.
        Dim param(1) As Double
        param(0) = Usg
        param(1) = Usl

        ' The bounds keep Rl away from 0 and 1, where calcDeltaVel divides by zero. RlNoSlip
        ' 0.25 gives a search range of 0.0025 to 0.99.
        slv.lowbound = 0.01 * RlNoSlip
        slv.upbound = 1 - 0.01

        Rl = slv.getSingleSolution(param)

        Return Rl
    End Function

    ''' <summary>
    ''' Return the value of liquid layer thickness
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidLayerThickness() As Double
        Return m_hL
    End Function

    ''' <summary>
    ''' get the value of total pressure drop
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getTotalPressureDrop() As Double
        Return m_DPtotal
    End Function

    ''' <summary>
    ''' get the value of liquid hold up
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidHoldUp() As Double
        Return m_Rl
    End Function

    ''' <summary>
    ''' get the value of wall liquid shear stress
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getWallLiquidShearStress() As Double
        Return m_taul
    End Function

    ''' <summary>
    ''' get the value of in-situ liquid velocity
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getInSituLiquidVelocity() As Double
        Return m_Vl
    End Function

    ''' <summary>
    ''' get the value of in-situ gas velocity
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getInSituGasVelocity() As Double
        Return m_Vg
    End Function

    ''' <summary>
    ''' get the value of hydraulic diameter of liquid
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getHydraulicLiqDiameter() As Double
        ' Liquid fills the pipe, so the hydraulic diameter is the pipe diameter.
        Return mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
    End Function

    ''' <summary>
    ''' get the Area of liquid layer
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidLayerAreaK() As Double
        ' Full pipe area; D 0.1 gives about 0.00785.
        Dim area As Double = PI * mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue() ^ 2 / 4
        Return area
    End Function

    ''' <summary>
    ''' get the liquid layer average thickness
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidLayerThicknessK() As Double
        Dim thickness As Double = m_hL
        Return thickness
    End Function

    ''' <summary>
    '''  calculate the heat loss for dispersed bubble flow pattern
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function heatLoss() As Double
        ' The single-phase heat loss model is used because the mixture fills the pipe like a
        ' single phase.
        Dim hl As HeatLossModel = New SinglePhaseHeatLossModel(Me, mPipeSection)
        Return hl.heatLoss
    End Function


    ''' <summary>
    ''' Override getFunctionValue() since this is an equation solving problem
    ''' To calculate the error value
    ''' </summary>
    ''' <param name="result">result value</param>
    ''' <param name="p">parameter list, has [1] as parameter contains parameter value</param>
    ''' <param name="inputName">input name</param>
    ''' <returns></returns>
    ''' <remarks></remarks>

    Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double
        Dim Usg As Double
        Dim Usl As Double
        Dim Rl As Double

        ' result is the trial holdup. inputName is not read because this class solves only one
        ' equation.
        Rl = result
        Usg = p(0)
        Usl = p(1)
        Return Me.calcDeltaVel(Usg, Usl, Rl)
    End Function

#End Region

End Class
