Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports System.Math
Imports edu.obrelia.zalbemex.multicorp.constitutiverelation
Imports edu.obrelia.zalbemex.multicorp.basemodel

''' <summary>
''' StratifiedFlow represents the stratified flow characteristics.
''' It also represents the flow characteristics for stratified annular mist flow and stratified bubbly flow.
''' </summary>
<Serializable()> _
Public Class StratifiedFlow
    Inherits GasLiquidFlowCharacteristics

#Region "Primary Variables"

#Region "Quantities Related to Section Dimension"

    ''' <summary>
    '''  liquid layer thickness
    ''' </summary>
    ''' <remarks></remarks>
    Private m_hL As Double

    ''' <summary>
    ''' Area of liquid layer at K point needed for flow mapping
    ''' </summary>
    ''' <remarks></remarks>
    Private m_AK As Double

    ''' <summary>
    ''' Wetted perimeter of liquid while standing at K point needed for flow mapping.
    ''' It also represents the wetted perimeter for the conventional flow modeling
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Sl As Double

    ''' <summary>
    ''' Wetted perimeter of interface while standing at K point needed for flow mapping
    ''' </summary>
    ''' <remarks></remarks>
    Private m_SI As Double

#End Region

#Region "Quantities Related to Two-phase Pressrue Gradient Calculation"

    ''' <summary>
    ''' In-situ liquid velocity
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Vl As Double

    ''' <summary>
    '''  In-situ gas volecity
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Vg As Double

    ''' <summary>
    ''' Hydraulic diameter for liquid phase
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Dhl As Double

    ''' <summary>
    ''' Shear stress at interface
    ''' </summary>
    ''' <remarks></remarks>
    Private m_tauI As Double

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
        MyBase.New(glf, section)
        ' calculate runs in the constructor, so the getters return values fixed at
        ' construction.
        calculate()
    End Sub


    ''' <summary>
    ''' implementation of methods in InterfaceFlowCharacteristics
    ''' , i.e., calculate all variables that can be used to show characteristics for this flow pattern
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub calculate()

        ' Exceptions are traced and the results set to NaN.
        Try
            '---------------------------------------------------------------------------------------------------------
            '                                       Define local Variables
            '---------------------------------------------------------------------------------------------------------
            Dim DPacceleration As Double, DPfriction As Double
            Dim Hg As Double

            '---------------------------------------------------------------------------------------------------------
            '                                        Read known variables
            '   Read the known variables that have been passed from other models or are known from the problem set up
            '---------------------------------------------------------------------------------------------------------
            Dim Usl As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue()
            Dim Usg As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue()
            Dim RhoG As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue()
            Dim D As Double = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
            Dim xita As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue() / 180 * PI

            '--------------------------------------------------------------------------------------------------------
            '                                        Calculate intermediate variables
            '  Calculate the intermediate variables which are the proceeding variables for the calculation of 
            ' the final solutions for the primary variables
            '--------------------------------------------------------------------------------------------------------
            Dim Solver As Solver = New Solver(Me)
            ' Hg is dimensionless, with thickness D * (1 - Hg) / 2. The limits stop short of 1
            ' and -1, where one phase area vanishes and the velocities in getFunctionValue
            ' divide by zero.
            Solver.lowbound = -0.9995
            Solver.upbound = 0.9995     'lowbound and upbound are used to dstrict search range
            ' No parameters are passed. getFunctionValue reads velocities and diameter from
            ' the flow model at each trial Hg.
            Hg = Solver.getSingleSolution()

            ' D 0.2 and Hg 0.5 give a layer 0.05 thick.
            m_hL = D * (1 - Hg) / 2
            m_Dhl = mGasLiquidModel.getDhlStratified(Hg)
            Dim Ag As Double = mGasLiquidModel.getALStratified(Hg)
            Dim Area As Double = PI * D ^ 2 / 4
            ' m_Rl is the area from getALStratified divided by the pipe area.
            m_Rl = Ag / Area

            Dim Al As Double = mGasLiquidModel.getAGStratified(Hg)
            Dim Sg As Double = mGasLiquidModel.getSGStratified(Hg)
            Dim SL As Double = mGasLiquidModel.getSLStratified(Hg)
            Dim Si As Double = mGasLiquidModel.getSiStratified(Hg)

            ' The gas velocity divides by the area from getAGStratified, as getFunctionValue
            ' does, so it matches the value used at the solved root. Usg 2 with that area at
            ' half the pipe gives 4.
            m_Vg = Usg * Area / Al
            m_Vl = Usl * Area / Ag
            m_taul = mGasLiquidModel.getTaulStratified(m_Vl, mGasLiquidModel.getFlowPattern(), Hg)
            Dim taug As Double = mGasLiquidModel.getTaugStratified(m_Vg, Hg)
            ' Interface shear takes both in-situ velocities and the current flow pattern.
            m_tauI = mGasLiquidModel.getTauiStratified(m_Vg, m_Vl, mGasLiquidModel.getFlowPattern(), Hg)

            '--------------------------------------------------------------------------------------------------------
            '                                        Calculate Final solutions
            '                      Calculate the values of primary variables to be solved for 
            '--------------------------------------------------------------------------------------------------------
            DPfriction = (-(taug * Sg + m_tauI * Si) / Al)

            ' The gradient comes from the gas-layer balance. Gravity therefore uses gas
            ' density, and friction is the gas wall shear plus interface shear over the gas
            ' area.
            DPacceleration = -RhoG * GRAVACCELERATION * Sin(xita)
            m_DPtotal = DPacceleration + DPfriction

            ' Stored for flow-pattern mapping and for the perimeter, area and shear getters.
            m_Sl = SL
            m_AK = Ag
            m_AK = Ag
            m_tauI = m_tauI
            m_SI = Si
            Trace.WriteLine("Flow Characteristics calculation for stratified flow is finished.")

        Catch ex As Exception
            Trace.WriteLine("Flow Characteristics for stratified flow are not computed correctly!", TraceEventType.Error.ToString())
            m_hL = Double.NaN
            m_Dhl = Double.NaN
            m_Rl = Double.NaN
            m_Vg = Double.NaN
            m_Vl = Double.NaN
            m_taul = Double.NaN
            m_tauI = Double.NaN
            m_DPtotal = Double.NaN
            m_Sl = Double.NaN
            m_AK = Double.NaN
            m_SI = Double.NaN
        End Try

    End Sub

    ''' <summary>
    ''' Override getFunctionValue() since this is an equation solving problem
    ''' To calculate the error value 
    ''' </summary>
    ''' <param name="result">result value</param>
    ''' <param name="p">parameter list,</param>
    ''' <param name="inputName">input name</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double
        Dim Hg, Am, Ag, D As Double
        Dim Vsg, Vsl, Vg, Vl As Double

        ' p and inputName are not read; the in-situ velocities are recomputed for each trial
        ' Hg.
        Vsl = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue()
        Vsg = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue()
        D = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Hg = result

        Am = PI * D ^ 2 / 4
        Ag = mGasLiquidModel.getAGStratified(Hg)
        Dim Al As Double = mGasLiquidModel.getALStratified(Hg)
        Vg = Vsg * Am / Ag
        Vl = Vsl * Am / Al

        Return mGasLiquidModel.MomBalEqStratified(Vg, Vl, mGasLiquidModel.getFlowPattern(), Hg)

    End Function

    ''' <summary>
    ''' get the value of liquid layer thickness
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
        Return m_Dhl
    End Function

    ''' <summary>
    ''' Returns liquid layer wetted perimeter for stratified flow(wetted perimeter of liquid layer).
    ''' It also represents the liquid wetted perimeter for the conventional flow modeling
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidLayerPerimeter() As Double
        Return m_Sl
    End Function


    ''' <summary>
    '''  Returns the liquid layer thickness
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidLayerThicknessK() As Double
        Dim thickness As Double = m_hL
        Return thickness
    End Function

    ''' <summary>
    ''' Returns the liquid layer area for stratified flow
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidLayerAreaK() As Double
        Dim area As Double = m_AK
        Return area
    End Function

    ''' <summary>
    ''' Returns the interfacial perimeter of the stratified flow
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getInterfacialPerimeter() As Double
        Return m_SI
    End Function

    ''' <summary>
    ''' Returns the interfacial shear stress of the stratified flow
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getInterfacialShearStress() As Double
        Return m_tauI
    End Function


    '===================================================================================================
    ''' <summary>
    ''' This function calculates the wetted perimeter for stratified two-phase flow.
    ''' The equation in HANDY-DUKLER is different from that in an other article of Taitel and Dukler with 
    ''' equation S=R*((arccos(1-2hL/D))*(1-BETALF)+PI*BETALF).
    ''' ************************************************************************************
    ''' *   This subroutine and PWETLS formulation are derived from the Handy-Dukler       *
    ''' *   paper since the Barnea paper only calculates the perimeter of the liquid      *
    ''' *   layer in that case. When more information is available, a new routine will    *
    ''' *   perform the perimeter calculations (maybe).                                   *
    ''' ************************************************************************************
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function calcWettingFactor() As Double
        'Both the contact length and Hydraulic diameter are 
        'functions of hlfilm since the equation cal(hlfilmz(s)) 
        'in the original fortran code is incorrect.  Since we have 
        'hlfilm at the start of this method, the value of Z (the arc-cosine, NOT
        'the hydraulic diameter!!!is calculated, and thus the wetted 
        'perimeter (first polynomial term) is calculated.

        Dim Wetted_Perimeter = System.Math.Acos(1.0 - ((2.0 * Me.getLiquidLayerThickness()) / _
                                        mFlowModel.getParameter(NameList.SECTION_DIAMETER). _
                                            getDoubleValue()))
        ' The result is the half-angle of the wetted arc: 0 with no liquid, PI / 2 at half
        ' full, PI when full. Unlike slug flow, it has no slug-body term.
        Return Wetted_Perimeter

    End Function

    ''' <summary>
    ''' calculate the heat loss for stratified flow pattern
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function heatLoss() As Double
        Dim hl As HeatLossModel

        ' Stratified and slug flow share this heat loss model.
        hl = New StratifiedSlugFlowHeatLossModel(Me, Me.mPipeSection)

        Return hl.heatLoss
    End Function

#End Region

End Class
