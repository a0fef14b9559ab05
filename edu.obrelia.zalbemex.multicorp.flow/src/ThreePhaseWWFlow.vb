' Predicts which liquid wets the pipe wall in gas-oil-water flow by chaining an oil-water model
' and a gas-liquid model. The oil-water model is fed this model's inputs and yields mixture
' density, viscosity and velocity. These values are written into the gas-liquid model's water
' parameters, so the oil-water mixture acts as its single liquid. calcPhaseWetting then runs a
' fixed cascade of Froude, Reynolds, droplet-size and layer-thickness tests and, where needed,
' compares a gravity-based critical droplet size with a lift-based one. Velocity and concentration
' roots are found through Solver, which calls back getFunctionValue with a name that selects the
' equation; the two critical droplet sizes come from inline bisection.
Imports edu.obrelia.zalbemex.modeling.appmain
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.calculator
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.util.plot
Imports System.Math


''' <summary>
''' Serves both as a calculable flow model and as the Solvable target of its own Solver instances.
''' Both sub-models are created only inside calculating, so plotting and the wetting helpers need a
''' calculation to have run first.
''' </summary>
<Serializable()>
Public Class ThreePhaseWWFlow : Inherits AbstractGasFlowModel : Implements Solvable

    ''' <summary>
    ''' Gas versus liquid model whose liquid properties are the oil-water mixture values. Its flow
    ''' pattern and flow characteristics drive every energy, friction and layer calculation here.
    ''' The velocity solves overwrite its superficial gas and water velocities on each evaluation.
    ''' </summary>
    Private mGasWaterModel As GasLiquidFlow
    ''' <summary>
    ''' Oil-water model built on a cloned case. It supplies mixture properties and the droplet
    ''' correlations used by the critical-size calculations: maximum drop size, drag, lift, settling
    ''' velocity and boundary-layer velocity.
    ''' </summary>
    Private mWaterOilModel As OilWaterWWFlow
    ''' <summary>
    ''' Snapshot of the gas-water model's flow characteristics taken in collectOutputValues; it is
    ''' Nothing until that runs.
    ''' </summary>
    Private mFlowCharacteristics As FlowCharacteristics
    ''' <summary>
    ''' Counts getFunctionValue calls; getPlotSeries resets it to 0 before each point of the
    ''' wetting-bound sweep.
    ''' </summary>
    Private loopCount As Integer = 0

    'variables for multiphase flow
    Private mMixtureDensity As Double
    ''' <summary>
    ''' Mixture density (declared above), viscosity and velocity are set in calculating from the
    ''' oil-water model and read only by configureGasWaterModel, so that method has to run after
    ''' they are filled.
    ''' </summary>
    Private mMixtureViscosity As Double
    Private mMixtureVelocity As Double

    ''' <summary>
    ''' These two values, 100 and 0.01, are the liquid velocity limits handed to each
    ''' critical-velocity search. The lower limit is also what a search returns when it finds no
    ''' bracketing interval.
    ''' </summary>
    Private vslSolverUpbound As Double = 100
    Private vslSolverLowbound As Double = 0.01
    ''' <summary>
    ''' Message thrown by modelCheck when a plot is requested before calculating has created the
    ''' gas-water model.
    ''' </summary>
    Private ModelNotCreatedException As String = "WARNING: Can not create the graph for three phase flow before calculation"

    ''' <summary>
    ''' The base constructor receives the case before the model name is set.
    ''' </summary>
    Public Sub New(ByVal cc As AbstractCase)
        MyBase.New(cc)
        Me.mModelName = NameList.MODEL_NAME_THREE_PHASE_WW_FLOW
    End Sub

    ''' <summary>
    ''' Parameterless form used by newClone, which attaches the case afterwards.
    ''' </summary>
    Public Sub New()
        Me.mModelName = NameList.MODEL_NAME_THREE_PHASE_WW_FLOW
    End Sub

    Public Overrides Function getFlowType() As Integer
        Return 4
    End Function

    ''' <summary>
    ''' Prepares mWaterOilModel from default values and the pipeline's pipe properties, then
    ''' overwrites its inputs with this model's current values. Mixture properties read from it
    ''' therefore reflect this model's oil and water inputs.
    ''' </summary>
    Private Sub configureWaterOilModel()
        ' The water-oil model gets a clone of the case, whereas the gas-water model below is given
        ' this model's case itself.
        Dim cc As AbstractCase = DirectCast(DirectCast(Me.mCorrosionCase, AbstractModel).Clone(), AbstractCase)
        mWaterOilModel = New OilWaterWWFlow(cc)
        mWaterOilModel.readDefaultValue(DataController.getDefaultXDoc, True)

        'get pipelien params
        Dim pipeline As PipeLine = DirectCast(DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_PIPELINE).Clone(cc, True), PipeLine)
        If pipeline IsNot Nothing Then
            mWaterOilModel.importParamGroups(pipeline, "Pipe Properties")
        End If
        mWaterOilModel.CheckHardLimit = False

        ' Each input is copied by the same parameter name. Option-like inputs are copied as
        ' integers and the rest as doubles; these options are emulsion viscosity calculation, oil
        ' type, inversion point input and velocity input type.
        mWaterOilModel.getParameter(NameList.OIL_DENSITY).setValue(Me.getParameter(NameList.OIL_DENSITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.OIL_VISCOSITY).setValue(Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.WATER_DENSITY).setValue(Me.getParameter(NameList.WATER_DENSITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.WATER_VISCOSITY).setValue(Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).setValue(Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.CONTACT_ANGLE).setValue(Me.getParameter(NameList.CONTACT_ANGLE).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.EMULSION_VISCOSITY_CALCULATION).setValue(Me.getParameter(NameList.EMULSION_VISCOSITY_CALCULATION).getIntegerValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.OIL_TYPE).setValue(Me.getParameter(NameList.OIL_TYPE).getIntegerValue, True, True, False, False)

        mWaterOilModel.getParameter("Inversion Point Input").setValue(Me.getParameter("Inversion Point Input").getIntegerValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.OIL_WATER_INVERSION_POINT).setValue(Me.getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue, True, True, False, False)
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
    ''' Builds mGasWaterModel with the oil-water mixture as its liquid. The water density, water
    ''' viscosity and superficial water velocity slots take the mixture fields, while gas, geometry
    ''' and roughness inputs are copied from this model.
    ''' </summary>
    Private Sub configureGasWaterModel()
        Trace.WriteLine("Calculation of gas-water model in three-phase flow is started.", TraceEventType.Start.ToString)
        ' Unlike the water-oil model, this one shares this model's case rather than a clone.
        Dim cc As AbstractCase = DirectCast(Me.mCorrosionCase, AbstractCase)
        mGasWaterModel = New GasLiquidFlow(cc)
        mGasWaterModel.readDefaultValue(DataController.getDefaultXDoc, True)

        'get pipelien params
        Dim pipeline As PipeLine = TryCast(DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_PIPELINE).Clone(cc, True), PipeLine)
        ' TryCast yields Nothing when the clone is not a PipeLine. Pipe properties are then not
        ' imported, but the diameter, inclination and roughness copied below still apply.
        If pipeline IsNot Nothing Then
            mGasWaterModel.importParamGroups(pipeline, "Pipe Properties")
        End If
        mGasWaterModel.CheckHardLimit = False

        ' From here on, every water property read from mGasWaterModel is the mixture value, not
        ' pure water. This includes the Reynolds checks in calcWaterConcPlus and calcPhaseWetting.
        mGasWaterModel.getParameter(NameList.WATER_DENSITY).setValue(mMixtureDensity, True, True, False, False)
        mGasWaterModel.getParameter(NameList.WATER_VISCOSITY).setValue(mMixtureViscosity, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(mMixtureVelocity, True, True, False, False)

        mGasWaterModel.getParameter(NameList.GAS_PROPERTIES_INPUT).setValue(Me.getParameter(NameList.GAS_PROPERTIES_INPUT).getIntegerValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.VELOCITY_INPUT_TYPE).setValue(Me.getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.GAS_DENSITY).setValue(Me.getParameter(NameList.GAS_DENSITY).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.GAS_VISCOSITY).setValue(Me.getParameter(NameList.GAS_VISCOSITY).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).setValue(Me.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SECTION_DIAMETER).setValue(Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SECTION_INCLINATION).setValue(Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).setValue(Me.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue, True, True, False, False)

    End Sub

    ''' <summary>
    ''' Residual for the "Water Concentration" solve. Starting from a trial bottom concentration Cb,
    ''' it marches upward through the liquid layer in Nk slices. Each slice lowers the droplet
    ''' concentration by a settling-versus-mixing factor and adds concentration times slice size to
    ''' a running sum. The result is that sum minus the layer's bulk water content, times 1000. It
    ''' is zero when the trial Cb reproduces the water cut.
    ''' </summary>
    Public Overloads Function calcWaterDistribution(ByVal Us As Double, ByVal dmax As Double, ByVal UfricK As Double, ByVal hLK As Double, ByVal AK As Double, ByVal Cb As Double) As Double

        Dim fp = mGasWaterModel.getFlowPattern
        Dim Cbulk = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim rhoDisc = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim rhoCont = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim D = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        Dim angle = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue * PI / 180
        ' The cap keeps the cosine in the decay factor at or above cos 89.75°, since the cosine is
        ' the same for the positive and negative angle.
        If Abs(angle) > 89.75 * PI / 180 Then angle = 89.75 * PI / 180
        Dim dhLK As Double
        Dim Nk As Integer
        Try
            ' Nk is twice the layer thickness in maximum droplet diameters, rounded and capped at
            ' 20. For example, hLK = 0.003 and dmax = 0.001 give 6 slices of 0.0005, while hLK =
            ' 0.05 gives 100, capped to 20 slices of 0.0025. A conversion failure is swallowed and
            ' leaves Nk at 0.
            Nk = CInt(Min(Round(2 * hLK / dmax), 20))
        Catch ex As Exception
        End Try
        dhLK = hLK / Nk
        Dim Cd As Double
        Dim Cp As Double
        Dim k As Double
        Dim ReLK As Double
        Dim Cd0 As Double
        Dim UscdG As Double
        Dim Cf0 As Double

        Dim drag As Double = 0.255

        'Check condition for m=1, 2
        If hLK = D Then
            ' Mixing coefficient from drag factor 0.255, friction velocity and layer thickness;
            ' when the layer equals the full diameter the length scale is halved. For example,
            ' UfricK = 0.05 and hLK = 0.02 give Cf0 = 0.000255.
            Cf0 = drag * UfricK * hLK / 2
        Else
            Cf0 = drag * UfricK * hLK
        End If

        'Calculate Cbulk concentration at pipe center for non annular flow
        'i.e. Calculate filling of entire pipe cross-section with dispersed 
        'droplets using stratified layer thin as base (m>1).
        If (fp.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or fp.Equals(NameList.FLOW_PATTERN_SLUG) Or
            fp.Equals(NameList.FLOW_PATTERN_ANNULAR) Or fp.Equals(NameList.FLOW_PATTERN_ANNULAR_MIST)) And
            Abs(angle) >= GasLiquidFlow.inclinationStratifiedAnnular * PI / 180 Then
            ' Slug, intermittent and annular patterns at or above
            ' GasLiquidFlow.inclinationStratifiedAnnular degrees use unit-width slices, so Cp is
            ' thickness-weighted and is compared with hLK*Cbulk. The other branch uses
            ' circular-segment strip areas and compares with AK*Cbulk.
            Cd0 = Cb
            UscdG = dhLK
            Cp = Cd0 * UscdG

            ' The first slice is counted before the loop, so k covers the remaining slices. With
            ' Nk = 4 it takes 2, 3 and 4 times dhLK, giving four slices in all.
            For k = 2 * dhLK To hLK Step dhLK
                ' Each step multiplies the concentration by 1 - (dhLK/Cf0)·Us·cosθ·(1 - Cd0).
                ' Concentration falls faster where there is more oil and stays at 1 once Cd0 = 1.
                ' For example, dhLK/Cf0 = 2, Us = 0.01, cosθ = 1 and Cd0 = 0.8 give a factor of
                ' 0.996.
                Cd0 *= (1 - dhLK / Cf0 * Us * Cos(angle) * (1 - Cd0))
                Cp += Cd0 * UscdG
            Next k
            Return (Cp - hLK * Cbulk) * 1000
        Else
            Cd0 = Cb
            ' Strip area is the chord at the slice mid-height, D·sqrt(1 - (1 - 2y/D)²), times the
            ' slice height; at y = D/2 the chord equals D.
            UscdG = D * Sqrt(1.0 - Pow(1.0 - 2 * (dhLK / 2.0) / D, 2.0)) * dhLK
            Cp = Cd0 * UscdG
            For k = 2 * dhLK To hLK Step dhLK
                ' k - dhLK/2 is the mid-height of the current slice, so each strip area follows
                ' the circular cross-section as the march rises.
                UscdG = D * Sqrt(1 - Pow(1 - 2 * (k - dhLK / 2.0) / D, 2)) * dhLK
                Cd0 *= (1 - dhLK / Cf0 * Us * Cos(angle) * (1 - Cd0))
                Cp += Cd0 * UscdG
            Next k
            ' Multiplying by 1000 changes only the size of the residual, not where it crosses
            ' zero.
            Return (Cp - AK * Cbulk) * 1000
        End If

    End Function

    ''' <summary>
    ''' Residual for the "Water Critical Concentration" solve. It sets trial gas and liquid
    ''' velocities and recomputes the gas-water pattern, using the hydrophobic variant when the
    ''' contact angle exceeds 90 degrees. It returns the resulting bottom water concentration minus
    ''' Cb, which getFunctionValue fills with the inversion point.
    ''' </summary>
    Public Function calcLiquidVelocityConc(ByVal Usg As Double, ByVal Usl As Double, ByVal Cb As Double) As Double
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(Usg, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(Usl, True, True, False, False)
        Dim contactangle As Double = Me.getParameter(NameList.CONTACT_ANGLE).getDoubleValue * PI / 180
        If contactangle > PI / 2 Then
            mGasWaterModel.calFlowCharactersticsAndFlowPatternHydrophobic()
        Else
            mGasWaterModel.calFlowCharactersticsAndFlowPatternHydrophilic()
        End If
        Dim cw = calcWaterConcPlus()
        ' Because calcWaterConcPlus can short-cut to 1.0, this residual equals 1 - Cb for slow,
        ' laminar or thin-layer states.
        Return cw - Cb
    End Function

    'Vsl-Usl_Cr
    Public Function calcCritLiquidVelocityConc(ByVal Usg As Double) As Double
        ' Finds, for gas velocity Usg, the liquid velocity at which the bottom water concentration
        ' reaches the inversion point. The solver gets the two velocity limits and a step of -10
        ' in "Log Increment" mode to look for one bracketing interval, then solves inside the
        ' first interval reported. ivals carries Usg and the inversion point to getFunctionValue.
        Dim uslSolver As New Solver(Me)
        uslSolver.tolerance = 0.005
        Dim ivals(1) As Double
        ivals(0) = Usg
        ivals(1) = Me.getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue
        uslSolver.NofMaxSolutions = 1
        uslSolver.RootFinderStepIncrement = -10.0
        uslSolver.lowbound = vslSolverUpbound
        uslSolver.upbound = vslSolverLowbound
        uslSolver.findNumberofSolutions(ivals, "Water Critical Concentration", "Log Increment")
        If uslSolver.NofSolutions > 0 Then
            uslSolver.lowbound = uslSolver.LowIntervals(0)
            uslSolver.upbound = uslSolver.HighIntervals(0)
            Return uslSolver.getSingleSolution(ivals, "Water Critical Concentration")
        End If
        Return vslSolverLowbound
    End Function

    'Calc Cb + (1-Cb)Cp: the concentration of water droplets
    Public Function calcWaterConcPlus() As Double
        ' Returns the water concentration near the pipe bottom. It is 1.0 when the liquid is too
        ' slow, laminar or too thin to keep droplets dispersed; otherwise it is the Cb that zeroes
        ' calcWaterDistribution. It reads the gas-water model's current pattern and
        ' characteristics, so callers recompute those first.
        Dim fp = mGasWaterModel.getFlowPattern
        Dim rhoDisc = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim rhoCont = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim cbulk = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim Cp, Usldl As Double

        'Assuming that Cp=1 when water layer velocity<ReL (0<cbulk<1 for ReL=0) or hwbar<3dmaxw, where d (SMD)=11, 21, or 31 microns
        'Calc water layer velocity
        If fp.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or fp.Equals(NameList.FLOW_PATTERN_SLUG) Then
            ' In slug and intermittent flow, liquid velocity is superficial liquid velocity over
            ' liquid holdup, e.g. 0.3 / 0.25 = 1.2. Other patterns take the in-situ liquid
            ' velocity.
            Usldl = mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue / mGasWaterModel.getFlowCharacteristics.getLiquidHoldUp
        Else
            Usldl = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocity
        End If
        'Calc water layer thickness
        Dim D = mGasWaterModel.getFlowCharacteristics.getHydraulicLiqDiameter
        ' Densimetric Froude number over the hydraulic liquid diameter. With oil 800, water 1000
        ' and D = 0.1, the factor is sqrt(800/200/9.81/0.1) ≈ 2.02, so a velocity of 0.4 gives Fr
        ' ≈ 0.81 and Cp = 1.
        Dim Fr = Sqrt(rhoDisc / Abs(rhoCont - rhoDisc) / GRAVACCELERATION / D) * Usldl
        'Check condition for water layer velocity 
        If Fr < 1 Then 'If Froude number is less than 1 all water should be accumulated in the pipe
            Cp = 1.0
            Return Cp
        Else  'Check condition for Reynolds number     
            ' The Reynolds number uses the gas-water model's water density and viscosity, which
            ' hold mixture values; below 2100 the layer counts as laminar.
            Dim Rel = mGasWaterModel.getParameter(NameList.WATER_DENSITY).getDoubleValue * Usldl * D / mGasWaterModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
            If Rel < 2100 Then
                Cp = 1.0
                Return Cp
            Else 'Check condition for water layer thickness
                Dim dmax As Double = calcMaxDropSize3P()
                Dim hLk As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerThicknessK
                ' A layer no thicker than three maximum droplets, or in slug flow a film no
                ' thicker, also returns 1.0 before any solve.
                If hLk <= 3 * dmax Then
                    Cp = 1.0
                    Return Cp
                ElseIf fp.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or fp.Equals(NameList.FLOW_PATTERN_SLUG) Then
                    Dim hLsl As Double = mGasWaterModel.getFlowCharacteristics.getLiquidFilmThickness()
                    If hLsl <= 3 * dmax Then
                        Cp = 1.0
                        Return Cp
                    End If
                End If
            End If
        End If

        'Otherwise calculate Cp
        Dim Cpsolver As New Solver(Me)
        ' Cp is searched between 90% of the water cut and 1; for example, a water cut of 0.2 gives
        ' a range of 0.18 to 1.
        Cpsolver.tolerance = 0.0001
        Cpsolver.lowbound = cbulk * 0.9
        Cpsolver.upbound = 1
        Cp = Cpsolver.getSingleSolution("Water Concentration")
        Return Cp
    End Function

    ''' <summary>
    ''' Runs the same "Water Concentration" solve as calcWaterConcPlus without the early returns, so
    ''' the solver runs whatever the Froude number, Reynolds number or layer thickness.
    ''' calcPhaseWetting compares the result with the inversion point, and calcCritDropSizeGravity
    ''' scales a droplet distance with it.
    ''' </summary>
    Public Function calcWaterConc() As Double
        Dim BulkFraction As Double = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim result As Double
        Dim Cpsolver As New Solver(Me)
        Cpsolver.tolerance = 0.0001
        Cpsolver.lowbound = BulkFraction * 0.9
        Cpsolver.upbound = 1
        result = Cpsolver.getSingleSolution("Water Concentration")
        Return result
    End Function

    ' Dcr: critical water droplet diameter for dispersed flow in the three-phase flow
    Public Overloads Function calcCritDropSizeGravity(ByVal dmax As Double, ByVal Ufric As Double, ByVal hLK As Double) As Double
        ' Returns the gravity-limited critical droplet diameter. When hLK is at most three dmax it
        ' returns dmax; e.g. hLK = 0.002 and dmax = 0.001 give dmax. Otherwise it bisects for d =
        ' 0.75·ρo/|ρw-ρo|/(g·cosθ)·Cd(Re)·Ub², where Re = ρo·Ub·d/μo and Ub comes from the
        ' friction velocity.
        Dim a = 0.2
        Dim dmaxK, g, rhoO, rhoW, mrK, murK, wsandK, angleK, A21, B21, C21, hLK21, D21, lambda21, k21, R21, dK, UscdG21, AK21, Ub21, Ub, zeta21, c, fB21 As Double


        'Case for dmax<hLk< 3dmax
        If (hLK / dmax) <= 3 Then Return dmax
        'Otherwise dmaxK>hLk>=3dmax --> calculate dmaxK iteratively 

        'Calculate the initial  dmaxK  based on conditions as in calcDisperPhaseCoeff algorithm
        g = GRAVACCELERATION
        rhoO = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        rhoW = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
        mrK = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
        murK = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        wsandK = Me.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue
        angleK = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue * PI / 180
        If Abs(angleK) > 89.75 * PI / 180 Then
            angleK = 89.75 * PI / 180
        End If

        ' The starting guess uses a drag coefficient of 1. The bracket is 0.1 to 10 times that
        ' guess, so a guess of 0.001 brackets 0.0001 to 0.01. If f keeps one sign over the
        ' bracket, every step raises B21 and the result approaches the upper end.
        A21 = 0.75 * rhoO / Abs(rhoW - rhoO) / g / Cos(angleK) * 1.0 * Pow(Ufric, 2)
        B21 = 0.1 * A21
        C21 = 10 * A21

        ' Despite its name, hLK21 holds the bottom water concentration from calcWaterConc.
        hLK21 = calcWaterConc()
        lambda21 = 3.5
        k21 = Pow(1.75, lambda21)
        ' With exponent 3.5, k = 1.75^3.5 ≈ 7.09, so R21 = (ln 2/7.09)^(1/3.5)·dmax ≈ 0.515·dmax.
        R21 = Pow(-Log(0.5) / k21, 1 / lambda21) * dmax
        ' dK scales R21 by (0.74/concentration)^(1/3) and halves it; at a concentration of 0.74
        ' this is about 0.26·dmax. That is under the floor of dmax/2 plus 0.489 times roughness
        ' applied below, so the floor sets dK. The floor wins for any concentration above about
        ' 0.1.
        dK = R21 * Pow(0.74 / hLK21, 1.0 / 3) / 2.0
        UscdG21 = wsandK * 0.978 / 2.0
        AK21 = rhoO * Ufric * hLK / mrK / 2.0
        ' AK21 is a Reynolds number on half the layer thickness, floored at 60 so that 1/AK21
        ' never exceeds 1/60. For example, 800·0.05·0.02/0.002/2 = 200.
        If AK21 < 60 Then AK21 = 60
        If dK < (dmax / 2.0 + UscdG21) Then dK = dmax / 2.0 + UscdG21

        'Calculate Ub21 depending on Zeta
        zeta21 = dK * rhoO * Ufric / mrK
        ' The droplet Reynolds number zeta21 selects the velocity ratio. It is linear up to 5:
        ' AK21 = 60 and zeta21 = 5 give 0.167 - 0.125 = 0.042. Above 5 a log law applies, capped
        ' at 1.18 - 43.74/AK21.
        If zeta21 <= 5 Then
            Ub21 = (0.167 - 7.48 / AK21) * zeta21 / 5.0
        Else
            c = (0.39 - 13.38 / AK21) * Log(zeta21) + 14.05 / AK21 - 0.46
            Dim Temp As Double = 1.18 - 43.74 / AK21
            If c < Temp Then
                Ub21 = c
            Else
                Ub21 = Temp
            End If
        End If

        ' Ub stays fixed during the bisection; only the droplet Reynolds number inside the drag
        ' coefficient changes with the trial diameter.
        Ub = Ufric * Ub21

        ' The loop stops when the half-width of [B21, C21] is at most 1e-6. If Ufric is 0 the
        ' bracket is empty from the start, the loop does not run and 0 is returned.
        While Abs((C21 - B21) / 2.0) > 0.000001
            ' A21 is reused to hold f at the lower end B21, and fB21 holds f at the midpoint D21;
            ' a sign change keeps the lower half.
            A21 = B21 - 0.75 * rhoO / Abs(rhoW - rhoO) / g / Cos(angleK) * mWaterOilModel.calcDragCoefficient2(rhoO * Ub * B21 / mrK, mrK, murK) * Pow(Ub, 2)
            D21 = (B21 + C21) / 2
            fB21 = D21 - 0.75 * rhoO / Abs(rhoW - rhoO) / g / Cos(angleK) * mWaterOilModel.calcDragCoefficient2(rhoO * Ub * D21 / mrK, mrK, murK) * Pow(Ub, 2)

            If A21 * fB21 < 0 Then
                C21 = D21
            Else
                B21 = D21
            End If
        End While
        Return D21
    End Function

    'Vs0-Usl_Dcr
    Public Function calcLiquidVelocityDcrit(ByVal Usg As Double, ByVal Usl As Double) As Double
        ' Residual for the "Dcrit" solve. After setting trial velocities and recomputing the
        ' pattern by contact angle, it compares the gravity critical diameter with the largest
        ' stable droplet. Both are built from the same dissipation rate and friction velocity, and
        ' a zero marks the liquid velocity where the two sizes meet.
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(Usg, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(Usl, True, True, False, False)
        Dim contacta As Double = Me.getParameter(NameList.CONTACT_ANGLE).getDoubleValue * PI / 180
        If contacta > PI / 2 Then
            mGasWaterModel.calFlowCharactersticsAndFlowPatternHydrophobic()
        Else
            mGasWaterModel.calFlowCharactersticsAndFlowPatternHydrophilic()
        End If
        ' Layer thickness, energy dissipation and friction velocity are read after the recompute,
        ' so they belong to the trial velocities.
        Dim hLk As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerThicknessK
        Dim EM As Double = calcMeanEnergyDis()
        Dim Ufric As Double = calcFrictionVel()
        Dim Cbulk = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim sfT = Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim rhoDisc = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim rhoCont = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim mrDisc = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
        Dim mrCont = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        ' The arguments and their order match calcMaxDropSize3P, so both give the same dmax for
        ' the same gas-water state.
        Dim dmax = mWaterOilModel.calcMaxDropSize(sfT, rhoDisc, mrDisc, rhoCont, mrCont, EM, Cbulk)
        Dim Dcr = calcCritDropSizeGravity(dmax, Ufric, hLk)
        Return Dcr - dmax
    End Function




    ''' <summary>
    ''' Same bracketing and solve as calcCritLiquidVelocityConc, but for the "Dcrit" residual, with
    ''' only the gas velocity in ivals.
    ''' </summary>
    Public Function calcCritLiquidVelocityDcrit(ByVal Usg As Double) As Double
        Dim uslSolver As New Solver(Me)
        uslSolver.tolerance = 0.005
        Dim ivals(0) As Double
        ivals(0) = Usg
        uslSolver.NofMaxSolutions = 1
        uslSolver.RootFinderStepIncrement = -10.0
        uslSolver.lowbound = vslSolverUpbound
        uslSolver.upbound = vslSolverLowbound
        uslSolver.findNumberofSolutions(ivals, "Dcrit", "Log Increment")
        If uslSolver.NofSolutions > 0 Then
            uslSolver.lowbound = uslSolver.LowIntervals(0)
            uslSolver.upbound = uslSolver.HighIntervals(0)
            Return uslSolver.getSingleSolution(ivals, "Dcrit")
        End If
        Return vslSolverLowbound
    End Function

    'Dl: the lift-dominated droplet entrainment diameter for three-phase flow
    Public Overloads Function calcCritDropSizeLift(ByVal dmax As Double, ByVal Ufric As Double) As Double
        ' Returns the lift-limited droplet diameter by bisecting between 0.5% of dmax and dmax on
        ' a force balance. The balance is lift at the boundary-layer velocity at half the
        ' diameter, minus submerged weight on the inclined wall, minus σ·sin² of the contact
        ' angle. The result is capped at dmax.
        Dim g, sigmaalK, rhoO, rhoW, mrO, mrW, thetaK, Thetaradians, phroD, ypsliftD, ErrorD, Fgdif, pdif, fa, ya, yb, xc As Double


        g = GRAVACCELERATION
        sigmaalK = Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        rhoO = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        rhoW = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
        mrO = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
        mrW = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        thetaK = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue * PI / 180
        ' Thetaradians is the wall contact angle, while thetaK is the pipe inclination.
        Thetaradians = Me.getParameter(NameList.CONTACT_ANGLE).getDoubleValue * PI / 180
        If Abs(thetaK) > 89.75 * PI / 180 Then
            thetaK = 89.75 * PI / 180
        End If

        'Calc Dl solving equation of forces Fl=Fg (1-1.2)
        phroD = dmax
        ' ypsliftD is the lower end of the bracket and ErrorD the upper end, starting at dmax.
        ypsliftD = 0.005 * phroD
        ErrorD = phroD
        If Abs(thetaK) > 89.75 * PI / 180 Then thetaK = 89.75 * PI / 180
        ' For dmax at or under about 2.01e-6 the starting half-width is already within 1e-6. The
        ' loop then does not run, xc keeps its default of 0 and 0 is returned.
        While (Abs((ErrorD - ypsliftD) / 2) > 0.000001)
            ' fa is the balance at the lower end and ya at the midpoint xc; a sign change moves
            ' the upper end down, otherwise the lower end moves up.
            fa = ypsliftD * rhoO * mWaterOilModel.calcLiftCoefficient(rhoO * mWaterOilModel.calcBoundLayerVel(Ufric, rhoO, mrO, ypsliftD / 2) * ypsliftD / mrO) * Pow(mWaterOilModel.calcBoundLayerVel(Ufric, rhoO, mrO, ypsliftD / 2), 2) / 8 - Pow(ypsliftD, 2) * Abs(rhoW - rhoO) * g * Cos(thetaK) / 6 - sigmaalK * Pow(Sin(Thetaradians), 2)
            xc = (ypsliftD + ErrorD) / 2
            ya = xc * rhoO * mWaterOilModel.calcLiftCoefficient(rhoO * mWaterOilModel.calcBoundLayerVel(Ufric, rhoO, mrO, xc / 2) * xc / mrO) * Pow(mWaterOilModel.calcBoundLayerVel(Ufric, rhoO, mrO, xc / 2), 2) / 8 - Pow(xc, 2) * Abs(rhoW - rhoO) * g * Cos(thetaK) / 6 - sigmaalK * Pow(Sin(Thetaradians), 2)
            If fa * ya < 0 Then
                ErrorD = xc
            Else
                ypsliftD = xc
            End If
        End While
        ' The cap keeps Dl at or below the largest stable droplet.
        xc = Min(dmax, xc)
        Return xc
    End Function

    'Vs0-Usl_Dl
    Public Function calcLiquidVelocityDlift(ByVal Usg As Double, ByVal Usl As Double) As Double
        ' Residual for the "Dlift" solve: the gravity critical diameter minus the lift diameter.
        ' Here the pattern always comes from the hydrophobic variant.
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(Usg, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(Usl, True, True, False, False)
        mGasWaterModel.calFlowCharactersticsAndFlowPatternHydrophobic()
        Dim Ufric = calcFrictionVel()
        Dim hLk As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerThicknessK
        Dim EM As Double = calcMeanEnergyDis()
        Dim Cbulk = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim sfT = Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim rhoDisc = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim rhoCont = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim mrDisc = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
        Dim mrCont = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        Dim dmax = mWaterOilModel.calcMaxDropSize(sfT, rhoDisc, mrDisc, rhoCont, mrCont, EM, Cbulk)
        ' Dcr and dmax come from the rough-wall state.
        Dim Dcr = calcCritDropSizeGravity(dmax, Ufric, hLk)
        Dim roughness As Double = mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue
        If mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue > 0 Then
            ' The roughness is zeroed only for the lift diameter and set back afterwards, so
            ' later solver evaluations see the pipe roughness again. Dcr above was computed
            ' before this, with the rough-wall friction velocity.
            mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).setValue(0, False, True, False, False)
            mGasWaterModel.calFlowCharacterstics()
        End If
        ' Friction velocity is read again after the smooth-wall recompute; with zero roughness
        ' nothing was recomputed, so it equals the earlier value.
        Ufric = calcFrictionVel()
        Dim Dl = calcCritDropSizeLift(dmax, Ufric)
        ' Flow characteristics are not recomputed after this restore, so they stay at smooth-wall
        ' values until the next recompute.
        mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).setValue(roughness, False, True, False, False)
        Return Dcr - Dl
    End Function

    ''' <summary>
    ''' Lift-based counterpart of calcCritLiquidVelocityDcrit, with the same limits, step,
    ''' single-solution setting and fallback.
    ''' </summary>
    Public Function calcCritLiquidVelocityDlift(ByVal Usg As Double) As Double
        Dim uslSolver As New Solver(Me)
        uslSolver.tolerance = 0.005
        Dim ivals(0) As Double
        ivals(0) = Usg
        uslSolver.NofMaxSolutions = 1
        uslSolver.RootFinderStepIncrement = -10.0
        uslSolver.lowbound = vslSolverUpbound
        uslSolver.upbound = vslSolverLowbound
        uslSolver.findNumberofSolutions(ivals, "Dlift", "Log Increment")
        If uslSolver.NofSolutions > 0 Then
            uslSolver.lowbound = uslSolver.LowIntervals(0)
            uslSolver.upbound = uslSolver.HighIntervals(0)
            Return uslSolver.getSingleSolution(ivals, "Dlift")
        End If
        Return vslSolverLowbound
    End Function



    'the bounded mean energy dissipation rate per unit volume
    Public Function calcMeanEnergyDis() As Double
        ' Dissipation rate from wall shear times liquid velocity times wetted perimeter over layer
        ' area, divided by oil density and by 1 - water cut. Slug and intermittent flow mix
        ' slug-body and film terms by relative slug length. Patterns outside the four groups leave
        ' EMlK at 0, and the divisor 1 - CD shrinks toward 0 as the water cut nears 1.
        Dim CD = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim rhoO = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim D = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        Dim EMlK As Double
        Dim fp = mGasWaterModel.getFlowPattern

        If fp.Equals(NameList.FLOW_PATTERN_STRATIFIED_SMOOTH) Or fp.Equals(NameList.FLOW_PATTERN_STRATIFIED_WAVY) Then
            Dim ypsL As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerPerimeter
            Dim ALk As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerAreaK
            Dim tauhLk As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            Dim UlK As Double = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocity
            ' For example, perimeter 0.15, shear 2, velocity 1, area 0.004, oil 800 and water cut
            ' 0.2 give 0.3/0.004/0.8/800 ≈ 0.117.
            EMlK = 1 / rhoO * (ypsL * tauhLk * UlK / ALk / (1 - CD))
        ElseIf fp.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or fp.Equals(NameList.FLOW_PATTERN_SLUG) Then
            Dim ypsLK As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerPerimeter
            Dim ALS As Double = mGasWaterModel.getFlowCharacteristics.getLiquidFilmArea
            Dim tauhLS As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStressFilm
            Dim UlS As Double = mGasWaterModel.getFlowCharacteristics.getInSituLiquidFilmVelocity
            Dim hLs As Double = mGasWaterModel.getFlowCharacteristics.getLiquidHoldUpSlug
            Dim UlK As Double = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocity
            Dim tauhLk As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            Dim HsK As Double = mGasWaterModel.getFlowCharacteristics.getRelativeSlugLength
            ' The slug term uses 4/D times wall shear and velocity over slug holdup, weighted by
            ' HsK. The film term uses absolute film shear and velocity, weighted by 1 - HsK, so a
            ' reversing film still adds positive dissipation.
            EMlK = 1 / rhoO * (4 / D * tauhLk * UlK / (hLs * (1 - CD)) * HsK + ypsLK * Abs(tauhLS) * Abs(UlS) / ALS / (1 - CD) * (1 - HsK))
        ElseIf fp.Equals(NameList.FLOW_PATTERN_ANNULAR) Or fp.Equals(NameList.FLOW_PATTERN_ANNULAR_MIST) Then
            Dim ypsLK As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerPerimeter
            Dim ALK As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerAreaK
            Dim tauhLK As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            Dim UlK As Double = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocity
            EMlK = 1 / rhoO * (ypsLK * tauhLK * UlK / ALK / (1 - CD))
        ElseIf fp.Equals(NameList.FLOW_PATTERN_DISPERSED_BUBBLE) Or fp.Equals(NameList.FLOW_PATTERN_BUBBLE) Then
            Dim hlK As Double = mGasWaterModel.getFlowCharacteristics.getLiquidHoldUp
            Dim tauhLK As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            Dim UlK As Double = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocity
            ' Bubble patterns use the whole pipe through 4/D, with liquid holdup in the divisor.
            EMlK = 1 / rhoO * (4 / D * tauhLK * UlK / (hlK * (1 - CD)))
        End If
        Return EMlK
    End Function

    ''' <summary>
    ''' Friction velocity sqrt(τ/ρo) from the gas-water wall shear stress. It feeds the droplet
    ''' sizes and the wetting cascade, and slug and intermittent flow weight slug and film values by
    ''' relative slug length.
    ''' </summary>
    Public Function calcFrictionVel() As Double
        Dim rhoO = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim UfricK As Double
        Dim fp = mGasWaterModel.getFlowPattern
        If fp.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or fp.Equals(NameList.FLOW_PATTERN_SLUG) Then
            Dim tauhLS As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStressFilm
            Dim tauhLSl As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            Dim Hs As Double = mGasWaterModel.getFlowCharacteristics.getRelativeSlugLength
            ' For example, ρo = 800, shear 4, film shear 1 and Hs = 0.3 give 0.0707·0.3 +
            ' 0.0354·0.7 ≈ 0.046. Only the film stress goes through Abs.
            UfricK = Sqrt(tauhLSl / rhoO) * Hs + Sqrt(Abs(tauhLS) / rhoO) * (1 - Hs)
        Else
            Dim tauhlk As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            UfricK = Sqrt(tauhlk / rhoO)
        End If
        Return UfricK
    End Function

    'as in calcFricVel from GasLiquidFlow class
    Public Function calcFrictionVelK() As Double
        ' Used by the "Water Concentration" residual. Stratified and annular patterns average wall
        ' and interfacial friction velocities by their perimeters. Slug and intermittent flow
        ' match calcFrictionVel, and other patterns use the wall stress alone.
        Dim rhoO = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim UfricK As Double
        Dim fp = mGasWaterModel.getFlowPattern
        If fp.Equals(NameList.FLOW_PATTERN_STRATIFIED_SMOOTH) Or fp.Equals(NameList.FLOW_PATTERN_STRATIFIED_WAVY) _
        Or fp.Equals(NameList.FLOW_PATTERN_ANNULAR) Or fp.Equals(NameList.FLOW_PATTERN_ANNULAR_MIST) Then
            Dim ypslK As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerPerimeter
            Dim ypsiK As Double = mGasWaterModel.getFlowCharacteristics.getInterfacialPerimeter
            Dim tauhLk As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            Dim tauhIk As Double = mGasWaterModel.getFlowCharacteristics.getInterfacialShearStress
            ' For example, wall 0.05 over perimeter 0.2 and interface 0.03 over 0.08 give (0.01 +
            ' 0.0024)/0.28 ≈ 0.044.
            UfricK = (Sqrt(tauhLk / rhoO) * ypslK + Sqrt(tauhIk / rhoO) * ypsiK) / (ypslK + ypsiK)
        ElseIf fp.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or fp.Equals(NameList.FLOW_PATTERN_SLUG) Then
            Dim tauhLSl As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStressFilm
            Dim tauhLs As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            Dim HsK As Double = mGasWaterModel.getFlowCharacteristics.getRelativeSlugLength
            UfricK = (Sqrt(tauhLs / rhoO) * HsK + Sqrt(Abs(tauhLSl) / rhoO) * (1 - HsK))
        Else
            Dim tauhlk As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            UfricK = Sqrt(tauhlk / rhoO)
        End If
        Return UfricK

    End Function

    ''' <summary>
    ''' Critical liquid velocity for a gas velocity: the larger of the concentration bound and a
    ''' droplet bound. The droplet bound is lift-based above a 90-degree contact angle and
    ''' gravity-based otherwise; for example, bounds of 0.4 and 0.7 give 0.7. The two searches leave
    ''' the gas-water model at their last trial velocities.
    ''' </summary>
    Public Function calcCritLiquidVelocity(ByVal Usg As Double) As Double
        Dim Usldl As Double
        Dim Usldc = calcCritLiquidVelocityConc(Usg)
        Dim angle = Me.getParameter(NameList.CONTACT_ANGLE).getDoubleValue * PI / 180
        If angle > PI / 2 Then
            Usldl = calcCritLiquidVelocityDlift(Usg)
        Else
            Usldl = calcCritLiquidVelocityDcrit(Usg)
        End If
        Return Max(Usldc, Usldl)
    End Function

    ''' <summary>
    ''' Largest stable droplet for the gas-water model's current state, using this model's fluid
    ''' properties and its dissipation rate.
    ''' </summary>
    Public Function calcMaxDropSize3P() As Double
        Dim EMl = calcMeanEnergyDis()
        Dim Cbulk = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim sfT = Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim rhoO = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim rhoW = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim mrO = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
        Dim mrW = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        Dim dmaxK As Double = mWaterOilModel.calcMaxDropSize(sfT, rhoO, mrO, rhoW, mrW, EMl, Cbulk)
        Return dmaxK
    End Function

    ''' <summary>
    ''' Sets the wetting phase and mechanism by a fixed order of tests and stops at the first that
    ''' holds, so moving a test changes which mechanism is reported. Water wets when the water cut
    ''' reaches the inversion point, the liquid is slow or laminar, droplets are large, the layer is
    ''' thin, or water collects at the bottom. Otherwise droplet sizes decide between deposition and
    ''' entrainment.
    ''' </summary>
    Public Sub calcPhaseWetting()
        Dim Cinv = Me.getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue
        Dim Cbulk = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim theta As Double = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue * PI / 180
        Dim angle = Me.getParameter(NameList.CONTACT_ANGLE).getDoubleValue * PI / 180
        Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue("None", True, True, False, False)
        ' Flow boundaries are created before the water-cut test, so they exist even on the early
        ' exit.
        mGasWaterModel.createFlowBoundaries()

        'CHECK CONDITIONS FOR BLAKE VS WATER WETTING

        'If Cbulk >= Cinv Then Water is completely wetting
        If Cbulk >= Cinv Then
            ' This exit comes before the hydrophobic or hydrophilic recompute below.
            Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_WATER_CONTINUOUS, True, True, False, False)
            Exit Sub
        End If

        'Calculate critical Dl0 diameter and Ufric0 friction velocity to define Blake phase wetting boundary
        If angle > PI / 2 Then
            ' dmax, friction velocity, layer thickness and Dcrit all come from this recomputed
            ' state. Dcrit is computed even for paths that exit before using it.
            mGasWaterModel.calFlowCharactersticsAndFlowPatternHydrophobic()
        Else
            mGasWaterModel.calFlowCharactersticsAndFlowPatternHydrophilic()
        End If
        Dim dmax = Me.calcMaxDropSize3P()
        Dim Ufric = Me.calcFrictionVel
        Dim hLk As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerThicknessK
        Dim Dcrit As Double
        Dcrit = calcCritDropSizeGravity(dmax, Ufric, hLk)

        'Check conditions for water droplet deposition
        'Calculate Froude number
        Dim Usldl As Double
        Dim flowpattern = mGasWaterModel.getFlowPattern
        If flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
            ' Same velocity and Froude definitions as calcWaterConcPlus, so the first two tests
            ' mirror its shortcuts.
            Usldl = mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue / mGasWaterModel.getFlowCharacteristics.getLiquidHoldUp
        Else
            Usldl = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocity
        End If
        Dim D = mGasWaterModel.getFlowCharacteristics.getHydraulicLiqDiameter()
        'Check condition for water layer velocity 
        Dim ReL As Double
        ReL = mGasWaterModel.getParameter(NameList.WATER_DENSITY).getDoubleValue * Usldl * D / mGasWaterModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue

        Dim rhoO = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
        Dim rhoW = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
        Dim Fr As Double
        Fr = Sqrt(rhoO / Abs(rhoW - rhoO) / GRAVACCELERATION / D) * Usldl

        'check conditions for phase wetting
        'Water droplet deposition
        If Fr < 1 Then 'If Froude number is less than 1 all water should be accumulated in the pipe
            Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_WATER_ACCUMULATION, True, True, False, False)
            Exit Sub
        ElseIf ReL < 2100 Then
            Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_LAMINAR_FLOW, True, True, False, False)
            Exit Sub
        ElseIf dmax > 0.2 * Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue Then
            Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_SCALE, True, True, False, False)
            Exit Sub
        ElseIf hLk <= 3 * dmax Then
            Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_FILM_THINNING, True, True, False, False)
            Exit Sub
        ElseIf (flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG)) _
               And (mGasWaterModel.getFlowCharacteristics.getLiquidFilmThickness <= 3 * dmax) Then
            Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_FILM_THINNING, True, True, False, False)
            Exit Sub
        ElseIf calcWaterConc() >= Cinv Then
            ' The full concentration solve runs only after every earlier test fails.
            Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_BOTTOM_COALESCENCE, True, True, False, False)
            Exit Sub
        ElseIf angle > PI / 2 Then 'hydrophobic pipe wall, droplet lift off
            ' This zeroes roughness on mGasWaterModel while Dl0 is found, then sets it back.
            ' Dcrit was computed earlier with the rough-wall friction velocity, while Dl0 uses
            ' the smooth-wall one.
            Dim roughness As Double = mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue
            mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).setValue(0, False, True, False, False)
            mGasWaterModel.calFlowCharacterstics()
            Ufric = Me.calcFrictionVel
            Dim Dl0 = Me.calcCritDropSizeLift(dmax, Ufric)
            mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).setValue(roughness, False, True, False, False)
            ' Recomputing after restoring roughness returns mGasWaterModel to its rough-wall
            ' state.
            mGasWaterModel.calFlowCharacterstics()
            ' Oil wets when the gravity size exceeds the lift size. The mechanism is
            ' re-entrainment when Dl0 is below dmax and Dcrit is at or below it, and entrainment
            ' otherwise. A Dcrit at or below Dl0 gives deposition.
            If Dcrit > Dl0 Then
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_OILWETTING, True, True, False, False)
                If Dl0 < dmax And Dcrit <= dmax Then 'droplet re-entrainment
                    Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_REENTRAINMENT, True, True, False, False)
                    Exit Sub
                Else 'water droplet deposition
                    Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_ENTRAINMENT, True, True, False, False)
                    Exit Sub
                End If
            Else 'water droplet deposition
                Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
                Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_DEPOSITION, True, True, False, False)
                Exit Sub
            End If
        ElseIf Dcrit <= dmax Then 'water droplet deposition
            ' Hydrophilic walls compare only Dcrit with dmax: at or below dmax droplets deposit,
            ' above it they stay entrained.
            Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_DEPOSITION, True, True, False, False)
            Exit Sub
        Else 'oil wetting --> droplet entrainment
            Me.getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_OILWETTING, True, True, False, False)
            Me.getParameter(NameList.PHASE_WETTING_MECHANISM).setValue(NameList.PW_MECHANISM_DROPLET_ENTRAINMENT, True, True, False, False)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Runs the base setup, then sets the inversion point parameter's role from its option.
    ''' </summary>
    Public Overrides Sub setInputsAndOutputs()
        MyBase.setInputsAndOutputs()
        setLogicOfInversionPoint()
    End Sub

    ''' <summary>
    ''' Fixed order: density check and base calculation, the water-oil model, the mixture
    ''' properties, the gas-water model built from them, the wetting cascade, then afterCalculation.
    ''' configureGasWaterModel reads the mixture fields, so it must follow their assignment.
    ''' </summary>
    Public Overrides Sub calculating()
        MyBase.checkOilWaterDensity()
        MyBase.calculating()
        Trace.WriteLine("Calculation of gas-oil-water flow started.", TraceEventType.Information.ToString)
        configureWaterOilModel()
        Dim mrD = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
        Dim mrC = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        Dim cbulk = Me.getParameter(NameList.WATER_CUT).getDoubleValue
        Dim Cinv = Me.getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue
        mMixtureDensity = mWaterOilModel.getMixtureDensity
        ' Up to the inversion point the water cut and the oil viscosity are passed; above it, 1 -
        ' water cut and the water viscosity. For example, a water cut of 0.3 with an inversion
        ' point of 0.4 passes 0.3 and the oil viscosity.
        If cbulk <= Cinv Then
            mMixtureViscosity = mWaterOilModel.calcMixViscosity(cbulk, mrD)
        Else
            mMixtureViscosity = mWaterOilModel.calcMixViscosity(1 - cbulk, mrC)
        End If
        mMixtureVelocity = mWaterOilModel.getMixtureVelocity()
        configureGasWaterModel()
        ''Solution after eqn. 43 in "Mechanics of oil-water 
        '' flow, transportation and deposition of water droplets.pdf"
        calcPhaseWetting()
        afterCalculation()
        Dim mesg As String = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, DisplayName)
        Trace.WriteLine(mesg, TraceEventType.Stop.ToString())
        Trace.WriteLine(mesg, TraceEventType.Information.ToString())
    End Sub

    Public Overrides Sub afterCalculation()
        MyBase.afterCalculation()
        Trace.WriteLine("Calculation of gas-oil-water flow is done.", TraceEventType.Stop.ToString)
    End Sub

    ''' <summary>
    ''' Hides every advanced flow output, then shows a set chosen by the flow pattern text, with
    ''' liquid layer velocity shown only under oil wetting. A pattern outside the listed groups,
    ''' such as plain annular, leaves only the flow pattern visible.
    ''' </summary>
    Public Overrides Sub setVisibilityAdvancedFlowParams()
        Dim fp0 = Me.getParameter(NameList.FLOW_PATTERN).getStringValue()
        Dim wettingphase0 = Me.getParameter(NameList.WETTING_PHASE).getStringValue()

        For Each para As AbstractParameter In DirectCast(Me.getParamGroup(NameList.ADVANCED_FLOW_OUTPUT), AbstractModel).getAllParameters
            para.setVisibility(False)
        Next

        Me.getParameter(NameList.FLOW_PATTERN).setVisibility(True)
        If fp0 = NameList.FLOW_PATTERN_STRATIFIED Or fp0 = NameList.FLOW_PATTERN_STRATIFIED_SMOOTH _
        Or fp0 = NameList.FLOW_PATTERN_STRATIFIED_WAVY Or fp0 = NameList.FLOW_PATTERN_BUBBLE _
        Or fp0 = NameList.FLOW_PATTERN_DISPERSED Or fp0 = NameList.FLOW_PATTERN_DISPERSED_BUBBLE Then
            If wettingphase0 = NameList.PHASE_WETTING_OILWETTING Then
                Me.getParameter(NameList.LIQUID_LAYER_VELOCITY).setVisibility(True)
            End If

            Me.getParameter(NameList.GAS_LAYER_VELOCITY).setVisibility(True)
            Me.getParameter(NameList.LIQUID_HOLDUP).setVisibility(True)
            Me.getParameter(NameList.PRESSURE_GRADIENT).setVisibility(True)
        ElseIf fp0 = NameList.FLOW_PATTERN_SLUG Or fp0 = NameList.FLOW_PATTERN_INTERMITTENT Then
            Me.getParameter(NameList.LIQUID_SLUG_VELOCITY).setVisibility(True)
            Me.getParameter(NameList.LIQUID_FILM_VELOCITY).setVisibility(True)
            Me.getParameter(NameList.LIQUID_FILM_THICKNESS).setVisibility(True)
            Me.getParameter(NameList.GAS_LAYER_VELOCITY).setVisibility(True)
            Me.getParameter(NameList.LIQUID_HOLDUP).setVisibility(True)
            Me.getParameter(NameList.LIQUID_SLUG_HOLDUP).setVisibility(True)
            Me.getParameter(NameList.RELATIVE_SLUG_LENGTH).setVisibility(True)
            Me.getParameter(NameList.SLUG_FREQUENCY).setVisibility(True)
            Me.getParameter(NameList.PRESSURE_GRADIENT).setVisibility(True)
        ElseIf fp0 = NameList.FLOW_PATTERN_ANNULAR_MIST Then
            If wettingphase0 = NameList.PHASE_WETTING_OILWETTING Then
                Me.getParameter(NameList.LIQUID_LAYER_VELOCITY).setVisibility(True)
            End If
            Me.getParameter(NameList.GAS_LAYER_VELOCITY).setVisibility(True)
            Me.getParameter(NameList.LIQUID_HOLDUP).setVisibility(True)
            Me.getParameter(NameList.ENTRAINMENT_FRACTION).setVisibility(True)
            Me.getParameter(NameList.PRESSURE_GRADIENT).setVisibility(True)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the gas-water flow with the plain pattern method, not the variant used by
    ''' calcPhaseWetting, and publishes its pattern. Water-layer outputs are then filled by wetting
    ''' case: copied for water-continuous flow, derived for other water wetting, and NaN under oil
    ''' wetting. The outputs after that block are set in every case.
    ''' </summary>
    Protected Overrides Sub collectOutputValues()
        mGasWaterModel.calFlowCharactersticsAndFlowPattern()
        Me.getParameter(NameList.FLOW_PATTERN).setValue(mGasWaterModel.getFlowPattern, True, True, False, False)
        mFlowCharacteristics = mGasWaterModel.getFlowCharacteristics
        ' When no flow characteristics are returned, every output write is skipped.
        If mFlowCharacteristics IsNot Nothing Then
            'check for wetting phase being water and water continous, 'water layer thickness can be calculated as hwK=(Aw/A)D
            If Me.getParameter(NameList.WETTING_PHASE).getStringValue.Equals(NameList.PHASE_WETTING_WATERWETTING) And
                    Me.getParameter(NameList.PHASE_WETTING_MECHANISM).getStringValue.Equals(NameList.PW_MECHANISM_WATER_CONTINUOUS) Then
                Me.getParameter(NameList.WATER_LAYER_THICKNESS).setValue(mFlowCharacteristics.getLiquidLayerThicknessK, True, True, False, False)
                Me.getParameter(NameList.WATER_LAYER_VELOCITY).setValue(mFlowCharacteristics.getInSituLiquidLayerVelocity, True, True, False, False)
                Me.getParameter(NameList.WSS_IN_WATER_LAYER).setValue(mFlowCharacteristics.getWallLiquidShearStress, True, True, False, False)
            ElseIf Me.getParameter(NameList.WETTING_PHASE).getStringValue.Equals(NameList.PHASE_WETTING_WATERWETTING) Then
                Dim hLk, UlK, Cd As Double
                Dim Cb = Me.getParameter(NameList.WATER_CUT).getDoubleValue
                Dim Dgb = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
                Dim E = mFlowCharacteristics.getEntrainmentFraction
                If Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_INTERMITTENT _
                Or Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_SLUG Then
                    ' Slug and intermittent flow base the layer on film thickness; other patterns
                    ' use the liquid layer thickness.
                    hLk = mFlowCharacteristics.getLiquidFilmThickness()
                Else
                    hLk = mFlowCharacteristics.getLiquidLayerThickness
                End If
                Dim thetaK = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue * PI / 180
                ' Pipes below GasLiquidFlow.inclinationStratifiedAnnular degrees turn a water area
                ' into a flat-layer thickness. Steeper pipes take hLk times the water cut, e.g.
                ' 0.01·0.2 = 0.002.
                If Abs(thetaK) < GasLiquidFlow.inclinationStratifiedAnnular * PI / 180 Then
                    ' Water area is the stratified liquid area at level 1 - 2hLk/D times the water
                    ' cut, and hLdk is its fraction of the pipe cross-section.
                    Dim Aedk As Double = mGasWaterModel.getALStratified(1 - 2 * hLk / Dgb) * Cb
                    Dim hLdk As Double = Aedk / (PI * Dgb ^ 2 / 4)
                    Dim ss As New Solver(Me)
                    ss.tolerance = 0.00005
                    Dim pvals(0) As Double
                    pvals(0) = hLdk
                    ss.lowbound = -0.98
                    ss.upbound = 0.99995
                    ' Solves (acos x - x·sqrt(1 - x²))/π = hLdk for x in [-0.98, 0.99995]; a
                    ' fraction of 0.5 gives x = 0.
                    Dim PctHoldup = ss.getSingleSolution(pvals, "Stratified Liquid Layer Thickness")
                    ' Thickness is (1 - x)·D/2, so x = 0 gives D/2 and x = -0.98 gives 0.99·D.
                    Cd = (1 - PctHoldup) * Dgb / 2
                    Me.getParameter(NameList.WATER_LAYER_THICKNESS).setValue(Cd, True, True, False, False)
                    If Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_INTERMITTENT _
                        Or Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_SLUG Then
                        UlK = mFlowCharacteristics.getSlugCylinderVelocity
                        Me.getParameter(NameList.WATER_LAYER_VELOCITY).setValue(UlK, True, True, False, False)
                    Else
                        UlK = mFlowCharacteristics.getInSituLiquidLayerVelocity
                        Me.getParameter(NameList.WATER_LAYER_VELOCITY).setValue(UlK, True, True, False, False)
                    End If
                Else
                    Cd = hLk * Cb
                    Me.getParameter(NameList.WATER_LAYER_THICKNESS).setValue(Cd, True, True, False, False)
                    If Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_INTERMITTENT _
                        Or Me.getParameter(NameList.FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_SLUG Then
                        UlK = mFlowCharacteristics.getSlugCylinderVelocity
                        Me.getParameter(NameList.WATER_LAYER_VELOCITY).setValue(UlK, True, True, False, False)
                    Else
                        UlK = mFlowCharacteristics.getInSituLiquidLayerVelocity
                        Me.getParameter(NameList.WATER_LAYER_VELOCITY).setValue(UlK, True, True, False, False)
                    End If
                End If
                Me.getParameter(NameList.WSS_IN_WATER_LAYER).setValue(mFlowCharacteristics.getWallLiquidShearStress, True, True, False, False)
            Else
                ' Under oil wetting the three water-layer outputs are NaN and the liquid layer
                ' velocity is reported instead.
                Me.getParameter(NameList.WATER_LAYER_THICKNESS).setValue(Double.NaN, True, True, False, False)
                Me.getParameter(NameList.WATER_LAYER_VELOCITY).setValue(Double.NaN, True, True, False, False)
                Me.getParameter(NameList.WSS_IN_WATER_LAYER).setValue(Double.NaN, True, True, False, False)
                Me.getParameter(NameList.LIQUID_LAYER_VELOCITY).setValue(mFlowCharacteristics.getInSituLiquidLayerVelocity, True, True, False, False)
            End If
            ' These are written in every wetting case, including slug values that
            ' setVisibilityAdvancedFlowParams hides for other patterns.
            Me.getParameter(NameList.GAS_LAYER_VELOCITY).setValue(mFlowCharacteristics.getInSituGasVelocity, True, True, False, False)
            Me.getParameter(NameList.LIQUID_HOLDUP).setValue(mFlowCharacteristics.getLiquidHoldUp, True, True, False, False)
            Me.getParameter(NameList.LIQUID_SLUG_HOLDUP).setValue(mFlowCharacteristics.getLiquidHoldUpSlug, True, True, False, False)
            Me.getParameter(NameList.LIQUID_SLUG_VELOCITY).setValue(mFlowCharacteristics.getSlugCylinderVelocity, True, True, False, False)
            Me.getParameter(NameList.LIQUID_FILM_VELOCITY).setValue(mFlowCharacteristics.getInSituLiquidFilmVelocity, True, True, False, False)
            Me.getParameter(NameList.LIQUID_FILM_THICKNESS).setValue(mFlowCharacteristics.getLiquidFilmThickness, True, True, False, False)
            Me.getParameter(NameList.RELATIVE_SLUG_LENGTH).setValue(mFlowCharacteristics.getRelativeSlugLength, True, True, False, False)
            Me.getParameter(NameList.SLUG_FREQUENCY).setValue(mFlowCharacteristics.getSlugFrequency, True, True, False, False)
            Me.getParameter(NameList.ENTRAINMENT_FRACTION).setValue(mFlowCharacteristics.getEntrainmentFraction, True, True, False, False)
            Me.getParameter(NameList.PRESSURE_GRADIENT).setValue(mFlowCharacteristics.getTotalPressureDrop, True, True, False, False)
        End If
    End Sub

    Public Overrides Function getWaterLayerVelocityParam() As Parameter
        Return Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY)
    End Function

    Private Function getCpMixture() As Double
        Trace.Write("WARNING: Need to implement getCpMixture in ThreePhaseFlow (Doe), done in line model")
        Return Double.NaN
    End Function

    Public Overrides Function getPlotSeries() As ArrayList
        ' Throws if the gas-water model does not exist yet. A map cached for the current
        ' FlowMapType is returned at once, without recalculation.
        modelCheck(Me.mGasWaterModel)
        Dim result As ArrayList = New ArrayList
        If flowMaps.ContainsKey(FlowMapType) Then
            notifyStateListeners()
            Return flowMaps(FlowMapType)
        End If
        ' The gas-liquid regime series come first; the wetting boundary, if traced, is appended
        ' after them.
        result.AddRange(mGasWaterModel.getPlotSeries)
        If Me.FlowMapType = FlowMapTypeThreePhase.PHASE_WETTING_BOUND_OF_WATER Then
            Dim curve As ArrayList = New ArrayList
            Dim x As Double  'log(vsg)
            Dim xlow As Double = -1
            Dim xhigh As Double = 2  'log(vsg)
            Dim incr As Double = 0.2
            Dim Cinv = Me.getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue
            Dim Cbulk = Me.getParameter(NameList.WATER_CUT).getDoubleValue
            ' The bound is traced only below 95% of the inversion point; an inversion point of 0.4
            ' needs a water cut under 0.38. From 0.38 up to 0.4 only a warning is traced, and at
            ' 0.4 or more a no-boundary message.
            If Cbulk < Cinv * 0.95 Then  'boundary exists if Cinv>=Cbulk and no boundary if Cbulk>=Cinv

                Trace.WriteLine("Calculation of phase wetting bound in three-phase flow has started", TraceEventType.Information.ToString)

                ' Progress is shifted so the first point reports 0; with x from -1 to 2, progress
                ' runs from 0 to 3.
                Dim shftXCoordinate As Double = 0
                If xlow < 0 Then
                    shftXCoordinate = -1 * xlow
                End If
                ' x is log10 of gas velocity in steps of 0.2, so vsg runs from 0.1 to 100 over 16
                ' nominal points.
                For x = xlow To xhigh Step incr
                    ' A stop request clears the flag and returns an empty list without caching it,
                    ' so the next request recalculates.
                    If FlowModel.StopFlowMapCalculation Then
                        FlowModel.StopFlowMapCalculation = False
                        notifyFlowMapStatusListenerToShow("Flow map calculation is stopped! Choose a Flow map to recalculate.", MESSAGE_OUTPUT_STATUS_BAR_CODE)
                        Trace.Write("Flow map calculation is stopped! Choose a Flow map to recalculate.", TraceEventType.Warning.ToString)
                        notifyStateListeners()
                        Return New ArrayList
                    End If
                    notifyFlowMapProgressListenerToUpdate(x + shftXCoordinate, xhigh + shftXCoordinate)
                    notifyFlowMapStatusListenerToShow("Calculating phase wetting bound for superficial gas velocity " & x.ToString(), MESSAGE_OUTPUT_STATUS_BAR_CODE)
                    Dim vsg As Double = Math.Pow(10, x)
                    loopCount = 0
                    curve.Add(New Point2D(vsg, calcCritLiquidVelocity(vsg)))

                Next
                ' (xhigh - xlow)/incr is 15, so the curve is accepted only with more than 15
                ' points; otherwise an error is traced and only the regime series remain.
                If curve.Count > (xhigh - xlow) / incr Then
                    Trace.WriteLine("Calculation of phase wetting bound in three-phase flow is done", TraceEventType.Information.ToString)
                    Dim angleK As Double = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue
                    Dim curveS As Series
                    ' Inclination is compared in degrees here to choose between the two series
                    ' names.
                    If Abs(angleK) < GasLiquidFlow.inclinationStratifiedAnnular Then
                        curveS = New Series(curve, NameList.W_IN_O_SD, Series.SeriesStyle.Connected_Points)
                    Else
                        curveS = New Series(curve, NameList.W_IN_O_CD, Series.SeriesStyle.Connected_Points)
                    End If
                    curveS.LineColor = System.Drawing.Color.HotPink
                    result.Add(curveS)
                Else
                    Trace.WriteLine("Calculation of phase wetting bound in three-phase flow was unsuccessful for the current condition", TraceEventType.Error.ToString)
                End If
            ElseIf Cbulk >= Cinv * 0.95 And Cbulk < Cinv Then
                Trace.WriteLine("Phase wetting bound cannot be calculated,  water cut is too close to the oil-water phase inversion point", TraceEventType.Warning.ToString)
            Else
                Trace.WriteLine("Phase wetting bound does not exist since water is the continuous phase", TraceEventType.Warning.ToString)
            End If
        End If

        notifyFlowMapStatusListenerToShow(NameList.FLOW_MAP_READY_MESSAGE, MESSAGE_OUTPUT_STATUS_BAR_CODE)
        notifyStateListeners()
        ' The result is cached even when it holds only the regime series, so a later request
        ' returns it without retrying the bound.
        If flowMaps.ContainsKey(FlowMapType) Then 'replace existing
            flowMaps(FlowMapType) = result
        Else 'add new map
            flowMaps.Add(FlowMapType, result)
        End If
        Return result
    End Function

    Public Overrides Function getPlotName() As String
        Return "Three Phase " + NameList.FLOW_REGIME_MAP
    End Function

    Public Overrides Function getPlotXAxisName() As String
        modelCheck(Me.mGasWaterModel)
        Return Nothing
    End Function

    Public Overrides Function getPlotYAxisName() As String
        modelCheck(Me.mGasWaterModel)
        Return "Superficial Liquid Velocity / (m/s)"
    End Function

    Public Overrides Function getPlotXAxisParam() As AbstractParameter
        modelCheck(mGasWaterModel)
        Return Me.mGasWaterModel.getPlotXAxisParam
    End Function

    Public Overrides Function getPlotYAxisParam() As AbstractParameter
        modelCheck(mGasWaterModel)
        Return Me.mGasWaterModel.getPlotYAxisParam
    End Function

    Public Function getGasLiquidModel() As GasLiquidFlow
        Return mGasWaterModel
    End Function

    Public Function getLiquidLiquidModel() As AbstractLiquidFlowModel
        Return mWaterOilModel
    End Function

    Private Sub modelCheck(ByVal m As AbstractModel)
        If m Is Nothing Then
            Throw New Exception(ModelNotCreatedException)
        End If
    End Sub

    Private Sub setLogicOfInversionPoint()
        Dim index As OptionParameter = Me.getParameter("Inversion Point Input")
        Dim IP As Parameter = Me.getParameter(NameList.OIL_WATER_INVERSION_POINT)
        ' Option 1 makes the inversion point an output and option 0 an input; any other value
        ' leaves its role unchanged.
        Select Case index.getIntegerValue
            Case 1
                IP.setAsOutput(True)
            Case 0
                IP.setAsInput()
        End Select
    End Sub

    Public Overrides Function getDescId() As String
        Return NameList.THREE_PHASE_FLOW_DESC
    End Function

    ''' <summary>
    ''' Creates a fresh instance tied to the given parent, or to this model's case when the parent
    ''' is Nothing; only the case link is set here.
    ''' </summary>
    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        Dim fp As New ThreePhaseWWFlow()
        If parent Is Nothing Then
            fp.setCorrosionCase(Me.getCorrosionCase())
        Else
            fp.setCorrosionCase(parent)
        End If

        Return fp
    End Function

    ''' <summary>
    ''' Solvable callback for every Solver this class creates: inputName picks the equation, result
    ''' is the trial unknown and p holds fixed inputs. A name that matches no branch returns 0.
    ''' </summary>
    Public Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double Implements Solvable.getFunctionValue
        Dim eq As Double
        ' Counts each evaluation across all equations.
        loopCount += 1

        ' Solving for critical liquid velocity for given vsg constrained by phase wetting requirement
        ' Vsl-Usl_Cr
        If inputName = "Water Critical Concentration" Then
            ' p(1) is the inversion point, passed as Cb, so the residual is concentration minus
            ' the inversion point.
            Dim usl As Double = result
            Dim usg As Double = p(0)
            Dim cinv = p(1)
            eq = calcLiquidVelocityConc(usg, usl, cinv)
            ' this is water concentration at pipe inlet
        ElseIf inputName = "Water Concentration" Then
            ' Builds the droplet inputs for calcWaterDistribution from the current gas-water
            ' state: largest droplet, characteristic radius, settling velocity, layer thickness
            ' and layer area. Only cp varies between evaluations.
            Dim hLS As Double
            Dim cp As Double = result
            Dim EM = calcMeanEnergyDis()
            Dim Ustausc = calcFrictionVelK()
            Dim hLk As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerThicknessK
            Dim Aedk As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerAreaK
            Dim Cbulk = Me.getParameter(NameList.WATER_CUT).getDoubleValue
            Dim sigmalo = Me.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
            Dim rhoO = Me.getParameter(NameList.OIL_DENSITY).getDoubleValue
            Dim rhoW = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue
            Dim mrO = Me.getParameter(NameList.OIL_VISCOSITY).getDoubleValue
            Dim mrW = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
            Dim maxD As Double = mWaterOilModel.calcMaxDropSize(sigmalo, rhoO, mrO, rhoW, mrW, EM, Cbulk)
            Dim mLamda As Double = 3.5
            Dim K As Double = Pow(1.75, mLamda)
            ' R is about 0.515·maxD; for example, maxD = 200 µm gives R ≈ 103 µm.
            Dim R As Double = maxD * Pow(-Log(0.5) / K, 1 / mLamda)
            ' Ug0 has the form of a Morton number built from fluid properties alone, and D0 is a
            ' Bond number for radius R.
            Dim Ug0 = GRAVACCELERATION * Pow(mrO, 4) * Abs(rhoW - rhoO) / (Pow(rhoO, 2) * Pow(sigmalo, 3))
            Dim D0 = GRAVACCELERATION * Pow(R, 2) * Abs(rhoW - rhoO) / sigmalo
            Dim Ur = mWaterOilModel.calcSettlingVel(R, rhoO, mrO, rhoW, mrW, Ug0, D0)
            Return calcWaterDistribution(Ur, maxD, Ustausc, hLk, Aedk, cp)
        ElseIf inputName = "Dcrit" Then
            'liquid velocity Vs-Usl_Dcr critical liquid velocity based on Dcr
            Dim usl As Double = result
            Dim usg As Double = p(0)
            ' Dcrit and Dlift pass only the gas velocity in p; the trial liquid velocity arrives
            ' as result.
            Return calcLiquidVelocityDcrit(usg, usl)
        ElseIf inputName = "Dlift" Then
            Dim usl As Double = result
            Dim usg As Double = p(0)
            Return calcLiquidVelocityDlift(usg, usl)
        ElseIf inputName = "Stratified Liquid Layer Thickness" Then 'eg 21-1
            Dim ALS As Double = result
            Dim cG = p(0)
            ' Fraction of a circle's area beyond the chord at dimensionless position x: 1 at x =
            ' -1, 0.5 at x = 0 and 0 at x = 1. The target fraction p(0) is subtracted.
            Return (Acos(ALS) - ALS * Sqrt(1 - Pow(ALS, 2))) / PI - cG
        End If
        ' eq is set only by the "Water Critical Concentration" branch; every other known name
        ' returns directly.
        Return eq
    End Function

End Class
