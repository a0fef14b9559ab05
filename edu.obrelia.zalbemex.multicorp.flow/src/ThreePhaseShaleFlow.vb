' Couples two sub-models to predict gas-oil-water flow and which liquid wets the pipe wall. An
' oil-water model supplies the liquid mixture's density, viscosity and velocity, and a gas-liquid
' model then treats that mixture as its water phase to find the flow pattern and flow
' characteristics. calculating runs a fixed order: configure the oil-water model, derive the
' mixture fields, configure the gas-liquid model, compute its pattern, then decide the wetting
' phase. Droplet-size, friction-velocity and energy-dissipation helpers all read the gas-liquid
' model's current flow characteristics, so they only give meaningful values after that model has
' been calculated. Through Solvable, a Solver searches for critical superficial liquid velocities
' and a bottom water concentration, and getPlotSeries traces those velocities to draw a
' phase-wetting boundary on the flow map.
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.globalresources.NameList
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.util.plot
<Serializable()>
Public Class ThreePhaseShaleFlow
    Inherits AbstractGasFlowModel
    Implements Solvable

    ''' <summary>
    ''' Gas-liquid sub-model whose water phase is the oil-water mixture; it is Nothing until
    ''' calculating runs configureGasWaterModel, and many helpers below change its velocities and
    ''' recompute it.
    ''' </summary>
    Private mGasWaterModel As GasLiquidFlow
    ''' <summary>
    ''' Oil-water sub-model built in configureWaterOilModel; it provides the mixture properties and
    ''' the drop-size, lift and settling-velocity correlations.
    ''' </summary>
    Private mWaterOilModel As OilWaterWWFlow
    ''' <summary>
    ''' Snapshot of the gas-liquid model's flow characteristics, refreshed only in
    ''' collectOutputValues.
    ''' </summary>
    Private mFlowCharacteristics As FlowCharacteristics
    ''' <summary>
    ''' Mixture density, viscosity and velocity from the oil-water model; calculating sets them
    ''' before configureGasWaterModel writes them into the gas-liquid model as water density, water
    ''' viscosity and superficial water velocity.
    ''' </summary>
    Private mMixtureDensity As Double
    Private mMixtureViscosity As Double
    Private mMixtureVelocity As Double
    ''' <summary>
    ''' Superficial liquid velocity search limits for the critical-velocity solvers; the 0.01 value
    ''' is also returned when no root is found.
    ''' </summary>
    Private vslSolverUpbound As Double = 100
    Private vslSolverLowbound As Double = 0.01

    ''' <summary>
    ''' Message thrown by modelCheck when a plot accessor is used before the gas-liquid sub-model
    ''' exists.
    ''' </summary>
    Private ModelNotCreatedException As String = "WARNING: Can not create the graph for three phase flow before calculation"

    ''' <summary>
    ''' Selects which map getPlotSeries builds and is the key of the flowMaps cache;
    ''' FlowPatternPhaseWetting adds the wetting boundary curve to the pattern map.
    ''' </summary>
    Public Enum FlowMapStyle
        FlowPattern = 0
        FlowPatternPhaseWetting = 1
    End Enum

    Public Sub New(ByVal cc As AbstractCase)
        MyBase.New(cc)
        mModelName = NameList.MODEL_NAME_THREE_PHASE_WW_FLOW
    End Sub

    Public Sub New()
        mModelName = NameList.MODEL_NAME_THREE_PHASE_WW_FLOW
    End Sub

    Public Overrides Function getFlowType() As Integer
        Return 4
    End Function

    Private Sub configureWaterOilModel()
        ' mCorrosionCase is held and assigned back around the Clone call, so the field refers to
        ' the same case object after cloning, and the sub-model is built on the copy instead.
        Dim mCase As AbstractCase = mCorrosionCase
        Dim caseCopy As AbstractCase = mCorrosionCase.Clone()
        mCorrosionCase = mCase
        mWaterOilModel = New OilWaterWWFlow(caseCopy)
        ' Defaults are loaded first so that the values copied below overwrite them, not the other
        ' way round.
        mWaterOilModel.readDefaultValue(DataController.getDefaultXDoc, True)
        ' The pipeline model is taken from the case held by DataController and cloned onto the
        ' copied case before its pipe parameter group is imported.
        Dim line As AbstractModel = DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_PIPELINE)
        Dim mPipe As PipeLine = line.Clone(caseCopy, True)
        If mPipe IsNot Nothing Then
            mWaterOilModel.importParamGroups(mPipe, "Pipe Properties")
        End If
        ' Hard limits are switched off so that the values copied from this model are accepted even
        ' when outside the sub-model's own limits.
        mWaterOilModel.CheckHardLimit = False

        'Constructing the oil-water model
        mWaterOilModel.getParameter(NameList.OIL_DENSITY).setValue(getParameter(NameList.OIL_DENSITY).getDoubleValue, True, True, False, False)
        ' Each line copies one input of this model into the oil-water sub-model, so it sees the
        ' same fluids, geometry, velocities and water cut; a new input the oil-water model needs
        ' must be added here too.
        mWaterOilModel.getParameter(NameList.OIL_VISCOSITY).setValue(getParameter(NameList.OIL_VISCOSITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.WATER_DENSITY).setValue(getParameter(NameList.WATER_DENSITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.WATER_VISCOSITY).setValue(getParameter(NameList.WATER_VISCOSITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).setValue(getParameter(NameList.OIL_WATER_INTERFACIAL_TENSION).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.CONTACT_ANGLE).setValue(getParameter(NameList.CONTACT_ANGLE).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.EMULSION_VISCOSITY_CALCULATION).setValue(getParameter(NameList.EMULSION_VISCOSITY_CALCULATION).getIntegerValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.OIL_TYPE).setValue(getParameter(NameList.OIL_TYPE).getIntegerValue, True, True, False, False)
        ' The inversion-point option is looked up by its literal name here and in
        ' setLogicOfInversionPoint, so both places must change together.
        mWaterOilModel.getParameter("Inversion Point Input").setValue(getParameter("Inversion Point Input").getIntegerValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.OIL_WATER_INVERSION_POINT).setValue(getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.DROPLET_FACTOR).setValue(getParameter(NameList.DROPLET_FACTOR).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.SECTION_DIAMETER).setValue(getParameter(NameList.SECTION_DIAMETER).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.SECTION_INCLINATION).setValue(getParameter(NameList.SECTION_INCLINATION).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.PIPE_ROUGHNESS).setValue(getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.VELOCITY_INPUT_TYPE).setValue(getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue(getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.MIXTURE_VELOCITY).setValue(getParameter(NameList.MIXTURE_VELOCITY).getDoubleValue, True, True, False, False)
        mWaterOilModel.getParameter(NameList.WATER_CUT).setValue(getParameter(NameList.WATER_CUT).getDoubleValue, True, True, False, False)
    End Sub

    Private Sub configureGasWaterModel()

        ' Unlike the oil-water model, this sub-model depends on mMixtureDensity, mMixtureViscosity
        ' and mMixtureVelocity, so it must be configured only after calculating has set them.
        System.Diagnostics.Trace.WriteLine("Calculation of gas-water model in three-phase flow is started.", TraceEventType.Start.ToString)

        Dim mCase As AbstractCase = mCorrosionCase
        Dim caseCopy As AbstractCase = mCorrosionCase.Clone()
        mCorrosionCase = mCase
        ' Built on a fresh case copy and with pipe data cloned the same way as in
        ' configureWaterOilModel.
        mGasWaterModel = New GasLiquidFlow(caseCopy)
        mGasWaterModel.readDefaultValue(DataController.getDefaultXDoc, True)
        Dim line As AbstractModel = DataController.getCorrosionCase.getModel(NameList.MODEL_TYPE_PIPELINE)
        Dim mPipe As PipeLine = line.Clone(caseCopy, True)
        If mPipe IsNot Nothing Then
            mGasWaterModel.importParamGroups(mPipe, "Pipe Properties")
        End If
        mGasWaterModel.CheckHardLimit = False

        ' The oil-water mixture stands in for the water phase: its density, viscosity and velocity
        ' replace the water values of the gas-liquid model.
        mGasWaterModel.getParameter(NameList.WATER_DENSITY).setValue(mMixtureDensity, True, True, False, False)
        mGasWaterModel.getParameter(NameList.WATER_VISCOSITY).setValue(mMixtureViscosity, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(mMixtureVelocity, True, True, False, False)

        'Constructing the gas-water model
        mGasWaterModel.getParameter(NameList.GAS_PROPERTIES_INPUT).setValue(getParameter(NameList.GAS_PROPERTIES_INPUT).getIntegerValue, True, True, False, False)
        ' The gas inputs and the pipe geometry are copied from this model after the mixture
        ' values; none of these lines touch the three water parameters set above.
        mGasWaterModel.getParameter(NameList.VELOCITY_INPUT_TYPE).setValue(getParameter(NameList.VELOCITY_INPUT_TYPE).getIntegerValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.GAS_DENSITY).setValue(getParameter(NameList.GAS_DENSITY).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.GAS_VISCOSITY).setValue(getParameter(NameList.GAS_VISCOSITY).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).setValue(getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SECTION_DIAMETER).setValue(getParameter(NameList.SECTION_DIAMETER).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SECTION_INCLINATION).setValue(getParameter(NameList.SECTION_INCLINATION).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).setValue(getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue, True, True, False, False)

    End Sub

    ''' <summary>
    ''' Returns 1000 times the difference between the water held in the liquid layer for a given
    ''' bottom concentration Cb and the water the water cut requires, so a Solver root in Cb
    ''' balances the two. The layer is cut into slices, the concentration is decayed slice by slice
    ''' upward, and the slice amounts are summed.
    ''' </summary>
    Public Function calcWaterDistribution(ByVal Us As Double, ByVal dmax As Double, ByVal UfricK As Double, ByVal hLK As Double, ByVal AK As Double, ByVal Cb As Double) As Double


        ' The flow pattern read here must come from a gas-liquid model already calculated for the
        ' current velocities.
        Dim flowpattern As String = mGasWaterModel.getFlowPattern()

        Dim WaterCut As Double = getParameter(WATER_CUT).getDoubleValue
        Dim OilDensity As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim Waterdensity As Double = getParameter(WATER_DENSITY).getDoubleValue
        Dim D As Double = getParameter(SECTION_DIAMETER).getDoubleValue
        ' Inclination is converted from degrees to radians and its magnitude is capped below;
        ' after the cap only its cosine and absolute value are used, so the sign it ends with does
        ' not change the result.
        Dim angle As Double = getParameter(SECTION_INCLINATION).getDoubleValue * Math.PI / 180.0

        If Math.Abs(angle) > 1.5664330036649106 Then
            angle = 1.5664330036649106
        End If
        Dim Ci As Double
        ' Layer count is twice the layer thickness over the largest drop size, capped at 20; for
        ' example hLK = 0.02 and dmax = 0.002 give 20 slices of delh = 0.001, while dmax = 0.004
        ' gives 10 slices of 0.002.
        Dim maxlayer As Integer = CInt(Math.Min(Math.Round(2 * hLK / dmax), 20.0))
        Dim delh As Double = hLK / maxlayer
        Dim ht As Double
        Dim Y As Double
        ' Fixed factor in the mixing term below; the term scales with friction velocity times
        ' layer thickness.
        Dim slip As Double = 0.255
        Dim reynoldsFriction As Double
        Dim area As Double

        ' calculate the Reynolds number
        If hLK = D Then
            ' Halved when the liquid layer fills the whole diameter.
            reynoldsFriction = slip * UfricK * hLK / 2
        Else
            reynoldsFriction = slip * UfricK * hLK
        End If

        ' Annular and intermittent patterns at inclinations at or above the stratified-annular
        ' limit use a flat film of unit width; all other cases use circular-segment slices whose
        ' width changes with height.
        If (flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Or flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR) Or flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR_MIST)) And Math.Abs(angle) >= GasLiquidFlow.inclinationStratifiedAnnular * Math.PI / 180 Then 'Annular 
            ' calculate the water concentration possibly at the height K
            Ci = Cb
            ' The first slice holds the bottom concentration Cb over its full thickness.
            Y = Ci * delh ' water volume at layer K
            ' The loop steps by a Double delh, so the slice count depends on floating-point
            ' accumulation; the first slice was added before the loop.
            For ht = 2 * delh To hLK Step delh
                ' Each slice's concentration is the one below reduced in proportion to settling
                ' velocity times cos(angle), slice thickness and the oil fraction (1 - Ci), over
                ' the mixing term.
                Ci = Ci * (1 - delh / reynoldsFriction * Us * Math.Cos(angle) * (1 - Ci)) ' concentration of layer K
                Y = Y + Ci * delh
            Next
            ' Film case compares water per unit width with layer thickness times water cut.
            calcWaterDistribution = (Y - hLK * WaterCut) * 1000
        Else
            ' calculate the water concentration possibly at the height K
            Ci = Cb
            ' Chord width of a circle of diameter D at height h is D*sqrt(1-(1-2h/D)^2), equal to
            ' 2*sqrt(h*(D-h)); times delh it gives the slice area, evaluated at the slice
            ' mid-height (delh/2 for the first slice).
            area = D * Math.Sqrt(1 - (1 - 2 * (delh / 2) / D) ^ 2) * delh ' water area at first layer delh/2
            Y = Ci * area ' water volume at first layer delh/2
            For ht = 2 * delh To hLK Step delh
                ' Each later slice takes its chord width at mid-height ht - delh/2.
                area = D * Math.Sqrt(1 - (1 - 2 * (ht - delh / 2) / D) ^ 2) * delh 'water area at layer K
                Ci = Ci * (1 - delh / reynoldsFriction * Us * Math.Cos(angle) * (1 - Ci)) 'concentration of layer K
                Y = Y + Ci * area
            Next
            ' Segment case compares water area with the layer area AK times water cut.
            calcWaterDistribution = (Y - AK * WaterCut) * 1000
        End If

    End Function

    ''' <summary>
    ''' Residual for the "Water Critical Concentration" search: sets trial gas and liquid
    ''' superficial velocities on the gas-liquid model, recalculates it, and returns the computed
    ''' water concentration minus the target Cb, which getFunctionValue fills with the inversion
    ''' point. The sub-model keeps the last trial velocities afterwards.
    ''' </summary>
    Public Function calcLiquidVelocityConc(ByVal Usg As Double, ByVal Usl As Double, ByVal Cb As Double) As Double
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(Usg, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(Usl, True, True, False, False)

        Dim Contact_Angle As Double = getParameter(CONTACT_ANGLE).getDoubleValue * Math.PI / 180 ' Value of contact angle in radians

        ' A contact angle above 90 degrees selects the hydrophobic calculation path of the
        ' gas-liquid model; 90 degrees or less selects the hydrophilic one.
        If Contact_Angle > 0.5 * Math.PI Then
            mGasWaterModel.calFlowCharactersticsAndFlowPatternHydrophobic()
        Else
            mGasWaterModel.calFlowCharactersticsAndFlowPatternHydrophilic()
        End If

        Dim Cplus As Double = calcWaterConcPlus()
        calcLiquidVelocityConc = Cplus - Cb

    End Function

    Public Function calcCritLiquidVelocityConc(ByVal Usg As Double) As Double
        ' Finds the superficial liquid velocity where the water concentration from
        ' calcWaterConcPlus equals the inversion point, for one gas velocity.
        Dim three_phase_solver As New Solver(Me)
        three_phase_solver.tolerance = 0.005
        Dim input_values(1) As Double
        input_values(0) = Usg
        ' The second input is the inversion point; getFunctionValue passes it as the target
        ' concentration.
        input_values(1) = getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue
        three_phase_solver.NofMaxSolutions = 1
        three_phase_solver.RootFinderStepIncrement = -10
        ' lowbound takes the 100 limit and upbound the 0.01 limit, paired with a negative step
        ' increment under log stepping, and only the first bracketing interval is kept.
        three_phase_solver.lowbound = vslSolverUpbound
        three_phase_solver.upbound = vslSolverLowbound
        three_phase_solver.findNumberofSolutions(input_values, "Water Critical Concentration", "Log Increment")
        If three_phase_solver.NofSolutions > 0 Then
            ' The bracket found by the scan narrows the bounds before the single-root solve.
            three_phase_solver.lowbound = three_phase_solver.LowIntervals(0)
            three_phase_solver.upbound = three_phase_solver.HighIntervals(0)
            calcCritLiquidVelocityConc = three_phase_solver.getSingleSolution(input_values, "Water Critical Concentration")
        Else
            ' Without a bracketing interval the lower search limit of 0.01 is returned as the
            ' critical velocity.
            calcCritLiquidVelocityConc = vslSolverLowbound
        End If

    End Function

    ''' <summary>
    ''' Returns the water concentration near the bottom of the liquid layer. It returns 1.0 whenever
    ''' the flow cannot keep water dispersed and otherwise solves calcWaterDistribution for the
    ''' bottom concentration.
    ''' </summary>
    Public Function calcWaterConcPlus() As Double

        Dim flowpattern As String = mGasWaterModel.getFlowPattern()

        Dim OilDensity As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim Waterdensity As Double = getParameter(WATER_DENSITY).getDoubleValue
        Dim Cb As Double = getParameter(WATER_CUT).getDoubleValue
        Dim Ul As Double
        ' In slug or intermittent flow the liquid velocity is the superficial water velocity
        ' divided by the liquid holdup, e.g. 0.3 m/s over 0.5 gives 0.6 m/s; other patterns take
        ' the in-situ liquid velocity.
        If flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
            Ul = mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue / mGasWaterModel.getFlowCharacteristics.getLiquidHoldUp
        Else
            Ul = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocity
        End If

        Dim Dh As Double = mGasWaterModel.getFlowCharacteristics.getHydraulicLiqDiameter

        ' Velocity scaled by sqrt(oil density / (density difference * g * hydraulic diameter));
        ' below 1 the method returns 1.0.
        Dim WeberNo As Double = Math.Sqrt(OilDensity / Math.Abs(Waterdensity - OilDensity) / GRAVACCELERATION / Dh) * Ul

        If WeberNo < 1.0 Then
            calcWaterConcPlus = 1.0
            Exit Function
        Else
            ' Reynolds number uses the gas-liquid model's water properties, which are the mixture
            ' values; below 2100 the result is 1.0.
            Dim ReynoldsNo As Double = mGasWaterModel.getParameter(NameList.WATER_DENSITY).getDoubleValue * Ul * Dh / mGasWaterModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
            If ReynoldsNo < 2100.0 Then
                calcWaterConcPlus = 1.0
                Exit Function
            Else
                ' For example Dmax = 0.001 and a layer 0.0025 thick gives 0.0025 <= 0.003, so the
                ' result is 1.0.
                Dim Dmax As Double = calcMaxDropSize3P()
                Dim Th As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerThicknessK
                If Th <= 3 * Dmax Then
                    calcWaterConcPlus = 1.0
                    Exit Function
                Else
                    ' Slug flow must also pass the same three-drop-size test on its film
                    ' thickness.
                    If flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
                        Dim FilmThickness As Double = mGasWaterModel.getFlowCharacteristics.getLiquidFilmThickness
                        If FilmThickness <= 3 * Dmax Then
                            calcWaterConcPlus = 1.0
                            Exit Function
                        End If
                    End If
                    ' The root is searched between 90 percent of the water cut and 1; a water cut
                    ' of 0.2 gives bounds 0.18 and 1.
                    Dim watersolver As New Solver(Me)
                    watersolver.tolerance = 0.0001
                    watersolver.lowbound = Cb * 0.9
                    watersolver.upbound = 1
                    calcWaterConcPlus = watersolver.getSingleSolution("Water Concentration")
                    Exit Function
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Same solve as the last step of calcWaterConcPlus, but with none of its early returns, so it
    ''' always calls the solver.
    ''' </summary>
    Public Function calcWaterConc() As Double


        Dim Cb As Double = getParameter(WATER_CUT).getDoubleValue


        Dim watersolver As New Solver(Me)
        watersolver.tolerance = 0.0001
        watersolver.lowbound = Cb * 0.9
        watersolver.upbound = 1
        calcWaterConc = watersolver.getSingleSolution("Water Concentration")

    End Function

    ''' <summary>
    ''' Critical drop size from a gravity balance; where the layer is no more than three drop sizes
    ''' thick it returns dmax unchanged, which makes Dcrit minus Dmax zero in
    ''' calcLiquidVelocityDcrit.
    ''' </summary>
    Public Function calcCritDropSizeGravity(ByVal dmax As Double, ByVal Ufric As Double, ByVal hLK As Double) As Double

        If hLK / dmax <= 3.0 Then
            calcCritDropSizeGravity = dmax
        Else

            Dim g As Double = GRAVACCELERATION
            Dim OilDensity As Double = getParameter(OIL_DENSITY).getDoubleValue
            Dim WaterDensity As Double = getParameter(WATER_DENSITY).getDoubleValue
            Dim inclination As Double = getParameter(SECTION_INCLINATION).getDoubleValue * Math.PI / 180.0
            If Math.Abs(inclination) > 1.5664330036649106 Then
                inclination = 1.5664330036649106
            End If
            Const CvD As Double = 0.75
            ' Example: oil 800, water 1000, Ufric 0.05 and horizontal pipe give
            ' 0.75*800/200/9.81*0.0025, about 0.00076 m; the cosine makes the size grow as
            ' inclination steepens.
            calcCritDropSizeGravity = CvD * OilDensity / Math.Abs(WaterDensity - OilDensity) / g / Math.Cos(inclination) * 1 * Ufric ^ 2
        End If

    End Function

    ''' <summary>
    ''' Critical drop size from a deformation balance using the interfacial tension, with the same
    ''' three-drop-size shortcut as calcCritDropSizeGravity.
    ''' </summary>
    Public Function calcCritDropSizeDef(ByVal dmax As Double, ByVal hLK As Double) As Double

        If hLK / dmax <= 3.0 Then
            calcCritDropSizeDef = dmax
        Else
            Dim g As Double = GRAVACCELERATION
            Dim OilDensity As Double = getParameter(OIL_DENSITY).getDoubleValue
            Dim WaterDensity As Double = getParameter(WATER_DENSITY).getDoubleValue
            Dim inclination As Double = getParameter(SECTION_INCLINATION).getDoubleValue * Math.PI / 180.0
            If Math.Abs(inclination) > 1.5664330036649106 Then
                inclination = 1.5664330036649106
            End If
            Dim inclination1 As Double
            ' Above 45 degrees the complementary angle is used, so 60 degrees is evaluated as 30
            ' degrees; the cosine term thus never uses an angle above 45 degrees.
            If Math.Abs(inclination) > 0.25 * Math.PI Then
                inclination1 = 0.5 * Math.PI - Math.Abs(inclination)
            Else
                inclination1 = inclination
            End If
            Dim IFT As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
            Const CvF As Double = 0.4
            ' Example: IFT 0.03, density difference 200 and zero inclination give
            ' sqrt(0.4*0.03/200/9.81), about 0.0025 m.
            calcCritDropSizeDef = Math.Sqrt(CvF * IFT / Math.Abs(WaterDensity - OilDensity) / g / Math.Cos(inclination1))
        End If

    End Function

    ''' <summary>
    ''' Residual for the "Dcrit" search: after recalculating the gas-liquid model at the trial
    ''' velocities it returns the gravity critical drop size minus the largest drop size, so the
    ''' root is where they are equal.
    ''' </summary>
    Public Function calcLiquidVelocityDcrit(ByVal Usg As Double, ByVal Usl As Double) As Double
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(Usg, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(Usl, True, True, False, False)
        Dim Contact_Angle As Double = getParameter(CONTACT_ANGLE).getDoubleValue * Math.PI / 180 ' Value of contact angle in radians

        If Contact_Angle > 0.5 * Math.PI Then
            mGasWaterModel.calFlowCharactersticsAndFlowPatternHydrophobic()
        Else
            mGasWaterModel.calFlowCharactersticsAndFlowPatternHydrophilic()
        End If

        ' These reads depend on the recalculation above, so they must stay after it.
        Dim layerThickness As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerThicknessK
        Dim ED As Double = calcMeanEnergyDis()
        Dim Ufric As Double = calcFrictionVel()
        Dim WaterCut As Double = getParameter(WATER_CUT).getDoubleValue
        Dim Tension1 As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim OilDensity As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim Waterdensity As Double = getParameter(WATER_DENSITY).getDoubleValue
        Dim Poil As Double = getParameter(OIL_VISCOSITY).getDoubleValue
        Dim Pwater As Double = getParameter(WATER_VISCOSITY).getDoubleValue
        ' Dmax here comes from the oil-water model's correlation with the energy dissipation of
        ' the gas-liquid flow, not from calcMaxDropSize3P.
        Dim Dmax As Double = mWaterOilModel.calcMaxDropSize(Tension1, OilDensity, Poil, Waterdensity, Pwater, ED, WaterCut)
        Dim Dcrit As Double = calcCritDropSizeGravity(Dmax, Ufric, layerThickness)
        calcLiquidVelocityDcrit = Dcrit - Dmax

        Return calcLiquidVelocityDcrit
    End Function

    ''' <summary>
    ''' Same scan-then-solve scheme as calcCritLiquidVelocityConc, with Usg as the only solver input
    ''' and 0.01 returned when no bracket is found.
    ''' </summary>
    Public Function calcCritLiquidVelocityDcrit(ByVal Usg As Double) As Double
        Dim three_phase_solver As New Solver(Me)
        three_phase_solver.tolerance = 0.005
        Dim input_values(0) As Double
        input_values(0) = Usg
        three_phase_solver.NofMaxSolutions = 1
        three_phase_solver.RootFinderStepIncrement = -10
        three_phase_solver.lowbound = vslSolverUpbound
        three_phase_solver.upbound = vslSolverLowbound
        three_phase_solver.findNumberofSolutions(input_values, "Dcrit", "Log Increment")
        If three_phase_solver.NofSolutions > 0 Then
            three_phase_solver.lowbound = three_phase_solver.LowIntervals(0)
            three_phase_solver.upbound = three_phase_solver.HighIntervals(0)
            calcCritLiquidVelocityDcrit = three_phase_solver.getSingleSolution(input_values, "Dcrit")
        Else
            calcCritLiquidVelocityDcrit = vslSolverLowbound
        End If
    End Function

    ''' <summary>
    ''' Bisects for the drop diameter where lift minus buoyancy-gravity minus an interfacial-tension
    ''' term changes sign, searching from 0.5 percent of dmax up to dmax, and returns the smaller of
    ''' that diameter and dmax.
    ''' </summary>
    Public Function calcCritDropSizeLift(ByVal dmax As Double, ByVal Ufric As Double) As Double
        Dim g As Double = GRAVACCELERATION
        Dim Tension1 As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim OilDensity As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim WaterDensity As Double = getParameter(WATER_DENSITY).getDoubleValue
        Dim Poil As Double = getParameter(OIL_VISCOSITY).getDoubleValue
        Dim Pwater As Double = getParameter(WATER_VISCOSITY).getDoubleValue
        ' Inclination (gamma) and contact angle (theta) are converted from degrees to radians.
        Dim gamma As Double = getParameter(SECTION_INCLINATION).getDoubleValue * Math.PI / 180.0
        Dim theta As Double = getParameter(CONTACT_ANGLE).getDoubleValue * Math.PI / 180.0
        If Math.Abs(gamma) > 1.5664330036649106 Then
            gamma = 1.5664330036649106
        End If
        Dim CD As Double
        Dim CL As Double
        Dim UDB As Double
        Dim D1 As Double

        Dim D0 As Double = dmax
        ' The lower end of the bracket is 0.5 percent of dmax; for dmax = 0.002 the search starts
        ' on [0.00001, 0.002].
        Dim D_low As Double = 0.005 * D0
        Dim D_high As Double = D0

        If Math.Abs(gamma) > 1.5664330036649106 Then
            gamma = 1.5664330036649106
        End If

        ' Stops when half the bracket is at most 1e-6; if dmax is about 2e-6 or less the loop
        ' never runs, D1 stays 0 and the result is 0.
        Do While Math.Abs((D_high - D_low) / 2) > 1.0E-06
            CL = mWaterOilModel.calcLiftCoefficient(OilDensity * mWaterOilModel.calcBoundLayerVel(Ufric, OilDensity, Poil, D_low / 2.0) * D_low / Poil)
            UDB = mWaterOilModel.calcBoundLayerVel(Ufric, OilDensity, Poil, D_low / 2.0)
            ' Residual at the lower end: lift from the boundary-layer velocity at the drop's half
            ' diameter, minus the gravity term in D squared, minus the tension term in sin(theta)
            ' squared.
            CD = D_low * OilDensity * CL * UDB ^ 2 / 8 - D_low ^ 2 * Math.Abs(WaterDensity - OilDensity) * g * Math.Cos(gamma) / 6 - Tension1 * Math.Sin(theta) ^ 2 ' Lift term; Gravity term; IFT term
            D1 = (D_low + D_high) / 2
            CL = mWaterOilModel.calcLiftCoefficient(OilDensity * mWaterOilModel.calcBoundLayerVel(Ufric, OilDensity, Poil, D1 / 2.0) * D1 / Poil)
            UDB = mWaterOilModel.calcBoundLayerVel(Ufric, OilDensity, Poil, D1 / 2)
            Dim Cd1 As Double = D1 * OilDensity * CL * UDB ^ 2 / 8 - D1 ^ 2 * Math.Abs(WaterDensity - OilDensity) * g * Math.Cos(gamma) / 6 - Tension1 * Math.Sin(theta) ^ 2 ' Lift term; Gravity term; IFT term
            ' A sign change between the lower end and the midpoint keeps the lower half; otherwise
            ' the bracket moves up, so with no sign change anywhere D1 converges toward dmax.
            If CD * Cd1 < 0 Then
                D_high = D1
            Else
                D_low = D1
            End If
        Loop

        ' D1 is the last midpoint, not the final bracket centre.
        calcCritDropSizeLift = Math.Min(dmax, D1)
    End Function

    ''' <summary>
    ''' Residual for the "Dlift" search: gravity critical drop size at the actual roughness minus
    ''' the lift critical drop size at zero roughness. It is only reached through
    ''' calcCritLiquidVelocity when the contact angle exceeds 90 degrees, so it always takes the
    ''' hydrophobic path.
    ''' </summary>
    Public Function calcLiquidVelocityDlift(ByVal Usg As Double, ByVal Usl As Double) As Double
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(Usg, True, True, False, False)
        mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(Usl, True, True, False, False)

        mGasWaterModel.calFlowCharactersticsAndFlowPatternHydrophobic()
        Dim Ufric As Double = calcFrictionVel()
        Dim layerThickness As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerThicknessK

        Dim ED As Double = calcMeanEnergyDis()

        Dim WaterCut As Double = getParameter(WATER_CUT).getDoubleValue
        Dim Tension1 As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim OilDensity As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim Waterdensity As Double = getParameter(WATER_DENSITY).getDoubleValue
        Dim Poil As Double = getParameter(OIL_VISCOSITY).getDoubleValue
        Dim Pwater As Double = getParameter(WATER_VISCOSITY).getDoubleValue
        ' Dmax and Dcrit are taken before the roughness change below, so they use the
        ' characteristics at the actual roughness.
        Dim Dmax As Double = mWaterOilModel.calcMaxDropSize(Tension1, OilDensity, Poil, Waterdensity, Pwater, ED, WaterCut)
        Dim Dcrit As Double = calcCritDropSizeGravity(Dmax, Ufric, layerThickness)

        ' Dcrit above was computed from the friction velocity at the actual roughness. The
        ' lift criterion then uses a friction velocity recomputed with zero roughness. The
        ' actual roughness is put back on the sub-model afterwards.
        Dim roughness As Double = mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue
        If roughness > 0 Then
            mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).setValue(0, False, True, False, False)
            mGasWaterModel.calFlowCharacterstics()
        End If
        ' With zero roughness to start with, no recalculation is needed and this friction velocity
        ' equals the one above.
        Ufric = calcFrictionVel()
        If roughness > 0 Then
            mGasWaterModel.getParameter(NameList.PIPE_ROUGHNESS).setValue(roughness, False, True, False, False)
            mGasWaterModel.calFlowCharacterstics()
        End If
        ' The lift balance starts its bisection from Dmax.
        Dim Dlift As Double = calcCritDropSizeLift(Dmax, Ufric)
        calcLiquidVelocityDlift = Dcrit - Dlift

        Return calcLiquidVelocityDlift
    End Function

    ''' <summary>
    ''' Same scan-then-solve scheme as calcCritLiquidVelocityDcrit but on the "Dlift" residual.
    ''' </summary>
    Public Function calcCritLiquidVelocityDlift(ByVal Usg As Double) As Double
        Dim three_phase_solver As New Solver(Me)
        three_phase_solver.tolerance = 0.005
        Dim input_values(0) As Double
        input_values(0) = Usg
        three_phase_solver.NofMaxSolutions = 1
        three_phase_solver.RootFinderStepIncrement = -10
        three_phase_solver.lowbound = vslSolverUpbound
        three_phase_solver.upbound = vslSolverLowbound
        three_phase_solver.findNumberofSolutions(input_values, "Dlift", "Log Increment")
        If three_phase_solver.NofSolutions > 0 Then
            three_phase_solver.lowbound = three_phase_solver.LowIntervals(0)
            three_phase_solver.upbound = three_phase_solver.HighIntervals(0)
            calcCritLiquidVelocityDlift = three_phase_solver.getSingleSolution(input_values, "Dlift")
        Else
            calcCritLiquidVelocityDlift = vslSolverLowbound
        End If
    End Function

    ''' <summary>
    ''' Mean energy dissipation per unit mass of the oil phase, formed from wall shear stress times
    ''' velocity times a perimeter-over-area or 4/D factor, divided by oil density and by the oil
    ''' fraction (1 - Cb). Patterns not listed leave ED at 0.
    ''' </summary>
    Public Function calcMeanEnergyDis() As Double

        Dim Cb As Double = getParameter(WATER_CUT).getDoubleValue
        Dim OilDensity As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim Dsection As Double = getParameter(SECTION_DIAMETER).getDoubleValue
        Dim ED As Double

        ' Requires a gas-liquid model already calculated; each pattern branch reads different flow
        ' characteristics.
        Dim flowpattern As String = mGasWaterModel.getFlowPattern()

        If flowpattern.Equals(NameList.FLOW_PATTERN_STRATIFIED_SMOOTH) Or flowpattern.Equals(NameList.FLOW_PATTERN_STRATIFIED_WAVY) Then
            Dim SheanLiq As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerPerimeter
            Dim ShearLiq As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerAreaK
            Dim WSSliq As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            Dim Usl As Double = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocity
            'Smooth Stratified
            ED = 1 / OilDensity * (SheanLiq * WSSliq * Usl / ShearLiq / (1 - Cb))
        ElseIf flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
            Dim SheanLiq As Double
            Dim ShearLiqFilm As Double
            Dim WSSliqFilm As Double
            Dim UslF As Double
            Dim UslFH As Double
            Dim WSSliqSlug As Double
            Dim UslSlug As Double
            Dim RelativeSlugLength As Double

            SheanLiq = mGasWaterModel.getFlowCharacteristics.getLiquidLayerPerimeter
            ShearLiqFilm = mGasWaterModel.getFlowCharacteristics.getLiquidFilmArea
            WSSliqFilm = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStressFilm
            UslF = mGasWaterModel.getFlowCharacteristics.getInSituLiquidFilmVelocity
            UslFH = mGasWaterModel.getFlowCharacteristics.getLiquidHoldUpSlug
            UslSlug = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocity
            WSSliqSlug = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            RelativeSlugLength = mGasWaterModel.getFlowCharacteristics.getRelativeSlugLength
            ' Slug and film parts are weighted by the relative slug length; the slug part uses 4/D
            ' and the slug holdup, the film part uses the absolute film shear stress and velocity,
            ' so a negative film velocity still adds dissipation.
            ED = 1 / OilDensity * ((4 / Dsection * WSSliqSlug * UslSlug / (UslFH * (1 - Cb))) * RelativeSlugLength + (SheanLiq * Math.Abs(WSSliqFilm) * Math.Abs(UslF) / ShearLiqFilm / (1 - Cb)) * (1 - RelativeSlugLength))

        ElseIf flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR) Or flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR_MIST) Then
            Dim SheanLiq As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerPerimeter
            Dim ShearLiq As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerAreaK
            Dim WSSliq As Double = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            Dim Usl As Double = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocity
            ' Annular and annular-mist use the same layer formula as stratified flow.
            ED = 1 / OilDensity * (SheanLiq * WSSliq * Usl / ShearLiq / (1 - Cb))

        ElseIf flowpattern.Equals(NameList.FLOW_PATTERN_DISPERSED_BUBBLE) Or flowpattern.Equals(NameList.FLOW_PATTERN_BUBBLE) Then
            Dim CLm As Double
            Dim WSSlq As Double
            Dim Uslq As Double
            CLm = mGasWaterModel.getFlowCharacteristics.getLiquidHoldUp
            WSSlq = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            Uslq = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocity
            ' Bubble patterns use the 4/D factor and divide by the liquid holdup.
            ED = 1 / OilDensity * ((4 / Dsection * WSSlq * Uslq) / (CLm * (1 - Cb)))
        End If

        Return ED

    End Function

    ''' <summary>
    ''' Friction velocity sqrt(wall shear stress / oil density); in slug or intermittent flow it is
    ''' the slug-length weighted average of the slug and film values.
    ''' </summary>
    Public Function calcFrictionVel() As Double
        Dim OilDensity As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim Ufric As Double
        Dim WSSliq As Double
        Dim WSSliqSlug As Double
        Dim WSSliqFilm As Double
        Dim UfricF As Double
        Dim UfricSlug As Double
        Dim RelativeSlugLength As Double

        Dim flowpattern As String = mGasWaterModel.getFlowPattern()

        If flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
            WSSliqFilm = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStressFilm
            WSSliqSlug = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            RelativeSlugLength = mGasWaterModel.getFlowCharacteristics.getRelativeSlugLength
            ' Example: slug shear 2 Pa and oil density 800 give sqrt(0.0025) = 0.05 m/s.
            UfricSlug = Math.Sqrt(WSSliqSlug / OilDensity) 'using WSS in slug
            UfricF = Math.Sqrt(Math.Abs(WSSliqFilm) / OilDensity) 'using WSS in film
            ' Example: slug 0.08 m/s, film 0.03 m/s and relative slug length 0.4 give 0.032 +
            ' 0.018 = 0.05 m/s.
            Ufric = (UfricSlug * RelativeSlugLength + UfricF * (1 - RelativeSlugLength))
        Else
            WSSliq = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            Ufric = Math.Sqrt(WSSliq / OilDensity)
        End If

        Return Ufric
    End Function

    ''' <summary>
    ''' Mass-transfer coefficient for a species with diffusivity Diff_i: a shear stress over
    ''' velocity term times the Schmidt number to the power -2/3, divided by water density.
    ''' </summary>
    Public Function calcMassTransfer3P(ByVal Diff_i As Double) As Double

        Dim OilDensity As Double = getParameter(OIL_DENSITY).getDoubleValue
        ' Water density and viscosity come from the base-class accessors while oil density comes
        ' from the parameter list.
        Dim WaterDensity As Double = getWaterDensity()
        Dim WaterVisc As Double = getWaterViscosity()

        'Calculation of Uwf
        Dim Uwf As Double
        Dim WSSliq As Double
        Dim WSSliqFilm As Double
        Dim WSSliqSlug As Double
        Dim VelSlug As Double
        Dim VelFilm As Double
        Dim RelativeSlugLength As Double
        Dim flowpattern As String = mGasWaterModel.getFlowPattern()

        If flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
            WSSliqFilm = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStressFilm
            WSSliqSlug = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStressSlugFront
            RelativeSlugLength = mGasWaterModel.getFlowCharacteristics.getRelativeSlugLength
            VelFilm = mGasWaterModel.getFlowCharacteristics.getInSituLiquidFilmVelocity
            VelSlug = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocitySlugFront
            ' Slug and film each contribute shear stress over velocity, weighted by the relative
            ' slug length; the slug part uses the slug-front shear stress and velocity.
            Uwf = WSSliqSlug * RelativeSlugLength / VelSlug + Math.Abs(WSSliqFilm) * (1 - RelativeSlugLength) / VelFilm
        Else
            WSSliq = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            Dim UslK As Double = mGasWaterModel.getFlowCharacteristics.getInSituLiquidLayerVelocity
            ' Other patterns use wall shear stress over the in-situ liquid layer velocity.
            Uwf = WSSliq / UslK
        End If


        ' Schmidt number is kinematic water viscosity over diffusivity; -2 / 3 is evaluated as a
        ' Double, about -0.667.
        Dim Scwf As Double = WaterVisc / WaterDensity / Diff_i
        Dim Shwf As Double = Uwf * Scwf ^ (-2 / 3) / WaterDensity
        Return Shwf
    End Function

    ''' <summary>
    ''' Friction velocity used for the layer water distribution; stratified and annular patterns
    ''' blend the wall and interfacial friction velocities by their perimeters.
    ''' </summary>
    Public Function calcFrictionVelK() As Double
        Dim OilDensity As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim Ufric As Double
        Dim WSSliq As Double
        Dim WSSliqFilm As Double
        Dim UfricF As Double
        Dim UfricSlug As Double
        Dim RelativeSlugLength As Double
        Dim SheariqK As Double
        Dim SheanWater As Double
        Dim WSSwater As Double

        Dim flowpattern As String = mGasWaterModel.getFlowPattern()

        If flowpattern.Equals(NameList.FLOW_PATTERN_STRATIFIED_SMOOTH) Or flowpattern.Equals(NameList.FLOW_PATTERN_STRATIFIED_WAVY) _
    Or flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR) Or flowpattern.Equals(NameList.FLOW_PATTERN_ANNULAR_MIST) Then
            SheariqK = mGasWaterModel.getFlowCharacteristics.getLiquidLayerPerimeter
            SheanWater = mGasWaterModel.getFlowCharacteristics.getInterfacialPerimeter
            WSSliq = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            WSSwater = mGasWaterModel.getFlowCharacteristics.getInterfacialShearStress
            ' Example: wall value 0.05 on a 0.1 perimeter and interfacial value 0.02 on a 0.05
            ' perimeter give (0.005 + 0.001) / 0.15 = 0.04.
            Ufric = (Math.Sqrt(WSSliq / OilDensity) * SheariqK + Math.Sqrt(WSSwater / OilDensity) * SheanWater) / (SheariqK + SheanWater)
        ElseIf flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
            WSSliqFilm = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStressFilm
            WSSliq = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            RelativeSlugLength = mGasWaterModel.getFlowCharacteristics.getRelativeSlugLength
            UfricSlug = Math.Sqrt(WSSliq / OilDensity) 'using WSS in slug
            UfricF = Math.Sqrt(Math.Abs(WSSliqFilm) / OilDensity) 'using WSS in film
            ' Slug and intermittent flow use the same slug-length weighting as calcFrictionVel.
            Ufric = UfricSlug * RelativeSlugLength + UfricF * (1 - RelativeSlugLength)
        Else
            WSSliq = mGasWaterModel.getFlowCharacteristics.getWallLiquidShearStress
            Ufric = Math.Sqrt(WSSliq / OilDensity)
        End If

        Return Ufric
    End Function

    ''' <summary>
    ''' Critical superficial liquid velocity for one gas velocity: the larger of the concentration
    ''' criterion and the drop-size criterion. Both searches recalculate the gas-liquid model, which
    ''' keeps the last trial velocities afterwards.
    ''' </summary>
    Public Function calcCritLiquidVelocity(ByVal Usg As Double) As Double

        Dim VslLeftside As Double = calcCritLiquidVelocityConc(Usg)
        Dim Contact_Angle As Double = getParameter(CONTACT_ANGLE).getDoubleValue * Math.PI / 180 ' Value of contact angle in radians 
        Dim VslRightSide As Double
        ' Above 90 degrees contact angle the lift criterion applies, otherwise the gravity Dcrit
        ' criterion.
        If Contact_Angle > 0.5 * Math.PI Then
            VslRightSide = calcCritLiquidVelocityDlift(Usg)
        Else
            VslRightSide = calcCritLiquidVelocityDcrit(Usg)
        End If

        Return Math.Max(VslLeftside, VslRightSide)

    End Function

    ''' <summary>
    ''' Largest drop size from energy dissipation, interfacial tension and oil density, enlarged for
    ''' water cut. When calcMeanEnergyDis returns 0 for an unlisted pattern, ED^-0.4 is infinite.
    ''' </summary>
    Public Function calcMaxDropSize3P() As Double
        Dim ED As Double = calcMeanEnergyDis()
        Dim watercut As Double = getParameter(WATER_CUT).getDoubleValue
        Dim Tension1 As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
        Dim oildensity As Double = getParameter(OIL_DENSITY).getDoubleValue
        Dim Dmax1 As Double = 0.725 * (Tension1 / oildensity) ^ 0.6 * ED ^ -0.4
        ' The water cut factor is 1 + 5.4 * watercut; a water cut of 0.1 enlarges the size by
        ' 1.54.
        Dim Dmax As Double = Dmax1 * (1 + 5.4 * watercut)


        Return Dmax

    End Function

    ''' <summary>
    ''' Decides water or oil wetting and writes it to WETTING_PHASE. Oil wetting is set only when
    ''' every water-wetting test fails, and the tests are tried in order so the first that holds
    ''' decides.
    ''' </summary>
    Public Sub calcPhaseWetting()
        Dim inversionPoint As Double = getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue
        Dim watercut As Double = getParameter(NameList.WATER_CUT).getDoubleValue
        Dim inclination As Double = getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180.0
        ' Flow boundaries are created before any flow characteristics of the gas-liquid model are
        ' read.
        mGasWaterModel.createFlowBoundaries()

        ' At or above the inversion point water is taken as the continuous phase and wets the wall
        ' without further tests.
        If watercut >= inversionPoint Then
            getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
        Else
            ' Dmax comes from calcMaxDropSize3P here, while the velocity searches use the
            ' oil-water model's correlation.
            Dim Dmax As Double = calcMaxDropSize3P()
            Dim Ufric As Double = calcFrictionVel()
            Dim layerThickness As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerThicknessK
            Dim DcritGravity As Double = calcCritDropSizeGravity(Dmax, Ufric, layerThickness)
            Dim DcritDeformation As Double = calcCritDropSizeDef(Dmax, layerThickness)
            ' The smaller of the deformation and gravity sizes is the critical size compared with
            ' Dmax below.
            Dim Dcrit As Double = Math.Min(DcritDeformation, DcritGravity)
            Dim flowpattern As String = mGasWaterModel.getFlowPattern()
            Dim Ul As Double
            ' Liquid velocity, velocity-scaled number and Reynolds number are derived the same way
            ' as in calcWaterConcPlus.
            If flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
                Ul = mGasWaterModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue / mGasWaterModel.getFlowCharacteristics.getLiquidHoldUp
            Else
                Ul = mGasWaterModel.getFlowCharacteristics.getInSituLiquidVelocity
            End If
            Dim Dh As Double = mGasWaterModel.getFlowCharacteristics.getHydraulicLiqDiameter
            Dim ReynoldsNo As Double = mGasWaterModel.getParameter(NameList.WATER_DENSITY).getDoubleValue * Ul * Dh / mGasWaterModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
            Dim OilDensity As Double = getParameter(NameList.OIL_DENSITY).getDoubleValue
            Dim Waterdensity As Double = getParameter(NameList.WATER_DENSITY).getDoubleValue
            Dim WeberNo As Double = Math.Sqrt(OilDensity / Math.Abs(Waterdensity - OilDensity) / GRAVACCELERATION / Dh) * Ul

            ' Low velocity-scaled number, laminar Reynolds number, drops larger than a fifth of
            ' the diameter, a layer or slug film no thicker than three drops, or Dcrit not above
            ' Dmax each give water wetting.
            If WeberNo < 1.0 Then
                getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            ElseIf ReynoldsNo < 2100.0 Then
                getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            ElseIf Dmax > 0.2 * getParameter(NameList.SECTION_DIAMETER).getDoubleValue Then
                getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            ElseIf layerThickness <= 3 * Dmax Then
                getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            ElseIf (flowpattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowpattern.Equals(NameList.FLOW_PATTERN_SLUG)) And mGasWaterModel.getFlowCharacteristics.getLiquidFilmThickness <= 3 * Dmax Then
                getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            ElseIf Dcrit <= Dmax Then
                getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_WATERWETTING, True, True, False, False)
            Else
                getParameter(NameList.WETTING_PHASE).setValue(NameList.PHASE_WETTING_OILWETTING, True, True, False, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the inversion-point input or output switch after the base setup.
    ''' </summary>
    Public Overrides Sub setInputsAndOutputs()
        MyBase.setInputsAndOutputs()
        setLogicOfInversionPoint()
    End Sub

    ''' <summary>
    ''' Order matters: the mixture fields must be set from the oil-water model before
    ''' configureGasWaterModel copies them, and the gas-liquid pattern must be computed before
    ''' calcPhaseWetting reads it.
    ''' </summary>
    Public Overrides Sub calculating()
        ' Density check and base calculation run before either sub-model is built.
        checkOilWaterDensity()
        MyBase.calculating()

        System.Diagnostics.Trace.WriteLine("Calculation of gas-oil-water flow started.", TraceEventType.Information.ToString)
        'Creating the oil-water model
        configureWaterOilModel()
        Dim mu_oil As Double = getParameter(OIL_VISCOSITY).getDoubleValue
        Dim mu_water As Double = getParameter(WATER_VISCOSITY).getDoubleValue
        Dim c_watercut As Double = getParameter(WATER_CUT).getDoubleValue
        Dim c_inversionPoint As Double = getParameter(OIL_WATER_INVERSION_POINT).getDoubleValue
        mMixtureDensity = mWaterOilModel.getMixtureDensity()

        ' At or below the inversion point the mixture viscosity uses the water cut with oil
        ' viscosity; above it, the complement with water viscosity, e.g. water cut 0.7 with
        ' inversion point 0.5 passes 0.3 and the water viscosity.
        If c_watercut <= c_inversionPoint Then
            mMixtureViscosity = mWaterOilModel.calcMixViscosity(c_watercut, mu_oil)
        Else
            mMixtureViscosity = mWaterOilModel.calcMixViscosity(1 - c_watercut, mu_water)
        End If
        mMixtureVelocity = mWaterOilModel.getMixtureVelocity()

        configureGasWaterModel()

        'Calculating the gas-water flow model
        mGasWaterModel.calFlowCharactersticsAndFlowPattern()
        calcPhaseWetting()
        afterCalculation()

        Dim text As String = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, DisplayName)
        System.Diagnostics.Trace.WriteLine(text, TraceEventType.Stop.ToString)
        System.Diagnostics.Trace.WriteLine(text, TraceEventType.Information.ToString)
    End Sub

    ''' <summary>
    ''' Writes a stop trace after the base handling; calculating calls this itself once the wetting
    ''' phase is set.
    ''' </summary>
    Public Overrides Sub afterCalculation()
        MyBase.afterCalculation()
        System.Diagnostics.Trace.WriteLine("Calculation of gas-oil-water flow is done.", TraceEventType.Stop.ToString)
    End Sub

    ''' <summary>
    ''' Hides every advanced output, shows the flow pattern, then shows the outputs that fit the
    ''' pattern; the liquid layer velocity appears only for oil wetting. Patterns not listed, plain
    ''' annular among them, show only the flow pattern.
    ''' </summary>
    Public Overrides Sub setVisibilityAdvancedFlowParams()

        Dim flowpattern As String = getParameter(NameList.FLOW_PATTERN).getStringValue
        Dim wettingphase As String = getParameter(NameList.WETTING_PHASE).getStringValue

        Dim list As ArrayList = getParamGroup(NameList.ADVANCED_FLOW_OUTPUT).getAllParameters
        For Each param As AbstractParameter In list
            param.setVisibility(False)
        Next

        getParameter(NameList.FLOW_PATTERN).setVisibility(True)

        If flowpattern = NameList.FLOW_PATTERN_STRATIFIED Or flowpattern = NameList.FLOW_PATTERN_STRATIFIED_SMOOTH Or flowpattern = NameList.FLOW_PATTERN_STRATIFIED_WAVY _
        Or flowpattern = NameList.FLOW_PATTERN_BUBBLE Or flowpattern = NameList.FLOW_PATTERN_DISPERSED Or flowpattern = NameList.FLOW_PATTERN_DISPERSED_BUBBLE Then
            If wettingphase = NameList.PHASE_WETTING_OILWETTING Then getParameter(NameList.LIQUID_LAYER_VELOCITY).setVisibility(True)
            getParameter(NameList.GAS_LAYER_VELOCITY).setVisibility(True)
            getParameter(NameList.LIQUID_HOLDUP).setVisibility(True)
            getParameter(NameList.PRESSURE_GRADIENT).setVisibility(True)

        ElseIf flowpattern = NameList.FLOW_PATTERN_SLUG Or flowpattern = NameList.FLOW_PATTERN_INTERMITTENT Then
            getParameter(NameList.LIQUID_SLUG_VELOCITY).setVisibility(True)
            getParameter(NameList.LIQUID_FILM_VELOCITY).setVisibility(True)
            getParameter(NameList.LIQUID_FILM_THICKNESS).setVisibility(True)
            getParameter(NameList.GAS_LAYER_VELOCITY).setVisibility(True)
            getParameter(NameList.LIQUID_HOLDUP).setVisibility(True)
            getParameter(NameList.LIQUID_SLUG_HOLDUP).setVisibility(True)
            getParameter(NameList.RELATIVE_SLUG_LENGTH).setVisibility(True)
            getParameter(NameList.SLUG_FREQUENCY).setVisibility(True)
            getParameter(NameList.PRESSURE_GRADIENT).setVisibility(True)

        ElseIf flowpattern = NameList.FLOW_PATTERN_ANNULAR_MIST Then
            If wettingphase = NameList.PHASE_WETTING_OILWETTING Then getParameter(NameList.LIQUID_LAYER_VELOCITY).setVisibility(True)
            getParameter(NameList.GAS_LAYER_VELOCITY).setVisibility(True)
            getParameter(NameList.LIQUID_HOLDUP).setVisibility(True)
            getParameter(NameList.ENTRAINMENT_FRACTION).setVisibility(True)
            getParameter(NameList.PRESSURE_GRADIENT).setVisibility(True)

        End If

    End Sub

    Protected Overrides Sub collectOutputValues()
        ' The gas-liquid model is recalculated with its current parameter values, which may be the
        ' last trial velocities left by the critical-velocity searches.
        mGasWaterModel.calFlowCharactersticsAndFlowPattern()

        getParameter(NameList.FLOW_PATTERN).setValue(mGasWaterModel.getFlowPattern, True, True, False, False)
        mFlowCharacteristics = mGasWaterModel.getFlowCharacteristics
        If mFlowCharacteristics IsNot Nothing Then
            ' Water wetting with the water-continuous mechanism reports the whole liquid layer as
            ' the water layer.
            If getParameter(NameList.WETTING_PHASE).getStringValue().Equals(NameList.PHASE_WETTING_WATERWETTING) And getParameter(NameList.PHASE_WETTING_MECHANISM).getStringValue().Equals(NameList.PW_MECHANISM_WATER_CONTINUOUS) Then
                getParameter(NameList.WATER_LAYER_THICKNESS).setValue(mFlowCharacteristics.getLiquidLayerThicknessK, True, True, False, False)
                getParameter(NameList.WATER_LAYER_VELOCITY).setValue(mFlowCharacteristics.getInSituLiquidLayerVelocity, True, True, False, False)
                getParameter(NameList.WSS_IN_WATER_LAYER).setValue(mFlowCharacteristics.getWallLiquidShearStress, True, True, False, False)

            ElseIf getParameter(NameList.WETTING_PHASE).getStringValue().Equals(NameList.PHASE_WETTING_WATERWETTING) Then
                ' Water wetting without that mechanism scales the liquid layer down to a water
                ' layer by the water cut.
                Dim H1 As Double
                Dim H1pi As Double
                Dim AL1 As Double
                Dim ALH1 As Double
                Dim Cb As Double = getParameter(WATER_CUT).getDoubleValue
                Dim Dsection As Double = getParameter(SECTION_DIAMETER).getDoubleValue
                Dim entrainmentFraction As Double = mFlowCharacteristics.getEntrainmentFraction
                Dim VOL As Double
                Dim hL As Double
                ' Slug and intermittent flow start from the film thickness, other patterns from
                ' the layer thickness.
                If getParameter(FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_INTERMITTENT Or getParameter(FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_SLUG Then
                    hL = mFlowCharacteristics.getLiquidFilmThickness
                Else
                    hL = mFlowCharacteristics.getLiquidLayerThickness
                End If
                Dim inclination As Double = getParameter(NameList.SECTION_INCLINATION).getDoubleValue * Math.PI / 180.0
                ' liquid area in the section in water-wetting
                If Math.Abs(inclination) < GasLiquidFlow.inclinationStratifiedAnnular * Math.PI / 180 Then
                    ' Below the stratified-annular inclination the layer is treated as a circular
                    ' segment; the value from getALStratified is divided by the full section area
                    ' πD²/4 after scaling by the water cut.
                    H1 = mGasWaterModel.getALStratified(1 - 2 * hL / Dsection)
                    AL1 = H1 * Cb
                    ALH1 = AL1 / (Math.PI * Dsection ^ 2 / 4)  'Dsection is section diameter
                    ' Solving for H1pi in from the equation ALH1 = 1/pi*Acos(x)-x sqrt(1-x^2)
                    Dim waterSolver As New Solver(Me)
                    waterSolver.tolerance = 0.00005
                    Dim input_values(0) As Double
                    input_values(0) = ALH1
                    ' The segment fraction (acos X - X*sqrt(1-X²))/π is solved for X; X = 0 gives
                    ' 0.5, the half-full pipe, and hL = (1 - X)*D/2 then equals D/2.
                    waterSolver.lowbound = -0.98
                    waterSolver.upbound = 0.99995
                    H1pi = waterSolver.getSingleSolution(input_values, "Stratified Liquid Layer Thickness")
                    ' liquid depth HL1
                    hL = (1 - H1pi) * Dsection / 2
                    getParameter(WATER_LAYER_THICKNESS).setValue(hL, True, True, False, False)
                    If (getParameter(FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_INTERMITTENT) Or (getParameter(FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_SLUG) Then
                        VOL = mFlowCharacteristics.getSlugCylinderVelocity
                        getParameter(WATER_LAYER_VELOCITY).setValue(VOL, True, True, False, False)
                    Else
                        VOL = mFlowCharacteristics.getInSituLiquidLayerVelocity
                        getParameter(WATER_LAYER_VELOCITY).setValue(VOL, True, True, False, False)
                    End If
                Else
                    ' Steeper sections scale the thickness directly, e.g. 0.01 m with water cut
                    ' 0.3 gives 0.003 m.
                    hL = hL * Cb
                    getParameter(WATER_LAYER_THICKNESS).setValue(hL, True, True, False, False)
                    If (getParameter(FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_INTERMITTENT) Or (getParameter(FLOW_PATTERN).getStringValue = NameList.FLOW_PATTERN_SLUG) Then
                        VOL = mFlowCharacteristics.getSlugCylinderVelocity
                        getParameter(WATER_LAYER_VELOCITY).setValue(VOL, True, True, False, False)
                    Else
                        VOL = mFlowCharacteristics.getInSituLiquidLayerVelocity
                        getParameter(WATER_LAYER_VELOCITY).setValue(VOL, True, True, False, False)
                    End If
                End If
                getParameter(WSS_IN_WATER_LAYER).setValue(mFlowCharacteristics.getWallLiquidShearStress, True, True, False, False)

            Else
                ' Oil wetting has no water layer, so its three outputs are NaN and the liquid
                ' layer velocity is reported instead.
                getParameter(WATER_LAYER_THICKNESS).setValue(Double.NaN, True, True, False, False)
                getParameter(WATER_LAYER_VELOCITY).setValue(Double.NaN, True, True, False, False)
                getParameter(WSS_IN_WATER_LAYER).setValue(Double.NaN, True, True, False, False)
                getParameter(LIQUID_LAYER_VELOCITY).setValue(mFlowCharacteristics.getInSituLiquidLayerVelocity, True, True, False, False)
            End If
            ' These outputs are written for every wetting case; setVisibilityAdvancedFlowParams
            ' decides which are shown.
            getParameter(NameList.GAS_LAYER_VELOCITY).setValue(mFlowCharacteristics.getInSituGasVelocity, True, True, False, False)
            getParameter(NameList.LIQUID_HOLDUP).setValue(mFlowCharacteristics.getLiquidHoldUp, True, True, False, False)
            getParameter(NameList.LIQUID_SLUG_HOLDUP).setValue(mFlowCharacteristics.getLiquidHoldUpSlug, True, True, False, False)
            getParameter(NameList.LIQUID_SLUG_VELOCITY).setValue(mFlowCharacteristics.getSlugCylinderVelocity, True, True, False, False)
            getParameter(NameList.LIQUID_FILM_VELOCITY).setValue(mFlowCharacteristics.getInSituLiquidFilmVelocity, True, True, False, False)
            getParameter(NameList.LIQUID_FILM_THICKNESS).setValue(mFlowCharacteristics.getLiquidFilmThickness, True, True, False, False)
            getParameter(NameList.RELATIVE_SLUG_LENGTH).setValue(mFlowCharacteristics.getRelativeSlugLength, True, True, False, False)
            getParameter(NameList.SLUG_FREQUENCY).setValue(mFlowCharacteristics.getSlugFrequency, True, True, False, False)
            getParameter(NameList.ENTRAINMENT_FRACTION).setValue(mFlowCharacteristics.getEntrainmentFraction, True, True, False, False)
            getParameter(NameList.PRESSURE_GRADIENT).setValue(mFlowCharacteristics.getTotalPressureDrop, True, True, False, False)
        End If

    End Sub

    Public Overrides Function getWaterLayerVelocityParam() As Parameter
        ' The water layer velocity parameter is the superficial water velocity of this model.
        Return Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY)
    End Function

    Private Function getCpMixture() As Double
        System.Diagnostics.Trace.Write("WARNING: Need to implement getCpMixture in ThreePhaseFlow (J. Doe), done in line model")
        Return Double.NaN
    End Function


    ''' <summary>
    ''' Builds or returns the flow map for the current FlowMapType: the gas-liquid pattern series,
    ''' plus for the phase-wetting style a critical-velocity curve over gas velocities from 0.1 to
    ''' 100 m/s. Results are cached in flowMaps, so a later call returns the cached list without
    ''' recalculation.
    ''' </summary>
    Public Overrides Function getPlotSeries() As ArrayList
        ' Throws before calculating has created the gas-liquid sub-model.
        modelCheck(mGasWaterModel)
        Dim series As New ArrayList
        If flowMaps.ContainsKey(Me.FlowMapType) Then
            notifyStateListeners()
            Return flowMaps.Item(Me.FlowMapType)
        End If

        series.AddRange(mGasWaterModel.getPlotSeries) 'add flow pattern map series

        ' if map type is phase wetting, add phase wetting plots (Stratified Smooth and Annular mist) 
        If (Me.FlowMapType = FlowMapStyle.FlowPatternPhaseWetting) Then

            ' logUsg runs from -1 to 2 in steps of 0.2, so the full range has 16 points.
            Dim phaseWettingSeriesSD As New ArrayList
            Dim low As Double = -1
            Dim high As Double = +2
            Dim step1 As Double = 0.2
            Dim Usg, logUsg, ILpRatio, watercut As Double
            ' The boundary is only computed while the water cut is below 95 percent of the
            ' inversion point; with an inversion point of 0.4, water cuts below 0.38 are computed,
            ' 0.38 up to 0.4 only warn, and 0.4 or more skip it.
            ILpRatio = getParameter(NameList.OIL_WATER_INVERSION_POINT).getDoubleValue
            watercut = getParameter(NameList.WATER_CUT).getDoubleValue
            ' If water is not continuous phase
            If watercut < ILpRatio * 0.95 Then
                System.Diagnostics.Trace.WriteLine("Calculation of phase wetting bound in three-phase flow has started", TraceEventType.Information.ToString)
                ' Lo shifts the progress so it runs from 0 to 3 when low is -1.
                Dim Lo As Double = 0
                If low < 0 Then
                    Lo = -1 * low
                End If

                For logUsg = low To high Step step1
                    ' A stop request is cleared and an empty list returned; nothing is stored in
                    ' the cache in this case.
                    If FlowModel.StopFlowMapCalculation Then
                        FlowModel.StopFlowMapCalculation = False
                        notifyFlowMapStatusListenerToShow("Flow map calculation is stopped! Choose a Flow map to recalculate.", 0)
                        System.Diagnostics.Trace.Write("Flow map calculation is stopped! Choose a Flow map to recalculate.", TraceEventType.Warning.ToString)
                        notifyStateListeners()
                        Return New ArrayList
                    End If
                    notifyFlowMapProgressListenerToUpdate(logUsg + Lo, high + Lo)
                    Usg = Math.Pow(10, logUsg)
                    notifyFlowMapStatusListenerToShow("Calculating phase wetting bound for superficial gas velocity " + Usg.ToString, 0)
                    ' Each point solves up to two critical-velocity searches, which change the
                    ' gas-liquid model's velocities.
                    phaseWettingSeriesSD.Add(New Point2D(Usg, calcCritLiquidVelocity(Usg)))
                Next

                ' The curve is added only when more than (high - low)/step1 = 15 points exist.
                If phaseWettingSeriesSD.Count > (high - low) / step1 Then
                    System.Diagnostics.Trace.WriteLine("Calculation of phase wetting bound in three-phase flow is done", TraceEventType.Information.ToString)
                    Dim angle As Double = getParameter(SECTION_INCLINATION).getDoubleValue
                    Dim s1 As Series
                    ' Here the inclination stays in degrees and is compared with the limit
                    ' directly; the series name tells stratified from other geometry.
                    If Math.Abs(angle) < GasLiquidFlow.inclinationStratifiedAnnular Then
                        s1 = New Series(phaseWettingSeriesSD, CStr(NameList.W_IN_O_SD), util.plot.Series.SeriesStyle.Line_Only)
                    Else
                        s1 = New Series(phaseWettingSeriesSD, CStr(NameList.W_IN_O_CD), util.plot.Series.SeriesStyle.Line_Only)
                    End If

                    s1.LineColor = System.Drawing.Color.HotPink
                    series.Add(s1)
                Else
                    System.Diagnostics.Trace.WriteLine("Calculation of phase wetting bound in three-phase flow was unsuccessful for the current condition", TraceEventType.Error.ToString)
                End If
            ElseIf (watercut >= (ILpRatio * 0.95)) And (watercut < ILpRatio) Then
                System.Diagnostics.Trace.WriteLine("Phase wetting bound cannot be calculated,  water cut is too close to the oil-water phase inversion point", TraceEventType.Warning.ToString)
            Else ' Water is continuous phase
                System.Diagnostics.Trace.WriteLine("Phase wetting bound does not exist since water is the continuous phase", TraceEventType.Warning.ToString)
            End If
        End If
        notifyFlowMapStatusListenerToShow("Ready..", 0)
        notifyStateListeners()
        ' Whatever was built, including a list without the boundary curve, replaces the cache
        ' entry for this map type.
        If flowMaps.ContainsKey(Me.FlowMapType) Then
            flowMaps.Item(Me.FlowMapType) = series
        Else
            flowMaps.Add(Me.FlowMapType, series)
        End If
        Return series

    End Function

    Public Overrides Function getPlotName() As String
        Return "Three Phase " & NameList.FLOW_REGIME_MAP
    End Function

    Public Overrides Function getPlotXAxisName() As String
        ' Fails if the sub-model is missing, then returns Nothing for the X axis name.
        modelCheck(mGasWaterModel)
        Return Nothing
    End Function

    Public Overrides Function getPlotYAxisName() As String
        modelCheck(mGasWaterModel)
        Return "Superficial Liquid Velocity / (m/s)"
    End Function

    Public Overrides Function getPlotXAxisParam() As AbstractParameter
        modelCheck(mGasWaterModel)
        Return mGasWaterModel.getPlotXAxisParam
    End Function


    Public Overrides Function getPlotYAxisParam() As AbstractParameter
        modelCheck(mGasWaterModel)
        Return mGasWaterModel.getPlotYAxisParam
    End Function

    ''' <summary>
    ''' Returns the flow model among the sub-flows of gas-oil-water (the one which handles gas-liquid)
    ''' Since this sub-model is frequently used
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getGasLiquidModel() As GasLiquidFlow
        ' Nothing until calculating has run configureGasWaterModel.
        Return mGasWaterModel
    End Function

    ''' <summary>
    ''' Returns the flow model among the sub-flows of gas-oil-water (the one which handles liquid-liquid)
    ''' Since this sub-model is frequently used
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getLiquidLiquidModel() As AbstractLiquidFlowModel
        ' Nothing until calculating has run configureWaterOilModel.
        Return mWaterOilModel
    End Function

    ''' <summary>
    ''' Checks if the mGasWatermodel is created to be acquired appropriately
    ''' </summary>
    ''' <param name="m"></param>
    ''' <remarks></remarks>
    Private Sub modelCheck(ByVal m As AbstractModel)
        If m Is Nothing Then
            Throw New Exception(ModelNotCreatedException)
        End If
    End Sub
    ''' <summary>
    ''' Sets the logic of "Inversion Point": 
    ''' - Is it assigned by user (output is calculate, input comes from user)?
    ''' -Is it calculated by oil-water flow calculation (output)?
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub setLogicOfInversionPoint()
        Dim inversion_input_option As OptionParameter = getParameter("Inversion Point Input")
        Dim inversion_output As Parameter = getParameter(NameList.OIL_WATER_INVERSION_POINT)

        ' Option 1 makes the inversion point an output, 0 makes it an input, and any other value
        ' leaves it as it is.
        Select Case inversion_input_option.getIntegerValue
            Case 1
                inversion_output.setAsOutput(True)
            Case 0
                inversion_output.setAsInput()
        End Select

    End Sub

    Public Overrides Function getDescId() As String
        Return NameList.THREE_PHASE_FLOW_DESC
    End Function

    Public Overloads Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        ' A new ThreePhaseWWFlow is attached to the given parent, or to this model's case when the
        ' parent is Nothing.
        Dim m As New ThreePhaseWWFlow
        If parent Is Nothing Then
            m.setCorrosionCase(getCorrosionCase())
        Else
            m.setCorrosionCase(parent)
        End If

        Return m
    End Function
    ''' <summary>
    ''' Provides inputs to plot graphs for 3 phase-flow
    ''' </summary>
    ''' <param name="result">Value the solver is looking for (the unknown of the equation named by inputName)</param>
    ''' <param name="p">Value of remaining inputs (Usg, inversion point fraction) for a one page</param>
    ''' <param name="inputName">Name of the equation to be solved</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double Implements Solvable.getFunctionValue

        ' Unknown equation names leave value at 0.
        Dim value As Double
        ' result is the superficial liquid velocity here; p(0) is the gas velocity and p(1) is
        ' used as the target concentration, which the caller fills with the inversion point.
        If inputName = "Water Critical Concentration" Then
            Dim Usl As Double = result
            Dim Usg As Double = p(0)
            Dim Cb As Double = p(1)
            value = calcLiquidVelocityConc(Usg, Usl, Cb)

        ElseIf inputName = "Water Concentration" Then
            ' result is the trial bottom water concentration; the residual comes from
            ' calcWaterDistribution on the current gas-liquid characteristics.
            Dim Cw As Double
            Dim ED As Double = calcMeanEnergyDis()
            Dim Ufric As Double = calcFrictionVelK()
            Dim layerThickness As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerThicknessK
            Dim AK As Double = mGasWaterModel.getFlowCharacteristics.getLiquidLayerAreaK
            Dim WaterCut As Double = getParameter(WATER_CUT).getDoubleValue
            Dim Tension1 As Double = getParameter(OIL_WATER_INTERFACIAL_TENSION).getDoubleValue
            Dim OilDensity As Double = getParameter(OIL_DENSITY).getDoubleValue
            Dim Waterdensity As Double = getParameter(WATER_DENSITY).getDoubleValue
            Dim Poil As Double = getParameter(OIL_VISCOSITY).getDoubleValue
            Dim Pwater As Double = getParameter(WATER_VISCOSITY).getDoubleValue
            Dim Dmax As Double = mWaterOilModel.calcMaxDropSize(Tension1, OilDensity, Poil, Waterdensity, Pwater, ED, WaterCut)
            Dim CD As Double = 3.5
            ' With CD = 3.5, Dd is about 7.09 and Dmean works out to about 0.515 * Dmax.
            Dim Dd As Double = 1.75 ^ CD
            Dim Dmean As Double
            Dmean = Dmax * (Math.Log(1 / 2) / (-Dd)) ^ (1 / CD)
            Dim g As Double = GRAVACCELERATION
            ' b1 and b2 are the dimensionless inputs to the oil-water model's settling-velocity
            ' correlation, b2 being formed with the mean drop size.
            Dim b1 As Double = g * Poil ^ 4 * Math.Abs(Waterdensity - OilDensity) / (OilDensity ^ 2 * Tension1 ^ 3)
            Dim b2 As Double = g * Dmean ^ 2 * Math.Abs(Waterdensity - OilDensity) / Tension1
            ' The settling velocity of the mean drop is the Us that calcWaterDistribution decays
            ' the concentration with.
            Dim Vsj As Double = mWaterOilModel.calcSettlingVel(Dmean, OilDensity, Poil, Waterdensity, Pwater, b1, b2)
            Cw = result
            value = calcWaterDistribution(Vsj, Dmax, Ufric, layerThickness, AK, Cw)
        ElseIf inputName = "Dcrit" Then
            Dim Usl As Double = result
            Dim Usg As Double = p(0)
            ' Only p(0) is used; the solver was given a single input for this equation.
            value = calcLiquidVelocityDcrit(Usg, Usl)
        ElseIf inputName = "Dlift" Then
            Dim Usl As Double = result
            Dim Usg As Double = p(0)
            value = calcLiquidVelocityDlift(Usg, Usl)
        ElseIf inputName = "Stratified Liquid Layer Thickness" Then
            ' Residual of the circular-segment area fraction, used by collectOutputValues to turn
            ' a water area fraction into a layer height.
            Dim X As Double = result
            Dim ALH1 As Double = p(0)
            value = (Math.Acos(X) - X * Math.Sqrt(1 - X ^ 2)) / Math.PI - ALH1
        End If

        Return value


    End Function


End Class
