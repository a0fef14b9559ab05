' Adds a solubility step in front of the base chemistry calculation. calculating first calls
' calcSolubility, which tries the Multiflash path when the Run Multiflash parameter is Yes and
' records in mUseMultiflashSolubility whether that path succeeded. That flag then decides, in
' get_specs_CO2l, get_specs_H2Sl and assignH2OGasContent, whether the stored Multiflash results or
' the base class's values are used. The Multiflash path balances an N2 amount against total
' pressure and reads every gas-content parameter through multiflashNames and the name map built in
' the constructor. For corrosion type 3, adjustSpecies renumbers the water species and
' adjustReactions rebuilds the reaction list.
Option Explicit On
Option Strict Off

Imports System.Diagnostics
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.composition
Imports edu.obrelia.zalbemex.multicorp.condensation
Imports edu.obrelia.zalbemex.multicorp.chemistry
Imports edu.obrelia.zalbemex.util
Imports edu.obrelia.zalbemex.util.units

Namespace supercorp
    ''' <summary>
    ''' Class that represents the chemistry calculation portion of Supercorp.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SupercorpChemistry
        Inherits CompositionModel

        ''' <summary>
        ''' Set true to do Multiflash calc.  If set false, do internal flash calc
        ''' </summary>
        ''' <remarks></remarks>
        Public Const RUN_MULTIFLASH As String = "Run Multiflash"
        Private Property mMFThcond As Double
        Private Property mMFCp As Double
        ' Results of the last Multiflash run: CO2 and H2S in solution (mol/L), water in the gas
        ' (mole fraction).
        Private mCO2Concentration As Double
        Private mH2SConcentration As Double
        Private mH2OGasContent As Double

        ' species names list to request the oil and gas composition from the multiflash calculation
        Dim multiflashNames As String() = {"water", "N2", "CO2", "H2S", "CH4", "Ethane", "Propane", "Butane", _
                                           "Pentane", "Hexane", "Heptane", "Octane"}
        ''' <summary>
        ''' Filled once by makeNameMap from the constructor. Hashtable.Add throws on a duplicate
        ''' key, so the map must not be built twice on the same instance.
        ''' </summary>
        Dim nameHashmap As New Hashtable
        Private Shared water_content As String = "Water Content"
        ''' <summary>
        ''' Field initializers run before this body, so nameHashmap already exists when makeNameMap
        ''' fills it.
        ''' </summary>
        Sub New()
            mModelName = NameList.MODEL_NAME_SUPERCORPCHEMISTRY

            makeNameMap()
        End Sub


        ''' <summary>
        ''' Fixed at 3. adjustSpecies and adjustReactions instead test the case's CORROSION_TYPE
        ''' parameter for the same value.
        ''' </summary>
        Public Overrides Function getCorrosionType() As Double
            Return 3
        End Function

        ''' <summary>
        ''' Constructs a new model using the data from the created model. 
        ''' </summary>
        ''' <param name="corrCase">Same object will be returned.</param>
        ''' <returns>A new model instance.</returns>
        ''' <remarks></remarks>
        Public Overrides Function newClone(ByRef corrCase As AbstractModel) As AbstractModel
            ' The fresh instance builds its own name map in its constructor. Only the case link,
            ' species concentrations and state are carried over from this model.
            Dim pModel As New SupercorpChemistry()
            If corrCase Is Nothing Then
                pModel.setCorrosionCase(getCorrosionCase())
            Else
                ' CType throws InvalidCastException if the supplied model is not an
                ' AggregateModel, so callers must pass an aggregate case or Nothing.
                Dim aggCase As AggregateModel = CType(corrCase, AggregateModel)
                pModel.setCorrosionCase(aggCase)
                'returns same object
                corrCase = aggCase
            End If

            ' Without these two assignments the clone would start with the constructor's defaults
            ' rather than this model's species data.
            pModel.mTempSpeciesConcentration = mTempSpeciesConcentration
            pModel.mState = mState

            Return pModel
        End Function

        ''' <summary>
        ''' Makes a Hashtable to map between the multiflash name and the corresponding gas content parameter
        ''' </summary>
        ''' <remarks></remarks>
        Sub makeNameMap()
            ' Keys must match the entries of multiflashNames exactly, because mapName is looked up
            ' with those strings. Water and N2 map to plain literal parameter names rather than
            ' NameList constants.
            nameHashmap.Add("water", "Water Content")
            nameHashmap.Add("CO2", NameList.CO2_GAS_CONTENT)
            nameHashmap.Add("H2S", NameList.H2S_GAS_CONTENT)
            nameHashmap.Add("N2", "N2 Multiflash Gas Content")
            nameHashmap.Add("CH4", NameList.CH4_GAS_CONTENT)
            nameHashmap.Add("Ethane", NameList.C2H6_GAS_CONTENT)
            nameHashmap.Add("Propane", NameList.C3H8_GAS_CONTENT)
            nameHashmap.Add("Butane", NameList.C4H10_GAS_CONTENT)
            nameHashmap.Add("Pentane", NameList.C5H12_GAS_CONTENT)
            nameHashmap.Add("Hexane", NameList.C6H14_GAS_CONTENT)
            nameHashmap.Add("Heptane", NameList.C7H16_GAS_CONTENT)
            nameHashmap.Add("Octane", NameList.C8H18_GAS_CONTENT)
        End Sub

        ''' <summary>
        ''' Gives the parameter name corresponding to the multiflash name
        ''' </summary>
        ''' <param name="multiflashName">Multiflash name of the gas component</param>
        ''' <returns>Supercorp's parameter name for the gas component</returns>
        ''' <remarks></remarks>
        Function mapName(ByRef multiflashName As String) As String
            ' Hashtable returns Nothing for a missing key, so an unknown name yields Nothing and
            ' the getParameter call that follows fails to find a parameter.
            Return CType(nameHashmap.Item(multiflashName), String)
        End Function


        Public Overrides Sub calculating()
            ' Must run before the base calculation so the Multiflash flag is current when the
            ' overridden getters below are consulted.
            Me.calcSolubility()
            MyBase.calculating()

        End Sub
        Public Overrides Function getDescId() As String
            Return NameList.DESC_SUPERCORPCHEMISTRY
        End Function

#Region "Supercorp's flash calculation compared with Multiflash"

        ''' <summary>
        ''' Determine whether to use Multiflash solubility
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub calcSolubility()
            ' Any exception from the Multiflash path is swallowed here and only traced, and the
            ' flag falls back to False so the base solubility is used.
            If Me.getParameter(RUN_MULTIFLASH).getValue() = AbstractModel.YesNo.Yes Then
                Try
                    calcMultiflashSolubility()
                    mUseMultiflashSolubility = True
                Catch ex As Exception
                    'Use the code only if multiflash dll can not be run.
                    Trace.WriteLine("Warning: Multiflash can not be run, using Supercorp flash calculation")
                    mUseMultiflashSolubility = False
                End Try
            Else
                mUseMultiflashSolubility = False
            End If
        End Sub

        ''' <summary>
        ''' Multiflash can not take a zero-valued gaseous phase amount.
        ''' This is a fake amount we use for N2 to keep Multiflash
        ''' from choking and to balance from total pressure
        ''' </summary>
        ''' <remarks></remarks>
        Sub calcN2ForMultiflash()
            Dim sumP As Double = 0.0
            Dim i As Integer
            'start from CO2, end to Octane
            For i = 2 To multiflashNames.Length - 1
                ' Loop starts at index 2 and skips water (0) and N2 (1). The order of
                ' multiflashNames is therefore part of this method's contract.
                Dim multiflash As Double = Me.getParameter(mapName(multiflashNames(i))).getModelValue(Unit.BAR, False)
                sumP = sumP + multiflash
            Next
            ' N2 takes whatever pressure the other gases leave. For example, a total of 10 with
            ' the other gases summing to 7.5 bar sets N2 to 2.5. No lower bound is applied, so
            ' other gases summing above the total give a negative value.
            Dim totalP As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue()

            Dim P As Parameter
            P = CType(Me.getParameter("N2 Multiflash Gas Content"), Parameter)
            P.setDependingParamName(NameList.TOTAL_PRESSURE)
            P.setValue(totalP - sumP, True, True, False)

        End Sub

        ''' <summary>
        ''' Execute Multiflash calculation according to the gas composition.
        '''  Get back the water and hydrocarbon concentrations for Multiflash.
        ''' </summary>
        ''' <remarks></remarks>
        Sub calcMultiflashSolubility()
            Dim components, amount As String
            components = ""
            amount = ""

            Dim packagevariable As String

            Dim mfList As New ArrayList
            Dim mfIndcsVal As New ArrayList
            Dim collectNum As Integer = 0
            Dim temp As Double     ''standard K
            Dim press As Double
            Dim i As Integer

            ' Runs first so the N2 parameter read in the loop already holds the balanced value.
            calcN2ForMultiflash()
            For i = 0 To multiflashNames.Length - 1
                Dim multiflash As Double = Me.getParameter(mapName(multiflashNames(i))).getModelValue(Unit.FRACTION, False)

                If i = 0 Then
                    ' Water is always sent as 1 whatever its parameter holds, because Multiflash
                    ' is given no zero gaseous amount.
                    multiflash = 1  ' don't let the water be zero for multiflash
                End If

                ' Each entry is prefixed with a space, so the result reads "components  water N2
                ' CO2 … Octane ;" with a double space after the keyword.
                components = components & " " & multiflashNames(i)
                amount = amount & " " & CStr(multiflash)

                mfList.Add(multiflash)
                ' Indices are stored 1-based, so water is 1 and Octane is 12.
                mfIndcsVal.Add(i + 1)
                collectNum = collectNum + 1
            Next

            components = "components " & components & " ;"
            amount = "amount " & amount & ";"

            temp = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN, False)
            press = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue()

            ' Produces "amount  v1 … v12; temp T;press P;", with the temperature in kelvin and the
            ' pressure as the parameter stores it.
            packagevariable = amount & " temp " & CStr(temp) & ";press " & CStr(press) & ";"

            Dim specIndx(1) As Integer
            Dim specIndxVal(1) As Integer

        End Sub

#End Region

#Region "H2S and water chemistry"

        Public Overrides Sub adjustSpecies()

            Try
                Dim counter As Integer = 0
                Dim indexFE2 As Integer = Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_FE2)
                Dim indexH2S As Integer = Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_H2S)
                Dim indexHS As Integer = Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_HS)
                Dim indexS2 As Integer = Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_S2)
                Dim indexHSH As Integer = Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_H2S_HS_S)
                ' Species indices are rebuilt only for corrosion type 3. Otherwise mNameIndex and
                ' mSpecSize are left untouched.
                If getCorrosionCase.getParameterByName(NameList.CORROSION_TYPE).getIntegerValue = 3 Then
                    Dim i As Integer
                    ' Assumes exactly 20 species slots in mNameIndex and
                    ' mTempSpeciesConcentration.
                    For i = 0 To 19
                        mNameIndex(i) = 0
                        ' H2S, HS, S2 and the combined sulfide entry are always excluded. Any
                        ' other species is included when its concentration is positive, and FE2 is
                        ' also included at zero, since And binds tighter than Or. Negative
                        ' concentrations are excluded.
                        If (((i = indexH2S) Or (i = indexHS) Or (i = indexS2) Or (i = indexHSH)) = False) AndAlso _
                          (mTempSpeciesConcentration(i) > 0.0 Or _
                          mTempSpeciesConcentration(i) = 0.0 And i = indexFE2) Then
                            counter = counter + 1
                            ' Included species get consecutive 1-based numbers and excluded ones
                            ' keep 0. For example, positive values at slots 0, 2 and 5 plus a zero
                            ' FE2 at slot 7 give 1, 2, 3, 4 and a size of 4.
                            mNameIndex(i) = counter
                        End If
                    Next
                    mSpecSize = counter
                    Trace.WriteLine("The species' index was adjusted successfully.")
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub


        Public Overrides Sub adjustReactions()
            If getCorrosionCase.getParameterByName(NameList.CORROSION_TYPE).getIntegerValue = 3 Then
                If mReactions Is Nothing Then
                    mReactions = New List(Of Reaction)
                End If

                ' Clearing first keeps repeated calls from stacking duplicate reactions.
                mReactions.Clear()
                mReactions.Add(New H2ODecomposition(Me))
                mReactions.Add(New H2CO3Hy(Me))
                mReactions.Add(New C02Ca(Me))
                mReactions.Add(New C02Bi(Me))

                ' The acetic reaction is added only when its species concentration is positive.
                If Me.mTempSpeciesConcentration(Array.IndexOf(NameList.WATER_SPECS_LIST, NameList.WATER_SPEC_HAC)) > 0.0 Then
                    mReactions.Add(New HAC_ha(Me))
                End If

                Dim i As Integer
                For i = 0 To mReactions.Count - 1
                    ' Rates are computed after the list is complete, in insertion order.
                    mReactions(i).calculateReactionRates()
                Next
            End If
        End Sub


        Function H2OMoleFraction() As Double
            Dim t As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN, False)
            Dim tcel As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.CELSIUS, False)
            ' p and pco2 each appear as divisors below, so both must be nonzero.
            Dim p As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getModelValue(Unit.BAR, False)
            Dim pco2 As Double = mCorrosionCase.getParameter(NameList.CO2_GAS_CONTENT).getModelValue(Unit.BAR, False)
            Dim ph2s As Double = mCorrosionCase.getParameter(NameList.H2S_GAS_CONTENT).getModelValue(Unit.BAR, False)
            Dim pwater As Double = mCorrosionCase.getParameter(NameList.H2O_GAS_CONTENT).getModelValue(Unit.BAR, False)

            Dim alphaw As Double = 1  'acc factor for water
            Dim bw As Double = 18.18
            Dim bcd As Double = 27.8
            Dim v1mixc As Double = 7.89E+07
            Dim alpha1cdw As Double = 7.54E+07 - 41300 * t

            Dim a As Double
            Dim b As Double
            Dim nc As Integer = 3
            Dim i As Integer
            Dim j As Integer

            ' Arrays are sized 0 to nc and used from index 1, so slot 0 stays unused.
            Dim alpha(nc) As Double
            Dim a_e(nc) As Double
            Dim y(nc) As Double   ''mole fraction
            Dim kij(nc, nc) As Double ''binary interaction coef
            Dim ki(nc) As Double ''binary interaction coef

            alpha(1) = alpha1cdw
            alpha(2) = alphaw
            alpha(3) = 3.2186791E+07

            kij(1, 2) = v1mixc
            kij(2, 1) = v1mixc
            kij(2, 3) = (alpha(2) * alpha(3)) ^ 0.5
            kij(3, 2) = (alpha(2) * alpha(3)) ^ 0.5
            kij(1, 3) = (alpha(3) * alpha(1)) ^ 0.5
            kij(3, 1) = (alpha(3) * alpha(1)) ^ 0.5
            kij(1, 1) = alpha(1)
            kij(2, 2) = alpha(2)
            kij(3, 3) = alpha(3)

            a_e(1) = bcd
            a_e(2) = bw
            a_e(3) = 21.28

            y(1) = pco2 / p
            y(2) = pwater / p
            ' The third component takes the pressure left after CO2, H2S and water. H2S has no
            ' slot of its own in the mixture.
            y(3) = (p - pco2 - ph2s - pwater) / p

            a = 0
            b = 0

            For i = 1 To nc
                For j = 1 To nc
                    ' Mixing rules: a is the double sum of y(i)·y(j)·kij(i,j), and b is the sum of
                    ' y(i)·a_e(i).
                    a = a + y(i) * y(j) * kij(i, j)
                Next
                b = b + y(i) * a_e(i)
            Next

            For j = 1 To nc
                ki(j) = 0
            Next

            For j = 1 To nc
                For i = 1 To nc
                    ' ki(j) is the j-th column of kij weighted by the mole fractions, used later
                    ' for each component's own attraction term.
                    ki(j) = ki(j) + y(i) * kij(i, j)
                Next
            Next

            ' Three temperature correlations in Celsius, each computed as 10 raised to a
            ' polynomial.
            Dim hco2 As Double = 10 ^ (-2.209 + 0.03097 * tcel - 0.0001098 * tcel ^ 2 + 2.048E-07 * tcel ^ 3)
            Dim hh2s As Double = 10 ^ (1.169 + 0.01368 * tcel - 0.0000538 * tcel ^ 2)
            Dim ho2 As Double = 10 ^ (1.189 + 0.01304 * tcel - 0.00005446 * tcel ^ 2)
            Dim vwater As Double = 18.1
            Dim vco2 As Double = 32.6
            Dim eta13 As Double = 1
            Dim R As Double = 83.1447

            Dim vm As Double
            ' Coefficients of a cubic in molar volume, each divided by eta13 (1) before cubicV
            ' returns the root used as vm.
            Dim eoa As Double = -R * t / pco2
            Dim eta As Double = -(R * t * bcd / pco2 - a / (pco2 * t ^ 0.5) + b ^ 2)
            Dim eboa As Double = -a * b / (pco2 * t ^ 0.5)
            vm = flashCalculation.cubicV(eoa / eta13, eta / eta13, eboa / eta13)

            Dim lnphiGcd As Double
            Dim lnphiGw As Double

            lnphiGcd = Math.Log(vm / (vm - b)) + bcd / (vm - b) - 2 * ki(1) / (R * t ^ 1.5 * b) * Math.Log((vm + b) / vm) + a * bcd / (R * t ^ 1.5 * b ^ 2) * (Math.Log((vm + b) / vm) - b / (vm + b)) - Math.Log(p * vm / (R * t))
            lnphiGw = Math.Log(vm / (vm - b)) + bw / (vm - b) - 2 * ki(2) / (R * t ^ 1.5 * b) * Math.Log((vm + b) / vm) + a * bw / (R * t ^ 1.5 * b ^ 2) * (Math.Log((vm + b) / vm) - b / (vm + b)) - Math.Log(p * vm / (R * t))
            ' After these lines both variables hold the fugacity coefficients themselves, not
            ' their logarithms.
            lnphiGcd = Math.Exp(lnphiGcd)
            lnphiGw = Math.Exp(lnphiGw)

            Dim fugL As Double
            fugL = hco2 / (lnphiGw * p) * Math.Exp((pco2 - 1) * vwater / (R * t))

            Dim phisL As Double
            ' The liquid term uses hh2s only below 31.1 °C with vm under 94. Otherwise it uses
            ' ho2.
            If tcel < 31.1 And vm < 47 * 2 Then
                phisL = lnphiGcd * p / (55.508 * hh2s) * Math.Exp(-(pco2 - 1) * vco2 / (R * t))
            Else
                phisL = lnphiGcd * p / (55.508 * ho2) * Math.Exp(-(pco2 - 1) * vco2 / (R * t))
            End If

            Dim x_h2oL As Double
            Dim x_aL As Double

            x_h2oL = (1 - phisL) / (1 / fugL - phisL)
            ' The result is built from phisL, fugL and the third component's mole fraction.
            x_aL = (1 - phisL * y(3)) / (1 - phisL * fugL) * fugL

            Return x_aL

        End Function
        Private Function convertMolFractionToMolPerLiter(ByVal fraction As Double)
            ' Divides by 0.018, so a fraction of 0.0009 becomes 0.05.
            Return fraction / 0.018
        End Function
        Protected Overrides Function get_specs_CO2l() As Double
            If mUseMultiflashSolubility Then
                ' Returns the last Multiflash result only when the latest solubility step
                ' succeeded. Otherwise the base solubility is used.
                Return mCO2Concentration
            Else
                Return MyBase.get_specs_CO2l()
            End If
        End Function
        Protected Overrides Function get_specs_H2Sl() As Double
            If mUseMultiflashSolubility Then
                Return mH2SConcentration
            Else
                Return MyBase.get_specs_H2Sl()
            End If
        End Function
        Public Overrides Sub assignH2OGasContent()
            If mUseMultiflashSolubility Then
                ' The stored value is a mole fraction, scaled to percent. For example, 0.02 is
                ' written as 2 mol%.
                CType(getParameter(NameList.H2O_GAS_CONTENT), Parameter).setValue(mH2OGasContent * 100, Unit.MOL_PERCENTAGE, True, True)
            Else
                MyBase.assignH2OGasContent()
            End If
        End Sub
#End Region

    End Class
End Namespace
