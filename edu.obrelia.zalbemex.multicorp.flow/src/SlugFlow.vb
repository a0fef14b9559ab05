Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports System.Math
Imports edu.obrelia.zalbemex.multicorp.constitutiverelation
Imports edu.obrelia.zalbemex.multicorp.basemodel

''' <summary>
''' SlugFlow represents the slug flow characteristics.
''' </summary>
<Serializable()> _
Public Class SlugFlow
    Inherits GasLiquidFlowCharacteristics


#Region "Primary Variables"

#Region "Quantities Related to Section Dimension"

    ''' <summary>
    '''  liquid layer thickness
    ''' </summary>
    ''' <remarks></remarks>
    Private m_hL As Double

    ''' <summary>
    ''' Film layer thickness
    ''' </summary>
    ''' <remarks></remarks>
    Private m_hLfilm As Double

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

#End Region

#Region "Quantities Related to Two-phase Pressrue Gradient Calculation"

    ''' <summary>
    ''' In-situ liquid velocity
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Vl() As Double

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
    ''' slug unit frequency
    ''' </summary>
    ''' <remarks></remarks>
    Private m_SlugFreq As Double

    ''' <summary>
    ''' Liquid hold-up for real slug
    ''' </summary>
    ''' <remarks></remarks>
    Private m_RlLS As Double

    ''' <summary>
    ''' Area of whole pipe needed at point L
    ''' </summary>
    ''' <remarks></remarks>
    Private m_Am As Double

    ''' <summary>
    ''' Area covered by the liquid film in the slug flow
    ''' </summary>
    ''' <remarks></remarks>
    Private m_AlF As Double

    ''' <summary>
    ''' Wall shear stress of the liquid film in the slug flow
    ''' </summary>
    ''' <remarks></remarks>
    Private m_taulF As Double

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
    ''' <param name="section"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal glf As GasLiquidFlow, ByRef section As PipeSection)
        MyBase.New(glf, section)
        ReDim m_Vl(2)
        ' m_Vl needs three slots (indices 0 to 2) before calculate writes m_Vl(1) and m_Vl(2).
        ' Without this ReDim those writes throw, and the Catch sets the results to NaN.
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

            '--------------------------------------------------------------------------------------------------------
            '                                   Define local variables
            '   Define the local variables that are used later to help to get the final solutions
            '--------------------------------------------------------------------------------------------------------
            Dim CEnt As Double, VsT As Double, Frsl As Double, RlLS As Double, RgLS As Double, RESG As Double
            Dim vLfhl As Double, vLfL As Double, tauiF As Double, taulfL As Double
            Dim VsTLK As Double, VsTA As Double, AsA As Double, AlfA As Double, AgA As Double, Hgl As Double
            Dim alpha As Double, HgF As Double, tHL As Double
            Dim RhoMS As Double, ViscosityMS As Double, ReMS As Double, FFMS As Double
            Dim DPgas As Double, DPfriction As Double, DPgravity As Double, Sik As Double
            Dim Sl As Double, RmL2 As Double, RgFL As Double, gama As Double

            '--------------------------------------------------------------------------------------------------------
            '                                   Read known variables
            '   Read the known variables that have been passed from other models or are known from the problem set up
            '--------------------------------------------------------------------------------------------------------
            Dim Gravity As Double = GRAVACCELERATION
            Dim Usl As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue()
            Dim Usg As Double = mFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue()
            Dim theta As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue()
            Dim D As Double = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
            Dim Area As Double = PI * D ^ 2 / 4
            Dim RhoL As Double = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue()
            Dim Visl As Double = mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
            Dim RhoG As Double = mFlowModel.getParameter(NameList.GAS_DENSITY).getDoubleValue()
            Dim VisG As Double = mFlowModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue()
            Dim xita As Double = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue() / 180 * PI
            Dim sLG As Double = mFlowModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue()


            '--------------------------------------------------------------------------------------------------------
            '                                   Calculate intermediate variables
            '  Calculate the intermediate variables which are the proceeding variables for the calculation of 
            ' the final solutions for the primary variables
            '--------------------------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------
            '      Calculate the values of intermediate variables 
            '           at point S (before liquid slug slows down) 
            '------------------------------------------------------------------------------
            CEnt = Usg + Usl
            ' This Reynolds number uses liquid properties with the mixture velocity CEnt, and
            ' it selects the laminar Cs below.
            Dim ReS As Double = CEnt * D * RhoL / Visl
            Dim FrS As Double = CEnt / (Sqrt(Gravity * D))

            '----------------------------------------------------------------------------------------------
            ' Determine the parameter in VsT formula, dependent on the liquid Reynolds number at point S
            '----------------------------------------------------------------------------------------------
            Dim Cs As Double
            ' Cs is 2.0 below Re 2100. Otherwise it is 1.05 + 0.15 * Sin^2 up to Froude 3.5
            ' (1.05 horizontal, 1.2 vertical), and 1.2 above that.
            If ReS < 2100 Then
                Cs = 2.0
            Else
                If FrS <= 3.5 Then
                    Cs = 1.05 + 0.15 * (Sin(xita) ^ 2)
                Else
                    Cs = 1.2
                End If
            End If
            '----------------------------------------------------------------------------------------------------
            '  Since liquid velocity at point S is unknown variable and it's part of expression to calculate VsT
            ' this part takes the circular dependency between variables into consideration
            '----------------------------------------------------------------------------------------------------

            If FrS <= 3.5 Then
                ' The drift term is Sqrt(g * D * deltaRho / RhoL) times (0.54 * Cos + 0.35 *
                ' Sin): factor 0.54 horizontal, 0.35 vertical. This Froude test is separate
                ' from the Cs test, so laminar cases also pick a branch here.
                VsT = Cs * CEnt + Sqrt(Gravity * D * (RhoL - RhoG) / RhoL) * (0.54 * Cos(xita) + 0.35 * Sin(xita))
            Else
                ' Above Froude 3.5 only the Sin part is kept, so a horizontal section gets VsT
                ' = Cs * CEnt.
                VsT = Cs * CEnt + Sqrt(Gravity * D * (RhoL - RhoG) / RhoL) * 0.35 * Sin(xita)
            End If

            ' m_Vl(1) holds the translational velocity that getSlugFrontVelocity returns.
            m_Vl(1) = VsT

            '--------------------------------------------------------------------------------------------------
            ' Calculate the interfacial friction factor at the point S
            '--------------------------------------------------------------------------------------------------
            Frsl = 1.53 * ((RhoL - RhoG) * Gravity * sLG / RhoL ^ 2) ^ 0.25

            '-----------------------------------------------------------------------------------------------------
            'The following code initialize the value for RlLS
            'initialize it first to a value that is larger than 1 - Vsg/(Vsl + Vsg)
            'so the flow pattern transition will not be confused.
            'the original flow characteristics code in Figure 4-24 of Shoham's book
            'are flawed for RlLS <= 1 - Vsg/(Vsl + Vsg) case because Ffl formula is negative
            'this problem also exist in the original code coming with Shoham's book
            '----------------------------------------------------------------------------------------------------------
            RlLS = 1 / (1 + (CEnt / 8.66) ^ 1.39)
            ' This clamp keeps RlLS at least 1 - Usg / (2 * CEnt), halfway between the no-slip
            ' liquid fraction and 1. CEnt 8.66 gives 0.5 from the correlation; with Usg 2 the
            ' floor is about 0.885 and wins.
            If RlLS < 1 - Usg / CEnt / 2 Then RlLS = 1 - Usg / CEnt / 2

            RgLS = 1 - RlLS
            ' RESG is the mixture velocity and goes in the second slot of the solver
            ' parameters.
            RESG = CEnt


            'For slug flow, it is asssumed that slug flow is horizontal and annular mist flow is vertical, so use these equations for each case
            If Abs(xita) < 1.5271630954950381 Then
                Dim result(3) As Double

                'This part makes an initial guess
                Dim SLSO As Solver = New Solver(Me)
                ' getFunctionValue and getRootSearch read these four values by position as the
                ' first four arguments of MomBalEqSlugLiqFilm, so the order must stay.
                result = New Double() {VsT, RESG, CEnt, RlLS}
                ' HgF is dimensionless, with film thickness D * (1 - HgF) / 2: 1 means no film
                ' and -1 a full pipe. The first attempt spans 0.995 to -0.995.
                SLSO.lowbound = 0.995
                SLSO.upbound = -0.995
                HgF = SLSO.getSingleSolution(result)

                ' A non-positive HgF means a film at least half the diameter thick. The
                ' residual is then scanned from 0 toward -0.995 in steps of 0.01 for a sign
                ' change, and the solver is rerun inside that bracket.
                If HgF <= 0 Then
                    Dim searchLow As Double = 0
                    Dim searchUp As Double = -0.995
                    Dim searchStep As Double = -0.01
                    Dim rootLow, rootUp As Double
                    Dim root(1) As Double
                    ' root is an array, so getRootSearch fills its elements in place even
                    ' though it is passed ByVal.
                    getRootSearch(result, searchLow, searchUp, searchStep, root)
                    rootLow = root(0)
                    rootUp = root(1)
                    SLSO.lowbound = rootLow
                    SLSO.upbound = rootUp
                    HgF = SLSO.getSingleSolution(result)
                End If
                ' D 0.1 and HgF 0.4 give a film 0.03 thick.
                VsTLK = D * (1 - HgF) / 2
                m_hLfilm = VsTLK

                AlfA = mGasLiquidModel.getALStratified(HgF)
                RmL2 = AlfA / Area
                RgFL = 1 - RmL2
                ' Film velocity from the liquid mass balance relative to the slug front. VsT
                ' 5, CEnt 4, RlLS 0.8 and RmL2 0.4 give 5 * (1 - 2) + 4 * 2 = 3.
                vLfL = VsT * (1 - RlLS / RmL2) + CEnt * RlLS / RmL2
                m_Vl(2) = vLfL   'This is needed in the Vfl formula!
                VsTA = CEnt          'This represents the VL of the film that is used in ReL formula

                ' Slot 0 holds CEnt, which getInSituLiquidVelocity returns.
                m_Vl(0) = VsTA

                ' Gas velocity above the film. With the same numbers, 5 + (4 - 5) * 0.2 / 0.6
                ' is about 4.67.
                vLfhl = VsT + (CEnt - VsT) * (1 - RlLS) / (1 - RmL2)
                m_Vg = vLfhl  'This is needed for calculating the DPc

                ' Slug fraction of the unit, from the gas mass balance. With Usg 2 and the
                ' numbers above, 1 - (2 - 0.8) / (2.8 - 0.8) = 0.4.
                alpha = 1 - (Usg - CEnt * (1 - RlLS)) / (vLfhl * (1 - RmL2) - CEnt * (1 - RlLS))
                m_Betalength = alpha


                ' Unit-averaged holdup; the example gives 0.8 * 0.4 + 0.4 * 0.6 = 0.56.
                m_Rl = RlLS * alpha + RmL2 * (1 - alpha)
                result = New Double() {m_Rl}
                SLSO.lowbound = 0.995
                SLSO.upbound = -0.995


                ' Finds the dimensionless height whose circular-segment area fraction equals
                ' m_Rl; m_Rl 0.5 gives 0.
                AsA = SLSO.getSingleSolution(result, "Stratified Liquid Layer Thickness")

                ' m_hL is the layer thickness equivalent to the averaged holdup, not the film
                ' thickness kept in m_hLfilm.
                VsTLK = (1 - AsA) / 2 * D

                m_hL = VsTLK

                m_Dhl = mGasLiquidModel.getDhlStratified(AsA)

                ' Slug-body mixture properties use the slug holdup RlLS, and CEnt is the
                ' velocity.
                RhoMS = (1 - RgLS) * RhoL + RgLS * RhoG
                ViscosityMS = (1 - RgLS) * Visl + RgLS * VisG

                ReMS = RhoMS * VsTA * D / ViscosityMS
                FFMS = mGasLiquidModel.calcFrictionFactor(ReMS)
                m_taul = 0.5 * FFMS * RhoMS * VsTA ^ 2

                ' Slug-body gravity and friction are weighted by the slug fraction, and the
                ' film region below by 1 - m_Betalength.
                DPgravity = -Gravity * Sin(xita) * RhoMS * m_Betalength

                DPfriction = -4 * m_taul / D * m_Betalength

                Sl = mGasLiquidModel.getSLStratified(HgF)

                taulfL = mGasLiquidModel.getTaulStratified(vLfL, mGasLiquidModel.getFlowPattern(), HgF)
                Sik = mGasLiquidModel.getSiStratified(HgF)

                tauiF = mGasLiquidModel.getTauiStratified(vLfhl, vLfL, mGasLiquidModel.getFlowPattern(), HgF)

                ' Film-region balance: gravity with liquid density, plus interface shear on
                ' Sik, minus wall shear on Sl, all over the film area.
                DPgas = (-Gravity * Sin(xita) * RhoL + (tauiF * Sik - taulfL * Sl) / AlfA) * (1 - m_Betalength)
                m_DPtotal = DPgravity + DPfriction + DPgas
            Else

                Dim result(3) As Double
                Dim SLSO As Solver = New Solver(Me)
                result = New Double() {VsT, RESG, CEnt, RlLS}
                ' These bounds keep the film between 0.0001 D (at 0.9998) and 0.25 D (at 0.5).
                ' The name routes getFunctionValue to the vertical film balance.
                SLSO.lowbound = 0.9998
                SLSO.upbound = 0.5
                tHL = SLSO.getSingleSolution(result, "Vertical Flow")
                VsTLK = D * (1 - tHL) / 2
                m_hLfilm = VsTLK

                AlfA = mGasLiquidModel.getAFAnnularMist(tHL)
                RmL2 = AlfA / Area
                RgFL = 1 - RmL2

                vLfL = VsT * (1 - RlLS / RmL2) + CEnt * RlLS / RmL2
                m_Vl(2) = vLfL   'This is needed in the Vfl formula!


                VsTA = CEnt          'This represents the VL of the film that is used in ReL formula

                m_Vl(0) = VsTA

                vLfhl = VsT + (CEnt - VsT) * (1 - RlLS) / (1 - RmL2)
                m_Vg = vLfhl  'This is needed for calculating the DPc

                m_Betalength = 1 - (Usg - CEnt * (1 - RlLS)) / (vLfhl * (1 - RmL2) - CEnt * (1 - RlLS))


                m_Rl = RlLS * m_Betalength + RmL2 * (1 - m_Betalength)
                ' Annular geometry makes the core area fraction Hgl^2 = 1 - m_Rl. m_Rl 0.36
                ' gives Hgl 0.8 and a layer 0.1 D thick.
                Hgl = Sqrt(1 - m_Rl)
                VsTLK = D * (1 - Hgl) / 2

                m_hL = VsTLK

                m_Dhl = mGasLiquidModel.getDHFAnnularMist(Hgl)

                RhoMS = (1 - RgLS) * RhoL + RgLS * RhoG
                ViscosityMS = (1 - RgLS) * Visl + RgLS * VisG

                ReMS = RhoMS * VsTA * D / ViscosityMS
                FFMS = mGasLiquidModel.calcFrictionFactor(ReMS)
                m_taul = 0.5 * FFMS * RhoMS * VsTA ^ 2

                DPgravity = -Gravity * Sin(xita) * RhoMS * m_Betalength
                DPfriction = -4 * m_taul / D * m_Betalength

                Sl = mGasLiquidModel.getSFAnnularMist()

                AgA = mGasLiquidModel.getSIAMAnnularMist(tHL)

                Dim ReLF, FFLF As Double
                Dim HydrDiaFilm As Double = mGasLiquidModel.getDHFAnnularMist(tHL)
                ' Abs keeps the Reynolds number positive when the film flows backward.
                ReLF = RhoL * Abs(vLfL) * HydrDiaFilm / Visl
                ' Fixed interfacial friction factor for the vertical film.
                gama = 0.0142
                FFLF = mGasLiquidModel.calcFrictionFactor(ReLF)
                ' v * Abs(v) keeps the sign, so each shear reverses with the direction of the
                ' relative flow or the film flow.
                tauiF = 0.5 * gama * RhoG * (vLfhl - vLfL) * Abs(vLfhl - vLfL)
                taulfL = 0.5 * FFLF * RhoL * vLfL * Abs(vLfL)

                DPgas = (-Gravity * Sin(xita) * RhoL + (tauiF * AgA - taulfL * Sl) / AlfA) * (1 - m_Betalength)
                m_DPtotal = DPgravity + DPfriction + DPgas
            End If
            Dim VgsAm As Double

            VgsAm = 0.8428 * ((Usl / (Gravity * D)) * (19.75 / CEnt + CEnt)) ^ 0.25
            Dim VgslAm As Double

            VgslAm = 0.0226 * ((Usl / (Gravity * D)) * (19.75 / CEnt + CEnt)) ^ 1.2
            Dim Vltbgf As Double

            ' Cos weights VgslAm and Sin weights VgsAm, so a horizontal section uses only
            ' VgslAm and a vertical one only VgsAm.
            Vltbgf = VgslAm * Cos(xita) + VgsAm * Sin(xita)

            m_SlugFreq = Vltbgf * 60

            'Needed for flow pattern transition
            m_RlLS = RlLS
            ' Sl, taulfL and AlfA hold the values from whichever inclination branch ran.
            m_Sl = Sl      'wetted perimeter of liquid layer
            m_taulF = taulfL
            ' Liquid area from the unit-averaged holdup; holdup 0.56 gives 0.56 of the pipe
            ' area.
            m_AK = Area * m_Rl
            m_AlF = AlfA

            Trace.WriteLine("Flow Characteristics calculation for slug flow is finished.")
        Catch ex As Exception
            Trace.WriteLine("Flow Characteristics for slug flow are not computed correctly!", TraceEventType.Error.ToString())
            m_hL = Double.NaN
            m_hLfilm = Double.NaN
            m_Rl = Double.NaN
            m_Vg = Double.NaN
            m_DPtotal = Double.NaN
            m_taul = Double.NaN
            m_Dhl = Double.NaN
            m_Betalength = Double.NaN
            m_SlugFreq = Double.NaN
            m_RlLS = Double.NaN
            m_Sl = Double.NaN
            m_taulF = Double.NaN
            m_AK = Double.NaN
            m_AlF = Double.NaN
            m_Vl = New Double() {Double.NaN, Double.NaN, Double.NaN}
        End Try
    End Sub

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
        Dim Vl, RhoM, Vg, Rg As Double
        Dim Hgl As Double

        ' inputName selects the equation, and any other name falls through to the stratified
        ' film momentum balance.
        If inputName = "Stratified Liquid Layer Thickness" Then

            Hgl = result
            ' Circular-segment area fraction (Acos(h) - h * Sqrt(1 - h^2)) / PI minus the
            ' target holdup in p(0). h = 1 gives 0, h = 0 gives 0.5, and h = -1 gives 1.
            Return (Acos(Hgl) - Hgl * Sqrt(1 - Hgl ^ 2)) / PI - p(0)


        ElseIf inputName = "Vertical Flow" Then

            Hgl = result
            Vl = p(0)
            Vg = p(1)
            Rg = p(2)
            RhoM = p(3)

            Return mGasLiquidModel.MomBalEqSlugLiqFilmVert(Vl, Vg, Rg, RhoM, mGasLiquidModel.getFlowPattern(), Hgl)

        Else
            Hgl = result
            Vl = p(0)
            Vg = p(1)
            Rg = p(2)
            RhoM = p(3)

            Return mGasLiquidModel.MomBalEqSlugLiqFilm(Vl, Vg, Rg, RhoM, mGasLiquidModel.getFlowPattern(), Hgl)

        End If
    End Function
    ''' <summary>
    ''' Steps from a toward b by dx until the film momentum residual changes sign, then returns
    ''' that pair in root. If no sign change occurs before b, the last pair is returned anyway.
    ''' a 0 and dx -0.01 test 0 and -0.01 first.
    ''' </summary>
    Function getRootSearch(ByVal p() As Double, ByVal a As Double, ByVal b As Double, ByVal dx As Double, ByVal root() As Double)
        Dim Vl, RhoM, Vg, Rg, x1, x2, Af1, Af2 As Double
        Vl = p(0)
        Vg = p(1)
        Rg = p(2)
        RhoM = p(3)

        x1 = a
        Af1 = mGasLiquidModel.MomBalEqSlugLiqFilm(Vl, Vg, Rg, RhoM, mGasLiquidModel.getFlowPattern(), x1)
        x2 = a + dx
        Af2 = mGasLiquidModel.MomBalEqSlugLiqFilm(Vl, Vg, Rg, RhoM, mGasLiquidModel.getFlowPattern(), x2)
        While Af1 * Af2 > 0
            x1 = x2
            Af1 = Af2
            x2 = x1 + dx
            ' Sign(dx) makes this end test work for either search direction.
            If (x2 - b) * Sign(dx) >= 0 Then Exit While
            Af2 = mGasLiquidModel.MomBalEqSlugLiqFilm(Vl, Vg, Rg, RhoM, mGasLiquidModel.getFlowPattern(), x2)
        End While
        root(0) = x1
        root(1) = x2
        Return root
    End Function

    ''' <summary>
    ''' get the value of liquid layer thickness
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidLayerThickness() As Double
        Return m_hL
    End Function

    ''' <summary>
    ''' get the value of pressure gradient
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
        Return m_Vl(0)
    End Function

    ''' <summary>
    ''' get the value of in situ liquid film velocity
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getInSituLiquidFilmVelocity() As Double
        Return m_Vl(2)
    End Function

    ''' <summary>
    ''' get the value of liquid film thickness
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidFilmThickness() As Double
        Return m_hLfilm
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
    ''' get the value of slug frequency
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getSlugFrequency() As Double
        Return m_SlugFreq
    End Function

    ''' <summary>
    ''' get the value of slug front velocity
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getSlugFrontVelocity() As Double
        Return m_Vl(1)
    End Function

    ''' <summary>
    ''' Returns the value of liquid hold up at slug flow point
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidHoldUpSlug() As Double
        Return m_RlLS
    End Function

    ''' <summary>
    ''' Returns the liquid layer thickness
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidLayerThicknessK() As Double
        Dim thickness As Double = m_hL
        Return thickness
    End Function

    ''' <summary>
    ''' Returns the liquid layer area for slug flow
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidLayerAreaK() As Double
        Return m_AK
    End Function

    ''' <summary>
    ''' Returns the liquid film area for slug flow
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidFilmArea() As Double
        Return m_AlF
    End Function

    ''' <summary>
    ''' Returns liquid layer wetted perimeter for slug flow(wetted perimeter of liquid layer).
    ''' It is used for slug flow
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getLiquidLayerPerimeter() As Double
        Return m_Sl
    End Function

    Public Overrides Function getWallLiquidShearStressFilm() As Double
        Return m_taulF
    End Function

    ''' <summary>
    ''' calculate the heat loss for slug flow pattern
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function heatLoss() As Double

        Dim hl As HeatLossModel
        ' Slug flow shares its heat loss model with stratified flow.
        hl = New StratifiedSlugFlowHeatLossModel(Me, mPipeSection)

        Return hl.heatLoss
    End Function

    ''' <summary>
    ''' This function calculates the wetted perimeter factor for stratified slug flow.
    ''' It combines the film contact angle with the relative slug length.
    ''' </summary>
    ''' <remarks></remarks>
    Overrides Function calcWettingFactor() As Double
        'The contact length is a function of hLfilm since the equation cal(hlfilmz(s)) in the original fortran
        'code is incorrect.  Since we have hlfilm at the start of this method, the value of Z (the arc-cosine, NOT
        'the hydraulic diameter!!!is calculated, and thus the wetted perimeter (first polynomial term) is calculated.

        Dim Wetted_Perimeter As Double
        ' The film part Acos(1 - 2 * hL / D) is weighted by 1 - m_Betalength, and the full
        ' wall PI by the slug fraction. hL = D / 2 and m_Betalength 0.4 give 0.5 * PI * 0.6 +
        ' PI * 0.4 = 0.7 * PI. hL here is m_hLfilm, the film thickness.
        Wetted_Perimeter = System.Math.Acos(1.0 - ((2.0 * Me.getLiquidFilmThickness()) / _
                                        mFlowModel.getParameter(NameList.SECTION_DIAMETER). _
                                            getDoubleValue())) * (1.0 - m_Betalength) + PI * m_Betalength
        Return Wetted_Perimeter
    End Function

    ''' <summary>
    ''' This function returns the relative slug length.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function getRelativeSlugLength() As Double
        Return m_Betalength
    End Function
#End Region

End Class
