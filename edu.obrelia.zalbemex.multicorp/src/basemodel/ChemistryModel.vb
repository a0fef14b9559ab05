Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.chemistry
Imports System.Math
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.multicorp.util

Namespace basemodel
    <Serializable()>
   Public MustInherit Class ChemistryModel
        Inherits AbstractModel

        '===========================================================================
        ''' <summary>  
        ''' This class stores the temporary/computed values of all water species
        ''' and their level of saturation in aqueous phase (LH). The class also
        ''' computes all species' concentration at equilibrium and at any temp/pre-
        ''' condition. It handles the calculation of the reation rates, which are
        ''' used to model the generation/consumption of water species due to the 
        ''' reactions as well as the kinetic of these reactions.
        ''' 
        ''' This action is simply to setup a skeleton environment for calculating
        ''' and storing the values of water species and reaction rates before the
        ''' process of CFD simulation. In fact, the heterogeneous reaction and the 
        ''' dissolution/diffusion of water species only occur at the interface, 
        ''' therefore, the solver in sub-models will not compute the CFD grid.
        ''' </summary>
        '===========================================================================

        ''' <summary>The pH calculation modes, in NameList.PH_TYPE_OPTIONS order.</summary>
        Public Enum pHType
            Known_pH = 0
            Known_Alkalinity = 1
            Condensing_Water_Unknown_pH = 2
        End Enum

#Region "Data Fields Declaration"
        Protected mReactions As List(Of Reaction)

        ''' <summary>
        ''' These are the global temporary values of aqueous-species, which will be
        ''' used into a process of the CFD progress.
        ''' </summary>
        '''<remarks></remarks>
        Protected mTempSpeciesConcentration As Double()

        '''<summary> species's activities </summary>
        Protected mIonicStrength As Double

        ''' <summary>
        ''' This array stores the NameList of water species after they are computed.
        ''' Since there may be some variations of water species composition when a
        ''' software program goes through different stages during its lifetime,
        ''' two main categories are defined to understand the composition as follows:
        ''' 1) Major species are calulated by given cations and/or expected pH. 
        '''    Those values directly contribute to the safety factors of equipments.
        ''' 2) Consequent species will be concentrated after water's constitute
        '''    changes because of the hetorgeneous reaction at the interface.
        '''    Their values observe direct effect of the condensation.
        '''</summary>
        Protected mNameIndex As Integer() = New Integer(19) {}

        '''<summary> the number of primary and consequent species in composition </summary>       
        Protected mSpecSize As Integer = 0

        Protected mMFDensity As Double
        Protected mMFViscosity As Double
        Protected mMFSurfaceTension As Double
        Protected mUseMultiflashSolubility As Boolean
#End Region

        Public ReadOnly Property mfDensity() As Double
            Get
                Return mMFDensity
            End Get
        End Property

        Public ReadOnly Property mfViscosity() As Double
            Get
                Return mMFViscosity
            End Get
        End Property

        Public ReadOnly Property mfSurfaceTension() As Double
            Get
                Return mMFSurfaceTension
            End Get
        End Property

        Public ReadOnly Property useMultiflash() As Boolean
            Get
                Return mUseMultiflashSolubility
            End Get
        End Property

#Region "Constructor"
        Public Sub New()
            mModelType = NameList.MODEL_TYPE_CHEMISTRY_MODEL

            Trace.WriteLine(ToString())
        End Sub

        Public Sub New(ByRef cc As AggregateModel)
            Me.New(cc, "")
        End Sub

        Public Sub New(ByRef cc As AggregateModel, ByVal name As String)
            MyBase.New(cc, name)

            ' Registering under MODEL_NAME_COMPOSITION is what lets the case find this model. With
            ' no case, nothing is registered.
            If cc IsNot Nothing Then
                'set this model public to the case
                cc.setModel(NameList.MODEL_NAME_COMPOSITION, Me)
            End If

        End Sub
#End Region

#Region "Overriden Methods from AbstractModel"

        Public Overrides Sub setupParamsDependency()
            ' These registrations are what updatePartialPressure looks for. A gas left out here
            ' keeps its old partial pressure when the total pressure changes.
            CType(getParameter(NameList.CO2_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.H2S_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.N2_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.H2O_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.HAC_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.CH4_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.C2H6_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.C3H8_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.C4H10_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.C5H12_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.C6H14_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.C7H16_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.C8H18_GAS_CONTENT), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
        End Sub

        '*******************************************************************************
        ''' <summary>
        ''' Input and output fields are defined in the composition before running the 
        ''' simulation. There is an input/output option field in the analysis
        ''' section of composition, user could define any appropriate option and 
        ''' the corresponding input/output fields will be generated immediately.
        ''' </summary>
        '*******************************************************************************
        Public Overloads Sub setInputsAndOutputs(ByVal phType As String, ByVal hasResult As Boolean)
            Try
                getParameter(NameList.WATER_SPEC_HAC).setAsInput()
                getParameter(NameList.WATER_SPEC_HAC_AC).setAsInput()

                'set outputs
                'Gas Content
                getParameter(NameList.HAC_GAS_CONTENT).setAsOutput(hasResult)
                getParameter(NameList.H2O_GAS_CONTENT).setAsOutput(hasResult)
                getParameter(NameList.N2_GAS_CONTENT).setAsOutput(hasResult)
                'aqueous phase
                getParameter(NameList.WATER_SPEC_CO2).setAsOutput(hasResult)
                getParameter(NameList.WATER_SPEC_H2CO3).setAsOutput(hasResult)
                getParameter(NameList.WATER_SPEC_CO3).setAsOutput(hasResult)
                getParameter(NameList.WATER_SPEC_H).setAsOutput(hasResult)
                getParameter(NameList.WATER_SPEC_OH).setAsOutput(hasResult)
                getParameter(NameList.WATER_SPEC_H2S).setAsOutput(hasResult)
                getParameter(NameList.WATER_SPEC_S2).setAsOutput(hasResult)
                getParameter(NameList.WATER_SPEC_AC).setAsOutput(hasResult)
                getParameter(NameList.WATER_SPEC_HS).setAsOutput(hasResult)
                getParameter(NameList.WATER_SPEC_H2S_HS_S).setAsOutput(hasResult)
                getParameter(NameList.WATER_SPEC_HAC).setAsOutput(hasResult)

                getParameter(NameList.IONIC_STRENGTH).setAsOutput(hasResult)
                'saturation levels
                getParameter(NameList.FECO3_SATURATION_LEVEL).setAsOutput(hasResult)
                getParameter(NameList.FES_SATURATION_LEVEL).setAsOutput(hasResult)
                getParameter(NameList.CACO3_SATURATION_LEVEL).setAsOutput(hasResult)

                getParameter(NameList.CASO4_SATURATION_LEVEL).setAsOutput(hasResult)


                ' The pH mode decides which of pH, HCO3- and alkalinity is given and which is
                ' solved. In condensed-water mode every ion becomes an output. A phType matching
                ' no case leaves only the shared fields above.
                Select Case phType
                    Case NameList.OPT_PH_KNOWN
                        getParameter(NameList.PH).setAsInput()
                        getParameter(NameList.WATER_SPEC_FE2).setAsInput()
                        getParameter(NameList.WATER_SPEC_NA).setAsInput()
                        getParameter(NameList.WATER_SPEC_CA2).setAsInput()
                        getParameter(NameList.WATER_SPEC_BA).setAsInput()
                        getParameter(NameList.WATER_SPEC_K).setAsInput()
                        getParameter(NameList.WATER_SPEC_Mg).setAsInput()
                        getParameter(NameList.WATER_SPEC_SR).setAsInput()
                        getParameter(NameList.WATER_SPEC_Cl).setAsInput()
                        getParameter(NameList.WATER_SPEC_SO4).setAsInput()
                        getParameter(NameList.ALKALINITY).setAsOutput(hasResult)
                        getParameter(NameList.WATER_SPEC_HCO3).setAsOutput(hasResult)
                    Case NameList.OPT_BICARB_KNOWN
                        'use HCO3- composition
                        getParameter(NameList.WATER_SPEC_HCO3).setAsInput()
                        getParameter(NameList.WATER_SPEC_FE2).setAsInput()
                        getParameter(NameList.WATER_SPEC_NA).setAsInput()
                        getParameter(NameList.WATER_SPEC_CA2).setAsInput()
                        getParameter(NameList.WATER_SPEC_BA).setAsInput()
                        getParameter(NameList.WATER_SPEC_K).setAsInput()
                        getParameter(NameList.WATER_SPEC_Mg).setAsInput()
                        getParameter(NameList.WATER_SPEC_SR).setAsInput()
                        getParameter(NameList.WATER_SPEC_Cl).setAsInput()
                        getParameter(NameList.WATER_SPEC_SO4).setAsInput()

                        getParameter(NameList.ALKALINITY).setAsOutput(hasResult)
                        getParameter(NameList.PH).setAsOutput(hasResult)
                    Case NameList.OPT_CONDENSED_WATER
                        'enable HCO3- output
                        getParameter(NameList.WATER_SPEC_HCO3).setAsOutput(hasResult)
                        getParameter(NameList.WATER_SPEC_FE2).setAsOutput(hasResult)
                        getParameter(NameList.WATER_SPEC_NA).setAsOutput(hasResult)
                        getParameter(NameList.WATER_SPEC_CA2).setAsOutput(hasResult)
                        getParameter(NameList.WATER_SPEC_BA).setAsOutput(hasResult)
                        getParameter(NameList.WATER_SPEC_K).setAsOutput(hasResult)
                        getParameter(NameList.WATER_SPEC_Mg).setAsOutput(hasResult)
                        getParameter(NameList.WATER_SPEC_SR).setAsOutput(hasResult)
                        getParameter(NameList.WATER_SPEC_Cl).setAsOutput(hasResult)
                        getParameter(NameList.WATER_SPEC_SO4).setAsOutput(hasResult)
                        getParameter(NameList.ALKALINITY).setAsOutput(hasResult)
                        getParameter(NameList.PH).setAsOutput(hasResult)
                    Case NameList.OPT_ALKALINITY_KNOWN
                        'use alk, HCO3- output 
                        getParameter(NameList.WATER_SPEC_HCO3).setAsOutput(hasResult)
                        getParameter(NameList.WATER_SPEC_FE2).setAsInput()
                        getParameter(NameList.WATER_SPEC_NA).setAsInput()
                        getParameter(NameList.WATER_SPEC_CA2).setAsInput()
                        getParameter(NameList.WATER_SPEC_BA).setAsInput()
                        getParameter(NameList.WATER_SPEC_K).setAsInput()
                        getParameter(NameList.WATER_SPEC_Mg).setAsInput()
                        getParameter(NameList.WATER_SPEC_SR).setAsInput()
                        getParameter(NameList.WATER_SPEC_Cl).setAsInput()
                        getParameter(NameList.WATER_SPEC_SO4).setAsInput()
                        getParameter(NameList.ALKALINITY).setAsInput()
                        getParameter(NameList.PH).setAsOutput(hasResult)
                End Select

            Catch ex As Exception
                Trace.WriteLine("Failed to set input and output fields for composition model because of " & ControlChars.NewLine + ex.Message, TraceEventType.Error.ToString)
            End Try

        End Sub

        Public Overrides Sub setInputsAndOutputs()
            Dim phType As String = getParameter(NameList.PH_TYPE).getStringValue
            ' PH_TYPE is read here as a string, and the fields are always set up without results.
            setInputsAndOutputs(phType, False)
        End Sub


        ''' <summary>
        ''' Blocks of internal models can be run serially as long as the outer models
        ''' (or their submodels) can solely determine the values of their ports.
        ''' However, most of the time, outer models only provide inputs for
        ''' inside blocks or use outputs of inside blocks if they are completed
        ''' calculation. In this case, they need to listen thier inside models to 
        ''' determine whether their submodels complete the calculation (for outputs) 
        ''' or their submodels provided their inputs (as inputs).
        ''' 
        ''' This function is used to define the listening cases of outer model vs
        ''' inside model.
        ''' </summary>
        ''' <remarks>
        ''' The outer model will call the method of listenToModel of the general 
        ''' model to listen to the specific cases.
        ''' </remarks>
        Public Overrides Sub listenToPrerequisiteModels()
            MyBase.listenToModel(mCorrosionCase)
        End Sub

        ''' <summary>
        ''' All the preprocess models, which will provide input to this model, have 
        ''' to be done. 
        ''' 
        ''' This function is followed by listenToPreprocs() as the decision to let 
        ''' the model do the process to determine its value.
        ''' </summary>
        ''' <returns>true if all the preprocess models of this model have done</returns>
        Public Overrides Function arePreprocsDone() As Boolean
            Return mCorrosionCase.IsDone
        End Function
        ''' <summary>
        ''' All the internal models, in the structure of this model, have to be done
        ''' in order to make this model complete a calculation.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function areSubProcsDone() As Boolean
            Return mIsCalculationDone
        End Function

        Protected Overrides Sub notifyDependent()
            'flow model is dependent on the composition model
            Dim flowModel As AbstractModel = mCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL)
            ' With no flow model in the case, there is nothing to notify.
            If flowModel IsNot Nothing Then
                flowModel.identifyState()
            End If
        End Sub
        Public Overrides Function getModelType() As String
            Return NameList.MODEL_TYPE_CHEMISTRY_MODEL
        End Function

        Public Property IonicStrength() As Double
            Get
                Return mIonicStrength
            End Get
            Set(ByVal value As Double)
                mIonicStrength = value
            End Set
        End Property

        Public Overridable Sub assignH2OGasContent()
            getParameter(NameList.H2O_GAS_CONTENT).setValue(getH2OGasContent(), True, True, False)
        End Sub
        Protected Overridable Function getH2OGasContent() As Double
            Dim temper As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)
            ' At 298.15 K the exponential is about 3170, so p is about 0.0317. This value is added
            ' directly to the CO2 partial pressure in bar in the CO2 constants.
            Dim p As Double = Math.Exp(73.649 - 7258.2 / temper - 7.3037 * Math.Log(temper) + 0.0000041653 * Math.Pow(temper, 2)) / 100000
            Return p
        End Function

#End Region

#Region "Provide Common Input Values"

        ''' <summary>
        ''' This function converts a value in ppm to mol/L of a water species
        ''' </summary>
        ''' <param name="speciesName">water species's name</param>
        ''' <param name="valueinPPM">given value in ppm (mg/L) for water specie</param>
        ''' <returns>mol/L of the specie that relates to the input value in ppm</returns>
        ''' <remarks></remarks>
        Protected Function getSpeciesConcentrationinMOLperL(ByVal speciesName As String, ByVal valueinPPM As Double) As Double
            Dim mw As Double = WaterSpecs.get_molecular_weight(speciesName)
            'ppm(mg/L) to m/L
            Return valueinPPM / (1000.0 * mw)
        End Function

        Protected Function getSpeciesConcentrationinPPM(ByVal speciesName As String, ByVal valueInM As Double) As Double
            Dim mw As Double = WaterSpecs.get_molecular_weight(speciesName)
            ' This is the exact inverse of getSpeciesConcentrationinMOLperL.
            Return valueInM * (1000.0 * mw)
        End Function

        Public Function getWaterSpeciesConcinMpL(ByVal specName As String) As Double
            ' mTempSpeciesConcentration must be filled before this call. An unknown name fails on
            ' the index.
            Return mTempSpeciesConcentration(WaterSpecs.getWaterSpecIndex(specName))
        End Function

        Public Sub updatePartialPressure(ByVal oldPressure As Double, ByVal newPressure As Double)
            Dim paras As ArrayList = getAllParameters()
            'update values of partial pressure
            For Each element As Object In paras
                If TypeOf (element) Is Parameter Then
                    Dim param As Parameter = element
                    If param.getDependingParamName.Equals(NameList.TOTAL_PRESSURE) Then
                        ' This scales every gas content registered against TOTAL_PRESSURE by the
                        ' same ratio, which keeps each mole fraction. For example, 2 bar CO2 at 10
                        ' bar total becomes 4 bar at 20 bar total. If oldPressure is 0, the values
                        ' become Infinity or NaN.
                        param.setValue(param.getDoubleValue * newPressure / oldPressure, True, True, False)
                    End If
                End If
            Next
        End Sub


#Region "Equilibrium Constants Methods"

        Protected Function getIonicStrength(ByVal specsCon() As Double) As Double
            Dim specCharge As Double
            Dim specCon As Double
            Dim temp As Double = 0
            For i = 0 To NameList.WATER_SPECS_LIST.Length - 1
                specCharge = CType(WaterSpecs.Water_Species_Table(NameList.WATER_SPECS_LIST(i)), WaterSpeciesElement).Charge
                specCon = specsCon(i)
                ' Ionic strength is I = 0.5 * sum(z^2 * c). For example, 0.1 mol/L NaCl gives 0.5
                ' * (1 * 0.1 + 1 * 0.1) = 0.1. specsCon must be ordered like WATER_SPECS_LIST and
                ' be at least that long.
                temp = temp + 0.5 * (Math.Pow(Math.Abs(specCharge), 2) * specCon)
            Next

            If NameList.PH_TYPE_OPTIONS(Me.getParameter(NameList.PH_TYPE).getIntegerValue) = NameList.OPT_CONDENSED_WATER Then
                temp += 0.5 * Math.Abs(getParameter(NameList.ALKALINITY).getDoubleValue)
            End If
            Return temp
        End Function

        Public Function getK_water() As Double
            Dim temperature As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)

            Dim a As Double = -4.098
            Dim b As Double = -3245.2
            Dim c As Double = 2.2362 * 10 ^ 5
            Dim d As Double = -3.984 * 10 ^ 7
            Dim e As Double = 13.957
            Dim f1 As Double = -1262.3
            Dim g As Double = 8.5641 * 10 ^ 5
            Dim temp1 As Double
            Dim waterDensity As Double = mCorrosionCase.getParameter(NameList.WATER_DENSITY).getDoubleValue
            ' Log10 is the base-10 log and waterDensity / 1000 rescales kg/m3, so the result is
            ' 10^(a + b/T + c/T^2 + d/T^3 + (e + f1/T + g/T^2) * log10(density)). The density must be
            ' positive, because Log10(0) gives negative infinity.
            temp1 = a + b / temperature + c / temperature ^ 2 + d / temperature ^ 3 + (e + f1 / temperature + g / temperature ^ 2) * Log10(waterDensity / 1000)
            getK_water = Math.Pow(10, temp1)
        End Function

        Public Overridable Function getK_CO2_ca() As Double
            Dim a As Double = 233.5159304
            Dim b As Double = 0
            Dim c As Double = -11974.38348
            Dim d As Double = 0
            Dim e As Double = -36.50633536
            Dim f As Double = -45.08004597
            Dim g As Double = 2131.318848
            Dim h As Double = 6.714256299
            Dim i As Double = 8.393915212 * 10 ^ -3
            Dim j As Double = -0.4015441404
            Dim k As Double = -1.24018735 * 10 ^ -3
            Dim temp1 As Double
            Dim temp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)
            Dim x As Double = mCorrosionCase.getParameter(NameList.CO2_GAS_CONTENT).getModelValue(Unit.BAR)
            Dim y As Double = getH2OGasContent()
            Dim Rho_H2O As Double
            ' Below 373.15 K the pressure term is x + y - 1. At or above it, Rho_H2O equals y, so
            ' the term reduces to x alone.
            If temp < (373.15) Then
                Rho_H2O = 1
            Else
                Rho_H2O = y
            End If
            temp1 = a + b * temp + c / temp + d / temp ^ 2 + e * Log(temp) + (f / temp + g / temp ^ 2 + h / temp * Log(temp)) * (x + y - Rho_H2O) + (i / temp + j / temp ^ 2 + k / temp * Log(temp)) * (x + y - Rho_H2O) ^ 2
            ' 0.00258 is the same value getK_CO2_hy returns, so the two must change together.
            getK_CO2_ca = Exp(temp1) / 0.00258
        End Function

        ''' <summary>
        ''' supported-function for the getK_CO2_sol()
        ''' </summary>
        ''' <returns>Return the solubility constant of CO2 in solution/ gas phase in mol/kgH2O/kPa</returns>
        ''' <remarks></remarks>
        Protected Function getK_CO2_sol() As Double
            Dim temper As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)
            Dim pCO2 As Double = mCorrosionCase.getParameter(NameList.CO2_GAS_CONTENT).getModelValue(Unit.BAR)
            Dim pH2O As Double = getH2OGasContent()

            'Molar Fraction of vapour
            Dim x0 As Double = (pCO2 + pH2O - pH2O) / (pCO2 + pH2O)

            'Pressure Saturation
            Dim psat As Double
            Dim ica As Double = 7.8101
            Dim icb As Double = 987.44
            Dim icc As Double = 290.9
            ' This form is 10^(A - B/(C + t)) with t in Celsius. Multiplying by 101.325/760 turns
            ' mmHg into kPa, and dividing by 100 turns kPa into bar.
            psat = (10 ^ (ica - icb / (icc + temper - 273.15))) * 101.325 / 760 / 100

            'Activity coeff of CO2 in the aqueous phase
            Dim lngamma As Double
            Dim a1(14) As Double
            Dim a2(14) As Double
            Dim a3(14) As Double
            Dim aaa(14) As Double
            '[Reference: Duan, Z. and Sun, R., Chem. Geology, Vol.193(3-4), pp.257-271 (2003)]
            'Goodness-of-fit interval: Temperature from 273 to 533 K, Pressure from 0 to 2000 bar
            'Temperature from 273 to 533 K(0 - 260 C), total vapor pressure from 0 to 200 bar[Calculated from equation 2]
            'only apply to pH>2.998
            '
            'a1[3,12] equation 2
            'a2[273 - 533 K, p<102 bar, equation 3]
            'a3[115 bar < p < 2000 bar, equation 1]
            Dim i As Integer
            For i = 0 To 14
                a1(i) = 0
                a2(i) = 0
                a3(i) = 0
            Next
            a1(0) = 1.0
            a1(1) = 0.0047586835
            a1(2) = -0.0000033569963
            a1(4) = -1.3179396
            a1(5) = -0.0000038389101
            a1(7) = 0.0022815104
            a2(0) = -0.71734882
            a2(1) = 0.00015985379
            a2(2) = -4.9286471 * 10 ^ -7
            a2(5) = -2.7855285 * 10 ^ -7
            a2(6) = 1.1877015 * 10 ^ -9
            a2(11) = -96.539512
            a2(12) = 0.44774938
            a2(13) = 101.81078
            a2(14) = 0.0000053783879
            'a[115 bar < p < 2000 bar, 273 - 533 K]equation 1
            a3(0) = 5.0383896
            a3(1) = -0.0044257744
            a3(3) = 1.9572733
            a3(5) = 0.0000024223436
            a3(7) = -0.00093796135
            a3(8) = -1.502603
            a3(9) = 0.003027224
            a3(10) = -31.377342
            a3(11) = -12.847063
            a3(14) = -0.000015056648
            'end of initialization

            '
            'Calculate lngamma
            'Check input parameters
            '
            'If temperature {check boundary of a1}
            'use equation (2)
            'use currently  selected constants a1, a2 and a3
            For i = 0 To 14
                aaa(i) = a1(i)
            Next
            Dim P_bar As Double = (pCO2 + pH2O)
            If (temper > 273.0 And temper < 305) And P_bar < psat Then
                For i = 0 To 14
                    aaa(i) = a1(i)
                Next
            End If
            If (temper > 305.0 And temper < 405.0) And P_bar < (75.0 + (temper - 305) * 1.25) Then
                For i = 0 To 14
                    aaa(i) = a1(i)
                Next
            End If
            If temper > 405.0 And P_bar < 200 Then
                For i = 0 To 14
                    aaa(i) = a1(i)
                Next
            End If
            'use equation (3)
            'use currently  selected constants a2 and a3
            If (temper > 273.0 And temper < 305) And P_bar > psat And P_bar < 1000 Then
                For i = 0 To 14
                    aaa(i) = a2(i)
                Next
            End If
            If (temper > 305.0 And temper < 340) And P_bar > (75.0 + (temper - 305) * 1.25) And P_bar < 1000 Then
                For i = 0 To 14
                    aaa(i) = a2(i)
                Next
            End If
            If (temper > 340.0 And temper < 405) And P_bar > (75.0 + (temper - 305) * 1.25) And P_bar < 1000 Then
                For i = 0 To 14
                    aaa(i) = a3(i)
                Next
            End If
            If (temper > 405.0 And temper < 435) And P_bar > (200) And P_bar < 1000 Then
                For i = 0 To 14
                    aaa(i) = a3(i)
                Next
            End If
            ' Both Log(Itemper) and the division by Itemper need pCO2 + pH2O > 0.
            Dim Itemper As Double = (pCO2 + pH2O)
            lngamma = aaa(0) + (aaa(1) + aaa(2) * temper + aaa(3) / temper + aaa(4) / (temper - 150)) * (pCO2 + pH2O) + (aaa(5) + aaa(6) * temper + aaa(7) / temper) * (pCO2 + pH2O) ^ 2 + (aaa(8) + aaa(9) * temper + aaa(10) / temper) * Log(Itemper) + (aaa(11) + aaa(12) * temper) / Itemper + aaa(13) / temper + aaa(14) * temper ^ 2

            '
            '    'Fugacity coeff of vapor phase CO2
            '
            Dim lnphi As Double
            Dim b1 As Double = 28.9447706
            Dim b2 As Double = -0.0354581768
            Dim b3 As Double = -4770.67077
            Dim b4 As Double = 0.0000102782768
            Dim b5 As Double = 33.8126098
            Dim b6 As Double = 0.0090403714
            Dim b7 As Double = -0.00114934031
            Dim b8 As Double = -0.307405726
            Dim b9 As Double = -0.0907301486
            Dim b10 As Double = 0.000932713393
            lnphi = b1 + b2 * temper + b3 / temper + b4 * temper ^ 2 + b5 / (630 - temper) + b6 * (pCO2 + pH2O) + b7 * (pCO2 + pH2O) * Log(temper) + b8 * (pCO2 + pH2O) / temper + b9 * (pCO2 + pH2O) / (630 - temper) + b10 * (pCO2 + pH2O) ^ 2 / (630 - temper) ^ 2

            '
            '    'Solubility Constant
            '

            Dim SC As Double = Exp(Log(x0 * lngamma * (pCO2 + pH2O)) - lnphi)
            Dim waterDensity As Double = mCorrosionCase.getParameter(NameList.WATER_DENSITY).getDoubleValue()    'kg/m3
            ' Dividing by pCO2 turns the result into a per-pressure constant, so get_specs_CO2l
            ' multiplies pressure back in. pCO2 must be nonzero.
            Return SC / (waterDensity / 1000) / pCO2     'return relative solution CO2 content with water
        End Function

        ''' <summary>
        ''' supported-function for getK_CO2_sol() in the case of hydrostatic equilibria
        ''' </summary>
        ''' <returns>The constant of CO2 in solution depending on hydrostatic equilibria</returns>
        Protected Function getK_CO2_hy() As Double
            ' getK_CO2_ca divides by this same 0.00258, so both must change together.
            Return 25.8 * 10 ^ -4
        End Function

        Public Function getK_CO2_bi() As Double
            Dim temp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)
            Dim x As Double = getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue
            Dim y As Double = getH2OGasContent()
            Dim a As Double = -151.1815202
            Dim b As Double = -0.088695577
            Dim c As Double = -1362.259146
            Dim d As Double = 0
            Dim e As Double = 27.79798156
            Dim f1 As Double = -29.51448102
            Dim g As Double = 1389.015354
            Dim h As Double = 4.419625804
            Dim i As Double = 0.003219993525
            Dim j As Double = -0.1644471261
            Dim k As Double = -0.00047366723950
            Dim temp1 As Double
            Dim Rho_H2O As Double
            If temp < (373.15) Then
                Rho_H2O = 1
            Else
                Rho_H2O = y
            End If
            temp1 = a + b * temp + c / temp + d / temp ^ 2 + e * Log(temp) + (f1 / temp + g / temp ^ 2 + h / temp * Log(temp)) * (x + y - Rho_H2O) + (i / temp + j / temp ^ 2 + k / temp * Log(temp)) * (x + y - Rho_H2O) ^ 2
            getK_CO2_bi = Exp(temp1)

        End Function

        ''' <summary>
        ''' supported-function for the getK_H2S_sol()
        ''' </summary>
        ''' <returns>Return the solubility constant of CH2S in solution/ gas phase in mol/kgH2O/kPa</returns>
        Protected Function getK_H2S_sol() As Double
            ' TEMPERATURE's stored value is used directly as Celsius by this polynomial. The H2S
            ' and HAc constants below add 273.15 themselves, so a Kelvin input would be shifted
            ' twice.
            Dim temp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue

            Dim a As Double = -0.71742672
            Dim b As Double = -1.2145427 * 10 ^ -2
            Dim c As Double = 5.6659982 * 10 ^ -5
            Dim d As Double = -8.1902716 * 10 ^ -8

            getK_H2S_sol = 10 ^ (a + b * temp + c * temp ^ 2 + d * temp ^ 3)    'Not fit! But high order of magnitude is also good.

        End Function

        Protected Function getK_H2S_hs() As Double
            Dim temp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue
            Return 10 ^ (-15.345 + 0.045676 * (temp + 273.15) - 0.000059666 * (temp + 273.15) ^ 2)
        End Function

        Protected Function getK_H2S_hsa() As Double
            Dim temp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue
            Return 10 ^ (-23.93 + 0.030446 * (temp + 273.15) - 0.000024831 * (temp + 273.15) ^ 2)
        End Function

        Protected Function getK_HAc_sol() As Double
            Dim temp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue
            ' At 298.15 K the exponent is 2716.3/298.15 - 9.1105, about 0.0, so the constant is
            ' about 4046.
            Return 4046 * 10 ^ (2716.3 / (temp + 273.15) - 9.1105)
        End Function

        Protected Function getK_HAc_ha() As Double
            Dim temp As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue
            Return 10 ^ (-6.66104 + 0.0134916 * (temp + 273.15) - 0.0000237856 * (temp + 273.15) ^ 2)
        End Function

#End Region

        Protected Function get_specs_OH(ByVal specs_con_H As Double) As Double
            ' A zero [H+] gives Infinity.
            Return getK_water() / specs_con_H
        End Function

        'This function calculates concentration of CO2 in solution
        Protected Overridable Function get_specs_CO2l() As Double
            Dim p_CO2 As Double = getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue
            Dim k_CO2_sol As Double = getK_CO2_sol()

            Return (k_CO2_sol * p_CO2)
        End Function

        Protected Function get_specs_H2CO3(ByVal specs_con_CO2 As Double) As Double
            Return (getK_CO2_hy() * specs_con_CO2)
        End Function

        Protected Function get_specs_HCO3(ByVal specs_con_H2CO3 As Double, ByVal specs_con_H As Double) As Double
            ' This is the same constant as get_specs_H, solved for HCO3- instead of H+.
            Return getK_CO2_ca() * specs_con_H2CO3 / specs_con_H
        End Function

        Protected Function get_specs_H(ByVal specs_con_H2CO3 As Double, ByVal specs_con_HCO3 As Double) As Double
            Return getK_CO2_ca() * specs_con_H2CO3 / specs_con_HCO3
        End Function

        Protected Function get_pH(ByVal specs_con_H As Double) As Double
            ' 0.4343 is 1/ln(10), so this equals -log10[H+]. For example, [H+] = 1e-4 gives pH
            ' 4.0. [H+] = 0 gives positive infinity.
            Return -0.4343 * Log(specs_con_H)    'ln=log*2.303
        End Function

        Protected Function get_specs_CO3(ByVal specs_con_HCO3 As Double, ByVal specs_con_H As Double) As Double
            Return getK_CO2_bi() * specs_con_HCO3 / specs_con_H
        End Function

        Protected Overridable Function get_specs_H2Sl() As Double
            Dim p_H2S As Double = getParameter(NameList.H2S_GAS_CONTENT).getDoubleValue
            Dim k_H2S_sol As Double = getK_H2S_sol()
            Return (k_H2S_sol * p_H2S)   'in aqueous/liquid phase (mol/L)
        End Function

        Protected Function get_specs_HS(ByVal specs_con_H2S As Double, ByVal specs_con_H As Double) As Double
            Return getK_H2S_hs() * specs_con_H2S / specs_con_H
        End Function

        Protected Function get_specs_S(ByVal specs_con_HS As Double, ByVal specs_con_H As Double)
            Return getK_H2S_hsa() * specs_con_HS / specs_con_H
        End Function

        Protected Function get_specs_HAcl(ByVal HAcPressure As Double) As Double
            Return getK_HAc_sol() * HAcPressure
        End Function

        Protected Function getHAcPartialPressure(ByVal specs_con_HAC As Double) As Double
            ' This is the inverse of get_specs_HAcl, so applying one after the other returns the
            ' input.
            Return specs_con_HAC / getK_HAc_sol()
        End Function


        Protected Function get_specs_HAcl_Ac(ByVal specs_con_AC As Double, ByVal specs_con_H As Double)
            ' This is the inverse of get_specs_Ac: it recovers HAc from Ac- and [H+].
            Return specs_con_AC * specs_con_H / getK_HAc_ha()
        End Function

        Protected Function get_specs_Ac(ByVal specs_con_HAC As Double, ByVal specs_con_H As Double) As Double
            Return getK_HAc_ha() * specs_con_HAC / specs_con_H
        End Function

        Protected Function get_specs_Ac_HAcl_HAcPressure(ByVal specs_con_HAC_AC As Double, ByVal specs_con_H As Double)
            ' This splits total HAc + Ac- into the Ac- part as total / (1 + [H+]/Ka). When [H+]
            ' equals Ka, Ac- is half the total.
            Return specs_con_HAC_AC / (1 + specs_con_H / getK_HAc_ha())
        End Function

        'find liquid HAc concentration on TOL
        Protected Function get_Top_HAcAc_Concentration()
            Try
                'This HAc+Ac composition @ top-of-the-line will be
                ' replaced for HAc input in corrosion model
                Dim specs_con_HAC As Double = getParameter(NameList.WATER_SPEC_HAC).getDoubleValue
                Dim temper As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)
                '?is Upstream - Using outlet or inlet conditions
                Dim tb As Double = Unit.KELVIN.convertFrom(mCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION).getParameter(NameList.INTERFACE_TEMPERATURE).getDoubleValue, Unit.CELSIUS)
                Dim ptot As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue
                Dim pCO2 As Double = getParameter(NameList.CO2_GAS_CONTENT).getDoubleValue
                Dim dp As Double = mCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.SECTION_DIAMETER).getDoubleValue
                Dim vsg As Double = mCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
                Dim condRate As Double = mCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION).getParameter(NameList.CONDENSATION_RATE).getDoubleValue

                'Vapor-liquid Equilibrium Constant (Yaws, CL.1999)
                'For Acetic Acid
                Dim KH As Double
                ' At 298.15 K the exponential is 1, so KH = 4100 / 1.01325, about 4046. That
                ' matches the leading factor of getK_HAc_sol.
                KH = 4100 * Exp(6300 * (1 / temper - 1 / 298.15)) / 1.01325
                Dim KHcon As Double
                KHcon = 4100 * Exp(6300 * (1 / tb - 1 / 298.15)) / 1.01325

                Dim tav As Double
                tav = (tb + temper) / 2 ' K - averaged temperature

                ' Partial pressure of Acetic Acid (Cheng, 1964)
                Dim pHAC As Double
                ' The exponent needs the temperature to stay away from 42 K.
                pHAC = Exp(23.35013 - 3916.01 / (temper - 42))
                Dim pHACcon As Double
                pHACcon = Exp(23.35013 - 3916.01 / (tb - 42))

                Dim molf_HAC As Double = specs_con_HAC / 6000 / KH
                ' Molar fraction
                Dim Cv As Double
                ' The three fractions sum to 1 by construction. If Cv + Cw exceeds 1, Cl turns
                ' negative, and nothing here clamps it.
                Cv = pCO2 / ptot
                Dim Cw As Double
                Cw = pHAC / 100000 / ptot
                Dim Cl As Double
                Cl = 1 - Cv - Cw

                ' Molecular weight
                Dim Mco2 As Double, Mhac As Double, Mh2o As Double, Mwater As Double
                Mco2 = 0.016
                Mhac = 0.06
                Mh2o = 0.044
                Mwater = 0.018

                Dim MW As Double
                MW = Mco2 * Cl + Mh2o * Cv + Mwater * Cw ' Mixture

                ' Volume of vapor
                Dim V As Double, Vcon As Double
                ' ptot * 100000 turns bar into Pa. With R = 8.3145 and MW in kg/mol this is an
                ' ideal-gas density in kg/m3. For example, MW 0.03 at 10 bar and 300 K gives 0.03
                ' * 1e6 / 8.3145 / 300, about 12.0.
                V = MW * ptot * 100000 / 8.3145 / temper 'bottom - Vapor
                Vcon = MW * ptot * 100000 / 8.3145 / tav 'average - Vapor
                Dim Vcondens As Double
                Vcondens = MW * ptot * 100000 / 8.3145 / tb 'condensation point - Vapor

                ' Density of liquid (kg/m3)
                Dim L As Double
                ' The polynomial is in Celsius. At 25 C it gives 0.3125 - 3.75 + 0.5225 + 1000.1,
                ' about 997.2.
                L = 0.00002 * (tb - 273.15) * (tb - 273.15) * (tb - 273.15) - 0.006 * (tb - 273.15) * (tb - 273.15) + 0.0209 * (tb - 273.15) + 1000.1 ' Density of water pure

                Dim Vhac As Double
                Vhac = pHAC * Mwater / 8.3145 / temper / V
                Dim Vhaccondens As Double
                Vhaccondens = pHACcon * Mwater / 8.3145 / tb / Vcondens

                Dim nco2 As Double, nw As Double, nhac As Double
                nco2 = (33300 + 79930 * (2086.9 / tav / ((Exp(2086.9 / tav) - Exp(-2086.9 / tav)) / 2)) ^ 2 + 41600 * (991.96 / tav / ((Exp(991.96 / tav) + Exp(-991.96 / tav)) / 2)) ^ 2) / (Mco2 * 1000)
                nw = (10.34 + 0.00274 * tav - 195500 / tav / tav) / Mh2o * 4.18
                nhac = (8.22 + 0.00015 * tav + 0.00000134 * tav * tav) / Mwater * 4.18

                Dim nl As Double
                nl = nco2 * Cl + nw * Cv + nhac * Cw

                Dim wwater As Double, wCO2 As Double, wHsc As Double
                wwater = 591.95
                wCO2 = 57.4
                wHsc = 45.29
                Dim tcHsc As Double, tcCO2 As Double, pcCO2 As Double, tcwater As Double, pcwater As Double
                tcHsc = 190.56
                tcCO2 = 304.2
                pcCO2 = 72.8
                tcwater = 647.13
                pcwater = 217.228
                Dim sigmaHsc As Double, epsHsc As Double, sigmaCO2 As Double, epsCO2 As Double
                sigmaHsc = 3.82
                epsHsc = 137
                sigmaCO2 = 3.996
                epsCO2 = 190
                Dim roRHsc As Double, roRCO2 As Double
                roRHsc = tav / epsHsc
                roRCO2 = tav / epsCO2
                Dim FroRHsc As Double, FroRCO2 As Double
                ' Both gases use the same function of reduced temperature, so tav must be
                ' positive.
                FroRHsc = 1.16145 / (roRHsc ^ 0.14874) + 0.52487 / Exp(0.7732 * roRHsc) + 2.16178 / Exp(2.43787 * roRHsc)
                FroRCO2 = 1.16145 / (roRCO2 ^ 0.14874) + 0.52487 / Exp(0.7732 * roRCO2) + 2.16178 / Exp(2.43787 * roRCO2)
                Dim NuRHsc As Double, NuRCO2 As Double, NuRHac As Double
                NuRHsc = (0.0000026693 * (Mco2 * 1000 * tav) ^ 0.5) / FroRHsc / sigmaHsc / sigmaHsc
                NuRCO2 = (0.0000026693 * (Mh2o * 1000 * tav) ^ 0.5) / FroRCO2 / sigmaCO2 / sigmaCO2
                NuRHac = 0.0000113
                Dim Nug As Double
                Nug = Cl * NuRHsc + Cv * NuRCO2 + Cw * NuRHac

                Dim roHsc As Double, roCO2 As Double, roHac As Double
                roHsc = (nco2 + 10.393125000000001 / Mco2 / 1000) * NuRHsc
                roCO2 = (nw + 10.393125000000001 / Mh2o / 1000) * NuRCO2
                roHac = (nhac + 10.393125000000001 / Mwater / 1000) * NuRHac
                Dim ro As Double
                ro = Cl * roHsc + Cv * roCO2 + Cw * roHac

                Dim gHscwater As Double, gCO2water As Double, gCO2Hsc As Double
                gHscwater = 0.000364 * (tav / (tcHsc * tcwater) ^ 0.5) ^ (2334 / 1000) * (wHsc * pcwater) ^ 0.333 * (tcHsc * tcwater) ^ (5 / 12) * (1 / Mco2 / 1000 + 1 / Mwater / 1000) ^ 0.5 / ptot
                gCO2water = 0.000364 * (tav / (tcCO2 * tcwater) ^ 0.5) ^ (2334 / 1000) * (pcCO2 * pcwater) ^ 0.333 * (tcCO2 * tcwater) ^ (5 / 12) * (1 / Mh2o / 1000 + 1 / Mwater / 1000) ^ 0.5 / ptot
                gCO2Hsc = 0.000364 * (tav / (tcCO2 * tcHsc) ^ 0.5) ^ (2334 / 1000) * (pcCO2 * wHsc) ^ 0.333 * (tcCO2 * tcHsc) ^ (5 / 12) * (1 / Mh2o / 1000 + 1 / Mco2 / 1000) ^ 0.5 / ptot

                Dim gHACwater As Double, gHACHsc As Double, gCO2HAC As Double
                gHACwater = 0.000364 * (tav / (wwater * tcwater) ^ 0.5) ^ (2334 / 1000) * (wCO2 * pcwater) ^ 0.333 * (wwater * tcwater) ^ (5 / 12) * (1 / Mhac / 1000 + 1 / Mwater / 1000) ^ 0.5 / ptot * 0.0001
                gHACHsc = 0.000364 * (tav / (wwater * tcHsc) ^ 0.5) ^ (2334 / 1000) * (wCO2 * wHsc) ^ 0.333 * (wwater * tcHsc) ^ (5 / 12) * (1 / Mhac / 1000 + 1 / Mco2 / 1000) ^ 0.5 / ptot * 0.0001
                gCO2HAC = 0.000364 * (tav / (wwater * tcCO2) ^ 0.5) ^ (2334 / 1000) * (wCO2 * pcCO2) ^ 0.333 * (wwater * tcCO2) ^ (5 / 12) * (1 / Mhac / 1000 + 1 / Mh2o / 1000) ^ 0.5 / ptot * 0.0001

                Dim Es As Double, Re As Double, Pr As Double, Sc As Double, Kg As Double
                Es = (1 - molf_HAC / ptot) / (Cv / gCO2HAC + Cl / gHACHsc + Cw / gHACwater)
                Re = dp * Vcon * vsg / Nug
                Pr = Nug * nl / ro
                Sc = Nug / Es / Vcon
                ' This is the turbulent pipe form 0.023 * Re^0.8 * Pr^0.4. dp, Nug, nl, ro, Es and
                ' Vcon must all be nonzero.
                Kg = ro / dp * 0.023 * Re ^ 0.8 * Pr ^ 0.4 / nl / Vcon * (Es * Vcon * nl / ro) ^ 0.667

                Dim hacOld As Double, hacNew As Double
                For iter As Integer = 1 To 1000
                    hacOld = specs_con_HAC
                    ' With condRate at 0 this reduces to (specs_con_HAC / (KH * temper * V)) *
                    ' (KHcon * tb * Vcondens). A larger condensation rate lowers the top-of-line
                    ' value.
                    hacNew = Kg * 100000 * 60 * 1000 * Vcon / 498840000.0 * (specs_con_HAC / (KH * temper * V)) / (0.000001 * condRate * L / 1000 + Kg * 100000 * 60 * 1000 * Vcon / 498840000.0 * (1 / (KHcon * tb * Vcondens)))
                    If Abs(hacOld - hacNew) > 0.0000000001 Then
                        Exit For
                    End If
                    hacOld = hacNew
                Next
                hacOld = hacNew
                Trace.Write("Top of the line HAc+Ac concentration was calculated at " & hacOld & " ppm")
                Return hacOld
            Catch ex As Exception
                Trace.Write("ERROR: TLC chemistry failed when calculating Top-of-the-Line HAc concentration!", TraceEventType.Error.ToString)
                Return getParameter(NameList.WATER_SPEC_HAC).getDoubleValue
            End Try

        End Function

#End Region

#Region "Reaction Rate Functions"

        ''' <summary>
        ''' For decision of boolean array, most of the cases, right boundary is true
        ''' </summary>
        '''<remarks></remarks>
        Public Sub identifyReactions()
            If mReactions Is Nothing Then
                mReactions = New List(Of Reaction)
            End If

            mReactions.Clear()

            'add reactions
            mReactions.Add(New H2ODecomposition(Me))
            mReactions.Add(New H2CO3Hy(Me))
            mReactions.Add(New C02Ca(Me))
            mReactions.Add(New C02Bi(Me))

            If mTempSpeciesConcentration(Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_H2S)) > 0 Then

                mReactions.Add(New H2S_hsa(Me))
                mReactions.Add(New H2S_hs(Me))
            End If

            If mTempSpeciesConcentration(Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_HAC)) > 0 Then
                mReactions.Add(New HAC_ha(Me))
            End If

            ' Rates are computed right after the list is rebuilt, so the rate matrix built
            ' afterwards reflects the current conditions.
            For i As Integer = 0 To mReactions.Count - 1
                mReactions(i).calculateReactionRates()
            Next
        End Sub

        Public Property NumOfSpecies()
            Get
                Return mSpecSize
            End Get
            Set(ByVal value)
                mSpecSize = value
            End Set
        End Property

        'Return matrix of species' index
        Public ReadOnly Property SpecNameIndex() As Integer()
            Get
                Return mNameIndex
            End Get
        End Property
        Public Function getNumberOfReactions() As Integer
            Return mReactions.Count
        End Function

        Public Overridable Sub makeOutputOptionList()
            Dim outputOptions As ListParameter = mCorrosionCase.getModel(NameList.MODEL_TYPE_CORROSION_MODEL).getParameter(NameList.OUTPUT_OPTIONS)
            If mState = 2 Then
                For Each spe As String In NameList.WATER_SPECS_LIST
                    Dim value As Double = getParameter(spe).getDoubleValue
                    ' NaN compares unequal to zero, so the IsNaN test is what keeps NaN species
                    ' disabled.
                    If (value <> 0) And (Not Double.IsNaN(value)) Then
                        outputOptions.Enabled(spe, True)
                    Else
                        outputOptions.Enabled(spe, False)
                    End If
                Next
            End If
        End Sub

        'Count a number of water species for this condition
        ' then find these species'index in table of water specs
        Public Function identifySpecies() As Integer()
            Try
                'Temporary variable to composite the index table
                Dim tempPosition As Integer = 0

                Dim specFe2Index As Integer = Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_FE2)
                Dim specCa2Index As Integer = Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_CA2)
                Dim specBa2Index As Integer = Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_BA)
                Dim specKIndex As Integer = Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_K)
                Dim specSO4Index As Integer = Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_SO4)
                Dim specMg2Index As Integer = Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_Mg)
                Dim specSr2Index As Integer = Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_SR)

                Dim corrosionType As Integer = getCorrosionCase().getParameter(NameList.CORROSION_TYPE).getIntegerValue

                ' Each of the 20 slots of the species table gets 0 (excluded) or its 1-based
                ' position in the compacted vector the transport solver uses. For example, if only
                ' table entries 0, 3 and 7 qualify, mNameIndex holds 1, 2 and 3 there, zeros
                ' elsewhere, and mSpecSize ends at 3. The loop bound must match the length of
                ' mNameIndex and mTempSpeciesConcentration.
                For i As Integer = 0 To 19
                    mNameIndex(i) = 0

                    ' Corrosion type 4 keeps SO4 among the candidates. Every other type also drops
                    ' SO4 along with Ca, Ba, K, Mg and Sr, whatever their concentration.
                    If corrosionType = 4 Then
                        If (i = specCa2Index Or i = specBa2Index Or i = specKIndex _
                        Or i = specMg2Index Or i = specSr2Index) Then
                            Continue For
                        End If
                    Else
                        If (i = specCa2Index Or i = specBa2Index Or i = specKIndex _
                        Or i = specSO4Index Or i = specMg2Index Or i = specSr2Index) Then
                            Continue For
                        End If
                    End If

                    'if inputs to iron/calcium-bearing or corroded ions are defined to be 0
                    'then all relavent specs will be removed
                    '
                    ' in (DIC) Dry internal CO2 corrosion, there is no Specs_SO4 in the system
                    ' however, the input Sulfate is available/required for system as boundary condition for the solute transport.
                    '
                    ' in (WIS) Wet internal/ sweet corrosion), there is no physical meaning of corroded iron but we still keep for numerical meaning
                    ' because the CFD simulation asks 20 species, if Fe2+ disappears, it cannot find its index twist with BC.
                    If mTempSpeciesConcentration(i) > 0 Or (mTempSpeciesConcentration(i) = 0 And i = specFe2Index) Then
                        tempPosition += 1
                        mNameIndex(i) = tempPosition
                    End If
                Next

                'number of species
                mSpecSize = tempPosition
                Trace.WriteLine("The species' index was created successfully.")

                Return mNameIndex
            Catch ex As Exception
                Throw ex

            End Try
        End Function

        Public Function generateDiffCoefMx() As Double()
            Try
                ' mSpecSize and mNameIndex must both come from the latest identifySpecies call. A
                ' stale size leaves entries unfilled or throws IndexOutOfRangeException. With
                ' mSpecSize at 0 the array is empty.
                Dim diffCoef(mSpecSize - 1) As Double
                For i = 0 To mNameIndex.Length - 1
                    If mNameIndex(i) > 0 Then
                        diffCoef(mNameIndex(i) - 1) = WaterSpecs.species_diff_coef(i)
                    End If
                Next
                Trace.WriteLine("The Diffusion-Coeffcient matrix was created successfully.")

                Return diffCoef
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function generateRectionRatesMx() As Double(,)
            Try
                'size of reaction-rate matrix 
                ' 2 * the number of reactions
                ' each reaction will need two reaction rates of forward and backward
                ' [first-index, second-index] with
                'first-index        = 0/1  : means forward/backward reaction rate 
                'second-index       = 0, 1, 2 ...  : means the index of reaction
                Dim reactRates(1, mReactions.Count - 1) As Double
                For i = 0 To mReactions.Count - 1
                    reactRates(0, i) = mReactions.Item(i).getForwardReactionRate
                    reactRates(1, i) = mReactions.Item(i).getBackwardRectionRate
                Next

                Trace.WriteLine("The matrix of reaction-rate was created successfully.")
                Return reactRates
            Catch ex As Exception
                Trace.WriteLine("ERROR: Failed to create the matrix of reaction-rate!", TraceEventType.Error.ToString)
                Throw ex
            End Try
        End Function

        Public Function generateStoichMx() As Integer(,)
            Try
                ' Rows follow the order of mReactions and columns the compacted species order from
                ' mNameIndex. identifyReactions and identifySpecies must both run first so the two
                ' dimensions agree with the rate and concentration arrays.
                Dim stoichs(mReactions.Count - 1, mSpecSize - 1) As Integer
                For i = 0 To mReactions.Count - 1
                    For j = 0 To mNameIndex.Length - 1
                        If mNameIndex(j) > 0 Then
                            stoichs(i, mNameIndex(j) - 1) = mReactions.Item(i).getSpecStoichPos(NameList.WATER_SPECS_LIST(j))
                        End If
                    Next
                Next

                Trace.WriteLine("The reaction stoich matrix was created successfully.")
                Return stoichs
            Catch ex As Exception
                Trace.WriteLine("ERROR: Failed to create the reaction stoich matrix!", TraceEventType.Error.ToString)
                Throw ex
            End Try
        End Function

        Public Function generateChargesMx() As Integer()
            Try
                Dim charges(mSpecSize - 1) As Integer
                For i = 0 To mNameIndex.Length - 1
                    If mNameIndex(i) > 0 Then
                        charges(mNameIndex(i) - 1) = WaterSpecs.species_charge(i)
                    End If
                Next

                Trace.WriteLine("The matrix of species charge was created successfully.")
                Return charges
            Catch ex As Exception
                Trace.WriteLine("ERROR: Failed to create matrix of species charges!", TraceEventType.Error.ToString)
                Throw ex
            End Try
        End Function

        Public Function generateConcentrationMx() As Double()
            Try
                Dim concnts(mSpecSize - 1) As Double
                For i = 0 To mNameIndex.Length - 1
                    If mNameIndex(i) > 0 Then
                        concnts(mNameIndex(i) - 1) = mTempSpeciesConcentration(i)
                    End If
                Next

                Trace.WriteLine("The species' concentrations were collected successfully.")
                Return concnts
            Catch ex As Exception
                Trace.WriteLine("ERROR: Failed to collect concentrations of water species!", TraceEventType.Error.ToString())
                Throw ex
            End Try
        End Function
#End Region


        Public Overridable Function validateSpecies() As Boolean
            Return False
        End Function

        Public Overridable Sub adjustSpecies()
            'do nothing
        End Sub

        Public Overridable Sub adjustReactions()
            'do nothing
        End Sub

        Public Overridable Function getKcMainPhase() As Double

        End Function

        Public Overridable Function getCpMainPhase() As Double

        End Function

        Public Overridable Function getCorrosionType() As Double

        End Function

        Public Overrides Sub addSection()
            'do nothing
        End Sub

        Public Overrides Sub addSection(ByVal modelName As String, Optional ByVal displayName As String = Nothing)
            'do nothing
        End Sub

        Public Function getTestValues() As Dictionary(Of String, Double)
            Dim ret As New Dictionary(Of String, Double)
            ret.Add("getK_water", getK_water)
            ret.Add("getK_CO2_ca", getK_CO2_ca)
            ret.Add("getK_CO2_sol", getK_CO2_sol)
            ret.Add("getK_CO2_bi", getK_CO2_bi)
            ret.Add("getK_H2S_sol", getK_H2S_sol)
            ret.Add("getK_H2S_hs", getK_H2S_hs)
            ret.Add("getK_H2S_hsa", getK_H2S_hsa)
            ret.Add("getK_HAc_sol", getK_HAc_sol)
            ret.Add("getK_HAc_ha", getK_HAc_ha)

            If mReactions IsNot Nothing Then
                For i As Int32 = 0 To mReactions.Count - 1
                    ' Each reaction class is added only once in identifyReactions, so the fwrate_
                    ' and bwrate_ keys stay unique. Dictionary.Add throws on a duplicate key.
                    Dim method_name As String = mReactions(i).ToString.Replace("edu.obrelia.zalbemex.multicorp.chemistry.", "")
                    ret.Add("fwrate_" + method_name, mReactions(i).getForwardReactionRate)
                    ret.Add("bwrate_" + method_name, mReactions(i).getBackwardRectionRate)
                Next
            End If

            ' This needs a flow model in the case, or it throws.
            ret.Add(NameList.WATER_VISCOSITY, mCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.WATER_VISCOSITY).getDoubleValue)
            ret.Add(NameList.WATER_DENSITY, mCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.WATER_DENSITY).getDoubleValue)
            Return ret
        End Function

    End Class

End Namespace
