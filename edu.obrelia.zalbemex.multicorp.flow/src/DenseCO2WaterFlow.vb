Imports System.Configuration
Imports System.IO
Imports System.Math
Imports edu.obrelia.zalbemex.multicorp.[interface]
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.base.datasource
Imports edu.obrelia.zalbemex.multicorp.corrosionproduct
Imports edu.obrelia.zalbemex.multicorp.corrosioncalculator
Imports edu.obrelia.zalbemex.multicorp.stream
Imports edu.obrelia.zalbemex.multicorp.stream.impl
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.interfaces
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.multicorp.thermo.calcs
Imports edu.obrelia.zalbemex.multicorp.thermo.eos
Imports edu.obrelia.zalbemex.multicorp.thermo.phase
Imports MathNet.Numerics.LinearAlgebra
Imports MathNet.Numerics.RootFinding

''' <summary>
''' Dense-phase CO2–water stratified flow. It reuses the oil-water model, with CO2 in the oil role,
''' and hands off to single-phase or gas-liquid helper models when there is no water or the CO2 is
''' vapour-liquid.
''' </summary>
Public Class DenseCO2WaterFlow
    Inherits OilWaterWWFlow

    Private _CO2model As SpanWagnerCO2EOS = New SpanWagnerCO2EOS()

    Private _rhoCO2 As Double '' Density of dense-phase CO2 [kg/m3]
    Private _rho_l As Double ' Density of liquid (water) [kg/m3]
    Private _mu_CO2 As Double '' Viscosity of dense-phase CO2 [Pa·s]
    Private _mu_L As Double '' Viscosity of liquid (water) [Pa·s]
    Private _D As Double '' pipe diameter [m]
    Private _U_co2 As Double '' Superficial velocity of CO2 in the core [m/s]
    Private Const _g As Double = 9.81 ' Gravitational acceleration [m/s²]
    Private _sigma As Double '' Interfacial tension [N/m]
    Private _water_cut As Double '' Water cut (Q_w / (Q_co2 + Q_w))
    Private _beta As Double '' Inclination of the pipe
    Private _Epr As Double '' roughness of pipe surface
    Private _Apipe As Double ' Internal Area of the pipe (m^2)

    Public Sub New()
        mModelName = NameList.MODEL_NAME_DENSE_CO2_WATER_FLOW
    End Sub

    Public Sub New(cc As AbstractCase)
        MyBase.New(cc)
        mModelName = NameList.MODEL_NAME_DENSE_CO2_WATER_FLOW
    End Sub

    Public Overrides Sub autoCalculate()
        MyBase.autoCalculate()

        ' Interfacial tension is recomputed only when the "Calculate" option is selected. A manual
        ' value is left untouched.
        If (getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION_INPUT).getIntegerValue = Array.IndexOf(NameList.GAS_PROPERTIES_INPUT_OPTIONS, "Calculate")) Then

            Dim T As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue + 273.15 'temp in K
            Dim P As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue

            getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).setValue(calcInterfacialTensionOfCO2(T, P), False, True, False, False)

        End If

    End Sub

    Public Overrides Sub calcOilDensityAndViscosity()
        Dim T As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue + 273.15 ' Temperature [K]
        Dim P As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue ' Pressure [Pa]
        ' CO2 density and viscosity are written into the oil slots. This model reuses the
        ' oil-water base with CO2 as the oil.
        Dim EOSResult As EOSCalculationResult = _CO2model.calcProperties(T, P, Double.NaN)
        Dim density As Double = EOSResult.Density
        Dim viscosity As Double = EOSResult.Viscosity

        getParameter(NameList.OIL_DENSITY).setValue(density, False, True, False, False)
        getParameter(NameList.OIL_VISCOSITY).setValue(viscosity, False, True, False, False)

    End Sub

    Public Function calcInterfacialTensionOfCO2(T As Double, P As Double) As Double
        Dim interfacialTension As Double = TransportProperties.calcCO2WaterInterfacialTension(T, P)

        Return interfacialTension

    End Function

    Public Sub onParamValueChanged(ByRef sender As AbstractParameter)

        ' A change in temperature or pressure reruns autoCalculate, so a calculated interfacial
        ' tension follows the new state.
        If ({NameList.TEMPERATURE, NameList.TOTAL_PRESSURE}.Contains(sender.ParamName)) Then
            'if sender is temp or pressure, recalculate
            autoCalculate()

        Else

            MyBase.onParamValueChanged(sender)

        End If

    End Sub

    Public Overrides Sub onModelStateChanged(sender As AbstractModel)
        ' Runs only for updates from the thermo-composition model, and only after preprocessing is
        ' done.
        If sender.ModelName <> NameList.MODEL_NAME_THERMOCOMPOSITION Or Not arePreprocsDone() Then Exit Sub

        Dim cmodel As ChemistryModel = sender
        getParameter(NameList.INPUT_TYPE).setValue(1, False, True, False, False)


        ' Keys are names in the chemistry model, and values are names in this model. CO2 results
        ' arrive through the oil slots.
        Dim paramsNameMap As New Dictionary(Of String, String) From {
            {NameList.WATER_VOL_FLOW_RATE, NameList.WATER_FLOW_RATE},
            {NameList.WATER_DENSITY, NameList.WATER_DENSITY},
            {NameList.WATER_VISCOSITY, NameList.WATER_VISCOSITY},
            {NameList.OIL_DENSITY, NameList.OIL_DENSITY},
            {NameList.OIL_VISCOSITY, NameList.OIL_VISCOSITY},
            {NameList.OIL_VOL_FLOW_RATE, NameList.OIL_FLOW_RATE}
        }

        For Each nameMap As KeyValuePair(Of String, String) In paramsNameMap

            Dim value = cmodel.getParameter(nameMap.Key).getDoubleValue

            If nameMap.Key.Contains("Flow Rate") Then

                ' Flow rates below 1e-10 are zeroed. A zero water flow then reaches calculating as
                ' an exact 0 superficial water velocity and takes the single-phase route.
                If value < 0.0000000001 Then
                    'due to rounding error
                    value = 0
                End If

            End If

            getParameter(nameMap.Value).setValue(value, False, True, False, False)

        Next

        MyBase.onModelStateChanged(sender)
    End Sub


    Public Overrides Sub calculating()

        'If water superficial velocity is 0, then we should only have CO2. Liquid holdup should be 0 and U_L should be NAN.
        'Also the holdup of the CO2 should be 1. Literally the flow consists of only CO2.

        If getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue = 0 Then
            'got divide by zero error in MathNET numerics calc of water holdup

            doSinglePhaseDenseCO2Calc()
            Return
        End If

        'Check if CO2 is dense-phase, so that the dense-phase CO2-Water flow correlation applies

        Dim thermoModel As New SpanWagnerCO2EOS()

        Dim T As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue
        Dim P As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue

        ' Temperature is stored in °C and the EOS takes K.
        Dim ph = thermoModel.calcPhaseState(T + 273.15, P)

        ' Vapour-liquid CO2 goes to the gas-liquid model with CO2 mapped onto the gas slots. Any
        ' other phase state continues with the dense-phase correlations.
        If ph = AbstractPhase.PhaseTypes.VAPOR_LIQUID Then
            doGasLiquidCalc()
            ' afterCalculation is called here because the base calculating is skipped on this
            ' path.
            MyBase.afterCalculation()
            Return
        End If

        ' Call the base class to perform initial calculations
        MyBase.calculating()

        ' Assignments
        _rhoCO2 = getParameter(NameList.OIL_DENSITY).getDoubleValue ' Density of dense-phase CO2 [kg/m3]
        _rho_l = getParameter(NameList.WATER_DENSITY).getDoubleValue '' Density of liquid (water) [kg/m3]
        _mu_CO2 = getParameter(NameList.OIL_VISCOSITY).getDoubleValue
        _mu_L = getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        _D = getParameter(NameList.SECTION_DIAMETER).getDoubleValue '' pipe diameter [m]
        _U_co2 = getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue '' Superficial velocity of CO2 in the core [m/s]
        _sigma = getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue '' Interfacial tension [N/m]
        _water_cut = getParameter(NameList.WATER_CUT).getDoubleValue '' Water cut (Q_w / (Q_co2 + Q_w))
        _beta = getParameter(NameList.SECTION_INCLINATION).getDoubleValue
        _Epr = getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue
        ' Full pipe cross-section, reused by every geometry call.
        _Apipe = PI / 4 * _D ^ 2

        Dim result = find_h_and_e()
        Dim h_solution As Double = result.Item1
        Dim e_solution As Double = result.Item2
        Dim h_DR As Double = result.Item3
        Dim Re_L As Double = result.Item4
        Dim film_flow_regime As String = result.Item5
        Dim tau_L As Double = result.Item6
        Dim pressureDrop As Double = result.Item7

        getParameter(NameList.WATER_LAYER_THICKNESS).setValue(h_solution, True, True, False, False)
        getParameter(NameList.DROPLET_DEPOSITION_RATE).setValue(h_DR, True, True, False, False)
        getParameter(NameList.ENTRAINMENT_FRACTION).setValue(e_solution, True, True, False, False)
        getParameter("Water Layer Flow Regime").setValue(film_flow_regime, True, True, False, False)
        getParameter(NameList.PRESSURE_DROP).setValue(pressureDrop, True, True, False, False)
        ' The same value goes to both the pressure drop and the pressure gradient.
        getParameter(NameList.PRESSURE_GRADIENT).setValue(pressureDrop, True, True, False, False)
        getParameter(NameList.WSS_IN_WATER_LAYER).setValue(tau_L, True, True, False, False)

    End Sub

    Private Function find_h_and_e() As (Double, Double, Double, Double, String, Double, Double)

        ' The user's thickness seeds the solver and is also returned as-is if the solver fails.
        Dim h_init As Double = getParameter(NameList.WATER_LAYER_THICKNESS).getDoubleValue ' Initial guess for h (user-inputted)
        Dim e_init As Double = 0.0001 ' Initial guess for e

        ' Set initial guesses
        Dim initialGuesses As Double() = {h_init, e_init}

        ' Set solver options
        Dim accuracy As Double = 0.00000001 ' Convergence accuracy

        Dim iterations As Integer = 200 ' Maximum number of iterations

        Dim resultObj_delta As Double = 0.0001 'seems to work up to 950 bar

        ' Solve for h and e
        Dim solution As Double()

        Try
            ' Broyden solves two unknowns, h and e. Its residuals are the combined momentum
            ' balance and the mismatch between computed and assumed e. resultObj_delta is the
            ' finite-difference step for the Jacobian. Exceptions thrown inside the residual also
            ' land in the Catch below, including the U_s Newton loop failing to converge.
            solution = Broyden.FindRoot(AddressOf ResidualWrapper, initialGuesses, accuracy, iterations, resultObj_delta)
        Catch ex As Exception
            Console.Error.WriteLine($"⚠ Solver failed to converge: {ex.Message}")

            ' On failure the user's h is echoed back, every derived output is NaN, and the regime
            ' reads "No Water Layer".
            Return (h_init, Double.NaN, Double.NaN, Double.NaN, "No Water Layer", Double.NaN, Double.NaN)
        End Try

        Dim h_solution As Double = solution(0)
        Dim e_solution As Double = solution(1)

        ' Same conversion as in combinedEquations, so the post-solve quantities match the state
        ' the solver converged on.
        Dim Q_WF As Double = (_water_cut * _U_co2) / (1 - _water_cut)

        Dim h_DR As Double = calcDepositionRate(h_solution, e_solution, Q_WF)

        Dim tuple_geometries = calcGeometricParameters(h_solution, e_solution, Q_WF)
        Dim A_L As Double = tuple_geometries.Item1
        Dim A_co2 As Double = tuple_geometries.Item2
        Dim S_L As Double = tuple_geometries.Item3
        Dim S_co2 As Double = tuple_geometries.Item4
        Dim S_i As Double = tuple_geometries.Item5
        Dim U_co2 As Double = tuple_geometries.Item6
        Dim U_L As Double = tuple_geometries.Item7
        Dim A_P As Double = tuple_geometries.Item8

        ' Calculate the hydraulic diameters
        Dim tupleHydraulicDiameters As (Double, Double) = calcHydraulicDiameters(U_L, U_co2, A_L, A_co2, S_L, S_co2, S_i)
        Dim Dh_L As Double = tupleHydraulicDiameters.Item1
        Dim Dh_co2 As Double = tupleHydraulicDiameters.Item2

        ' Calculate the Reynolds number for the liquid phase
        Dim Re_L As Double = calcReynoldsNumber(U_L, _rho_l, _mu_L, Dh_L)

        Dim film_flow_regime As String

        ' Same 1900/2200 thresholds as calcFrictionFactor, so the regime label matches the branch
        ' the friction factor used.
        If Re_L < 1900 Then
            film_flow_regime = "Laminar"
        ElseIf Re_L > 2200 Then
            film_flow_regime = "Turbulent"
        Else
            film_flow_regime = "Transition"
        End If

        Dim tau_L As Double = calc_tau_L(U_L, U_co2, _rho_l, _mu_L, A_L, S_L, A_co2, S_co2, S_i, _D)

        'Calculate interfacial shear stress using calc_tau_i
        Dim tuple_f_s As (Double, Double) = calcFrictionFactors(U_L, U_co2, A_L, A_co2, S_L, S_co2, S_i)
        Dim f_L As Double = tuple_f_s.Item1
        Dim f_co2 As Double = tuple_f_s.Item2
        Dim tau_i As Double = calc_tau_i(U_L, U_co2, f_L, f_co2)

        ' Reported gradient comes from the water-layer balance alone: wall drag, interfacial drag
        ' and gravity on the water. Inclination is converted from degrees.
        Dim pressureDrop As Double = -(tau_L * S_L - tau_i * S_i) / A_L - _rho_l * _g * Sin(_beta * PI / 180)

        Return New System.ValueTuple(Of Double, Double, Double, Double, String, Double, Double)(h_solution, e_solution, h_DR, Re_L, film_flow_regime, tau_L, pressureDrop)

    End Function

    Private Function ResidualWrapper(x As Double()) As Double()

        Dim vars As Vector(Of Double) = Vector(Of Double).Build.DenseOfArray(x)

        ' Evaluate the residual function at the current solution vector
        Dim residual As Vector(Of Double) = combinedEquations(vars)

        Return residual.ToArray()
    End Function

    Private Function combinedEquations(vars As Vector(Of Double)) As Vector(Of Double)
        ' Unpack the variables
        Dim h As Double = vars(0)
        ' vars(0) is h and vars(1) is e, the same order as initialGuesses. Swapping either array
        ' would pair the wrong guess with each unknown.
        Dim e As Double = vars(1)

        ' Define Q_WL (liquid flow rate)
        Dim Q_WL As Double = (_water_cut * _U_co2) / (1 - _water_cut)

        ' Calculate geometric parameters
        Dim tuple_geometries = calcGeometricParameters(h, e, Q_WL)
        Dim A_L As Double = tuple_geometries.Item1
        Dim A_co2 As Double = tuple_geometries.Item2
        Dim S_L As Double = tuple_geometries.Item3
        Dim S_co2 As Double = tuple_geometries.Item4
        Dim S_i As Double = tuple_geometries.Item5
        Dim U_co2 As Double = tuple_geometries.Item6
        Dim U_L As Double = tuple_geometries.Item7
        Dim A_P As Double = tuple_geometries.Item8

        ' Calculate the liquid holdup
        Dim epsilon_L As Double = calcLiquidHoldup(A_L, A_P)

        ' Calculate the Hydraulic Diameters
        Dim tupleHydraulicDiameters As (Double, Double) = calcHydraulicDiameters(U_L, U_co2, A_L, A_co2, S_L, S_co2, S_i)
        Dim Dh_L As Double = tupleHydraulicDiameters.Item1
        Dim Dh_co2 As Double = tupleHydraulicDiameters.Item2

        ' Calculate Entrainment fraction e
        Dim e_calculated As Double = calcEntrainmentFraction(U_co2, U_L, epsilon_L, Dh_co2, A_L, S_L, A_co2, S_co2, S_i)

        ' Calculated average void fraction (Between interface and top of pipe)
        Dim alpha_c As Double = calc_alpha_c(e)

        'Calculate average density of the core
        Dim rho_c As Object = calcRho_c(alpha_c)

        ' Calculate friction factors
        Dim tuple_f_s As (Double, Double) = calcFrictionFactors(U_L, U_co2, A_L, A_co2, S_L, S_co2, S_i)
        Dim f_L As Double = tuple_f_s.Item1
        Dim f_co2 As Double = tuple_f_s.Item2

        ' Calculate wall shear stress
        Dim tau_L As Double = calc_tau(_rho_l, f_L, U_L)
        Dim tau_co2 As Double = calc_tau(_rhoCO2, f_co2, U_co2)

        ' Calculate interface Shear stress
        Dim tau_i As Double = calc_tau_i(U_L, U_co2, f_L, f_co2)

        ' Pressure drop
        Dim pressureDrop As Double = tau_co2 * S_co2 / A_co2 + tau_i * S_i * (1 / A_co2 + 1 / A_L) - tau_L * S_L / A_L + (rho_c - _rho_l) * _g * Sin(_beta * PI / 180)

        ' Two residuals for two unknowns. The second is zero once e reproduces itself through the
        ' entrainment correlation.
        Return CreateVector.DenseOfArray({
            pressureDrop,
            e_calculated - e
        })

    End Function

    Private Function calc_tau(rho As Double, f As Double, U As Double) As Double
        ' Fanning wall shear stress, ½·ρ·f·U².
        Return 1 / 2 * rho * f * U ^ 2

    End Function

    Private Function calc_tau_i(U_L As Double, U_co2 As Double, f_L As Double, f_co2 As Double) As Double
        ' Calculate relative velocity
        Dim relativeVelocity As Double = U_co2 - U_L
        Dim tau_i As Double

        ' Inside a ±10% velocity band the interface is treated as stress-free. Outside it, the
        ' faster phase's density and friction factor set the stress. Multiplying by Abs keeps the
        ' sign of the velocity difference in the result.
        If U_L > U_co2 * 1.1 Then
            Dim frictionFactor As Double = f_L
            tau_i = 1 / 2 * _rho_l * frictionFactor * relativeVelocity * Abs(relativeVelocity)
        ElseIf U_co2 > U_L * 1.1 Then
            Dim frictionFactor As Double = f_co2
            tau_i = 1 / 2 * _rhoCO2 * frictionFactor * relativeVelocity * Abs(relativeVelocity)
        Else
            tau_i = 0.0
        End If

        Return tau_i
    End Function

    Private Function calc_tau_L(U_L As Double, U_co2 As Double, rho_L As Double, mu_L As Double, A_L As Double, S_L As Double, A_co2 As Double, S_co2 As Double, S_i As Double, D As Double) As Double

        'Calculate the Hydraulic Diameters
        Dim tupleHydraulicDiameters As (Double, Double) = calcHydraulicDiameters(U_L, U_co2, A_L, A_co2, S_L, S_co2, S_i)
        Dim Dh_L As Double = tupleHydraulicDiameters.Item1
        Dim Dh_co2 As Double = tupleHydraulicDiameters.Item2

        'Calculated reynolds number
        Dim ReL As Double = calcReynoldsNumber(U_L, rho_L, mu_L, Dh_L)

        ' Computes the same f_L as calcFrictionFactors for these inputs.
        Dim f_L As Double = calcFrictionFactor(ReL)

        'Calculated wall shear stress
        Dim tau_L As Double = 1 / 2 * rho_L * f_L * U_L ^ 2

        Return tau_L

    End Function

    Private Function calcFrictionFactors(U_L As Double, U_co2 As Double, A_L As Double, A_co2 As Double, S_L As Double, S_co2 As Double, S_i As Double) As (Double, Double)

        'Calculate the Hydraulic Diameters
        Dim tupleHydraulicDiameters As (Double, Double) = calcHydraulicDiameters(U_L, U_co2, A_L, A_co2, S_L, S_co2, S_i)
        Dim Dh_L As Double = tupleHydraulicDiameters.Item1 'm
        Dim Dh_co2 As Double = tupleHydraulicDiameters.Item2 'm

        'Calculated reynolds number
        Dim ReL As Double = calcReynoldsNumber(U_L, _rho_l, _mu_L, Dh_L) 'dimensionless
        Dim ReCO2 As Double = calcReynoldsNumber(U_co2, _rhoCO2, _mu_CO2, Dh_co2) 'dimensionless

        Dim f_L As Double = calcFrictionFactor(ReL) 'dimensionless
        Dim f_co2 As Double = calcFrictionFactor(ReCO2) 'dimensionless

        Dim tupleOfFrictionFactors = (f_L, f_co2)

        Return tupleOfFrictionFactors

    End Function

    Private Function calc_alpha_c(e As Double) As Double

        ' Reduces to 1/(1 + e). Example: e = 0.25 gives 0.8. A zero _U_co2 gives NaN.
        Return _U_co2 / (_U_co2 + _U_co2 * e)

    End Function

    Private Function calcRho_c(alpha_c As Double) As Object
        Return _rhoCO2 * alpha_c + _rho_l * (1 - alpha_c)

    End Function

    Private Function calcEntrainmentFraction(U_co2 As Double, U_L As Double, epsilon_L As Double, Dh_co2 As Double, A_L As Double, S_L As Double, A_co2 As Double, S_co2 As Double, S_i As Double) As Double

        'Check block angle
        If _beta > 45 Then

            Dim We As Object = calcWeberNumber(U_co2, Dh_co2)
            Dim Re_L As Double = calcReynoldsNumber(U_L, _rho_l, _mu_L, _D)

            Return calcEntrainmentFraction_Ishii(We, Re_L)
        Else
            Return calcEntrainmentFraction_pan_hanratty(U_co2, U_L, A_L, S_L, A_co2, S_co2, S_i, epsilon_L)
        End If

    End Function

    Private Function calcEntrainmentFraction_Ishii(We As Double, Re_L As Double) As Double

        ' Tanh keeps the fraction in [0, 1) for any non-negative We and Re_L.
        Return Tanh(0.000000725 * We ^ 1.25 * Re_L ^ 0.25)

    End Function

    Private Function calcEntrainmentFraction_pan_hanratty(U_co2 As Double, U_L As Double, A_L As Double, S_L As Double, A_co2 As Double, S_co2 As Double, S_i As Double, epsilon_L As Double) As Double

        'Turbulent Weber Number
        Dim W_eSTL As Double = _mu_L / _mu_CO2 * Sqrt(_rhoCO2 / _rho_l)

        'Critical Weber Number
        Dim W_eSTC As Double = 7.3 * Log10(W_eSTL) ^ 3 + 44.2 * Log10(W_eSTL) ^ 2 - 263 * Log10(W_eSTL) + 439

        Dim F_Bcr As Double = PI / 4 * _D * _mu_L * W_eSTC

        Dim F_BR As Double = _rho_l * U_L * A_L

        'Calculate the Hydraulic Diameters
        Dim tupleHydraulicDiameters As (Double, Double) = calcHydraulicDiameters(U_L, U_co2, A_L, A_co2, S_L, S_co2, S_i) 'm
        Dim Dh_L As Double = tupleHydraulicDiameters.Item1 'm
        Dim Dh_co2 As Double = tupleHydraulicDiameters.Item2 'm

        'Core reynolds number
        Dim ReCO2 As Double = calcReynoldsNumber(U_co2, _rhoCO2, _mu_CO2, Dh_co2) ' dimensionless

        Dim f_co2 As Double = calcFrictionFactor(ReCO2) ' dimensionless

        'Mean droplet diameter
        Dim D_mean As Double = calcDMean(f_co2, U_co2, epsilon_L) ' meters

        Dim U_s As Double = calcU_s(D_mean) ' m/s

        'Terminal Reynolds number
        Dim ReT As Double = (_rhoCO2 * D_mean * U_s) / _mu_CO2 ' dimensionless

        'Drag Coefficient
        Dim CD As Double = (24 / ReT) * (1 + 0.15 * ReT ^ 0.687) ' dimensionless

        Dim U_st As Double = Sqrt((4 * D_mean * _g * _rho_l) / (3 * CD * _rhoCO2)) ' m/s

        ' Clamped at zero. When the film mass flow F_BR is below the critical F_Bcr, no
        ' entrainment occurs.
        Dim F_we As Double = Enumerable.Max(New Double() {0, 1 - F_Bcr / F_BR})

        'F_eb
        Dim E_ratio As Double = 0.00000009 * (_D * U_co2 ^ 3 * (_rhoCO2 * _rho_l) ^ 0.5) / (_sigma * U_st)
        ' E/(1 + E) is below 1, so F_eb never exceeds F_we. Example: E_ratio = 1 gives half of
        ' F_we.
        Dim F_eb As Double = E_ratio * F_we / (1 + E_ratio)

        Return F_eb

    End Function

    Private Function calcU_s(d_mean As Double) As Double
        ' Define the function for U_s
        ' The function form is based on the smooth sphere Drag coefficient for Re_t from 0.1 to 1000

        Dim Us_Function As Func(Of Double, Double) = Function(_U_s)

                                                         Dim _ReT As Double = _rhoCO2 * d_mean * _U_s / _mu_CO2
                                                         'Drag Coefficient
                                                         Dim _CD As Double = 24 / _ReT * (1 + 0.15 * _ReT ^ 0.687)
                                                         ' Residual of the terminal-velocity balance U_s =
                                                         ' sqrt(4·d·Δρ·g/(3·ρ·CD)), with CD depending on U_s
                                                         ' through the droplet Reynolds number. U_s is
                                                         ' therefore found iteratively.
                                                         Return _U_s - Math.Sqrt(4 / 3 * d_mean * Math.Abs(_rho_l - _rhoCO2) * _g / (_rhoCO2 * _CD))

                                                     End Function


        ' Initial guess for U_s, use gravitational Terminal velocity

        Dim _Us_ST As Double = _g * d_mean ^ 2 * Abs(_rho_l - _rhoCO2) / (18 * _mu_CO2)
        Dim _Us_NT As Double = Math.Sqrt(4 / 3 * d_mean * Math.Abs(_rho_l - _rhoCO2) * _g / (_rhoCO2 * 0.1))


        ' Starting from the larger of the Stokes velocity and the velocity for a fixed CD of 0.1
        ' begins the search above the root. This also keeps _ReT away from zero, where CD divides
        ' by zero.
        Dim U_s As Double = Math.Max(_Us_ST, _Us_NT)


        ' Number of iterations
        Dim iterations As Integer = 1000
        For i As Integer = 1 To iterations
            ' Evaluate the function and its derivative at the current guess
            Dim y As Double = Us_Function(U_s)
            ' Forward-difference derivative with a fixed step of 1e-6 m/s.
            Dim dy As Double = (Us_Function(U_s + 0.000001) - y) / 0.000001

            ' Check for convergence
            If Abs(y) < 0.0000000001 Then
                Return U_s
            End If

            ' Update the guess using the Newton-Raphson formula
            U_s = U_s - y / dy
        Next

        ' Throw an exception if the method did not converge
        Throw New Exception("Failed to converge to a solution.")

    End Function

    Public Function calcDMean(f_co2 As Double, U_co2 As Double, epsilon_L As Double) As Double 'tested

        ' Volume-weighted density of water and CO2 at the given holdup.
        Dim rho_m As Double = calcRho_m(epsilon_L)

        ' R_p is the energy dissipation per unit mass of the core. A NaN or infinite value, for
        ' example from epsilon_L = 1, returns NaN instead of passing it into the power law.
        Dim R_p = 2 * (rho_m * f_co2) * U_co2 ^ 3 / (_D * _rhoCO2 * (1 - epsilon_L))

        If Double.IsNaN(R_p) OrElse Double.IsInfinity(R_p) Then
            Return Double.NaN
        End If

        Dim d_max_o_Calc = 0.725 * (_sigma / _rhoCO2) ^ 0.6 * R_p ^ -0.4

        Dim d_max_Calc = calcDMaxFromDMaxO(d_max_o_Calc, epsilon_L)

        ' Mean droplet diameter
        Dim d_mean As Double = 0.5 * d_max_Calc

        Return d_mean
    End Function

    Private Function calcDMaxFromDMaxO(d_max_o As Double, epsilon_L As Double) As Double
        'calculated drop-size distribution coefficient

        'm = 3 - 4*alpha_c, where alpha_c is the area fraction of the continuous field, taken here as the vapor.
        'alpha_c = U_v/U_m, where U_m is the mixture velocity.

        Dim m As Double = 5.4
        ' Factor grows with holdup. Example: epsilon_L = 0.1 gives 1 + 0.54 = 1.54 times d_max_o.
        Return d_max_o * (1 + m * epsilon_L)

    End Function

    Private Function calcRho_m(epsilon_L As Double) As Double

        Dim rho_m As Double = epsilon_L * _rho_l + (1 - epsilon_L) * _rhoCO2

        Return rho_m

    End Function

    Private Function calcFrictionFactor(Re As Double) As Double
        ' tested

        Dim f_triangular As Double

        'get the friction factor using Churchill Equations.
        Dim f_Churchill As Double

        Dim tau = _Epr

        ' A roughness of exactly zero takes the smooth-pipe branch. Any positive roughness,
        ' however small, goes through the log form below.
        If tau = 0 Then
            'pipe is perfectly smooth. Use blasius equation
            f_Churchill = 0.046 / (Re ^ 0.2)
        Else
            ' Churchill correlation is slower, but applies for the entire range of Re
            Dim First_Term As Double = tau / _D / 3.7
            Dim Second_Term As Double = 4.518 / Re * Math.Log10(6.9 / Re + (tau / _D / 3.7) ^ 1.11)
            Dim Third_term As Double = First_Term - Second_Term
            Dim Squiggly_f_over_4 As Double = -2 * Math.Log10(Third_term)
            ' (1/x)² is the Darcy factor and dividing by 4 gives the Fanning factor. That keeps
            ' this branch on the same basis as 16/Re and the Blasius 0.046·Re^-0.2 used beside it,
            ' which are both Fanning forms.
            f_Churchill = (1 / Squiggly_f_over_4) ^ 2 / 4

        End If

        Dim f_laminar As Double = 16 / Re
        Dim f_turbulent As Double = f_Churchill

        If (Re < 1900) Then
            f_triangular = f_laminar
        ElseIf Re > 2200 Then
            f_triangular = f_turbulent
        Else
            ' Linear blend across the transition band. It reduces to f_laminar + (f_turbulent −
            ' f_laminar)·(Re − 1900)/300, so it equals 16/1900 at Re = 1900 and f_turbulent at Re
            ' = 2200, with no jump at either threshold. At Re = 2050 it gives the mean of the
            ' laminar and turbulent values at that Re.
            f_triangular = ((f_turbulent - f_laminar) / 300) * Re - (((f_turbulent - f_laminar) / 300 * 1900 - f_laminar))
        End If

        Return f_triangular

    End Function

    Private Function calcWeberNumber(U_co2 As Double, Dh_co2 As Double) As Object ' tested

        ' Core Weber number, built on the core hydraulic diameter.
        Return _rhoCO2 * U_co2 ^ 2 * Dh_co2 / _sigma

    End Function

    Private Function calcReynoldsNumber(U As Double, rho As Double, mu As Double, D As Double) As Double ' tested
        Return D * U * rho / mu

    End Function

    Private Function calcHydraulicDiameters(U_L As Double, U_co2 As Double, A_L As Double, A_co2 As Double, S_L As Double, S_co2 As Double, S_i As Double) As (Double, Double) 'tested

        Dim Dh_L, Dh_co2 As Double

        ' Same 10% band as calc_tau_i. The faster phase counts the interface as part of its wetted
        ' perimeter, and the slower phase does not.
        If U_L > U_co2 * 1.1 Then
            ' Liquid dominated case
            Dh_L = 4 * A_L / (S_L + S_i)
            Dh_co2 = 4 * A_co2 / S_co2
        ElseIf U_co2 > U_L * 1.1 Then
            ' Gas dominated case
            Dh_L = 4 * A_L / S_L
            Dh_co2 = 4 * A_co2 / (S_co2 + S_i)
        Else
            ' Both liquid and gas flowing
            Dh_L = 4 * A_L / S_L
            Dh_co2 = 4 * A_co2 / S_co2
        End If

        ' Cap Dh_L to Dh_P
        Dh_L = Enumerable.Min(New Double() {Dh_L, _D})

        ' Cap Dh_co2 to _D
        Dh_co2 = Enumerable.Min(New Double() {Dh_co2, _D})

        Return (Dh_L, Dh_co2)

    End Function

    Private Function calcGeometricParameters(h As Double, e As Double, Usl As Double) As (Double, Double, Double, Double, Double, Double, Double, Double)
        ' This is "h" geometric parameters for stratified flow, where
        ' both liquid and gas phase are in contact with the pipe and assume
        ' co-current flow.

        'Member
        'Item1      Double     A_L
        'Item2      Double     A_co2
        'Item3      Double     S_L
        'Item4      Double     S_co2
        'Item5      Double     S_i
        'Item6      Double     U_co2
        'Item7      Double     U_L
        'Item8      Double     A_P

        ' Calculate the area of the whole pipe
        Dim A_P As Double = _Apipe

        ' Calculate the liquid stratified parameters from PhD dissertation
        Dim S_L As Double = _D * Acos(1 - 2 * h / _D)
        ' B_L is half the angle subtended by the wetted arc, in radians, so Cos and Sin take it
        ' directly.
        Dim B_L As Double = S_L / _D
        Dim A_L As Double = _D ^ 2 / 4 * (B_L - Cos(B_L) * Sin(B_L))
        Dim A_co2 As Double = A_P - A_L
        Dim S_co2 As Double = PI * _D - S_L
        Dim S_i As Double = _D * Sin(B_L)

        ' Calculate the core velocity U_co2 (m/s), including entrained liquid
        Dim U_co2 As Double = (_U_co2 * A_P + Usl * A_P * e) / A_co2

        ' Calculate the liquid film velocity U_L
        Dim U_L As Double = (Usl * A_P * (1 - e)) / A_L

        ' Return the calculated parameters as a tuple
        Return (A_L, A_co2, S_L, S_co2, S_i, U_co2, U_L, A_P)

    End Function

    'includes entrainment
    Private Function calcWLF(A_L As Double, U_L As Double) As Double
        Return _rho_l * A_L * U_L

    End Function

    Private Function calcLiquidHoldup(A_L As Double, A_P As Double) As Double

        Return A_L / A_P

    End Function

    Private Function calcWLE(W_L As Double, e As Double) As Double 'tested
        ' Calculates the liquid layer mass flowrate entrained in the core.
        Return e * W_L

    End Function

    Private Function calcCb(W_LE As Double, q_co2 As Double) As Double 'tested
        ' Check if q_co2 is zero
        If q_co2 = 0 Then
            Throw New DivideByZeroException("q_co2 cannot be zero.")
        End If

        Return W_LE / q_co2

    End Function

    Private Function calcWL(W_LF As Double, e As Double) As Double 'tested
        ' Check if e is greater than or equal to 1
        If e >= 1 Then
            Throw New ArgumentException("Entrainment fraction (e) cannot be greater than or equal to 1.")
        End If

        Return W_LF / (1 - e)

    End Function

    Private Function calcDepositionRate(h As Double, e As Double, U_sL As Double) As Double

        Dim epsilon_diffusivity As Double = _water_cut

        Try
            ' Calculate geometric parameters
            Dim tuple_geometries = calcGeometricParameters(h, e, U_sL)
            Dim A_L As Double = tuple_geometries.Item1
            Dim A_co2 As Double = tuple_geometries.Item2
            Dim S_L As Double = tuple_geometries.Item3
            Dim S_co2 As Double = tuple_geometries.Item4
            Dim S_i As Double = tuple_geometries.Item5
            Dim U_co2 As Double = tuple_geometries.Item6
            Dim U_L As Double = tuple_geometries.Item7
            Dim A_P As Double = tuple_geometries.Item8

            ' Ensure A_L and A_co2 are positive
            If A_L <= 0 OrElse A_co2 <= 0 Then
                Console.WriteLine("Warning: Non-positive area calculated in deposition rate calculation.")
                Return Double.NaN
            End If

            ' Calculate friction factor using Churchill Equation
            Dim tuple_f As (Double, Double) = calcFrictionFactors(U_L, U_co2, A_L, A_co2, S_L, S_co2, S_i)
            Dim f_co2 As Double = tuple_f.Item2

            ' Calculate the mean droplet diameter
            Dim d_mean As Double = calcDMean(f_co2, U_co2, calcLiquidHoldup(A_L, A_P))

            ' Validate d_mean
            If Double.IsNaN(d_mean) OrElse d_mean <= 0 Then
                Console.WriteLine("Warning: Invalid d_mean calculated in deposition rate calculation.")
                Return Double.NaN
            End If

            ' Calculate terminal setting velocity
            Dim U_s As Double = calcU_s(d_mean)

            ' Calculate shear stress at the interface
            Dim tau_co2 As Double = calc_tau(_rhoCO2, f_co2, U_co2)

            'added code to deal with negative shear stress.
            If tau_co2 < 0 Then tau_co2 = 0

            Dim UStar_Squared As Double = tau_co2 / _rhoCO2
            Dim U_star As Double
            If UStar_Squared < 0 Then
                ' Handle the invalid case
                Console.WriteLine("Warning: Negative argument for sqrt in u_star calculation.")
                U_star = 0
            Else
                U_star = Math.Sqrt(UStar_Squared)
            End If

            Dim tupleFlowRates As (Double, Double, Double) = calcFlowRatesAndWaterCut(U_sL)

            'Get volumetric flow rates
            Dim Q_L As Double = tupleFlowRates.Item1
            Dim Q_co2 As Double = tupleFlowRates.Item2
            Dim water_cut As Double = tupleFlowRates.Item3


            Dim W_LF As Double = calcWLF(A_L, U_L)

            'calculate W_L
            Dim W_L As Double = calcWL(W_LF, e)

            Dim W_LE As Double = calcWLE(W_L, e)

            ' Throws when the CO2 flow rate is zero. The Catch below reports NaN.
            Dim C_b As Double = calcCb(W_LE, Q_co2)

            'Volumetric deposition rate [m/s]
            Dim U_m = (U_star) / Math.Sqrt(2 * PI) + U_s

            'Mass Deposition rate [kg/m²-s]
            Dim dm_Dt = U_m * C_b

            ' Mass flux divided by water density gives m/s, and 1e6 converts that to µm/s.
            ' Example: 0.001 kg/m²·s over 1000 kg/m³ is 1e-6 m/s, or 1 µm/s.
            Dim R = dm_Dt * 1000000 / _rho_l

            Return R  ' R is the deposition rate in microns per second
        Catch ex As Exception
            Trace.WriteLine($"An error occurred during deposition rate calculation: {ex.Message}")
            Return Double.NaN
        End Try

    End Function

    Private Function calcFlowRatesAndWaterCut(U_sL As Double) As (Double, Double, Double)

        Dim Q_L As Double = U_sL * _Apipe
        Dim Q_co2 As Double = _U_co2 * _Apipe
        ' Recomputed from flow rates. For the same superficial velocities it equals the input
        ' water cut.
        Dim water_cut As Double = Q_L / (Q_L + Q_co2)

        Return (Q_L, Q_co2, water_cut)

    End Function

    Private Function calcK(U_s As Double, epsilon_diffusivity As Double) As Double

        Dim U_s_x As Double = U_s * Math.Cos(_beta)

        Dim k As Double = (_D * U_s_x / (2 * epsilon_diffusivity))

        Return k

    End Function

    Private Function calcBottomConcentration(K As Double, epsilon_L As Double) As Double

        ' The limits avoid dividing by epsilon_L at zero holdup and return the exact end values.
        If epsilon_L <= 0.000000001 Then
            Return 0
        ElseIf epsilon_L >= 0.999999999 Then
            Return 1
        Else

            Dim I1 As Double = I1Series(K)

            Return (1 + 2 * ((1 - epsilon_L) / epsilon_L) * (I1 / K) * Math.Exp(-K)) ^ -1

        End If

    End Function


    ''' <summary>
    ''' Series I1(K) = (K/2)·Σ (K/2)^(2k)/(k!(k+1)!) for k = 0 to 5. All terms are positive, so
    ''' truncation underestimates I1, and the shortfall grows with K.
    ''' </summary>
    Private Function I1Series(K As Double) As Double
        ' First six terms of the Taylor expansion for modified Bessel function I_1(K)
        Dim term1 As Double = 1
        Dim term2 As Double = K ^ 2 / 8
        Dim term3 As Double = K ^ 4 / 192
        Dim term4 As Double = K ^ 6 / 9216
        Dim term5 As Double = K ^ 8 / 737280
        Dim term6 As Double = K ^ 10 / 88473600
        Dim I1Approx As Double = term1 + term2 + term3 + term4 + term5 + term6

        ' Multiply by K/2 to get I_1(K)
        Dim ModifiedBessel As Double = (1 / 2) * K * I1Approx

        Return ModifiedBessel
    End Function

    Private Sub doSinglePhaseDenseCO2Calc()
        Dim denseSinglePhaseCO2Model As FlowModel = createSinglePhaseFlowModel()
        denseSinglePhaseCO2Model.getParameter(NameList.WATER_PROPERTIES_INPUT).setValue(0, False, True, False, False)

        denseSinglePhaseCO2Model.CheckHardLimit = False

        'import properties into co2 model
        Dim paramsNameMap As New Dictionary(Of String, String)
        ' The single-phase model has one liquid, so CO2 properties go into its water slots.
        paramsNameMap.Add(NameList.OIL_DENSITY, NameList.WATER_DENSITY)
        paramsNameMap.Add(NameList.OIL_VISCOSITY, NameList.WATER_VISCOSITY)
        paramsNameMap.Add(NameList.SUPERFICIAL_OIL_VELOCITY, NameList.SUPERFICIAL_WATER_VELOCITY)
        paramsNameMap.Add(NameList.OIL_FLOW_RATE, NameList.WATER_FLOW_RATE)

        For Each p As KeyValuePair(Of String, String) In paramsNameMap
            denseSinglePhaseCO2Model.getParameter(p.Value).setValue(getParameter(p.Key).getValue, False, False, False, False)
        Next

        denseSinglePhaseCO2Model.importParameters(Me, NameList.FLOW_PATTERN, NameList.FLOW_OUTPUT)

        denseSinglePhaseCO2Model.autoCalculate()
        denseSinglePhaseCO2Model.calculating()

        ' Every flow output is blanked first. Only the listed exports are copied back, so nothing
        ' from an earlier dense-phase run survives.
        For Each p As AbstractParameter In getParamGroup(NameList.FLOW_OUTPUT).getAllParameters
            If TypeOf (p) Is Parameter Then
                p.setValue(Double.NaN, True, True, False, False)
            ElseIf TypeOf (p) Is StringParameter Then
                p.setValue("", True, True, False, False)
            End If
        Next

        Dim exports = {NameList.WETTING_PHASE, NameList.FLOW_PATTERN, NameList.PRESSURE_GRADIENT}

        For Each EX As String In exports

            ' Exports the helper does not define are skipped and stay NaN or empty.
            If Not denseSinglePhaseCO2Model.getParameter(EX) Is Nothing Then
                If TypeOf (denseSinglePhaseCO2Model.getParameter(EX)) Is StringParameter Then
                    getParameter(EX).setValue(denseSinglePhaseCO2Model.getParameter(EX).getStringValue, True, True, False, False)
                Else
                    getParameter(EX).setValue(denseSinglePhaseCO2Model.getParameter(EX).getDoubleValue, True, True, False, False)
                End If
            End If


        Next

        ' The single-phase wall shear is reported as the liquid-layer shear.
        getParameter(NameList.WSS_IN_LIQUID_LAYER).setValue(denseSinglePhaseCO2Model.getParameter(NameList.SINGLE_WALL_SHEAR).getDoubleValue, True, True, False, False)

        ' Set after the export loop, so this label replaces whatever wetting phase the helper
        ' produced.
        getParameter(NameList.WETTING_PHASE).setValue("Dense-Phase CO₂", True, True, False, False)

        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_SINGLE_PHASE, True, True, False, False)


        ' Flow characteristics come from the helper that did the work.
        mFlowCharacteristics = denseSinglePhaseCO2Model.getFlowCharacteristics

    End Sub

    Private Sub doGasLiquidCalc()

        Dim GasLiquidModel As FlowModel = createGasLiquidFlowModel()
        GasLiquidModel.getParameter(NameList.WATER_PROPERTIES_INPUT).setValue(0, False, True, False, False)

        GasLiquidModel.CheckHardLimit = False

        'import properties into gas-liquid model
        Dim paramsNameMap As New Dictionary(Of String, String)
        ' CO2 properties go into the gas slots, and water maps onto itself.
        paramsNameMap.Add(NameList.OIL_DENSITY, NameList.GAS_DENSITY)
        paramsNameMap.Add(NameList.OIL_VISCOSITY, NameList.GAS_VISCOSITY)
        paramsNameMap.Add(NameList.SUPERFICIAL_OIL_VELOCITY, NameList.SUPERFICIAL_GAS_VELOCITY)
        paramsNameMap.Add(NameList.OIL_FLOW_RATE, NameList.GAS_FLOW_RATE)
        paramsNameMap.Add(NameList.WATER_DENSITY, NameList.WATER_DENSITY)
        paramsNameMap.Add(NameList.WATER_VISCOSITY, NameList.WATER_VISCOSITY)
        paramsNameMap.Add(NameList.SUPERFICIAL_WATER_VELOCITY, NameList.SUPERFICIAL_WATER_VELOCITY)
        paramsNameMap.Add(NameList.WATER_FLOW_RATE, NameList.WATER_FLOW_RATE)

        For Each p As KeyValuePair(Of String, String) In paramsNameMap
            GasLiquidModel.getParameter(p.Value).setValue(getParameter(p.Key).getValue, False, False, False, False)
        Next

        'set surface tension
        Dim T As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue + 273.15 'temp input is in C
        Dim pTotal As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue 'input is in Pa

        ' Surface tension comes from the CO2–water correlation at the case temperature and
        ' pressure, replacing the helper's own default.
        GasLiquidModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).setValue(calcInterfacialTensionOfCO2(T, pTotal), False, True, False, False)

        GasLiquidModel.autoCalculate()
        GasLiquidModel.calculating()

        For Each p As AbstractParameter In getParamGroup(NameList.FLOW_OUTPUT).getAllParameters
            If TypeOf (p) Is Parameter Then
                p.setValue(Double.NaN, True, True, False, False)
            ElseIf TypeOf (p) Is StringParameter Then
                p.setValue("", True, True, False, False)
            End If
        Next

        ' More exports than the single-phase path, because the gas-liquid model also yields layer,
        ' slug and droplet outputs.
        Dim exports = {NameList.WETTING_PHASE, NameList.FLOW_PATTERN, NameList.PRESSURE_GRADIENT, NameList.WATER_LAYER_THICKNESS, NameList.WSS_IN_WATER_LAYER,
                       NameList.SLUG_FREQUENCY, NameList.ENTRAINMENT_FRACTION, NameList.DROPLET_DEPOSITION_RATE, NameList.RELATIVE_SLUG_LENGTH}

        For Each EX As String In exports

            If Not GasLiquidModel.getParameter(EX) Is Nothing Then
                If TypeOf (GasLiquidModel.getParameter(EX)) Is StringParameter Then
                    getParameter(EX).setValue(GasLiquidModel.getParameter(EX).getStringValue, True, True, False, False)
                Else
                    getParameter(EX).setValue(GasLiquidModel.getParameter(EX).getDoubleValue, True, True, False, False)
                End If
            End If

        Next

        ' Extract necessary values from GasLiquidModel
        Dim waterLayerVelocity As Double = GasLiquidModel.getParameter(NameList.WATER_LAYER_VELOCITY).getDoubleValue
        Dim liquidHoldup As Double = GasLiquidModel.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue
        Dim pipeDiameter As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        Dim rhoWater As Double = getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim muWater As Double = getParameter(NameList.WATER_VISCOSITY).getDoubleValue

        ' Calculate Reynolds number for the water layer
        Dim ReWL As Double = (pipeDiameter * waterLayerVelocity * rhoWater) / muWater

        'set film flowRegime
        Dim film_flow_regime As String

        If ReWL < 1900 Then
            film_flow_regime = "Laminar"
        ElseIf ReWL > 2200 Then
            film_flow_regime = "Turbulent"
        Else
            film_flow_regime = "Transition"
        End If

        getParameter(NameList.WATER_LAYER_FLOW_REGIME).setValue(film_flow_regime, True, True, False, False)

        mFlowCharacteristics = GasLiquidModel.getFlowCharacteristics

    End Sub

    Private Function createSinglePhaseFlowModel() As FlowModel

        ' mCorrosionCase is reset to the reference held before Clone. The helper model is built on
        ' the copy, so this model keeps its own case.
        Dim corrosionCase As AbstractCase = mCorrosionCase
        Dim corrosionCaseClone As AbstractCase = mCorrosionCase.Clone
        mCorrosionCase = corrosionCase

        Dim singlePhaseModel As FlowModel = New SinglePhaseFlow(corrosionCaseClone)
        ' Defaults are loaded first, so the pipe properties imported below replace them.
        singlePhaseModel.readDefaultValue(DataController.getDefaultXDoc, True)

        'import pipe from corrosion case.
        Dim tempPipeLine As AbstractModel = DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_PIPELINE)
        ' The pipeline is cloned into the copied case, so the helper reads pipe data from the
        ' copy.
        Dim pipeline As PipeLine = tempPipeLine.Clone(corrosionCaseClone, True)
        If Not pipeline Is Nothing Then
            singlePhaseModel.importParamGroups(pipeline, "Pipe Properties")
        End If

        singlePhaseModel.CheckHardLimit = False

        Return singlePhaseModel
    End Function

    Private Function createGasLiquidFlowModel() As FlowModel

        Dim corrosionCase As AbstractCase = mCorrosionCase
        Dim corrosionCaseClone As AbstractCase = mCorrosionCase.Clone
        mCorrosionCase = corrosionCase

        Dim glModel As FlowModel = New GasLiquidFlow(corrosionCaseClone)
        glModel.readDefaultValue(DataController.getDefaultXDoc, True)

        'import pipe from corrosion case.
        Dim tempPipeLine As AbstractModel = DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_PIPELINE)
        Dim pipeline As PipeLine = tempPipeLine.Clone(corrosionCaseClone, True)
        If Not pipeline Is Nothing Then
            glModel.importParamGroups(pipeline, "Pipe Properties")
        End If

        glModel.CheckHardLimit = False

        Return glModel

    End Function

    ''' <summary>
    ''' set parameter as inputs or outputs
    ''' </summary>
    Public Overrides Sub setInputsAndOutputs()

        getParameter(NameList.OIL_PROPERTIES_INPUT).setAsOutput(False)
        getParameter(NameList.INPUT_TYPE).setAsOutput(False)
        getParameter(NameList.VELOCITY_INPUT_TYPE).setAsOutput(False)

        'input (or output) the superficial velocity
        getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setAsOutput(True)
        getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setAsOutput(True)
        getParameter(NameList.WATER_CUT).setAsOutput(True)
        getParameter(NameList.MIXTURE_VELOCITY).setAsOutput(True)

        'output (or input) the vol flow rate for oil and water phase
        getParameter(NameList.WATER_FLOW_RATE).setAsOutput(True)
        getParameter(NameList.OIL_FLOW_RATE).setAsOutput(True)

        getParameter(NameList.MIXTURE_FLOW_RATE).setAsOutput(True)

        'output density and viscosity for oil and water at given pressure
        getParameter(NameList.OIL_DENSITY).setAsOutput(True)
        getParameter(NameList.OIL_VISCOSITY).setAsOutput(True)
        getParameter(NameList.WATER_DENSITY).setAsOutput(True)
        getParameter(NameList.WATER_VISCOSITY).setAsOutput(True)

        'make surface tension as normal input because of error of many flow regimes
        'output it if Calculate is selected.
        If getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION_INPUT).getIntegerValue = Array.IndexOf(NameList.GAS_PROPERTIES_INPUT_OPTIONS, "Manual Input") Then
            getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).setAsInput()
        Else
            getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).setAsOutput(True)
        End If
    End Sub

    ''' <inheritdoc/>
    ''' <remarks></remarks>
    Public Overrides Function getInstructionText(Optional tabName As String = Nothing) As String
        Dim instruction As String = vbCrLf & "1. Enter Line Properties." & vbCrLf & vbCrLf &
            "2. Click the Calculate button in the ribbon to obtain the Flow Output." & vbCrLf & vbCrLf &
            "3. Proceed to the Simulation Tab." & vbCrLf
        Return instruction
    End Function

    ''' <inheritdoc/>
    Public Overrides Function getFlowType() As Integer
        Return FlowPatternTypes.Dense_CO2_WATER_FLOW
    End Function

    ''' <summary>
    ''' Returns the description ID for the dense-CO2-Water flow model.
    ''' </summary>
    ''' <returns>The description ID for the dense-CO2-Water flow model.</returns>
    Public Overrides Function getDescId() As String
        Return NameList.MODEL_NAME_DENSE_CO2_WATER_FLOW_DISP
    End Function

    ''' <summary>
    ''' output the parameters that are defined in the class level
    ''' and this class and all super class shall have the method name as writeParmsToCaseFile
    ''' </summary>
    ''' <param name="caseFileStream"></param>
    ''' <remarks></remarks>
    Public Overrides Sub writeCaseFile(ByRef caseFileStream As System.IO.StreamWriter)
        MyBase.writeCaseFile(caseFileStream)

        'check water layer regime flow
        Dim waterLayerRegime As String = getParameter(NameList.WATER_LAYER_FLOW_REGIME).getStringValue
        ' The extra parameters are written only for a laminar water layer. The condensation regime
        ' is written as 0.
        If waterLayerRegime = "Laminar" Then
            Me.writeParamsToCaseFile(caseFileStream,
                                        {NameList.CONDENSATION_RATE,
                                         NameList.CONDENSATION_REGIME,
                                         NameList.MAX_DROPLET
                                        },
                                        {
                                         getParameter(NameList.DROPLET_DEPOSITION_RATE).getDoubleValue,
                                         0,
                                         getParameter(NameList.WATER_LAYER_THICKNESS).getDoubleValue
                                        })
            caseFileStream.Write(vbNewLine)
        End If
    End Sub

    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        Dim model As DenseCO2WaterFlow = New DenseCO2WaterFlow()

        'If the parent is Nothing, then the clone is for MCDP model
        If parent Is Nothing Then
            model.setCorrosionCase(getCorrosionCase())
        Else
            model.setCorrosionCase(parent)
        End If

        Return model
    End Function

End Class
