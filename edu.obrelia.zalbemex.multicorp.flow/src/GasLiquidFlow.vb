Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.utils
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.util.plot

''' <summary>
''' Instances are serializable, so the boundary references, the boundary list and the single-phase
''' helper are fields that take part when an instance is serialized.
''' </summary>
<System.SerializableAttribute()>
Public Class GasLiquidFlow
    Inherits AbstractGasFlowModel

    ''' <summary>
    ''' Stays Nothing until a dispersed-bubble pattern reaches calFlowCharacterstics; other patterns
    ''' neither create nor clear it, so a helper built in an earlier run remains in place.
    ''' </summary>
    Public SinglePhaseFlowModel As SinglePhaseFlow 'Used to calculate heat transfer coef. and entrainment fraction

    ''' <summary>
    ''' Holds only the boundaries whose isExist was true at the last createFlowBoundaries, in the
    ''' order DB, BU, T1, T2, T3, I1, I2 and finally DT; the same list instance is handed out by
    ''' getBoundaries and getFlowBoundaryList.
    ''' </summary>
    Private mFlowBoundaries As ArrayList
    ''' <summary>
    ''' These start as Nothing and are all replaced together by createFlowBoundaries; any pattern
    ''' method that calls isExist on them before that would dereference Nothing.
    ''' </summary>
    Private DB As DB1DB2Boundary = Nothing
    Private BU As BUBoundary = Nothing
    Private T3 As T3Boundary = Nothing
    Private T2 As T2Boundary = Nothing
    Private T1 As T1Boundary = Nothing
    Private I1 As I1Boundary = Nothing
    Private I2 As I2Boundary = Nothing
    ''' <summary>
    ''' Built along with the others but never consulted by the pattern classification; it only
    ''' reaches the boundary list, and so the plot, for the TLC corrosion type.
    ''' </summary>
    Private DT As DTBoundary = Nothing
    ''' <summary>
    ''' Shared across all instances and compared in degrees with the absolute section inclination
    ''' using a strict less-than, so at exactly 80 the hydrophilic and hydrophobic overrides do not
    ''' apply.
    ''' </summary>
    Public Shared inclinationStratifiedAnnular As Double = 80

    ''' <summary>
    ''' The model name is set after the base constructor returns, so it overrides any name the base
    ''' assigns.
    ''' </summary>
    Public Sub New(ByRef cc As AbstractCase)
        MyBase.New(cc)
        mModelName = NameList.MODEL_NAME_GAS_LIQUID_MODEL
    End Sub
    ''' <summary>
    ''' Parameterless form used by newClone, which attaches a case afterwards through
    ''' setCorrosionCase.
    ''' </summary>
    Public Sub New()
        mModelName = NameList.MODEL_NAME_GAS_LIQUID_MODEL
    End Sub

    ''' <summary>
    ''' The type code is a constant and does not depend on the current flow pattern or inputs.
    ''' </summary>
    Public Overrides Function getFlowType() As Integer
        Return 3
    End Function

    'We create a single phase model object based on this class to use its routines
    'to calculate heat transfer and entrainment fraction
    Private Sub createSinglePhaseModel()
        ' The helper model works on a clone of the current case, and readDefaultValue runs before
        ' the copies below, so the copied velocities, water cut, mixture density and viscosities
        ' are written after whatever it loads rather than being replaced by it.
        SinglePhaseFlowModel = New SinglePhaseFlow(mCorrosionCase.Clone())
        SinglePhaseFlowModel.readDefaultValue()

        ' The helper receives the superficial velocities, water cut, mixture density and the two
        ' liquid viscosities; any other parameter it uses keeps the value readDefaultValue gave
        ' it.
        SinglePhaseFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getValue(), False, True, False, False)
        SinglePhaseFlowModel.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue(getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).getValue, False, True, False, False)
        SinglePhaseFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getValue, False, True, False, False)
        SinglePhaseFlowModel.getParameter(NameList.WATER_CUT).setValue(getParameter(NameList.WATER_CUT).getValue, False, True, False, False)
        SinglePhaseFlowModel.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getValue, False, True, False, False)
        SinglePhaseFlowModel.getParameter(NameList.MIXTURE_DENSITY).setValue(getParameter(NameList.MIXTURE_DENSITY).getValue, False, True, False, False)
        SinglePhaseFlowModel.getParameter(NameList.WATER_VISCOSITY).setValue(getParameter(NameList.WATER_VISCOSITY).getValue, False, True, False, False)
        SinglePhaseFlowModel.getParameter(NameList.OIL_VISCOSITY).setValue(getParameter(NameList.OIL_VISCOSITY).getValue, False, True, False, False)
    End Sub

    'Calculates the droplet deposition rate for horizontal sections
    Private Sub calDepostionRate()

        ' The rate is computed only when the inclination equals zero exactly; any other value,
        ' even 0.1 degrees, stores NaN in place of a rate.
        If getParameter(NameList.SECTION_INCLINATION).getDoubleValue() <> 0 Then
            getParameter(NameList.DROPLET_DEPOSITION_RATE).setValue(Double.NaN, True, True, False, False)
        Else
            ' Pressure and temperature come from the case rather than from this model, and the
            ' temperature is converted to kelvin before use.
            Dim pressure As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue
            Dim temperature As Parameter = mCorrosionCase.getParameter(NameList.TEMPERATURE)
            Dim tempInKelvin As Double = temperature.getModelValue(Unit.KELVIN, False)

            Dim IDIntoCM As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()

            Dim rhog As Double = Me.getParameter(NameList.GAS_DENSITY).getDoubleValue()
            ' The liquid properties are the water ones; oil properties play no part in the
            ' deposition rate.
            Dim rHoLiquid As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue()

            Dim myuG As Double = Me.getParameter(NameList.GAS_VISCOSITY).getDoubleValue()

            Dim myuLiquid As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue()

            Dim sigma As Double = Me.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue()

            Dim VSG As Double = Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue()
            Dim VSL As Double = Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue()

            ' The mixed molecular weight feeds both the base-class reference gas density and the
            ' calculator setup below.
            Dim mbar As Double = getMixedMolecularWeight()

            Dim rhog_ref As Double = MyBase.getReferenceDensity(mbar)

            Dim depositionCalc As New DepositionRateCalculation()
            ' The calculator is given molecular weight, reference density, pressure and kelvin
            ' temperature first and queried second; the query uses the gas and water superficial
            ' velocities, diameter, densities, viscosities and surface tension, with two arguments
            ' fixed at zero.
            depositionCalc.setValueForRate(mbar, rhog_ref, pressure, tempInKelvin)

            Dim depositionRate As Double = depositionCalc.vsl_annular_interation(VSG, VSL, IDIntoCM, rHoLiquid, rhog, myuLiquid, myuG, 0, sigma, 0)

            ' Stored with the same flag pattern as the other computed outputs in this class.
            getParameter(NameList.DROPLET_DEPOSITION_RATE).setValue(depositionRate, True, True, False, False)

        End If

    End Sub
    ''' <summary>
    ''' No gas–liquid specific work happens here; everything is delegated to the base class.
    ''' </summary>
    Public Overrides Sub autoCalculate()
        MyBase.autoCalculate()

    End Sub
    ''' <summary>
    ''' Order matters: calFlowPattern rebuilds the boundaries and stores the pattern, and
    ''' calFlowCharacterstics then reads that pattern; running those two the other way round would
    ''' build characteristics for whatever pattern was stored before.
    ''' </summary>
    Public Overrides Sub calculating()
        MyBase.calculating()
        Trace.WriteLine("Calculation of gas-water started.", TraceEventType.Start.ToString())
        ' The integer corrosion-type parameter indexes CORROSION_TYPE_OPTIONS, and only the TLC
        ' option triggers the deposition rate; other types leave DROPLET_DEPOSITION_RATE as it
        ' was.
        If NameList.CORROSION_TYPE_OPTIONS(mCorrosionCase.getParameter(NameList.CORROSION_TYPE).getIntegerValue()) = NameList.TLC_CORROSION Then
            calDepostionRate()
        End If
        calFlowPattern()
        calFlowCharacterstics()

        ' afterCalculation writes its own stop trace first; the completion message built from the
        ' display name is then written twice, under the Stop and the Information categories.
        Me.afterCalculation()
        Dim message As String = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, MyBase.DisplayName)
        Trace.WriteLine(message, TraceEventType.Stop.ToString)
        Trace.WriteLine(message, TraceEventType.Information.ToString)
    End Sub

    Public Overrides Sub afterCalculation()
        MyBase.afterCalculation()
        Trace.WriteLine("Calculation of gas-water is done.", TraceEventType.Stop.ToString)
    End Sub

    ''' <summary>
    ''' Every parameter in the advanced output group is hidden first and the flow pattern is shown
    ''' again, so a pattern matched by none of the branches below, such as plain annular, leaves
    ''' only the pattern itself visible.
    ''' </summary>
    Public Overrides Sub setVisibilityAdvancedFlowParams()
        Dim FL As String = getParameter(NameList.FLOW_PATTERN).getStringValue()
        Dim allAdvancedGuiParams As ArrayList = getParamGroup(NameList.ADVANCED_FLOW_OUTPUT).getAllParameters()
        For Each parameter As AbstractParameter In allAdvancedGuiParams
            parameter.setVisibility(False)
        Next

        getParameter(NameList.FLOW_PATTERN).setVisibility(True)

        ' Stratified, bubble and dispersed patterns share one set of three outputs; the slug and
        ' intermittent branch adds film, slug and frequency outputs, and annular mist adds the
        ' entrainment fraction.
        If FL = NameList.FLOW_PATTERN_STRATIFIED Or FL = NameList.FLOW_PATTERN_STRATIFIED_SMOOTH Or FL = NameList.FLOW_PATTERN_STRATIFIED_WAVY Or FL = NameList.FLOW_PATTERN_BUBBLE Or FL = NameList.FLOW_PATTERN_DISPERSED Or FL = NameList.FLOW_PATTERN_DISPERSED_BUBBLE Then
            getParameter(NameList.GAS_LAYER_VELOCITY).setVisibility(True)
            getParameter(NameList.LIQUID_HOLDUP).setVisibility(True)
            getParameter(NameList.PRESSURE_GRADIENT).setVisibility(True)
        ElseIf FL = NameList.FLOW_PATTERN_SLUG Or FL = NameList.FLOW_PATTERN_INTERMITTENT Then
            getParameter(NameList.LIQUID_SLUG_VELOCITY).setVisibility(True)
            getParameter(NameList.LIQUID_FILM_VELOCITY).setVisibility(True)
            getParameter(NameList.LIQUID_FILM_THICKNESS).setVisibility(True)
            getParameter(NameList.GAS_LAYER_VELOCITY).setVisibility(True)
            getParameter(NameList.LIQUID_HOLDUP).setVisibility(True)
            getParameter(NameList.LIQUID_SLUG_HOLDUP).setVisibility(True)
            getParameter(NameList.RELATIVE_SLUG_LENGTH).setVisibility(True)
            getParameter(NameList.SLUG_FREQUENCY).setVisibility(True)
            getParameter(NameList.PRESSURE_GRADIENT).setVisibility(True)
        ElseIf FL = NameList.FLOW_PATTERN_ANNULAR_MIST Then
            getParameter(NameList.GAS_LAYER_VELOCITY).setVisibility(True)
            getParameter(NameList.LIQUID_HOLDUP).setVisibility(True)
            getParameter(NameList.ENTRAINMENT_FRACTION).setVisibility(True)
            getParameter(NameList.PRESSURE_GRADIENT).setVisibility(True)
        End If
    End Sub

    ''' <summary>
    ''' Nothing is written until a characteristics object exists; each output is guarded separately,
    ''' so a name for which getParameter returns Nothing is simply skipped.
    ''' </summary>
    Protected Overrides Sub collectOutputValues()
        If Not mFlowCharacteristics Is Nothing Then
            If Not getParameter(NameList.WATER_LAYER_THICKNESS) Is Nothing Then getParameter(NameList.WATER_LAYER_THICKNESS).setValue(mFlowCharacteristics.getLiquidLayerThickness(), True, True, False, False)
            If Not getParameter(NameList.WATER_LAYER_VELOCITY) Is Nothing Then getParameter(NameList.WATER_LAYER_VELOCITY).setValue(mFlowCharacteristics.getInSituLiquidLayerVelocity(), True, True, False, False)
            If Not getParameter(NameList.LIQUID_LAYER_VELOCITY) Is Nothing Then getParameter(NameList.LIQUID_LAYER_VELOCITY).setValue(mFlowCharacteristics.getInSituLiquidVelocity(), True, True, False, False)
            If Not getParameter(NameList.GAS_LAYER_VELOCITY) Is Nothing Then getParameter(NameList.GAS_LAYER_VELOCITY).setValue(mFlowCharacteristics.getInSituGasVelocity(), True, True, False, False)
            If Not getParameter(NameList.LIQUID_HOLDUP) Is Nothing Then getParameter(NameList.LIQUID_HOLDUP).setValue(mFlowCharacteristics.getLiquidHoldUp(), True, True, False, False)
            If Not getParameter(NameList.WSS_IN_WATER_LAYER) Is Nothing Then getParameter(NameList.WSS_IN_WATER_LAYER).setValue(mFlowCharacteristics.getWallLiquidShearStress(), True, True, False, False)
            If Not getParameter(NameList.SLUG_FREQUENCY) Is Nothing Then getParameter(NameList.SLUG_FREQUENCY).setValue(mFlowCharacteristics.getSlugFrequency(), True, True, False, False)
            If Not getParameter(NameList.ENTRAINMENT_FRACTION) Is Nothing Then getParameter(NameList.ENTRAINMENT_FRACTION).setValue(mFlowCharacteristics.getEntrainmentFraction(), True, True, False, False)
            If Not getParameter(NameList.HYDRAULIC_LIQUID_DIAMETER) Is Nothing Then getParameter(NameList.HYDRAULIC_LIQUID_DIAMETER).setValue(mFlowCharacteristics.getHydraulicLiqDiameter(), True, True, False, False)
            If Not getParameter(NameList.PRESSURE_DROP) Is Nothing Then getParameter(NameList.PRESSURE_DROP).setValue(mFlowCharacteristics.getTotalPressureDrop(), True, True, False, False)
            If Not getParameter(NameList.PRESSURE_GRADIENT) Is Nothing Then getParameter(NameList.PRESSURE_GRADIENT).setValue(mFlowCharacteristics.getTotalPressureDrop(), True, True, False, False)
            If Not getParameter(NameList.RELATIVE_SLUG_LENGTH) Is Nothing Then getParameter(NameList.RELATIVE_SLUG_LENGTH).setValue(mFlowCharacteristics.getRelativeSlugLength(), True, True, False, False)
            If Not getParameter(NameList.LIQUID_SLUG_VELOCITY) Is Nothing Then getParameter(NameList.LIQUID_SLUG_VELOCITY).setValue(mFlowCharacteristics.getSlugCylinderVelocity(), True, True, False, False)
            If Not getParameter(NameList.LIQUID_FILM_VELOCITY) Is Nothing Then getParameter(NameList.LIQUID_FILM_VELOCITY).setValue(mFlowCharacteristics.getInSituLiquidFilmVelocity(), True, True, False, False)
            If Not getParameter(NameList.LIQUID_FILM_THICKNESS) Is Nothing Then getParameter(NameList.LIQUID_FILM_THICKNESS).setValue(mFlowCharacteristics.getLiquidFilmThickness(), True, True, False, False)
            If Not getParameter(NameList.LIQUID_SLUG_HOLDUP) Is Nothing Then getParameter(NameList.LIQUID_SLUG_HOLDUP).setValue(mFlowCharacteristics.getLiquidHoldUpSlug(), True, True, False, False)
        End If
    End Sub

    'This method calculates the flowpattern and calculates the characteristic parameters
    Public Sub calFlowCharactersticsAndFlowPattern()
        ' Unlike calFlowPattern this does not rebuild boundaries, so createFlowBoundaries must
        ' already have run, and the boundaries reflect the parameters at that time; only the
        ' operating point is read fresh.
        calFlowPatternNoBounds()
        calFlowCharacterstics()
    End Sub

    'We have different calculations for hydrophillic surface within the angle of +1 or -1 degree to horizontal.
    Public Sub calFlowCharactersticsAndFlowPatternHydrophilic()
        ' The pattern is classified first and possibly overridden before characteristics are
        ' built, so the characteristics follow the final stored pattern. Example: at 5 degrees an
        ' intermittent point is stored as stratified smooth, while at 85 degrees it stays
        ' intermittent.
        calFlowPatternNoBounds()
        Dim inclination As Double = getParameter(NameList.SECTION_INCLINATION).getDoubleValue
        Dim flowPattern As String = getFlowPattern()
        If System.Math.Abs(inclination) < GasLiquidFlow.inclinationStratifiedAnnular Then
            ' Annular, annular mist, intermittent and slug are all folded into stratified smooth
            ' here; dispersed bubble, bubble and the stratified patterns pass through unchanged.
            If flowPattern.Equals(NameList.FLOW_PATTERN_ANNULAR) Or flowPattern.Equals(NameList.FLOW_PATTERN_ANNULAR_MIST) Or flowPattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowPattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
                getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED_SMOOTH, True, True, False, False)
            End If
        End If
        calFlowCharacterstics()
    End Sub
    ''' <summary>
    ''' Uses the same classification as the hydrophilic variant, but only annular patterns are
    ''' overridden unconditionally; intermittent and slug points are first given characteristics so
    ''' that their slug frequency can decide whether they too become stratified smooth.
    ''' </summary>
    Public Sub calFlowCharactersticsAndFlowPatternHydrophobic()
        calFlowPatternNoBounds()
        Dim inclination As Double = getParameter(NameList.SECTION_INCLINATION).getDoubleValue
        Dim flowPattern As String = getFlowPattern()
        If System.Math.Abs(inclination) < GasLiquidFlow.inclinationStratifiedAnnular Then
            If flowPattern.Equals(NameList.FLOW_PATTERN_ANNULAR) Or flowPattern.Equals(NameList.FLOW_PATTERN_ANNULAR_MIST) Then
                getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED_SMOOTH, True, True, False, False)
            End If
            ' Characteristics are computed here and again at the end: once to obtain the slug
            ' frequency, then again for whichever pattern is finally stored.
            If flowPattern.Equals(NameList.FLOW_PATTERN_INTERMITTENT) Or flowPattern.Equals(NameList.FLOW_PATTERN_SLUG) Then
                calFlowCharacterstics()
                Dim slugFrequency As Double = MyBase.getFlowCharacteristics().getSlugFrequency
                ' A frequency below 6 switches the point to stratified smooth; a NaN frequency
                ' fails the comparison and keeps the slug or intermittent pattern. Example: 4.5
                ' becomes stratified smooth, while 6.0 stays as it was.
                If slugFrequency < 6 Then getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED_SMOOTH, True, True, False, False)
            End If
        End If
        calFlowCharacterstics()
    End Sub
    'This method assumes the flow pattern has already been determined calculates flow
    'characteristics paramters
    Public Sub calFlowCharacterstics()
        ' Chooses the characteristics class from the stored pattern string and constructs it with
        ' this model and the current pipe section; a pattern with no branch here, such as slug or
        ' plain annular, leaves mFlowCharacteristics holding whatever object it held before.
        Dim FP As String
        Dim sec As PipeSection
        ' CType raises an InvalidCastException if the case's current section is not a PipeSection.
        sec = CType(mCorrosionCase.getCurrentSection(), PipeSection)

        FP = getParameter(NameList.FLOW_PATTERN).getStringValue()
        'Check for these flow patterns
        If FP = NameList.FLOW_PATTERN_ANNULAR_MIST Then
            mFlowCharacteristics = New AnnularMistFlow(Me, sec)
        ElseIf FP = NameList.FLOW_PATTERN_BUBBLE Then
            mFlowCharacteristics = New BubblyFlow(Me, sec)
        ElseIf FP = NameList.FLOW_PATTERN_DISPERSED_BUBBLE Then
            mFlowCharacteristics = New DispersedBubbleFlow(Me, sec)
            ' Only dispersed bubble rebuilds the single-phase helper, and it does so after the
            ' characteristics object is constructed.
            createSinglePhaseModel()
        ElseIf FP = NameList.FLOW_PATTERN_STRATIFIED_WAVY Then
            ' Wavy and smooth stratified patterns use the same characteristics class.
            mFlowCharacteristics = New StratifiedFlowCharacteristics(Me, sec)
        ElseIf FP = NameList.FLOW_PATTERN_STRATIFIED_SMOOTH Then
            mFlowCharacteristics = New StratifiedFlowCharacteristics(Me, sec)
        ElseIf FP = NameList.FLOW_PATTERN_INTERMITTENT Then
            mFlowCharacteristics = New SlugFlowCharacteristics(Me, sec)
        ElseIf FP = NameList.FLOW_PATTERN_ANNULAR_MIST Then
            mFlowCharacteristics = New AnnularMistFlow(Me, sec)
        End If
    End Sub

    'Calculates flow pattern using the following algorithm:
    '1) Check if any of the important boundaries exist. If so, use them to calculate flow pattern.
    '   Important boundaries are: DB, T1, T3, T2, BU, I1, I2.
    Public Sub calFlowPattern()
        ' The point pairs superficial gas velocity (x) with superficial water velocity (y), the
        ' same axes as the plot; oil velocity does not enter the classification.
        Dim vsg As Double = Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
        Dim vsl As Double = Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        Dim point As New Point2D(vsg, vsl)
        ' Boundaries are rebuilt on every call, so a change in any property they read is picked
        ' up; calFlowPatternNoBounds skips this step.
        createFlowBoundaries()

        'If DB exists, then the points above DB are considered as dispersed bubbly flow
        If DB.isExist Then
            If DB.isAbove(point) Then
                getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_DISPERSED_BUBBLE, True, True, False, False)
                Return
            End If
        End If

        'If both T1 and T3 exist, then the points below both are considered as stratified smooth flow
        If T1.isExist And T3.isExist Then
            ' And does not short-circuit, so both isAbove calls run. Example: with T1 and T3
            ' present, a point below T1 but above T3 fails this test and is caught as stratified
            ' wavy next.
            If Not T1.isAbove(point) And Not T3.isAbove(point) Then
                getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED_SMOOTH, True, True, False, False)
                Return
            End If
        End If

        'If T3 exists, then the points below T1 and above T3 are considered as stratified wavy flow
        'If T3 doesn't exist, but T2 exists, then the points below both T1 and T2 are considered as stratified wavy flow
        'Otherwise, the points below T1 are considered as stratified wavy flow
        If T1.isExist Then
            ' With T3 present, points below both T1 and T3 were already taken as smooth above, so
            ' this test covers only the band between them.
            If T3.isExist Then
                If Not T1.isAbove(point) And T3.isAbove(point) Then
                    getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED_WAVY, True, True, False, False)
                    Return
                End If
            Else
                If T2.isExist Then
                    If Not T1.isAbove(point) And Not T2.isAbove(point) Then
                        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED_WAVY, True, True, False, False)
                        Return
                    End If
                Else
                    If Not T1.isAbove(point) Then
                        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED_WAVY, True, True, False, False)
                        Return
                    End If
                End If
            End If
        End If

        'If both I1 and I2 exist, then the points below both are considered as annular-mist flow
        'If I2 doesn't exist, but T1 exists, then the points below I1 and above T1 are considered as annular-mist flow
        'Otherwise the points below I1 are considered as annular-mist flow
        If I1.isExist Then
            ' Annular-mist tests run after the stratified ones, so a point below both T1 and I1
            ' has already been classed as stratified.
            If I2.isExist Then
                If Not I1.isAbove(point) And Not I2.isAbove(point) Then
                    getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_ANNULAR_MIST, True, True, False, False)
                    Return
                End If
            Else
                If T1.isExist Then
                    ' Requiring the point to be above T1 keeps the stratified region out of the
                    ' annular-mist band when I2 is absent.
                    If Not I1.isAbove(point) And T1.isAbove(point) Then
                        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_ANNULAR_MIST, True, True, False, False)
                        Return
                    End If
                Else
                    If Not I1.isAbove(point) Then
                        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_ANNULAR_MIST, True, True, False, False)
                        Return
                    End If
                End If
            End If
        End If

        'If BU exists, then the points above BU are considered as bubble flow
        If BU.isExist Then
            ' Reached only after every stratified and annular test has failed.
            If BU.isAbove(point) Then
                getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_BUBBLE, True, True, False, False)
                Return
            End If
        End If

        'If nothing matched so far, intermittent flow is assigned to the point
        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_INTERMITTENT, True, True, False, False)
    End Sub

    'Calculates flow pattern with the boundaries already created, using the same algorithm:
    '1) Check if any of the important boundaries exist. If so, use them to calculate flow pattern.
    '   Important boundaries are: DB, T1, T3, T2, BU, I1, I2.
    Public Sub calFlowPatternNoBounds()
        ' Uses the same priority order and rules as calFlowPattern; the boundary fields must
        ' already hold objects from createFlowBoundaries, otherwise the first isExist call
        ' dereferences Nothing.
        Dim vsg As Double = Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
        Dim vsl As Double = Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        Dim point As New Point2D(vsg, vsl)

        'If DB exists, then the points above DB are considered as dispersed bubbly flow
        If DB.isExist Then
            If DB.isAbove(point) Then
                getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_DISPERSED_BUBBLE, True, True, False, False)
                Return
            End If
        End If

        'If both T1 and T3 exist, then the points below both are considered as stratified smooth flow
        If T1.isExist And T3.isExist Then
            If Not T1.isAbove(point) And Not T3.isAbove(point) Then
                getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED_SMOOTH, True, True, False, False)
                Return
            End If
        End If

        'If T3 exists, then the points below T1 and above T3 are considered as stratified wavy flow
        'If T3 doesn't exist, but T2 exists, then the points below both T1 and T2 are considered as stratified wavy flow
        'Otherwise, the points below T1 are considered as stratified wavy flow
        If T1.isExist Then
            If T3.isExist Then
                If Not T1.isAbove(point) And T3.isAbove(point) Then
                    getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED_WAVY, True, True, False, False)
                    Return
                End If
            Else
                If T2.isExist Then
                    If Not T1.isAbove(point) And Not T2.isAbove(point) Then
                        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED_WAVY, True, True, False, False)
                        Return
                    End If
                Else
                    If Not T1.isAbove(point) Then
                        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED_WAVY, True, True, False, False)
                        Return
                    End If
                End If
            End If
        End If

        'If both I1 and I2 exist, then the points below both are considered as annular-mist flow
        'If I2 doesn't exist, but T1 exists, then the points below I1 and above T1 are considered as annular-mist flow
        'Otherwise the points below I1 are considered as annular-mist flow
        If I1.isExist Then
            If I2.isExist Then
                If Not I1.isAbove(point) And Not I2.isAbove(point) Then
                    getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_ANNULAR_MIST, True, True, False, False)
                    Return
                End If
            Else
                If T1.isExist Then
                    If Not I1.isAbove(point) And T1.isAbove(point) Then
                        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_ANNULAR_MIST, True, True, False, False)
                        Return
                    End If
                Else
                    If Not I1.isAbove(point) Then
                        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_ANNULAR_MIST, True, True, False, False)
                        Return
                    End If
                End If
            End If
        End If

        'If BU exists, then the points above BU are considered as bubble flow
        If BU.isExist Then
            If BU.isAbove(point) Then
                getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_BUBBLE, True, True, False, False)
                Return
            End If
        End If

        'If nothing matched so far, intermittent flow is assigned to the point
        getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_INTERMITTENT, True, True, False, False)
    End Sub

    Private Sub instantiateAndSetDT()
        ' Gathers the geometry, fluid properties, pressure and kelvin temperature that the DT
        ' constructor takes, with the reference gas density derived from the mixed molecular
        ' weight in the same way as for the deposition rate.
        Dim IDIntoCM As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()

        Dim rHog As Double = Me.getParameter(NameList.GAS_DENSITY).getDoubleValue()
        Dim rHol As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue()

        Dim myuG As Double = Me.getParameter(NameList.GAS_VISCOSITY).getDoubleValue()
        Dim myul As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue()

        Dim sigma As Double = Me.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue()

        Dim vsg As Double = Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue()
        Dim vsl As Double = Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue()

        Dim totalPressure As Double = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue
        Dim temperature As Parameter = mCorrosionCase.getParameter(NameList.TEMPERATURE)
        Dim tempInKelvin As Double = temperature.getModelValue(Unit.KELVIN, False)

        Dim mbar As Double = getMixedMolecularWeight()
        Dim rhog_ref As Double = MyBase.getReferenceDensity(mbar)
        ' The arguments are, in order, reference density, diameter, water density, gas density,
        ' water viscosity, gas viscosity, surface tension, molecular weight, pressure and kelvin
        ' temperature.
        DT = New DTBoundary(Me, rhog_ref, IDIntoCM, rhol, rhog, myul, myuG, sigma, mbar, totalPressure, tempInKelvin)
    End Sub

    ''' <summary>
    ''' Every boundary object is recreated on each call, even ones that will not exist, because the
    ''' pattern methods call isExist on all of them; the list then keeps only the existing ones.
    ''' </summary>
    Public Sub createFlowBoundaries()
        DB = New DB1DB2Boundary(Me)
        BU = New BUBoundary(Me)
        T3 = New T3Boundary(Me)
        T2 = New T2Boundary(Me)
        T1 = New T1Boundary(Me)
        I1 = New I1Boundary(Me)
        I2 = New I2Boundary(Me)

        instantiateAndSetDT()

        mFlowBoundaries = New ArrayList()
        If DB.isExist Then
            ' DB is initialized only when it exists, and before it is added to the list.
            DB.initialize()
            mFlowBoundaries.Add(DB)
        End If
        If BU.isExist Then mFlowBoundaries.Add(BU)
        If T1.isExist Then mFlowBoundaries.Add(T1)
        If T2.isExist Then mFlowBoundaries.Add(T2)
        If T3.isExist Then mFlowBoundaries.Add(T3)
        If I1.isExist Then mFlowBoundaries.Add(I1)
        If I2.isExist Then mFlowBoundaries.Add(I2)
        ' DT needs both its own existence and the TLC corrosion type to join the list; And
        ' evaluates the corrosion-type lookup even when DT does not exist.
        If DT.isExist And NameList.CORROSION_TYPE_OPTIONS(mCorrosionCase.getParameter(NameList.CORROSION_TYPE).getIntegerValue()) = NameList.TLC_CORROSION Then mFlowBoundaries.Add(DT)

    End Sub
    ''' <summary>
    ''' Returns the live list, not a copy; it is Nothing until createFlowBoundaries has run.
    ''' </summary>
    Public Function getBoundaries() As ArrayList
        Return mFlowBoundaries
    End Function
    ''' <summary>
    ''' Reports a cut of 1 regardless of the WATER_CUT parameter.
    ''' </summary>
    Public Overrides Function getWaterCut() As Double
        Return 1

    End Function

    Private Function calcGasFlow() As Double
        Trace.Write("WARNING: Need to implement calcGasFlow in GasLiquidModel (Whitcombe)")
        Return Double.NaN

    End Function

    Private Function calcWaterFlow() As Double
        Trace.Write("WARNING: Need to implement calcWaterFlow in GasLiquidModel (Whitcombe)")
        Return Double.NaN

    End Function

    Private Function calcOilFlow() As Double
        Trace.Write("WARNING: Need to implement calcOilFlow in GasLiquidModel (Whitcombe)")
        Return Double.NaN
    End Function

    ''' <summary>
    ''' This model reports no oil mass rate.
    ''' </summary>
    Public Overrides Function calcOilMassRate() As Double
        Return 0
    End Function

    ''' <summary>
    ''' Builds the flow-regime map: one series per boundary that has points, then a single-point
    ''' series for the operating condition last, and stores the list in flowMaps under FlowMapType.
    ''' For Each over mFlowBoundaries throws if the list is Nothing, so boundaries must have been
    ''' created first.
    ''' </summary>
    Public Overrides Function getPlotSeries() As ArrayList
        Dim series As Series
        Dim vsg As Double
        Dim vsw As Double
        Dim pts As ArrayList

        Dim s As ArrayList = New ArrayList()

        For Each fb As FlowBoundary In mFlowBoundaries
            series = fb.getSeries()
            ' AndAlso stops before getNofPoints when a boundary returns no series; empty series
            ' are left out of the map.
            If Not series Is Nothing AndAlso series.getNofPoints() <> 0 Then
                ' Boundary curves get a drawing style and line thickness distinct from the
                ' operating-point marker, which uses style 0.
                series.setStyle(2 + 1)
                series.LineThickness = 3
                s.Add(series)
            End If
        Next
        vsg = Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue
        vsw = Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
        pts = New ArrayList()
        pts.Add(New Point2D(vsg, vsw))
        ' The operating point uses the same gas and water superficial velocities as the
        ' classification point, so it sits on the map where the pattern was decided.
        series = New Series(pts, CType(NameList.OPERATING_CONDITION, String))
        series.setStyle(0)
        s.Add(series)
        ' The key check makes repeated calls replace the stored list for this map type rather than
        ' adding a second entry under the same key.
        If flowMaps.ContainsKey(FlowMapType) Then
            flowMaps(FlowMapType) = s
        Else
            flowMaps.Add(FlowMapType, s)
        End If
        Return s

    End Function
    Public Overrides Function getPlotName() As String
        Return "Flow Regime Map"

    End Function
    Public Overrides Function getPlotXAxisName() As String
        ' Axis labels and axis parameters come from the same two velocity parameters used for the
        ' plotted point.
        Return Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).toGraphString

    End Function
    Public Overrides Function getPlotYAxisName() As String
        Return Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).toGraphString

    End Function
    Public Overrides Function getPlotXAxisParam() As AbstractParameter
        Return Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY)

    End Function
    Public Overrides Function getPlotYAxisParam() As AbstractParameter
        Return Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY)

    End Function

    'Returns the arraylist which has the flowboundaries
    Public Function getFlowBoundaryList() As ArrayList
        Return mFlowBoundaries
    End Function

    'from Watevich's paper
    Public Function getACAnnularMist(ByVal Y As Double) As Double
        ' Area of the inner circle of diameter D·Y, that is, the pipe area times Y squared;
        ' together with getAFAnnularMist it makes up the full area. Example: D = 0.1 and Y = 0.9
        ' give 0.006362 here and 0.001492 for the remainder.
        Dim IDIntoCM As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Return Math.PI * Math.Pow(IDIntoCM, 2) / 4.0F * Math.Pow(Y, 2)
    End Function
    'from Friedel's paper

    Public Function getAFAnnularMist(ByVal Y As Double) As Double
        ' Pipe area times (1 − Y squared): the annulus between the wall and the inner circle.
        Dim IDIntoCM As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        'to compare with the total area this includes the area included by the bounding circle in the continuous flow
        Return Math.PI * Math.Pow(IDIntoCM, 2) / 4.0F * (1.0F - Math.Pow(Y, 2))

    End Function
    Public Function getSIAMAnnularMist(ByVal Y As Double) As Double
        ' Perimeter of the inner circle, π·D·Y.
        Dim IDIntoCM As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Return Math.PI * IDIntoCM * Y

    End Function
    Public Function getSFAnnularMist() As Double
        ' Full wall perimeter π·D, independent of Y.
        Dim IDIntoCM As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Return Math.PI * IDIntoCM

    End Function
    Public Function getDHCAnnularMist(ByVal Y As Double) As Double
        ' Equals 4·AC/SI: 4·(πD²Y²/4)/(πDY) reduces to D·Y.
        Dim idIntoCM As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Return idIntoCM * Y

    End Function
    Public Function getDHFAnnularMist(ByVal Y As Double) As Double
        ' Equals 4·AF/SF: 4·(πD²(1−Y²)/4)/(πD) reduces to D·(1 − Y²); with D = 0.1 and Y = 0.9
        ' this is 0.019.
        Dim IDIntoCM As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Return IDIntoCM * (1.0F - Math.Pow(Y, 2))

    End Function

    'This function is used to calculate the interfacial friction factor FiST used in the
    'stratified flow MomBalaEqStratified
    'and the slug liquid film region models MombBalEqSlugLiqFilm
    '   - Baker88 is the K word used in the Taitel-Dukler Flow Pattern model.
    '   - Shoham84
    '   - Pots2014
    Public Function fiST(ByVal ReG As Double, ByVal Kword As String, ByVal X As Double, ByVal Vi As Double) As Double
        ' Returns a Fanning-scale interfacial friction factor chosen by Kword, and 0 for a keyword
        ' matching none of the three branches. The first branch sizes an interfacial roughness
        ' from surface tension and interfacial velocity, the second is the constant 0.0142, and
        ' the third solves for the factor by bisection.
        Dim fi As Double
        If Kword = "Baker88" Then
            Dim rhog As Double = Me.getParameter(NameList.GAS_DENSITY).getDoubleValue()
            Dim rHol As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue()
            Dim myu_L As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
            Dim sigma As Double = Me.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue()
            Dim ks As Double
            Dim IDIntoCM As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
            Dim kp As Double = Me.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue()
            ' B = (ρg/ρl)·(μl·Vi/σ)² picks the roughness expression, switching at 0.005. Vi = 0
            ' gives B = 0 and an infinite ks, which the ceiling below reduces to a quarter of the
            ' liquid height.
            Dim B As Double = rhog / rHol * Math.Pow((myu_L * Vi / sigma), 2)
            If B <= 0.005 Then
                ks = 34.0F * sigma / (rhog * Math.Pow(Vi, 2))
            Else
                ks = 170.0F * sigma * Math.Pow(B, 0.3) / (rhog * Math.Pow(Vi, 2.0F))
            End If
            ' The pipe roughness is a floor and a quarter of the liquid height hL = D(1 − X)/2 is
            ' a ceiling; the ceiling is applied last, so it wins when the pipe roughness exceeds
            ' it. Example: D = 0.1 and X = 0.6 give hL = 0.02 and a ceiling of 0.005.
            If ks < kp Then
                ks = kp
            End If
            Dim hL As Double = (IDIntoCM * (1.0F - X)) / 2.0F
            If ks > 0.25F * hL Then
                ks = 0.25F * hL
            End If
            ' Below a gas Reynolds number of 2100 the laminar 16/Re applies; above it, an explicit
            ' rough-pipe formula in ks over the gas hydraulic diameter gives 1/√f as
            ' −2·log10(...), and dividing that squared form by 4 returns the Fanning value.
            If ReG < 2100.0F Then
                fi = 16.0F / ReG
            Else
                Dim dhg As Double = Me.getDhgStratified(X)
                fi = 1.0F / (4.0F * Math.Pow((-2.0F * Math.Log10(ks / dhg / 3.7 - 4.518 / ReG * Math.Log10(Math.Pow((ks / dhg / 3.7), 1.11) + 6.9 / ReG))), 2))
            End If
        ElseIf Kword = "Shoham84" Then
            fi = 0.0142
        ElseIf Kword = "Pots2014" Then
            '**********************************************************************************
            'Roughness estimation
            'Calculation scheme of Pots and Brill for the roughness
            '- ReG>=2100: Sigg-Colebrook, 5:round off critical Re-number with
            'ReG_C_V=2100.
            '- ReG<2100: Laminar equation.
            '- Oi: interfacial friction factor; if incoming friction factor is high,
            'then no intervention.
            '**********************************************************************************
            Dim Vsg As Double = Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue()
            Dim rHog As Double = Me.getParameter(NameList.GAS_DENSITY).getDoubleValue()
            Dim myuG As Double = Me.getParameter(NameList.GAS_VISCOSITY).getDoubleValue()
            Dim ks As Double
            Dim IDIntoCM As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
            Dim kp As Double = Me.getParameter(NameList.PIPE_ROUGHNESS).getDoubleValue()
            Dim hL As Double = (1.0F - X) / 2.0F * IDIntoCM
            Dim Ag, vg, Ags, vf, FF, counter, Z, Ck, FF1, FF2, Max_Count, dhg, v, fMid As Double
            counter = 0.0F
            Max_Count = 200.0F
            Ag = Math.PI * Math.Pow(IDIntoCM, 2) / 4.0F 'Area
            Ags = Me.getAGStratified(X)
            ' Actual gas velocity from the superficial velocity and the gas area fraction; at X =
            ' 0 the gas fills half the pipe and vg is twice Vsg.
            vg = Vsg * Ag / Ags
            ' Z rises smoothly from near 0 towards 0.01 as the slip |vg − Vi| grows, and equals
            ' 0.005 when the slip is 3; it caps the roughness term below.
            Z = 0.01 * (1 + Math.Tanh(Math.Abs(vg - Vi) - 3.0F)) / 2.0F
            Ck = 4.242640687119286
            dhg = Me.getDhgStratified(X)
            ' Bisection on the friction factor between FF1, one tenth of the smooth-pipe
            ' 0.046·Re^−0.2 estimate, and FF2 = 1, stopping when the bracket is narrower than that
            ' same tenth or once the counter passes 200. Example: ReG = 100000 gives an estimate
            ' of 0.0046, a tolerance of 0.00046 and about twelve halvings.
            FF = 0.046 * Math.Pow(ReG, -0.2)
            FF1 = FF * 0.1
            FF2 = 1.0F
            v = FF * 0.1
            Do
                ' Residual at the lower end: ks depends on the trial factor through the friction
                ' velocity vg·√(f/2), is clipped to between 0 and Z before scaling by Ck, and
                ' never falls below the pipe roughness.
                vf = vg * Math.Pow(FF1 / 2.0F, 0.5)
                ks = Ck * Math.Min(Math.Max(hL - 5 * myuG / rhog / vf, 0.0F), Z)
                ks = Math.Max(ks, kp)
                ' For laminar gas the residual is f − 16/Re, whose root is the laminar value;
                ' otherwise it is a Colebrook-type residual in Fanning form, 1/√f − 3.48 +
                ' 4·log10(2ks/dhg + 9.35/(√f·Re)).
                If ReG < 2100.0F Then
                    fi = FF1 - 16.0F / ReG
                Else
                    fi = 1.0 / Math.Pow(FF1, 0.5) - 3.48 + 4.0 * Math.Log10((2.0F * ks / dhg + 9.35 / (Math.Pow(FF1, 0.5) * ReG)))
                End If
                FF = (FF1 + FF2) / 2.0F
                vf = vg * Math.Pow((FF / 2.0F), 0.5F)
                ks = Ck * Math.Min(Math.Max(hL - 5 * myuG / rhog / vf, 0.0F), Z)
                ks = Math.Max(ks, kp)
                If ReG < 2100.0F Then
                    fMid = FF - 16.0F / ReG
                Else
                    fMid = 1.0F / Math.Pow(FF, 0.5F) - 3.48 + 4.0F * Math.Log10(2.0F * ks / dhg + 9.35 / (Math.Pow(FF, 0.5F) * ReG))
                End If
                ' A sign change between the lower end and the midpoint puts the root below the
                ' midpoint, so the upper end moves down; otherwise the lower end moves up.
                If fi * fMid <= 0.0F Then
                    FF2 = FF
                Else
                    FF1 = FF
                End If
                counter += 1
                If counter > Max_Count Then
                    Exit Do
                End If
            Loop Until Math.Abs(FF2 - FF1) < v
            ' The lower end of the final bracket is returned, not the midpoint.
            fi = FF1
        End If
        Return fi
    End Function

    'These two models were obtained during the 3-Phase modeling and are used
    'to calculate the G+O friction factor and holdup in the T1 boundary.

    Public Function getGasCoreDensity(ByVal vsg As Double, ByVal vsl As Double, ByVal FE As Double) As Double
        Dim rHoGasCore As Double
        ' Ref:Lee, John. 2003. Estimation of slug flow frequencies using dimensionless
        '          groups applied to a two-phase pipeline. International Journal of
        '          Multiphase Flow. Vol 29.

        Dim rhow As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim rhog As Double = Me.getParameter(NameList.GAS_DENSITY).getDoubleValue()

        ' Rg = vsg/(vsg + vsl·FE), and the density mixes water and gas linearly by it. With FE =
        ' 0, Rg = 1 and the result is the gas density; vsg = 10, vsl = 1 and FE = 0.2 give Rg ≈
        ' 0.980; vsg = 0 with FE = 0 gives 0/0, which is NaN.
        Dim Rg As Double = vsg / (vsg + vsl * FE)

        rHoGasCore = (1.0F - Rg) * rhow + Rg * rhog

        Return rHoGasCore

    End Function
    Public Function getGasCoreViscosity(ByVal vsg As Double, ByVal vsl As Double, ByVal FE As Double) As Double
        Dim myuGasCore As Double

        ' Ref:Lee, John. 2003. Estimation of slug flow frequencies using dimensionless
        '          groups applied to a two-phase pipeline. International Journal of
        '          Multiphase Flow. Vol 29.

        Dim myuW As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
        Dim myuG As Double = Me.getParameter(NameList.GAS_VISCOSITY).getDoubleValue()

        ' Uses the same Rg weighting as the core density, applied to the water and gas
        ' viscosities.
        Dim Rg As Double = vsg / (vsg + vsl * FE)
        myuGasCore = (1.0F - Rg) * myuW + Rg * myuG

        Return myuGasCore

    End Function

    Public Function getLiquidHoldUpI2Transition(ByVal vsg As Double, ByVal vsl As Double, ByVal Y As Double, ByVal fe As Double) As Double
        ' Holdup 1 − Y²·Rg, using the same Rg as the core properties; with FE = 0 and Y = 0.9 it
        ' is 0.19.
        getLiquidHoldUpI2Transition = 1.0F - Math.Pow(Y, 2) * vsg / (vsg + vsl * fe)
    End Function
    Public Function getVSCAM(ByVal vsg As Double, ByVal vsl As Double, ByVal FE As Double) As Double
        ' Gas plus entrained liquid superficial velocity.
        Return (vsg + vsl * FE)
    End Function
    Public Function getVCAM(ByVal vsg As Double, ByVal vsl As Double, ByVal FE As Double, ByVal Y As Double) As Double
        ' The value from getVSCAM divided by the inner-circle area fraction Y².
        getVCAM = (vsg + vsl * FE) / Math.Pow(Y, 2)
    End Function
    Public Function getVFAM(ByVal vsl As Double, ByVal FE As Double, ByVal Y As Double) As Double
        ' Non-entrained liquid over the annulus area fraction 1 − Y²; Y = 1 divides by zero.
        getVFAM = vsl * (1.0F - FE) / (1.0F - Math.Pow(Y, 2))
    End Function
    Public Function getVGAM(ByVal vsg As Double, ByVal Rl As Double) As Double
        ' Gas velocity from its superficial value and the liquid holdup Rl.
        getVGAM = vsg / (1 - Rl)
    End Function
    ''' <summary>
    ''' Returns a residual for the names I1 or I2; any other BoundaryName leaves the function value
    ''' at 0. Entrainment FE is fixed at 0 here, so core density and viscosity reduce to the gas
    ''' values and every vsl·FE term vanishes.
    ''' </summary>
    Public Function MomBalEqAnnularMist(ByVal vsg As Double, ByVal vsl As Double, ByVal inputY As Double, ByVal isYInput As Boolean, ByVal BoundaryName As String) As Double
        'Problem to solve for Y (liquid holdup) given either VSG(hence VSL(hence Gamma)) or given vsg
        'required to make I1_N consistent with I1_n and I2.
        Dim SEC_INCLINE As Double = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue() / 180.0F * Math.PI
        Dim idIntoCM As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()

        Dim myuL As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
        Dim myuG As Double = Me.getParameter(NameList.GAS_VISCOSITY).getDoubleValue()
        Dim rhol As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim rhog As Double = Me.getParameter(NameList.GAS_DENSITY).getDoubleValue()

        ' Inclinations within FlowBoundary.cutoffInclination degrees of horizontal are treated as
        ' exactly horizontal, which removes the gravity term.
        If Math.Abs(SEC_INCLINE) <= FlowBoundary.cutoffInclination * Math.PI / 180.0F Then
            SEC_INCLINE = 0.0F
        End If
        Dim FE As Double = 0.0F

        Dim rHoGasCore As Double = getGasCoreDensity(vsg, vsl, FE)
        Dim myuGasCore As Double = getGasCoreViscosity(vsg, vsl, FE)

        Dim Y As Double
        Dim VTB As Double
        Dim VCAM As Double
        Dim VFAM As Double
        Dim XLBScr1 As Double
        Dim XLBScr2 As Double
        Dim XLBScrFL As Double
        Dim FG As Double
        Dim FL As Double
        Dim DP1 As Double
        Dim DP2 As Double
        Dim Ging As Double
        Dim XL As Double
        Dim XLOG As Double
        Dim f_I2_Type As Double
        Dim RL As Double
        ' Without an input Y, holdup starts at 0.24 and Y follows from it; with FE = 0 that gives
        ' √0.76 ≈ 0.872, well under the 0.9998 clamp. With an input Y, the holdup is derived from
        ' Y instead.
        If isYInput = False Then
            RL = 0.24
            Y = Math.Sqrt((1.0F - RL) * (1.0F + vsl * FE / vsg))
            If Math.Abs(Y) > 0.9998 Then
                Y = 0.9998
            End If
        Else
            Y = inputY
            RL = getLiquidHoldUpI2Transition(vsg, vsl, Y, FE)
        End If

        VTB = getVSCAM(vsg, vsl, FE)
        VCAM = getVCAM(vsg, vsl, FE, Y)
        VFAM = getVFAM(vsl, FE, Y)
        ' The Reynolds numbers use the core superficial velocity, the liquid superficial velocity
        ' and, for the film factor, the film velocity with the annulus hydraulic diameter.
        XLBScr1 = rHoGasCore * VTB * idIntoCM / myuGasCore
        XLBScr2 = rhol * vsl * idIntoCM / myuL
        XLBScrFL = rhog * VCAM * idIntoCM / myuG
        FG = MyBase.calcFrictionFactor(XLBScr1)
        FL = MyBase.calcFrictionFactor(XLBScr2)
        f_I2_Type = MyBase.calcFrictionFactor(rhol * VFAM * getDHFAnnularMist(Y) / myuL)
        ' DP1 and DP2 are gradients of the form 4/D·f·ρ·v²/2 at the liquid and core superficial
        ' velocities, and XLOG is the square root of DP1/DP2 times (1 − FE)² times the
        ' film-to-superficial liquid factor ratio.
        DP1 = 4.0F / idIntoCM * (FL * rhol * Math.Pow((vsl), 2) / 2.0F)
        DP2 = 4.0F / idIntoCM * (FG * rHoGasCore * Math.Pow(VTB, 2) / 2.0F)
        ' The gravity term (ρl − ρcore)·g·sinθ, which is zero for near-horizontal sections.
        Ging = (rhol - rHoGasCore) * GRAVACCELERATION * Math.Sin(SEC_INCLINE)
        XLOG = Math.Sqrt(DP1 / DP2 * Math.Pow(1.0F - FE, 2) * f_I2_Type / (FL))

        ' Both residuals start from Ging/DP2 and carry XLOG squared; I1 is written in the holdup
        ' RL, and I2 in XL = 1 − Y².
        If BoundaryName = "I1" Then
            'eqn(4.19)
            MomBalEqAnnularMist = (Ging / DP2) - (1.0F + 75.0F * RL) / (Math.Pow((1.0F - RL), 2.5) * RL) + Math.Pow(XLOG, 2) / Math.Pow(RL, 3)
        ElseIf BoundaryName = "I2" Then
            'eqn(4.26)
            XL = 1.0F - Math.Pow(Y, 2)
            MomBalEqAnnularMist = (Ging / DP2) - (2.0F - 1.5F * XL) / (Math.Pow(XL, 3) * (1.0F - 1.5F * XL)) * Math.Pow(XLOG, 2)
        End If
    End Function
    ''' <summary>
    ''' Momentum residual of the slug-region liquid film using stratified geometry at X: Y here is
    ''' the liquid area fraction AL/A, and the film and gas velocities follow from a mass balance
    ''' relative to VTB. The interfacial stress is requested with the keyword "Nothing", which takes
    ''' the non-iterative path of getTauiStratified.
    ''' </summary>
    Public Function MomBalEqSlugLiqFilm(ByVal VTB As Double, ByVal VgLS As Double, ByVal Vm As Double, ByVal RlLS As Double, ByVal BoundaryName As String, ByVal X As Double) As Double
        'RlLS: Liquid film holdup
        Dim Idm As Double
        Dim SFIS As Double
        Dim SiS As Double
        Dim SFGS As Double
        Dim ASlug As Double
        Dim Y As Double
        Dim rhow As Double
        Dim rhog As Double
        Dim g As Double
        Dim se As Double

        Dim tauGS As Double
        Dim tauLS As Double
        Dim tauIS As Double

        Idm = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()

        SFIS = Me.getSLStratified(X)
        SFGS = Me.getSGStratified(X)
        SiS = Me.getSiStratified(X)

        ASlug = Math.PI * Math.Pow(Idm, 2) / 4.0F

        Y = Me.getALStratified(X) / ASlug

        Dim VlF As Double
        Dim VGF As Double

        'VLS*(1-RlLS/Y)+Vm*RlLS/Y represents a mixture of Vm and VSF into slug.
        VlF = VTB * (1.0F - RlLS / Y) + Vm * RlLS / Y
        VGF = VTB + (Vm - VTB) * (1.0F - RlLS) / (1.0F - Y)

        g = GRAVACCELERATION
        rhow = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue()
        rhog = Me.getParameter(NameList.GAS_DENSITY).getDoubleValue()

        ' Unlike the stratified and annular balances, the inclination here is not zeroed below the
        ' cutoff angle.
        se = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue() / 180.0F * Math.PI
        tauGS = Me.getTaugStratified(VGF, X)
        tauLS = Me.getTaulStratified(VlF, BoundaryName, X)
        tauIS = Me.getTauiStratified(VGF, VlF, BoundaryName, "Nothing", X)
        ' Liquid wall shear per liquid fraction, minus gas wall shear per gas fraction, minus
        ' interfacial shear over both, plus a gravity term multiplied by the full pipe area.
        Return tauLS * SFIS / Y - tauGS * SFGS / (1.0F - Y) - tauIS * SiS * (1.0F / Y + 1.0F / (1.0F - Y)) + (ASlug) * (rhow - rhog) * g * Math.Sin(se)

    End Function


    'adapting getMomBalEqSlugLiqFilm for liquid film vertical to the flow
    'Note the frictional force in ASF is the same as that in horizontal.
    'And the interfacial shear (tauIS) in vertical has been substituted by the
    '   frictional force in liquid layer times a factor  (1-Rl/y)/Rl not y/Rl.
    Public Function MomBalEqSlugLiqFilmVert(ByVal VTB As Double, ByVal VgLS As Double, ByVal Vm As Double, ByVal RlLS As Double, ByVal BoundaryName As String, ByVal Y As Double) As Double
        ' Film residual with annular geometry: Y sets the inner-circle diameter, and Alpht = AF/A
        ' = 1 − Y² replaces the stratified holdup in the same velocity mass balance; Y = 0.9 gives
        ' Alpht = 0.19.
        Dim Idm As Double, SFS As Double, SIS As Double, AFS As Double, ACS As Double
        Dim ASlug As Double, Alpht As Double
        Dim rhow As Double, rhog As Double, g As Double, Sec_INCLINE As Double
        Dim MYLF As Double
        Dim _FSS As Double, _FIS As Double, VLF As Double, VGF As Double
        Idm = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()

        SFS = Me.getSFAnnularMist()
        SIS = Me.getSIAMAnnularMist(Y)
        AFS = Me.getAFAnnularMist(Y)
        ACS = Me.getACAnnularMist(Y)
        ASlug = Math.PI * Math.Pow(Idm, 2) / 4.0F
        Alpht = AFS / ASlug

        VLF = VTB * (1.0F - RlLS / Alpht) + Vm * RlLS / Alpht
        VGF = VTB + (Vm - VTB) * (1.0F - RlLS) / (1.0F - Alpht)

        g = GRAVACCELERATION
        rhow = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue()
        rhog = Me.getParameter(NameList.GAS_DENSITY).getDoubleValue()

        Dim myuW As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
        ' The inner-circle Reynolds number uses gas density and this plain gas viscosity.
        Dim myuGasCore As Double = Me.getParameter(NameList.GAS_VISCOSITY).getDoubleValue()


        Sec_INCLINE = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue() / 180.0F * Math.PI

        Dim DHLF As Double = Me.getDHFAnnularMist(Y)
        Dim XLBScrlm As Double = rhow * Math.Abs(VLF) * DHLF / myuW
        Dim DHCAMSImp As Double = Me.getDHCAnnularMist(Y)
        Dim XLBSG As Double = rhog * Math.Abs(VGF) * DHCAMSImp / myuGasCore
        ' The inner-circle factor, floored at 0.0142, drives the interfacial term _FSS on the slip
        ' VGF − VLF, while the annulus factor drives the wall term _FIS; both keep the sign of
        ' their velocity through v·|v|.
        MYLF = Math.Max(0.0142, MyBase.calcFrictionFactor(XLBSG))
        Dim Fi As Double = MyBase.calcFrictionFactor(XLBScrlm)
        _FSS = 0.5 * MYLF * rhog * (VGF - VLF) * Math.Abs(VGF - VLF)
        _FIS = 0.5 * Fi * rhow * VLF * Math.Abs(VLF)

        ' Same form as the stratified film balance but with annular areas and perimeters; the
        ' gravity term is not multiplied by an area, and the inclination is used without the
        ' cutoff.
        Return _FIS * SFS / AFS - _FSS * SIS * (1.0F / AFS + 1.0F / ACS) + (rhow - rhog) * g * Math.Sin(Sec_INCLINE)


    End Function

    Public Function getAGStratified(ByVal X As Double) As Double
        ' X sets the liquid level, as in hL = D(1 − X)/2 within fiST: X = 1 is an empty pipe, X =
        ' 0 is half full and X = −1 is full. The gas area is the pipe area minus the liquid
        ' segment; X outside [−1, 1] yields NaN from Acos and Sqrt.
        Dim ID As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        getAGStratified = Math.Pow(ID, 2) / 4.0F * (Math.PI - Math.Acos(X) + X * Math.Sqrt(1.0F - Math.Pow(X, 2)))

    End Function
    Public Function getALStratified(ByVal X As Double) As Double
        ' Liquid segment area; at X = 0 it is πD²/8, half the pipe, and AL + AG equals πD²/4.
        Dim ID As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        getALStratified = Math.Pow(ID, 2) / 4.0F * (Math.Acos(X) - X * Math.Sqrt(1.0F - Math.Pow(X, 2)))

    End Function
    Public Function getSGStratified(ByVal X As Double) As Double
        ' Gas-wetted wall length D·(π − acos X); together with SL it makes up the full perimeter
        ' π·D.
        Dim ID As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        getSGStratified = ID * (Math.PI - Math.Acos(X))

    End Function
    Public Function getSLStratified(ByVal X As Double) As Double
        ' Liquid-wetted wall length D·acos X, which is πD/2 at X = 0.
        Dim ID As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        getSLStratified = ID * Math.Acos(X)

    End Function
    Public Function getSiStratified(ByVal X As Double) As Double
        ' Interface chord width D·√(1 − X²), widest (D) at X = 0 and zero at X = ±1.
        Dim ID As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        getSiStratified = ID * Math.Sqrt(1 - Math.Pow(X, 2))

    End Function
    Public Function getDhgStratified(ByVal X As Double) As Double
        ' Gas hydraulic diameter 4·AG/(SG + Si), counting the interface as a bounding side; at X =
        ' 0 it is D·(π/2)/(π/2 + 1) ≈ 0.611·D.
        Dim ID As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        getDhgStratified = ID * ((Math.PI - Math.Acos(X) + (X) * Math.Sqrt(1 - Math.Pow(X, 2))) / (Math.PI - Math.Acos(X) + Math.Sqrt(1 - Math.Pow(X, 2))))

    End Function
    Public Function getDhlStratified(ByVal X As Double) As Double
        ' Liquid hydraulic diameter 4·AL/SL, without the interface; at X = 0 it equals D, and at X
        ' = 1 acos X is 0, which gives 0/0 and NaN.
        Dim ID As Double = getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        getDhlStratified = ID * (1 - (X * Math.Sqrt(1 - Math.Pow(X, 2))) / (Math.Acos(X)))

    End Function

    'Putting in the Taitel-Dukler interfacial friction velocity
    Public Function MomBalEqStratified(ByVal Vg As Double, ByVal Vl As Double, ByVal BoundaryName As String, ByVal Kword As String, ByVal X As Double) As Double
        Dim SFL As Double
        Dim SFG As Double
        Dim Al As Double
        Dim Ag As Double
        Dim Sec_INCLINE As Double


        Dim rhow As Double
        Dim rhog As Double
        Dim g As Double

        Dim SiS As Double

        Al = Me.getALStratified(X)
        Ag = Me.getAGStratified(X)

        SFL = Me.getSLStratified(X)
        SFG = Me.getSGStratified(X)

        SiS = Me.getSiStratified(X)

        rhow = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue()
        rhog = Me.getParameter(NameList.GAS_DENSITY).getDoubleValue()
        g = GRAVACCELERATION

        Sec_INCLINE = Me.getParameter(NameList.SECTION_INCLINATION).getDoubleValue() / 180.0F * Math.PI
        ' Same cutoff as the annular balance: near-horizontal sections lose the gravity term
        ' entirely.
        If Math.Abs(Sec_INCLINE) <= FlowBoundary.cutoffInclination * Math.PI / 180.0F Then
            Sec_INCLINE = 0.0F
        End If
        MomBalEqStratified = ((Me.getTaulStratified(Vl, BoundaryName, X) * SFL / Al) - (Me.getTaugStratified(Vg, X) * SFG / Ag)) - (Me.getTauiStratified(Vg, Vl, BoundaryName, Kword, X) * SiS) * ((1.0F / Al) + (1.0F / Ag)) + (rhow - rhog) * g * Math.Sin(Sec_INCLINE)

    End Function
    ''' <summary>
    ''' Gas wall stress 0.5·f·ρg·Vg², with f from the Reynolds number on |Vg| and the gas hydraulic
    ''' diameter; squaring makes the stress positive whatever the sign of Vg.
    ''' </summary>
    Public Function getTaugStratified(ByVal Vg As Double, ByVal X As Double) As Double
        Dim myug As Double
        Dim co As Double
        Dim hDg As Double
        Dim Cg As Double

        hDg = Me.getDhgStratified(X)
        Cg = Me.getParameter(NameList.GAS_DENSITY).getDoubleValue()
        myug = Me.getParameter(NameList.GAS_VISCOSITY).getDoubleValue()
        co = Cg * Math.Abs(Vg) * hDg / myug
        getTaugStratified = 0.5F * MyBase.calcFrictionFactor(co) * Cg * Vg ^ 2

    End Function
    ''' <summary>
    ''' Liquid wall stress 0.5·f·ρw·Vl·|Vl|, which keeps the sign of Vl; the factor uses the liquid
    ''' hydraulic diameter and the same base-class correlation for every BoundaryName.
    ''' </summary>
    Public Function getTaulStratified(ByVal Vl As Double, ByVal BoundaryName As String, ByVal X As Double) As Double
        Dim myul As Double
        Dim d_L As Double
        Dim Crl As Double
        Dim CL As Double
        Dim fl As Double

        d_L = Me.getDhlStratified(X)

        myul = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue()

        Crl = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue()
        CL = Crl * Math.Abs(Vl) * d_L / myul

        If BoundaryName = "T1" Or BoundaryName = "T3" Or BoundaryName = "T2" Then
            fl = MyBase.calcFrictionFactor(CL)
        Else
            fl = MyBase.calcFrictionFactor(CL)
        End If
        getTaulStratified = 0.5 * fl * Crl * Vl * Math.Abs(Vl)

    End Function
    ''' <summary>
    ''' The gas Reynolds number here uses signed Vg, unlike the wall stress. With the bisection
    ''' keyword, the interface velocity comes from calcInterfacialVel with zero entrainment and the
    ''' slip is Vg − UR; otherwise the slip is Vg − Vl.
    ''' </summary>
    Public Function getTauiStratified(ByVal Vg As Double, ByVal Vl As Double, ByVal BoundaryName As String, ByVal Kword As String, ByVal X As Double) As Double
        Dim Idm As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Dim Crg As Double
        Dim myug As Double
        Dim UR As Double
        Dim Cg As Double
        Dim hDg As Double

        hDg = Me.getDhgStratified(X)

        Crg = Me.getParameter(NameList.GAS_DENSITY).getDoubleValue()
        myug = Me.getParameter(NameList.GAS_VISCOSITY).getDoubleValue()
        Cg = Crg * Vg * hDg / myug
        Dim fg As Double = MyBase.calcFrictionFactor(Cg)

        If Kword = "Pots2014" Then
            UR = Me.calcInterfacialVel(X, 0.0F, "Horizontal")
            Dim fi As Double = fiST(Cg, Kword, X, UR)
            Return 0.5F * fi * Crg * (Vg - UR) * Math.Abs(Vg - UR)
        Else
            UR = Math.Abs(Vg - Vl)
            Dim fi As Double
            ' For T1, T3 or the wavy pattern, diameters of 0.128 or more use the roughness-based
            ' factor and smaller ones take at least 0.0142. Intermittent also takes at least
            ' 0.0142, T2 and the smooth pattern use the gas wall factor, and any other name leaves
            ' fi at 0, giving zero interfacial stress. Example: D = 0.1 with T1 gives max(0.0142,
            ' fg).
            If BoundaryName = "T1" Or BoundaryName = "T3" Or BoundaryName = NameList.FLOW_PATTERN_STRATIFIED_WAVY Then
                If Idm >= 0.128 Then
                    fi = Me.fiST(Cg, "Baker88", X, UR)
                Else
                    fi = Math.Max(Me.fiST(Cg, "Shoham84", X, UR), fg)
                End If
            ElseIf BoundaryName = NameList.FLOW_PATTERN_INTERMITTENT Then
                fi = Math.Max(Me.fiST(Cg, "Shoham84", X, UR), MyBase.calcFrictionFactor(Cg))
            ElseIf BoundaryName = "T2" Or BoundaryName = NameList.FLOW_PATTERN_STRATIFIED_SMOOTH Then
                fi = fg
            End If
            Return 0.5F * fi * Crg * (Vg - Vl) * Math.Abs(Vg - Vl)
        End If
    End Function

    'Y: the holdup of phase l or g
    'Kword: string
    Public Function calcInterfacialVel(ByVal Y As Double, ByVal FE As Double, ByVal kword As String) As Double

        ' hl = D(1 − Y)/2. "Horizontal" uses the stratified liquid velocity Vsl·A·(1 − FE)/AL with
        ' the liquid hydraulic diameter; any other keyword uses the annulus velocity and hydraulic
        ' diameter.
        Dim Vsl As Double = Me.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue()
        Dim Vsg As Double = Me.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).getDoubleValue()

        Dim rHol As Double = Me.getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim rhog As Double = Me.getParameter(NameList.GAS_DENSITY).getDoubleValue()

        Dim myuL As Double = Me.getParameter(NameList.WATER_VISCOSITY).getDoubleValue()
        Dim myuG As Double = Me.getParameter(NameList.GAS_VISCOSITY).getDoubleValue()

        Dim idIntoCM As Double = Me.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Dim hl As Double = (1.0F - Y) / 2.0F * idIntoCM
        Dim Vl As Double
        Dim xlb2 As Double
        If kword = "Horizontal" Then
            Dim Adid As Double = Math.PI * Math.Pow(idIntoCM, 2) / 4.0F
            Dim Al As Double = Me.getALStratified(Y)
            Vl = Vsl * Adid * (1.0F - FE) / Al
            Dim dhl As Double = Me.getDhlStratified(Y)
            xlb2 = rHol * Vl * dhl / myuL
        Else
            ' For vertical annular-mist flow there is vsf besides vsc.
            Vl = Me.getVFAM(Vsl, FE, Y)
            Dim dhf As Double = Me.getDHFAnnularMist(Y)
            xlb2 = rHol * Vl * dhf / myuL
        End If

        ' Fanning factor 16/Re below 2100, else 0.046·Re^−0.2; U = Vl·√(f/2) is then the liquid
        ' friction velocity.
        Dim f As Double
        If xlb2 < 2100.0F Then
            f = 16.0F / xlb2
        Else
            f = 0.046 * Math.Pow(xlb2, -0.2)
        End If

        Dim U As Double = Vl * Math.Pow(f / 2.0F, 0.5)
        Dim ReL As Double = rHol * U * hl / myuL

        ' M scales U into the interface velocity through a profile evaluated at the liquid height:
        ' tanh(0.074·ReL)/0.074 up to ReL = 30, and 2.44·ln(ReL) + 4.9 above. The two pieces meet
        ' at 30, where both give about 13.2; for small ReL, M ≈ ReL.
        Dim M As Double

        If ReL <= 30.0F Then
            M = Math.Tanh(0.074 * ReL) / 0.074
        Else
            M = 2.44 * Math.Log(ReL) + 4.9
        End If

        Dim VI As Double = M * U

        Return VI

    End Function
    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        ' Creates a blank instance through the parameterless constructor and attaches the given
        ' parent as its case, or this model's case when parent is Nothing; this method itself
        ' copies no parameter values, boundaries or characteristics.
        Dim gl As GasLiquidFlow = New GasLiquidFlow()
        If (parent Is Nothing) Then
            gl.setCorrosionCase(getCorrosionCase())
        Else
            gl.setCorrosionCase(parent)
        End If
        Return gl
    End Function
    Public Overrides Function getDescId() As String
        ' Returns the description key for this model.
        Return NameList.GAS_LIQUID_FLOW_DESC
    End Function

End Class
