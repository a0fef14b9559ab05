' Decides whether water or oil wets the pipe wall in a gas-oil-water flow by treating the
' oil-water liquid as one pseudo-liquid inside a gas-liquid calculation. calculating checks the
' inputs and builds an OilWaterWWFlow sub-model on a cloned case to get the mixture density,
' viscosity and velocity, which it stores in fields. It then builds a GasLiquidFlow sub-model
' whose water slots receive those mixture values, and finally runs calcPhaseWetting, which writes
' the wetting phase, mechanism, droplet sizes and water layer thickness back into this model's
' parameters. The droplet-size, friction-velocity and energy-dissipation helpers read the
' flow-pattern inputs and feed one another, and calcWaterConc either marches a transient
' concentration profile or asks a Solver for a root of getFunctionValue. Both sub-models must
' exist before calcPhaseWetting or calcWaterConc run, since these call into them.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.util.plot
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography

''' <summary>
''' Implementing Solvable lets the Solver objects created inside this class call getFunctionValue on
''' this instance, which picks the equation by the name string passed to getSingleSolution.
''' </summary>
Public Class ThreePhaseWWShellFlow
    Inherits AbstractGasFlowModel
    Implements edu.obrelia.zalbemex.modeling.basemodel.Solvable

    ''' <summary>
    ''' Replaced on every configureWaterOilModel call; supplies the mixture properties, settling
    ''' velocity, drag and lift coefficients, boundary-layer velocity and the deformation droplet
    ''' size.
    ''' </summary>
    Private mWaterOilModel As OilWaterWWFlow
    ''' <summary>
    ''' Replaced on every configureGasWaterModel call; used here only for its stratified and annular
    ''' geometry helpers.
    ''' </summary>
    Private mGasWaterModel As GasLiquidFlow

    ''' <summary>
    ''' Filled by calculating from the oil-water sub-model between the two configure calls;
    ''' configureGasWaterModel reads them, so they must be set before it runs, and calcPhaseWetting
    ''' uses them again for the liquid velocity and Reynolds number.
    ''' </summary>
    Private mMixtureDensity, mMixtureViscosity, mMixtureVelocity As Double

    Public Sub New()
        MyBase.New()

        Me.mModelName = NameList.MODEL_NAME_THREE_PHASE_WW_SHELL_FLOW

    End Sub

    Public Overrides Function getFlowType() As Integer
        Return 4
    End Function


    ''' <summary>
    ''' The inversion-point role is adjusted after the base setup, so the option value overrides
    ''' whatever role the base setup assigned.
    ''' </summary>
    Public Overrides Sub setInputsAndOutputs()
        MyBase.setInputsAndOutputs()
        Me.setLogicOfInversionPoint()
    End Sub

    ' adding logic to check the Inversion Point input method
    Private Sub setLogicOfInversionPoint()
        ' An option value of 1 turns the inversion point into an output and 0 turns it into an
        ' input; any other value leaves its role unchanged.
        Dim option1 As OptionParameter = CType(MyBase.getParameter("Inversion Point Input"), OptionParameter)
        Dim op As Parameter = CType(MyBase.getParameter(NameList.OIL_WATER_INVERSION_POINT), Parameter)
        Select Case option1.getIntegerValue()
            Case 1
                op.setAsOutput(True)
            Case 0
                op.setAsInput()
        End Select

    End Sub

    ''' <summary>
    ''' The clone is a fresh instance with only the case attached; no parameter values are copied
    ''' here. A non-null parent becomes the clone's case, otherwise this model's own case is reused.
    ''' </summary>
    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        Dim res As ThreePhaseWWShellFlow = New ThreePhaseWWShellFlow()
        If parent Is Nothing Then
            res.setCorrosionCase(Me.getCorrosionCase)
        Else
            res.setCorrosionCase(parent)
        End If

        Return res
    End Function


    ''' <summary>
    ''' Builds the oil-water sub-model on a clone of the case, loads its defaults and the pipe
    ''' properties, then copies this model's oil-water inputs into it so its mixture results follow
    ''' this model's inputs.
    ''' </summary>
    Private Sub configureWaterOilModel()
        Dim parentCase As AbstractCase = CType(Me.mCorrosionCase, AbstractCase)
        Dim clonedCase As AbstractCase = CType(Me.mCorrosionCase.Clone, AbstractCase)
        ' Reassigns the case held before cloning, so this model stays attached to its own case
        ' while only the sub-model gets the clone.
        MyBase.mCorrosionCase = parentCase
        mWaterOilModel = New edu.obrelia.zalbemex.multicorp.flow.OilWaterWWFlow(clonedCase)
        mWaterOilModel.readDefaultValue(DataController.getDefaultXDoc, True)
        ' The pipeline comes from the case held by DataController, not from mCorrosionCase, and is
        ' cloned into the sub-model's case; its "Pipe Properties" group is imported only when the
        ' cast result is not Nothing.
        Dim pl As PipeLine = CType(DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_PIPELINE).Clone(clonedCase, True), PipeLine)
        If Not pl Is Nothing Then mWaterOilModel.importParamGroups(pl, "Pipe Properties")

        mWaterOilModel.CheckHardLimit = False 'no need
        ' Each value is read from this model and written with the same flag pattern used
        ' throughout the class; numeric parameters go through getDoubleValue and option parameters
        ' through getIntegerValue.
        mWaterOilModel.getParameter(NameList.OIL_DENSITY).setValue(Me.getParameter(NameList.OIL_DENSITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.OIL_VISCOSITY).setValue(Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.WATER_DENSITY).setValue(Me.getParameter(NameList.WATER_DENSITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.WATER_VISCOSITY).setValue(Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).setValue(Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.CONTACT_ANGLE).setValue(Me.getParameter(NameList.CONTACT_ANGLE).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.EMULSION_VISCOSITY_CALCULATION).setValue(Me.getParameter(NameList.EMULSION_VISCOSITY_CALCULATION).getIntegerValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.OIL_TYPE).setValue(Me.getParameter(NameList.OIL_TYPE).getIntegerValue, True, True, False, False)
        ' The input-mode option is copied before the inversion point value, so the sub-model has
        ' its mode set when the number arrives.
        mWaterOilModel.getParameter("Inversion Point Input").setValue(Me.getParameter("Inversion Point Input").getIntegerValue, True, True, False, False) ' added to solve inversion point vs .17 value problem
        mWaterOilModel.getParameter(NameList.OIL_WATER_INVERSION_POINT).setValue(Me.getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue, True, True, False, False)

        ' Pipe geometry and the velocity inputs, including the velocity input-type option, are
        ' copied last.
        mWaterOilModel.getParameter(NameList.DROPLET_FACTOR).setValue(Me.getParameter(NameList.DROPLET_FACTOR).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.SECTION_DIAMETER).setValue(Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.SECTION_INCLINATION).setValue(Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.PIPE_ROUGHNESS).setValue(Me.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.VELOCITY_INPUT_TYPE).setValue(Me.getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue(Me.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.MIXTURE_VELOCITY).setValue(Me.getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.WATER_CUT).setValue(Me.getParameter(NameList.WATER_CUT).getDoubleValue, True, True, False, False)

    End Sub

    ''' <summary>
    ''' Builds the gas-liquid sub-model the same way as configureWaterOilModel, but writes the
    ''' oil-water mixture density, viscosity and superficial velocity into its water parameters so
    ''' the mixture plays the liquid role; the mixture fields must already be set by calculating.
    ''' </summary>
    Private Sub configureGasWaterModel()
        Trace.WriteLine("Calculation of gas-water model in three-phase flow is started.", TraceEventType.Start.ToString())
        Dim parentCase As AbstractCase = CType(Me.mCorrosionCase, AbstractCase)
        Dim clonedCase As AbstractCase = CType(Me.mCorrosionCase.Clone, AbstractCase)
        MyBase.mCorrosionCase = parentCase
        mGasWaterModel = New GasLiquidFlow(clonedCase)
        mGasWaterModel.readDefaultValue(DataController.getDefaultXDoc, True)
        ' As in configureWaterOilModel, the pipeline is taken from DataController's case and
        ' cloned into this sub-model's own case.
        Dim pl As PipeLine = CType(DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_PIPELINE).Clone(clonedCase, True), PipeLine)
        If Not pl Is Nothing Then mGasWaterModel.importParamGroups(pl, "Pipe Properties")

        mGasWaterModel.CheckHardLimit = False 'no need

        ' These three writes carry the oil-water mixture into the water slots; this model's actual
        ' water density and viscosity are not passed to the gas-liquid sub-model.
        mGasWaterModel.getParameter(NameList.WATER_DENSITY).setValue(mMixtureDensity, True, True, False, False)
        mGasWaterModel.getParameter(NameList.WATER_VISCOSITY).setValue(mMixtureViscosity, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(mMixtureVelocity, True, True, False, False)

        ' gas values
        mGasWaterModel.getParameter(NameList.GAS_PROPERTIES_INPUT).setValue(Me.getParameter(NameList.GAS_PROPERTIES_INPUT).getIntegerValue, True, True, False, False)
        ' The gas inputs and the velocity-input option are copied unchanged from this model.
        mGasWaterModel.getParameter(NameList.VELOCITY_INPUT_TYPE).setValue(Me.getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.GAS_DENSITY).setValue(Me.getParameter(NameList.GAS_DENSITY).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.GAS_VISCOSITY).setValue(Me.getParameter(NameList.GAS_VISCOSITY).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).setValue(Me.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue, True, True, False, False)

        'reading value from the parent model 
        mGasWaterModel.getParameter(NameList.SECTION_DIAMETER).setValue(Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SECTION_INCLINATION).setValue(Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).setValue(Me.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue, True, True, False, False)

    End Sub


    'OK
    Public Function calcWaterDistribution(ByVal Us As Double, ByVal dmax As Double, ByVal UfricK As Double, ByVal hLK As Double, ByVal HD As Double, ByVal AK As Double, ByVal Cb As Double) As Double
        ' Residual for the "Water Concentration" root search. It starts from the bottom
        ' concentration Cb and marches up the layer of height hLK in m horizontal slices, letting
        ' the concentration decay slice by slice and summing concentration times slice area. The
        ' result is (that sum − AK·S)·1000, which is zero when the water held in the layer equals
        ' the water-cut share S of the liquid area AK.
        Dim S As Double = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim oilDensity As Double = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim waterDensity As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim D As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        Dim beta As Double = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        ' Caps the inclination from above at a fixed bound before it reaches Math.Cos in the decay
        ' step.
        If Math.Abs(beta) > 1.5664330036649106 Then beta = 1.5664330036649106
        Dim m As Integer
        Dim dzdh, A As Double
        ' The slice count is round(2·hLK/dmax), capped at 20; for example, hLK = 0.01 and dmax =
        ' 0.002 give m = 10 and dh = 0.001. m is at least 1, and dh finite, only when 2·hLK/dmax
        ' exceeds 0.5, because Math.Round sends 0.5 to 0.
        m = CInt(Math.Min(Math.Round(2 * hLK / dmax), 20))
        Dim dh As Double = hLK / m

        Dim r, CE, Ao, k As Double
        r = 0.255
        ' The hydraulic diameter is capped at D before forming k, the mixing coefficient that
        ' divides the settling term in the decay step.
        HD = Math.Min(HD, D)
        k = r * UfricK * HD / 2
        CE = Cb
        ' D·sqrt(1 − (1 − 2y/D)^2) is the chord width of the pipe at height y above the bottom, so
        ' dzdh is the area of one slice; the first slice is taken at its mid-height dh/2 with the
        ' bottom concentration Cb.
        dzdh = D * Math.Sqrt(1 - Math.Pow(1 - 2 * (dh / 2) / D, 2)) * dh
        Ao = CE * dzdh
        ' Each further slice multiplies the concentration by (1 − dh/k·Us·cosβ·(1 − CE)), so it
        ' drops faster for fast settling and slow mixing, and stays fixed when CE is 1. Example:
        ' dh/k·Us·cosβ = 0.1 and CE = 0.5 give CE = 0.5·(1 − 0.05) = 0.475.
        For h As Double = 2 * dh To hLK Step dh
            dzdh = D * Math.Sqrt(1 - Math.Pow(1 - 2 * (h - dh / 2) / D, 2)) * dh
            CE *= (1 - dh / k * Us * Math.Cos(beta) * (1 - CE))
            Ao += CE * dzdh
        Next
        ' AK·S is the water area the layer would hold at the inlet water cut; after scaling by
        ' 1000, a residual of 1 stands for an area mismatch of 0.001 in the units of AK.
        A = (Ao - AK * S) * 1000
        Return A
    End Function

    'OK
    Public Function calcMeanEnergyDis() As Double

        ' Mean energy dissipation rate per unit mass in the oil, chosen by flow pattern: wall
        ' shear stress times liquid velocity times wetted perimeter, divided by the liquid area,
        ' by the oil fraction 1 − S and by the oil density. epsK stays 0 when the pattern matches
        ' no branch.
        Dim S As Double = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim oilDensity As Double = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim D As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        Dim epsK As Double
        Dim flowpattern As String = Me.getFlowPattern()
        ' Example for the stratified branch: SW = 0.1, tauWK = 2, VLK = 1, ALK = 0.002, S = 0.2
        ' and an oil density of 800 give 0.1·2·1/0.002/0.8/800 ≈ 0.156.
        If flowpattern.Equals(NameList.FLOW_PATTERN_STRATIFIED_SMOOTH) Or flowpattern.Equals(NameList.FLOW_PATTERN_STRATIFIED_WAVY) Then
            Dim SW As Double = Me.getParameter(NameList.LIQUID_WETTED_PERIMETER).getDoubleValue
            Dim ALK As Double = Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue * (Math.PI * Math.Pow(D, 2) / 4)
            Dim tauWK As Double = Me.getParameter(NameList.WSS_IN_LIQUID_LAYER).getDoubleValue
            Dim VLK As Double = Me.getParameter(NameList.LIQUID_LAYER_VELOCITY).getDoubleValue
            epsK = 1 / oilDensity * (SW * tauWK * VLK / ALK / (1 - S))
        ElseIf flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
            Dim Sw As Double = Me.getParameter(NameList.LIQUID_WETTED_PERIMETER).getDoubleValue
            Dim ALfK As Double = Me.getParameter(NameList.LIQUID_FILM_HOLDUP).getDoubleValue * (Math.PI * Math.Pow(D, 2) / 4)
            Dim tauWfK As Double = Me.getParameter(NameList.WSS_IN_LIQUID_FILM).getDoubleValue
            Dim VfK As Double = Me.getParameter(NameList.LIQUID_FILM_VELOCITY).getDoubleValue
            Dim ALSK As Double = Me.getParameter(NameList.LIQUID_SLUG_HOLDUP).getDoubleValue
            Dim VSK As Double = Me.getParameter(NameList.LIQUID_SLUG_VELOCITY).getDoubleValue
            Dim tauWSK As Double = Me.getParameter(NameList.WSS_IN_SLUG_CYLINDER).getDoubleValue
            Dim LSK As Double = Me.getParameter(NameList.RELATIVE_SLUG_LENGTH).getDoubleValue
            epsK = 1 / oilDensity * (4 / D * tauWSK * VSK / (ALSK * (1 - S)) * LSK + Sw * Math.Abs(tauWfK) * Math.Abs(VfK) / ALfK / (1 - S) * (1 - LSK))
        ElseIf flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR) Or flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR_MIST) Then
            Dim Swf As Double = Me.getParameter(NameList.LIQUID_WETTED_PERIMETER).getDoubleValue
            Dim HoldupLK As Double = Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue
            ' The annular branch uses the oil-water mixture velocity from the sub-model, and Van
            ' removes the entrained share VLK·FE/(VcK + VLK·FE) from the holdup before forming the
            ' film area.
            Dim VLK As Double = mWaterOilModel.getMixtureVelocity()
            Dim VcK As Double = Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
            Dim FE As Double = Me.getParameter(NameList.ENTRAINMENT_FRACTION).getDoubleValue
            Dim Van As Double = Math.PI * Math.Pow(D, 2) / 4 * (HoldupLK - VLK * FE / (VcK + VLK * FE))
            Dim tauWlK As Double = Me.getParameter(NameList.WSS_IN_LIQUID_LAYER).getDoubleValue
            Dim VLayerK As Double = Me.getParameter(NameList.LIQUID_LAYER_VELOCITY).getDoubleValue
            epsK = 1 / oilDensity * (Swf * tauWlK * VLayerK / Van / (1 - S))
        ElseIf flowpattern.Equals(NameList.FLOW_PATTERN_DISPERSED_BUBBLE) Or flowpattern.Equals(NameList.FLOW_PATTERN_BUBBLE) Then
            Dim HoldupLK As Double = Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue
            Dim tauWL As Double = Me.getParameter(NameList.WSS_IN_LIQUID_LAYER).getDoubleValue
            Dim VLK As Double = Me.getParameter(NameList.LIQUID_LAYER_VELOCITY).getDoubleValue
            epsK = 1 / oilDensity * (4 / D * tauWL * VLK / (HoldupLK * (1 - S)))
        End If
        Return epsK

    End Function

    'OK
    Public Function calcMaxDropSize3P() As Double

        ' Returns the largest stable water droplet size. DROPLET_CALCULATION_TYPE 0 uses a single
        ' inertial form without DROPLET_FACTOR. Type 1 starts from the inertial form with
        ' DROPLET_FACTOR, then compares it with the viscous length dmv: a ratio between 1.3 and 13
        ' selects the 48-coefficient form, a ratio at or below 1.3 the viscous form with exponent
        ' 1/3, and a ratio of 13 or more keeps the 72-coefficient form. Any other choice leaves dm
        ' at 0. The result is enlarged by 1 + 5.4·S, which is 1.54 times at S = 0.1.
        Dim eps As Double = Me.calcMeanEnergyDis()
        Dim S As Double = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim sigma As Double = Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim oilDensity As Double = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim waterDensity As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim oilVisco As Double = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
        Dim watVisco As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue

        Dim dm, df As Double
        Dim Co As Double = Me.getParameter(NameList.DROPLET_FACTOR).getDoubleValue
        Dim choice As Integer = Me.getParameter(NameList.DROPLET_CALCULATION_TYPE).getIntegerValue
        Select Case choice
            Case 0
                dm = 0.725 * Math.Pow(sigma / oilDensity, 0.6) * Math.Pow(eps, -0.4)
            Case 1
                Dim dmv As Double = Math.Pow(Math.Pow(oilVisco / oilDensity, 3) / eps, 0.25)
                dm = Math.Pow(72 / (Math.Pow(Math.PI, 2) * (3 * waterDensity / oilDensity + 2)), 0.6) * Math.Pow(sigma / oilDensity, 0.6) * Math.Pow(eps, -0.4) * Co  'use4/3 ref.21 1985&2005 newest 3P model,   Co*6^0.6=1.407=1.45/1.059(Yeung2005)
                ' The ratio test uses the value just computed, so dmv alone decides which of the
                ' three forms is kept.
                If dm / dmv > 1.3 And dm / dmv < 13 Then
                    dm = Math.Pow(48 / (Math.Pow(Math.PI, 2) * (3 * waterDensity / oilDensity + 2)), 0.6) * Math.Pow(sigma / oilDensity, 0.6) * Math.Pow(eps, -0.4) * Co
                ElseIf dm / dmv <= 1.3 Then
                    dm = Math.Pow(48 * oilVisco / (Math.Pow(Math.PI, 2) * oilDensity * (3 * waterDensity / oilDensity + 2)), 1 / 3) * Math.Pow(sigma / oilDensity, 1 / 3) * Math.Pow(eps, -1 / 3) * Co
                End If
        End Select
        df = dm * (1 + 5.4 * S)
        Return df

    End Function


    'OK
    Public Function calcFrictionVel() As Double
        ' Friction velocity sqrt(tau/oilDensity) of the oil. For intermittent and slug flow, the
        ' slug-body and film values are averaged with weights LSK and 1 − LSK, taking the film
        ' shear as an absolute value. Example: tau = 3.2 and an oil density of 800 give
        ' sqrt(0.004) ≈ 0.063. calcPhaseWetting uses this version for the critical droplet sizes.
        Dim oilDensity As Double = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim UfricK As Double
        Dim flowpattern As String = Me.getFlowPattern
        If flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
            Dim tauWfK As Double = Me.getParameter(NameList.WSS_IN_LIQUID_FILM).getDoubleValue
            Dim tauWSK As Double = Me.getParameter(NameList.WSS_IN_SLUG_CYLINDER).getDoubleValue
            Dim LSK As Double = Me.getParameter(NameList.RELATIVE_SLUG_LENGTH).getDoubleValue
            UfricK = Math.Sqrt(tauWSK / oilDensity) * LSK + Math.Sqrt(Math.Abs(tauWfK) / oilDensity) * (1 - LSK)
        Else
            Dim tauWLK As Double = Me.getParameter(NameList.WSS_IN_LIQUID_LAYER).getDoubleValue
            UfricK = Math.Sqrt(tauWLK / oilDensity)
        End If
        Return UfricK
    End Function

    'OK
    ' UfricK for potential subroutine
    Public Function calcFrictionVelK() As Double
        ' Differs from calcFrictionVel in the stratified and annular patterns, where the wall and
        ' interfacial friction velocities are averaged by their perimeters. For example, SwL =
        ' 0.2, SiL = 0.05, a wall value of 0.06 and an interface value of 0.02 give (0.012 +
        ' 0.001)/0.25 = 0.052. getFunctionValue uses this version for the water distribution.
        Dim oilDensity As Double = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim UfricK As Double
        Dim flowpattern As String = Me.getFlowPattern
        If flowpattern.Equals(NameList.FLOW_PATTERN_STRATIFIED_SMOOTH) Or flowpattern.Equals(NameList.FLOW_PATTERN_STRATIFIED_WAVY) Or flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR) Or flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR_MIST) Then
            Dim SwL As Double = Me.getParameter(NameList.LIQUID_WETTED_PERIMETER).getDoubleValue
            Dim SiL As Double = Me.getParameter(NameList.INTERFACIAL_PERIMETER).getDoubleValue
            Dim tauWLK As Double = Me.getParameter(NameList.WSS_IN_LIQUID_LAYER).getDoubleValue
            Dim tauiK As Double = Me.getParameter(NameList.INTERFACIAL_SHEAR_STRESS).getDoubleValue
            UfricK = (Math.Sqrt(tauWLK / oilDensity) * SwL + Math.Sqrt(tauiK / oilDensity) * SiL) / (SwL + SiL)
        ElseIf flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
            Dim tauWfK As Double = Me.getParameter(NameList.WSS_IN_LIQUID_FILM).getDoubleValue
            Dim tauWSK As Double = Me.getParameter(NameList.WSS_IN_SLUG_CYLINDER).getDoubleValue
            Dim LSK As Double = Me.getParameter(NameList.RELATIVE_SLUG_LENGTH).getDoubleValue
            UfricK = Math.Sqrt(tauWSK / oilDensity) * LSK + Math.Sqrt(Math.Abs(tauWfK) / oilDensity) * (1 - LSK)
        Else
            Dim tauWLK As Double = Me.getParameter(NameList.WSS_IN_LIQUID_LAYER).getDoubleValue
            UfricK = Math.Sqrt(tauWLK / oilDensity)
        End If
        Return UfricK
    End Function

    'OK
    Public Function calcWaterConc(ByVal keyword As String, ByVal SlugFreq As Double) As Double
        ' Returns the water volume concentration at the pipe bottom. With keyword "Transient" in
        ' intermittent or slug flow, it marches a one-class droplet concentration profile through
        ' five slug periods and returns the largest value reached at the wall node. In every other
        ' case it searches for the bottom concentration between 0.9·S and 1 at which
        ' getFunctionValue("Water Concentration") is zero.
        Dim nz, m As Integer
        Dim Cb As Double
        Dim S As Double = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim flowpattern As String = Me.getFlowPattern
        If keyword = "Transient" And (flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG)) Then
            Dim beta As Double = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180
            If Math.Abs(beta) > 1.5664330036649106 Then beta = 1.5664330036649106
            Dim D As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
            Dim AL As Double = Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue * (Math.PI * Math.Pow(D, 2) / 4)
            Dim hL As Double
            Dim dhsb As Double
            ' The "Stratified Liquid Layer Thickness" equation in getFunctionValue finds x where
            ' (acos x − x·sqrt(1 − x²))/π equals the given holdup; x = 1 − 2h/D then gives the
            ' layer height h. Example: a holdup of 0.5 gives x = 0 and h = D/2.
            Dim stratSolver As Solver = New Solver(Me)
            Dim holduplist(0) As Double
            holduplist(0) = Me.getParameter(NameList.LIQUID_FILM_HOLDUP).getDoubleValue
            stratSolver.lowbound = 0.99995
            stratSolver.upbound = -0.995
            Dim ALw As Double = stratSolver.getSingleSolution(holduplist, "Stratified Liquid Layer Thickness")
            hL = (1 - ALw) / 2 * D
            ' Hydraulic diameter of the film layer, capped at D.
            dhsb = Me.mGasWaterModel.getDhlStratified(ALw) 'stratified liquid slug hydraulic diamter
            dhsb = Math.Min(dhsb, D)

            holduplist = New Double(0) {}
            holduplist(0) = Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue
            stratSolver.lowbound = 0.99995
            stratSolver.upbound = -0.995
            ' The same geometry solve for the total liquid holdup gives the layer height used as
            ' the depth of the concentration grid.
            Dim ALwave As Double = stratSolver.getSingleSolution(holduplist, "Stratified Liquid Layer Thickness")
            Dim hLwave As Double = (1 - ALwave) / 2 * D ' wave height
            Dim oilDensity As Double = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
            Dim oilVisco As Double = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
            Dim watDensity As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
            Dim watervisco As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
            Dim sig As Double = Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
            Dim r As Double = 0.255
            Dim ed As Double
            ' Two mixing coefficients of the form r·length/2·sqrt(tau/oilDensity): the slug-body
            ' one uses D and the slug shear, and the film one uses the film hydraulic diameter and
            ' the film shear. The time loop switches between them.
            Dim UfBotKwave As Double = r * D / 2 * (Me.getParameter(NameList.WSS_IN_SLUG_CYLINDER).getDoubleValue / oilDensity) ^ 0.5
            Dim UfSwall As Double = 0.255 * dhsb / 2 * (Me.getParameter(NameList.WSS_IN_LIQUID_FILM).getDoubleValue / oilDensity) ^ 0.5
            Dim dmaxK As Double = calcMaxDropSize3P()
            Dim ndm As Double = 3.5
            Dim ndm1 As Double = 1.75 ^ ndm
            ' dm is the median of a size distribution with exponent 3.5: (ln 0.5 /
            ' −1.75^3.5)^(1/3.5) ≈ (0.693/7.09)^0.286 ≈ 0.51, so dm is about half of dmaxK.
            Dim dm As Double = dmaxK * (Math.Log(0.5) / -ndm1) ^ (1 / ndm)
            Const g As Double = GRAVACCELERATION
            ' X1 and X2 are the dimensionless groups calcSettlingVel takes; the settling velocity
            ' is then scaled by cos(beta), so only its cross-sectional component drives the
            ' profile.
            Dim X1 As Double = g * dm ^ 2 * Math.Abs(watDensity - oilDensity) / sig
            Dim X2 As Double = g * oilVisco ^ 4 * Math.Abs(watDensity - oilDensity) / (oilDensity ^ 2 * sig ^ 3)
            Dim wSBotKwave As Double = Me.mWaterOilModel.calcSettlingVel(dm, oilDensity, oilVisco, watDensity, watervisco, X2, X1)
            wSBotKwave *= Math.Cos(beta)
            ' The diameter is first split into 30 cells. If a cell is larger than
            ' 2·UfSwall/wSBotKwave, m is raised so deltaZ falls just below that length, keeping
            ' wSBotKwave·deltaZ/UfSwall at or below 2. Example: D = 0.1 and 2·UfSwall/wSBotKwave =
            ' 0.002 give m = 51 and deltaZ ≈ 0.00196.
            m = 30
            Dim deltaZ As Double = D / m
            If deltaZ > 2 * UfSwall / wSBotKwave Then
                m = CInt(Math.Round(D / (2 * UfSwall / wSBotKwave)) + 1)
                deltaZ = D / m
            End If
            ' The slug frequency is divided by 60 and inverted to give the slug period DtTK;
            ' checkAdvancedInput rejects a zero frequency for the intermittent pattern.
            Dim VslugFreK As Double = Me.getParameter(NameList.SLUG_FREQUENCY).getDoubleValue / 60
            Dim DtTK As Double = 1 / VslugFreK
            Dim lsK As Double = Me.getParameter(NameList.RELATIVE_SLUG_LENGTH).getDoubleValue
            ' The time step is 0.9 of 1/(3·ed/deltaZ² + w/(2·deltaZ)), evaluated with the
            ' slug-body coefficient, and the run covers five slug periods.
            Dim DzK As Double = 0.9 * (3 * UfBotKwave / deltaZ ^ 2 + wSBotKwave / (2 * deltaZ)) ^ -1
            Dim ttotal As Double = 5 * DtTK
            ' nz cells span the liquid depth hLwave; the arrays hold nz + 2 nodes, with index 0
            ' the top symmetry node and index nz + 1 the wall node used for the result.
            nz = CInt(hLwave / deltaZ)
            Dim nt As Double = Math.Round(ttotal / DzK)
            Dim ClFk(nz + 1), FoSw0(nz + 1) As Double
            Dim ArealK(nz - 1) As Double
            Dim hSBotK As Double
            Dim i As Integer
            For i = 1 To nz Step 1
                ' Cell i's centre sits at fractional height 1 − (2(m − nz + i) − 1)/(2m) of the
                ' diameter, so i = 1 is the top cell of the layer and i = nz the bottom cell;
                ' ArealK is that height's chord width times deltaZ.
                ArealK(i - 1) = Math.Sqrt(1 - (1 - 2 * (1 - (2 * (m - nz + i) - 1) / (2 * m))) ^ 2) * D * deltaZ 'dA
            Next
            hSBotK = 0
            ' Every node starts at the water cut S.
            For i = 1 To nz + 2 Step 1
                FoSw0(i - 1) = S
            Next
            ' Arrays are reference types, so after this assignment ClFk and FoSw0 are the same
            ' array; Us0 and FoStart below are shared the same way.
            ClFk = FoSw0
            ' A single droplet class (NC = 1) of size dm, with unit initial weight and settling
            ' velocity wSBotKwave.
            Dim NC As Integer = 1
            Dim Us0(NC - 1) As Double
            Dim FoStart(0 To NC - 1) As Double
            For i = 1 To NC Step 1
                FoStart(i - 1) = 1
            Next
            Us0 = FoStart
            Dim Fo(nz + 1, NC - 1) As Double
            Dim Us(nz + 1, NC - 1) As Double
            Dim Ct(NC - 1) As Double
            Dim InCo(NC - 1) As Double
            For i = 1 To NC Step 1
                InCo(i - 1) = dm
            Next
            Dim V3(NC - 1) As Double
            For i = 1 To NC Step 1
                V3(i - 1) = InCo(i - 1) ^ 3
            Next
            Dim vst(NC - 1) As Double
            For i = 1 To NC Step 1
                vst(i - 1) = wSBotKwave
            Next
            Dim Av As Double
            Dim WC, WCw As Double
            Dim tclist As ArrayList
            Dim MiCo As Double
            ' Scales the initial profile by S·AL over its water volume, summed over the nz
            ' interior cells as concentration·(π/6)·dm³·cell area. The water held in the layer
            ' therefore starts equal to the water-cut share of the liquid area. The boundary nodes
            ' are scaled but not counted.
            If nt > 0 Then
                For ii As Integer = 1 To nz + 2 Step 1
                    For jj As Integer = 1 To NC Step 1
                        Av = Us0(jj - 1) * FoSw0(ii - 1)
                        Fo(ii - 1, jj - 1) = Av
                    Next
                Next
                WC = 0
                For ii As Integer = 1 To nz Step 1
                    WCw = 0
                    For jj As Integer = 1 To NC Step 1
                        WCw += Fo(ii, jj - 1) * V3(jj - 1) * Math.PI / 6
                    Next
                    WC += WCw * ArealK(ii - 1)
                Next
                Dim cbK1 As Double = S * AL / WC
                For ii As Integer = 1 To nz + 2 Step 1
                    For jj As Integer = 1 To NC Step 1
                        Fo(ii - 1, jj - 1) = Fo(ii - 1, jj - 1) * cbK1
                    Next
                Next
            End If
            Dim TTK As Double = 0
            Dim Maxnstep As Integer = 1
            tclist = New ArrayList()
            MiCo = 0
            ' Maxnstep is the number of the slug period containing TTK. In each period the first
            ' fraction 1 − lsK uses the film coefficient and the rest uses the slug-body one: with
            ' DtTK = 10 and lsK = 0.3, times in (0, 7] use UfSwall and times in (7, 10] use
            ' UfBotKwave. If nt is 0 the loop is skipped and 0 is returned.
            For n As Double = 1 To nt Step 1
                TTK += DzK
                If TTK > DtTK * Maxnstep Then
                    Maxnstep += 1
                End If
                If TTK > DtTK * (Maxnstep - 1) And TTK <= DtTK * (Maxnstep - 1 + (1 - lsK)) Then
                    ed = UfSwall
                Else
                    ed = UfBotKwave
                End If
                For ii As Integer = 1 To nz + 2 Step 1
                    ' Passing DzK as both time step and total time makes getNumDensityDistConc
                    ' take exactly one step per node. New values go to Us while Fo keeps the old
                    ' level, so every node in this sweep reads only old neighbours.
                    Ct = getNumDensityDistConc(ii, nz, deltaZ, ed, NC, Fo, vst, InCo, DzK, DzK)
                    Av = 0
                    For jj As Integer = 1 To NC Step 1
                        Av = Ct(jj - 1)
                        Us(ii - 1, jj - 1) = Av
                    Next
                Next
                WC = 0
                For ii As Integer = 1 To nz Step 1
                    WCw = 0
                    For jj As Integer = 1 To NC Step 1
                        WCw += Us(ii, jj - 1) * V3(jj - 1) * Math.PI / 6
                    Next
                    WC += WCw * ArealK(ii - 1)
                Next
                ' Renormalising after every step keeps the water volume in the layer at S·AL
                ' whatever the boundary terms did; Cb is the factor applied.
                Cb = S * AL / WC
                For ii As Integer = 1 To nz + 2 Step 1
                    For jj As Integer = 1 To NC Step 1
                        Us(ii - 1, jj - 1) = Us(ii - 1, jj - 1) * Cb
                    Next
                Next
                ' A node's volume fraction is its concentration times the droplet volume
                ' (π/6)·dm³.
                For ii As Integer = 1 To nz + 2 Step 1
                    WCw = 0
                    For jj As Integer = 1 To NC Step 1
                        WCw += Us(ii - 1, jj - 1) * V3(jj - 1) * Math.PI / 6
                    Next
                    ClFk(ii - 1) = WCw
                Next
                For ii As Integer = 1 To nz + 2 Step 1
                    Av = 0
                    For jj As Integer = 1 To NC Step 1
                        Av = Us(ii - 1, jj - 1)
                        Fo(ii - 1, jj - 1) = Av
                    Next
                Next
                ' tclist records time against the wall concentration, and MiCo keeps the largest
                ' wall concentration over all steps as the result.
                tclist.Add(New Point2D(TTK, ClFk(nz + 1)))
                MiCo = Math.Max(MiCo, ClFk(nz + 1))
            Next
            Return MiCo
        End If
        ' Steady branch: tolerance 0.0001 and a bracket from 0.9·S to 1 on the candidate bottom
        ' concentration.
        Dim sol As Solver = New Solver(Me)
        sol.tolerance = 0.0001
        sol.lowbound = S * 0.9
        sol.upbound = 1
        Return sol.getSingleSolution("Water Concentration")
    End Function

    'OK
    Public Function calcCritDropSizeGravity(ByVal dmax As Double, ByVal Ufric As Double, ByVal hLK As Double) As Double


        ' Critical droplet size from gravity against turbulent drag. A layer no thicker than
        ' 3·dmax returns dmax. Otherwise, bisection between 0.1 and 10 times a drag-coefficient-1
        ' estimate UsK finds d where d equals 0.75·oilDensity/(Δρ·g·cosβ)·Cd(Re)·(Cf·Ufric)². It
        ' stops once the half-width is 1e-6 or less and returns the last midpoint.
        Dim dcg As Double
        If hLK / dmax <= 3 Then
            dcg = dmax
        Else
            Dim g As Double = GRAVACCELERATION
            Dim oilDensity As Double = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
            Dim waterDensity As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
            Dim oilVisco As Double = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
            Dim watVisco As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
            Dim roughness As Double = Me.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue
            Dim beta As Double = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180
            If Math.Abs(beta) > 1.5664330036649106 Then beta = 1.5664330036649106
            Dim UsK As Double = 0.75 * oilDensity / Math.Abs(waterDensity - oilDensity) / g / Math.Cos(beta) * 1 * Ufric ^ 2
            Dim dK1 As Double = 0.1 * UsK
            Dim dK2 As Double = 10 * UsK
            Dim UsK1 As Double
            Dim UsK2 As Double

            ' The steady bottom concentration, itself a Solver root, sets the droplet spacing Dm =
            ' dmaxK·(0.74/U1cprime)^(1/3)/2, which is raised to at least dmax/2 + Ds; ReK is held
            ' at 60 or above before it enters the Cf fit.
            Dim U1cprime As Double = Me.calcWaterConc("None", Me.getParameter(NameList.SLUG_FREQUENCY).getDoubleValue)
            Dim nsd As Double = 3.5
            Dim tt As Double = 1.75 ^ nsd
            Dim dmaxK As Double = (Math.Log(0.5) / -tt) ^ (1 / nsd) * dmax
            Dim Dm As Double = dmaxK * (0.74 / U1cprime) ^ (1 / 3) / 2
            Dim Ds As Double = roughness * 0.978 / 2
            Dim ReK As Double = oilDensity * Ufric * hLK / oilVisco / 2
            If ReK < 60 Then ReK = 60
            If Dm < dmax / 2 + Ds Then Dm = dmax / 2 + Ds
            Dim ReW As Double = Dm * oilDensity * Ufric / oilVisco
            Dim Cf As Double
            ' Cf is linear in ReW up to 5; above 5 the log fit Cf1 is capped by Cf2. Example with
            ' ReK = 60: Cf2 = 1.18 − 43.74/60 ≈ 0.451.
            If ReW <= 5 Then
                Cf = (0.167 - 7.48 / ReK) * ReW / 5
            Else
                Dim Cf1 As Double = (0.39 - 13.38 / ReK) * Math.Log(ReW) + 14.05 / ReK - 0.46
                Dim Cf2 As Double = 1.18 - 43.74 / ReK
                If Cf1 < Cf2 Then
                    Cf = Cf1
                Else
                    Cf = Cf2
                End If
            End If

            Dim fUr As Double = Ufric * Cf
            ' The signs of the residual at the lower end dK1 and at the midpoint decide which half
            ' is kept: a sign change moves the upper end down, otherwise the lower end moves up to
            ' the midpoint.
            While Math.Abs((dK2 - dK1) / 2) > 0.000001
                UsK1 = dK1 - 0.75 * oilDensity / Math.Abs(waterDensity - oilDensity) / g / Math.Cos(beta) * Me.mWaterOilModel.calcDragCoefficient2(oilDensity * fUr * dK1 / oilVisco, oilVisco, watVisco) * fUr ^ 2
                dcg = (dK2 + dK1) / 2
                UsK2 = dcg - 0.75 * oilDensity / Math.Abs(waterDensity - oilDensity) / g / Math.Cos(beta) * Me.mWaterOilModel.calcDragCoefficient2(oilDensity * fUr * dcg / oilVisco, oilVisco, watVisco) * fUr ^ 2
                If UsK1 * UsK2 < 0 Then
                    dK2 = dcg
                Else
                    dK1 = dcg
                End If
            End While
        End If
        Return dcg

    End Function

    'OK
    Public Function calcCritDropSizeLift(ByVal dmax As Double, ByVal Ufric As Double) As Double

        ' Critical droplet size from lift. Bisection between 0.005·dmax and dmax works on lift
        ' minus weight minus the surface-tension term σ·sin²θ, with the lift taken at the
        ' boundary-layer velocity at height d/2. The result is capped at dmax. If dmax is so small
        ' that the first half-width is already 1e-6 or less, the loop never runs and cpK stays 0.
        Dim g As Double = GRAVACCELERATION
        Dim Sigma As Double = Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim oilDensity As Double = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim waterDensity As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim oilVisco As Double = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
        Dim watVisco As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        Dim beta As Double = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim thetaCritk As Double = Me.getParameter(NameList.CONTACT_ANGLE).getDoubleValue * Math.PI / 180
        If Math.Abs(beta) > 1.5664330036649106 Then beta = 1.5664330036649106
        Dim dK1 As Double = dmax
        Dim dK2 As Double = 0.005 * dK1
        Dim dK3 As Double = dK1
        If Math.Abs(beta) > 1.5664330036649106 Then beta = 1.5664330036649106
        Dim f1, f2, cpK As Double
        While Math.Abs((dK3 - dK2) / 2) > 0.000001
            f1 = dK2 * oilDensity * Me.mWaterOilModel.calcLiftCoefficient(oilDensity * Me.mWaterOilModel.calcBoundLayerVel(Ufric, oilDensity, oilVisco, dK2 / 2) * dK2 / oilVisco) * Me.mWaterOilModel.calcBoundLayerVel(Ufric, oilDensity, oilVisco, dK2 / 2) ^ 2 / 8 - dK2 ^ 2 * Math.Abs(waterDensity - oilDensity) * g * Math.Cos(beta) / 6 - Sigma * Math.Sin(thetaCritk) ^ 2
            cpK = (dK2 + dK3) / 2
            f2 = cpK * oilDensity * Me.mWaterOilModel.calcLiftCoefficient(oilDensity * Me.mWaterOilModel.calcBoundLayerVel(Ufric, oilDensity, oilVisco, cpK / 2) * cpK / oilVisco) * Me.mWaterOilModel.calcBoundLayerVel(Ufric, oilDensity, oilVisco, cpK / 2) ^ 2 / 8 - cpK ^ 2 * Math.Abs(waterDensity - oilDensity) * g * Math.Cos(beta) / 6 - Sigma * Math.Sin(thetaCritk) ^ 2

            If f1 * f2 < 0 Then
                dK3 = cpK
            Else
                dK2 = cpK
            End If
        End While
        Dim dcl As Double = Math.Min(dmax, cpK)

        Return dcl
    End Function

    'OK
    Public Sub calcPhaseWetting()
        ' Writes the wetting phase and mechanism. It first derives the liquid layer height hL and
        ' hydraulic diameter dhe. When the water cut is at or above the inversion point, it
        ' declares water-continuous flow. Otherwise it computes droplet sizes and tests the
        ' mechanisms in a fixed order where the first match wins, so moving a test changes
        ' results. Last, it sets the water layer thickness and bottom concentration from the
        ' outcome.
        Dim CbTrans As Double = Me.getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue
        Dim S As Double = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim D As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        Dim beta As Double = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180
        Dim thetaCps As Double = Me.getParameter(NameList.CONTACT_ANGLE).getDoubleValue * Math.PI / 180
        Dim oilDensity As Double = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim waterDensity As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim oilVisco As Double = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
        Dim watVisco As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        Dim sig As Double = Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue

        Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue("None", True, True, False, False)

        '******Calculation of water film thickness and hydraulic diameter
        Dim hL, dhe As Double
        Dim ALw As Double
        Dim flowpattern As String = Me.getFlowPattern()
        ' For intermittent or slug flow with beta below π/4, the film is treated as a stratified
        ' layer from the geometry solve. Steeper pipes use an annular film of thickness D(1 −
        ' Yw)/2 with Yw = sqrt(1 − holdup); a holdup of 0.19 gives Yw = 0.9 and hL = 0.05·D.
        If flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
            If beta < (Math.PI / 4) Then
                Dim stratSolver As Solver = New Solver(Me)
                Dim holduplist(0) As Double
                holduplist(0) = Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue
                stratSolver.lowbound = 0.99995
                stratSolver.upbound = -0.995
                ALw = stratSolver.getSingleSolution(holduplist, "Stratified Liquid Layer Thickness")
                hL = (1 - ALw) / 2 * D
                dhe = Me.mGasWaterModel.getDhlStratified(ALw)
            Else
                Dim Yw As Double = Math.Sqrt(1 - Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue)
                hL = D * (1 - Yw) / 2
                dhe = Me.mGasWaterModel.getDHFAnnularMist(Yw)
            End If
        Else
            ' Other patterns take the height and hydraulic diameter straight from the inputs.
            hL = Me.getParameter(NameList.RELATIVE_LIQUID_LAYER_HEIGHT).getDoubleValue * D
            dhe = Me.getParameter(NameList.HYDRAULIC_LIQUID_DIAMETER).getDoubleValue

        End If
        ' Capping dhe at D keeps the Reynolds and Froude numbers below from using a diameter
        ' larger than the pipe.
        dhe = Math.Min(dhe, D)

        Dim VLw As Double
        If (flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG)) Then
            ' In slug flow, the in-situ liquid velocity is the mixture superficial velocity
            ' divided by the holdup; 1 m/s over 0.5 gives 2 m/s.
            VLw = mMixtureVelocity / Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue
        Else
            VLw = Me.getParameter(NameList.LIQUID_LAYER_VELOCITY).getDoubleValue
        End If

        ' Droplet sizes are not computed for water-continuous flow, so they are reported as NaN.
        If S >= CbTrans Then
            Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_WATER_CONTINUOUS, True, True, False, False)
            Me.getParameter(NameList.MAXIMUM_DROPLET_SIZE).setValue(Double.NaN, True, True, False, False)
            Me.getParameter(NameList.CRITICAL_DROPLET_SIZE).setValue(Double.NaN, True, True, False, False)
            Me.getParameter(NameList.DEFORMATION_DROPLET_SIZE).setValue(Double.NaN, True, True, False, False)
            Me.getParameter(NameList.DEFORMATION_DROPLET_SIZE).setValue(Double.NaN, True, True, False, False)
            Me.getParameter(NameList.LIFT_DROPLET_SIZE).setValue(Double.NaN, True, True, False, False)
        Else
            ' dcK is narrowed to the deformation size unless |beta| reaches the bound tested
            ' below; the lift size is computed only for contact angles above 90°, otherwise it
            ' equals dmaxK.
            Dim dmaxK As Double = Me.calcMaxDropSize3P()
            Me.getParameter(NameList.MAXIMUM_DROPLET_SIZE).setValue(dmaxK, True, True, False, False)
            Dim UfricK As Double = Me.calcFrictionVel()
            Dim dcK As Double = Me.calcCritDropSizeGravity(dmaxK, UfricK, hL)
            Me.getParameter(NameList.CRITICAL_DROPLET_SIZE).setValue(dcK, True, True, False, False)
            Dim dDeformK As Double = mWaterOilModel.calcDdef(dmaxK, S, oilDensity, oilVisco, waterDensity, watVisco, sig, beta, D)
            Me.getParameter(NameList.DEFORMATION_DROPLET_SIZE).setValue(dDeformK, True, True, False, False)
            If Math.Abs(beta) < 1.4835298641951802 Then
                dcK = Math.Min(dcK, dDeformK)
            End If
            Dim dlK As Double
            If thetaCps > Math.PI / 2 Then
                dlK = Me.calcCritDropSizeLift(dmaxK, UfricK)
            Else
                dlK = dmaxK
            End If
            Me.getParameter(NameList.LIFT_DROPLET_SIZE).setValue(dlK, True, True, False, False)
            Dim CbmaxK As Double = Me.calcWaterConc("None", Me.getParameter(NameList.SLUG_FREQUENCY).getDoubleValue)
            ' ReaLK uses the mixture properties stored by calculating. For FrAc, oil 800, water
            ' 1000, dhe 0.05 and VLw 1 give sqrt(800/200/9.81/0.05) ≈ 2.86, which passes the first
            ' test.
            Dim ReaLK As Double = mMixtureDensity * VLw * dhe / mMixtureViscosity
            Dim FrAc As Double = Math.Sqrt(oilDensity / Math.Abs(waterDensity - oilDensity) / GRAVACCELERATION / dhe) * VLw
            ' The order of tests is: Froude below 1, laminar Reynolds, droplets large against D,
            ' layer thinner than three droplets, slug film thinner than three droplets, bottom
            ' concentration at the inversion point, then the droplet-size comparisons.
            If FrAc < 1 Then
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_WATER_ACCUMULATION, True, True, False, False)
            ElseIf ReaLK < 2100 Then
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_LAMINAR_FLOW, True, True, False, False)
            ElseIf dmaxK > 0.2 * Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue Then
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_SCALE, True, True, False, False)
            ElseIf hL <= 3 * dmaxK Then
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_FILM_THINNING, True, True, False, False)
            ElseIf (flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG)) And Me.getParameter(NameList.RELATIVE_LIQUID_FILM_HEIGHT).getDoubleValue * D <= 3 * dmaxK Then
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_FILM_THINNING, True, True, False, False)
            ElseIf CbmaxK >= CbTrans Then
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_BOTTOM_COALESCENCE, True, True, False, False)
            ElseIf thetaCps > Math.PI / 2 Then
                UfricK = Me.calcFrictionVel()
                If dcK > dlK Then
                    Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_OILWETTING, True, True, False, False)
                    Me.getParameter(NameList.WATER_CONCENTRATION_BOTTOM).setValue(CbmaxK, True, True, False, False)
                    If dlK < dmaxK And dcK <= dmaxK Then
                        Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_REENTRAINMENT, True, True, False, False)
                    Else
                        Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_ENTRAINMENT, True, True, False, False)
                    End If
                Else
                    Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                    Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_DEPOSITION, True, True, False, False)
                End If
            ElseIf dcK <= dmaxK Then
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_DEPOSITION, True, True, False, False)
            Else
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_OILWETTING, True, True, False, False)
                Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_ENTRAINMENT, True, True, False, False)
                Me.getParameter(NameList.WATER_CONCENTRATION_BOTTOM).setValue(CbmaxK, True, True, False, False)
            End If

        End If


        ' Water holdup is reported as the water cut in every case.
        Me.getParameter(NameList.WATER_HOLDUP).setValue(S, True, True, False, False)
        ' Water-continuous flow uses the whole layer height as the water layer.
        If Me.getParameter(NameList.WETTING_PHASE).getStringValue.Equals(NameList.PHASE_WETTING_WATERWETTING) And Me.getParameter(NameList.PHASE_WETTING_MECHANISM).getStringValue.Equals(NameList.PW_MECHANISM_WATER_CONTINUOUS) Then
            Me.getParameter(NameList.WATER_LAYER_THICKNESS).setValue(hL, True, True, False, False)
            Me.getParameter(NameList.WATER_CONCENTRATION_BOTTOM).setValue(1, True, True, False, False)
        ElseIf Me.getParameter(NameList.WETTING_PHASE).getStringValue.Equals(NameList.PHASE_WETTING_WATERWETTING) Then
            Dim hC As Double
            ' Below π/4, the water area is S times the area of a layer of height hL, and the
            ' geometry solve turns it back into a height hC; at steeper angles hC = hL·S. In slug
            ' flow hC is capped by the film height.
            If Math.Abs(beta) < Math.PI / 4 Then
                Dim ALwK1 As Double = mGasWaterModel.getALStratified(1 - 2 * hL / D) * S
                Dim ALwBK As Double = ALwK1 / (Math.PI * D ^ 2 / 4)
                Dim stratSolver As Solver = New Solver(Me)
                stratSolver.tolerance = 0.00005
                Dim holduplist(0) As Double
                holduplist(0) = ALwBK
                stratSolver.lowbound = -0.98
                stratSolver.upbound = 0.99995
                Dim ALlwall As Double = stratSolver.getSingleSolution(holduplist, "Stratified Liquid Layer Thickness")
                hC = (1 - ALlwall) * D / 2
                If (Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_INTERMITTENT Or Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_SLUG) Then
                    Dim hfmax As Double = Me.getParameter(NameList.RELATIVE_LIQUID_FILM_HEIGHT).getDoubleValue * D
                    hC = Math.Min(hfmax, hC)
                End If
                Me.getParameter(NameList.WATER_LAYER_THICKNESS).setValue(hC, True, True, False, False)
            Else
                hC = hL * S
                If (Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_INTERMITTENT Or Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_SLUG) Then
                    Dim hfmax As Double = Me.getParameter(NameList.RELATIVE_LIQUID_FILM_HEIGHT).getDoubleValue * D
                    hC = Math.Min(hfmax, hC)
                End If
                Me.getParameter(NameList.WATER_LAYER_THICKNESS).setValue(hC, True, True, False, False)
            End If
            Me.getParameter(NameList.WATER_CONCENTRATION_BOTTOM).setValue(1, True, True, False, False)

        Else
            ' Oil-wet results have no water layer, so the thickness is NaN.
            Me.getParameter(NameList.WATER_LAYER_THICKNESS).setValue(Double.NaN, True, True, False, False)
        End If
    End Sub

    Public Overrides Sub calculating()
        ' The order is fixed: validation, base calculation, oil-water sub-model, mixture
        ' properties into fields, gas-water sub-model that reads those fields, then
        ' calcPhaseWetting, which needs both sub-models.
        MyBase.checkOilWaterDensity()
        Me.checkAdvancedInput()
        MyBase.calculating()
        Trace.WriteLine("Calculation of water wetting in gas-oil-water flow started.", TraceEventType.Information.ToString())
        Me.configureWaterOilModel()

        Dim oilVisco As Double = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
        Dim watVisco As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        Dim S As Double = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim cbTrans As Double = Me.getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue
        Me.mMixtureDensity = Me.mWaterOilModel.getMixtureDensity

        ' At or below the inversion point, calcMixViscosity gets S and the oil viscosity; above
        ' it, it gets 1 − S and the water viscosity. For example, S = 0.3 with an inversion point
        ' of 0.4 takes the first call.
        If S <= cbTrans Then
            Me.mMixtureViscosity = Me.mWaterOilModel.calcMixViscosity(S, oilVisco)
        Else
            Me.mMixtureViscosity = Me.mWaterOilModel.calcMixViscosity(1 - S, watVisco)
        End If

        Me.mMixtureVelocity = Me.mWaterOilModel.getMixtureVelocity


        Me.configureGasWaterModel()
        Me.calcPhaseWetting()

        ' The same completion message is traced once as Stop and once as Information.
        Dim infoStart As String = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, MyBase.DisplayName)
        Trace.WriteLine(infoStart, TraceEventType.Stop.ToString())
        Trace.WriteLine(infoStart, TraceEventType.Information.ToString())
    End Sub

    Private Sub checkAdvancedInput()
        ' Rejects exact zeros in the inputs each pattern relies on later; negative values pass.
        ' The pattern is compared through getStringValue here, while getFlowPattern maps the
        ' integer value of the same parameter.
        If Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_STRATIFIED_SMOOTH Or Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_STRATIFIED_WAVY Then

            If Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.LIQUID_HOLDUP + " should not be 0")
            If Me.getParameter(NameList.LIQUID_LAYER_VELOCITY).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.LIQUID_LAYER_VELOCITY + " should not be 0")
            If Me.getParameter(NameList.WSS_IN_LIQUID_LAYER).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.WSS_IN_LIQUID_LAYER + " should not be 0")
            If Me.getParameter(NameList.RELATIVE_LIQUID_LAYER_HEIGHT).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.RELATIVE_LIQUID_LAYER_HEIGHT + " should not be 0")
            If Me.getParameter(NameList.LIQUID_WETTED_PERIMETER).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.LIQUID_WETTED_PERIMETER + " should not be 0")
            If Me.getParameter(NameList.HYDRAULIC_LIQUID_DIAMETER).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.HYDRAULIC_LIQUID_DIAMETER + " should not be 0")
            If Me.getParameter(NameList.INTERFACIAL_SHEAR_STRESS).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.INTERFACIAL_SHEAR_STRESS + " should not be 0")
            If Me.getParameter(NameList.INTERFACIAL_PERIMETER).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.INTERFACIAL_PERIMETER + " should not be 0")
        ElseIf Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_INTERMITTENT Then
            If Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.LIQUID_HOLDUP + " should not be 0")
            If Me.getParameter(NameList.LIQUID_FILM_HOLDUP).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.LIQUID_FILM_HOLDUP + " should not be 0")
            If Me.getParameter(NameList.WSS_IN_LIQUID_FILM).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.WSS_IN_LIQUID_FILM + " should not be 0")
            If Me.getParameter(NameList.RELATIVE_LIQUID_FILM_HEIGHT).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.RELATIVE_LIQUID_FILM_HEIGHT + " should not be 0")
            If Me.getParameter(NameList.LIQUID_SLUG_HOLDUP).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.LIQUID_SLUG_HOLDUP + " should not be 0")
            If Me.getParameter(NameList.LIQUID_SLUG_VELOCITY).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.LIQUID_SLUG_VELOCITY + " should not be 0")
            If Me.getParameter(NameList.WSS_IN_SLUG_CYLINDER).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.WSS_IN_SLUG_CYLINDER + " should not be 0")
            If Me.getParameter(NameList.RELATIVE_SLUG_LENGTH).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.RELATIVE_SLUG_LENGTH + " should not be 0")
            If Me.getParameter(NameList.SLUG_FREQUENCY).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.SLUG_FREQUENCY + " should not be 0")
        ElseIf Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_ANNULAR_MIST Then
            If Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.LIQUID_HOLDUP + " should not be 0")
            If Me.getParameter(NameList.LIQUID_LAYER_VELOCITY).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.LIQUID_LAYER_VELOCITY + " should not be 0")
            If Me.getParameter(NameList.WSS_IN_LIQUID_LAYER).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.WSS_IN_LIQUID_LAYER + " should not be 0")
            If Me.getParameter(NameList.RELATIVE_LIQUID_LAYER_HEIGHT).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.RELATIVE_LIQUID_LAYER_HEIGHT + " should not be 0")
            If Me.getParameter(NameList.LIQUID_WETTED_PERIMETER).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.LIQUID_WETTED_PERIMETER + " should not be 0")
            If Me.getParameter(NameList.HYDRAULIC_LIQUID_DIAMETER).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.HYDRAULIC_LIQUID_DIAMETER + " should not be 0")
            If Me.getParameter(NameList.INTERFACIAL_SHEAR_STRESS).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.INTERFACIAL_SHEAR_STRESS + " should not be 0")
            If Me.getParameter(NameList.INTERFACIAL_PERIMETER).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.INTERFACIAL_PERIMETER + " should not be 0")
            If Me.getParameter(NameList.ENTRAINMENT_FACTOR).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.ENTRAINMENT_FACTOR + " should not be 0")
        ElseIf Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_DISPERSED_BUBBLE Or Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_BUBBLE Then
            If Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.LIQUID_HOLDUP + " should not be 0")
            If Me.getParameter(NameList.LIQUID_LAYER_VELOCITY).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.LIQUID_LAYER_VELOCITY + " should not be 0")
            If Me.getParameter(NameList.WSS_IN_LIQUID_LAYER).getDoubleValue = 0 Then Throw New System.Exception("Value of parameter " + NameList.WSS_IN_LIQUID_LAYER + " should not be 0")
        End If


    End Sub

    Public Overrides Function getFlowPattern() As String
        Dim fp As String
        ' Maps the integers 0 to 5 to six pattern names; any other value returns Nothing.
        Select Case Me.getParameter(NameList.FLOW_PATTERN).getIntegerValue
            Case 0
                fp = NameList.FLOW_PATTERN_STRATIFIED_SMOOTH
            Case 1
                fp = NameList.FLOW_PATTERN_STRATIFIED_WAVY
            Case 2
                fp = NameList.FLOW_PATTERN_INTERMITTENT
            Case 3
                fp = NameList.FLOW_PATTERN_ANNULAR_MIST

            Case 4
                fp = NameList.FLOW_PATTERN_DISPERSED_BUBBLE
            Case 5
                fp = NameList.FLOW_PATTERN_BUBBLE

        End Select
        Return fp
    End Function

    ' OK
    Public Function getNumDensityDistConc(ByVal l As Integer, ByVal ny As Integer, ByVal Dy As Double, ByVal ed As Double, ByVal nclass As Integer, ByVal Fo(,) As Double, ByVal Usarray() As Double, ByVal darray() As Double, ByVal Dtmax As Double, ByVal ttotal As Double) As Double()

        ' One explicit advection-diffusion update for node l (1-based) and each droplet class: new
        ' = C + Dt·(ed·(up − 2C + down)/Dy² + Us·(up − down)/(2·Dy)), with up = Fo(l−2) and down =
        ' Fo(l), so settling carries concentration toward higher indices. It repeats
        ' round(ttotal/Dtmax) times but updates only its own node, keeping neighbours at their Fo
        ' values. l = 1 is the top symmetry node, l = 2 and l = ny + 1 use boundary-adjusted
        ' coefficients, and l = ny + 2 is the wall with the factor ed/(ed − Dy/2·Us).
        Dim d As Double = Me.getParamValue(NameList.SECTION_DIAMETER)
        Dim j As Integer
        Dim Concen(nclass - 1), Conc2 As Double
        Dim n As Integer
        Dim nt As Double
        For j = 1 To nclass Step 1
            Concen(j - 1) = Fo(l - 1, j - 1)
        Next
        nt = Math.Round(ttotal / Dtmax)
        For n = 1 To nt Step 1
            For j = 1 To nclass Step 1
                If l > 2 And l < ny + 1 Then
                    Conc2 = (1 / Dtmax - 2 * ed / Math.Pow(Dy, 2)) * Concen(j - 1) + (ed / Math.Pow(Dy, 2) + Usarray(j - 1) / (2 * Dy)) * Fo(l - 2, j - 1) + (ed / Math.Pow(Dy, 2) - Usarray(j - 1) / (2 * Dy)) * Fo(l, j - 1) 'CLn-For interior points(OK)
                ElseIf l = ny + 1 Then
                    Conc2 = (1 / Dtmax - 3 * ed / Math.Pow(Dy, 2) + Usarray(j - 1) / (2 * Dy)) * Concen(j - 1) + (ed / Math.Pow(Dy, 2) + Usarray(j - 1) / (2 * Dy)) * Fo(l - 2, j - 1) + (2 * ed / Math.Pow(Dy, 2) - Usarray(j - 1) / Dy) * Fo(l, j - 1)
                ElseIf l = ny + 2 Then
                    Conc2 = ed / (ed - Dy / 2 * Usarray(j - 1)) * ((1 / Dtmax - 3 * ed / Math.Pow(Dy, 2) + Usarray(j - 1) / (2 * Dy)) * Fo(l - 2, j - 1) + (2 * ed / Math.Pow(Dy, 2) - Usarray(j - 1) / Dy) * Concen(j - 1) + (ed / Math.Pow(Dy, 2) + Usarray(j - 1) / (2 * Dy)) * Fo(l - 3, j - 1)) 'CNz+1-at the wall
                ElseIf l = 2 Then
                    Conc2 = (1 / Dtmax - 3 * ed / Math.Pow(Dy, 2) - Usarray(j - 1) / (2 * Dy)) * Concen(j - 1) + (2 * ed / Math.Pow(Dy, 2) + Usarray(j - 1) / Dy) * Fo(l - 2, j - 1) + (ed / Math.Pow(Dy, 2) - Usarray(j - 1) / (2 * Dy)) * Fo(l, j - 1)
                Else
                    Conc2 = ed / (ed + Dy / 2 * Usarray(j - 1)) * ((1 / Dtmax - 3 * ed / Math.Pow(Dy, 2) - Usarray(j - 1) / (2 * Dy)) * Fo(l, j - 1) + (ed / Math.Pow(Dy, 2) - Usarray(j - 1) / (2 * Dy)) * Fo(l + 1, j - 1) + (2 * ed / Math.Pow(Dy, 2) + Usarray(j - 1) / Dy) * Concen(j - 1)) 'CL1-at the symmetry
                End If
                ' Conc2 holds the right-hand side divided by Dtmax, so multiplying back gives the
                ' new concentration.
                Concen(j - 1) = Conc2 * Dtmax
            Next
        Next
        Return Concen
    End Function

    ''' <summary>
    ''' Solvable callback. "Stratified Liquid Layer Thickness" returns (acos x − x·sqrt(1 − x²))/π −
    ''' p(0), which falls from 1 − p(0) at x = −1 to −p(0) at x = 1, so a root exists for any holdup
    ''' between 0 and 1. "Water Concentration" takes result as the candidate bottom concentration
    ''' and returns the calcWaterDistribution residual. Any other name returns 0.
    ''' </summary>
    Public Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double Implements Solvable.getFunctionValue


        Dim outVoldK As Double
        If inputName = "Stratified Liquid Layer Thickness" Then ' for stratified liquid layer thickness
            Dim newres As Double = result
            Dim HoldupLK As Double = p(0)
            outVoldK = (Math.Acos(newres) - newres * Math.Sqrt(1 - newres ^ 2)) / Math.PI - HoldupLK
        ElseIf inputName = "Water Concentration" Then
            Dim flowpattern As String = Me.getFlowPattern
            Dim beta As Double = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180
            Dim CbK As Double
            Dim D As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
            Dim epsK As Double = calcMeanEnergyDis()
            Dim UfricK As Double = calcFrictionVelK()
            Dim AL As Double
            ' The annular liquid area excludes the entrained share, as in calcMeanEnergyDis.
            If flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR_MIST) Or flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR) Then
                Dim VLK As Double = mWaterOilModel.getMixtureVelocity()
                Dim VcK As Double = Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
                Dim FE As Double = Me.getParameter(NameList.ENTRAINMENT_FRACTION).getDoubleValue
                AL = Math.PI * Math.Pow(D, 2) / 4 * (Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue - VLK * FE / (VcK + VLK * FE))
            Else
                AL = Me.getParameter(NameList.LIQUID_HOLDUP).getDoubleValue * (Math.PI * Math.Pow(D, 2) / 4)
            End If

            Dim hL, dhsb As Double
            ' Slug flow, and annular flow at |beta| ≥ π/4, get the layer height and hydraulic
            ' diameter from the geometry solve on the liquid holdup; other cases use the inputs.
            ' This starts a second Solver inside the current one, and it calls back into the other
            ' branch of this method.
            If flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Or ((flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR) Or flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR_MIST)) And Math.Abs(beta) >= Math.PI / 4) Then
                Dim stratSolver As Solver = New Solver(Me)
                Dim ALw As Double
                Dim holduplist(0) As Double
                holduplist(0) = AL / (Math.PI * Math.Pow(D, 2) / 4)
                stratSolver.lowbound = 0.99995
                stratSolver.upbound = -0.995
                ALw = stratSolver.getSingleSolution(holduplist, "Stratified Liquid Layer Thickness")
                hL = (1 - ALw) / 2 * D
                dhsb = Me.mGasWaterModel.getDhlStratified(ALw) 'stratified liquid slug hydraulic diamter
            Else
                hL = Me.getParameter(NameList.RELATIVE_LIQUID_LAYER_HEIGHT).getDoubleValue * D 'input
                dhsb = Me.getParameter(NameList.HYDRAULIC_LIQUID_DIAMETER).getDoubleValue 'input
            End If
            Dim S As Double = Me.getParameter(NameList.WATER_CUT).getDoubleValue
            Dim CfTG As Double = Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue 'sigma Oswatinterfacial tension
            Dim oilDensity As Double = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
            Dim waterDensity As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
            Dim oilVisco As Double = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
            Dim watVisco As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
            Dim dmaxK As Double = Me.calcMaxDropSize3P()
            Dim ndm As Double = 3.5
            Dim ntt As Double = 1.75 ^ ndm
            ' The median size is about 0.51·dmaxK, the same relation as in calcWaterConc; the
            ' settling velocity here is not scaled by cos(beta), because calcWaterDistribution
            ' applies it.
            Dim dm As Double = dmaxK * (Math.Log(0.5) / -ntt) ^ (1 / ndm)
            Dim g As Double = GRAVACCELERATION
            Dim X2 As Double = g * Math.Pow(oilVisco, 4) * Math.Abs(waterDensity - oilDensity) / (Math.Pow(oilDensity, 2) * Math.Pow(CfTG, 3))
            Dim X1 As Double = g * Math.Pow(dm, 2) * Math.Abs(waterDensity - oilDensity) / CfTG
            Dim wst As Double = Me.mWaterOilModel.calcSettlingVel(dm, oilDensity, oilVisco, waterDensity, watVisco, X2, X1)

            CbK = result
            outVoldK = Me.calcWaterDistribution(wst, dmaxK, UfricK, hL, dhsb, AL, CbK)
        End If
        Return outVoldK


    End Function
End Class
