' Computes the water condensation rate and the wall interface temperature for a pipe section, then
' works out the composition of the condensed liquid. A root search is bracketed between the
' outside air temperature and the bulk vapour temperature. RunCalculation and calculating run the
' rate solve before the composition step, because the composition step reads the interface
' temperature that the solve stores. The shared calculateCondensationModel entry point first
' overwrites case parameters with a fixed stagnant setup and runs only the rate part. The solver
' function object mCondFunction keeps its last results, which calculateHeatLoss later reads.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.composition


<System.Serializable()> _
Public Class CondensationModel
    Inherits AbstractCondensationModel

    ''' <summary>
    ''' Molar masses in kg/mol, for example 0.016 for methane at 16 g/mol.
    ''' </summary>
    Public Shared MCH4 As Double = 0.016
    Public Shared MCO2 As Double = 0.044
    Public Shared MH2O As Double = 0.018
    Public Shared MH2S As Double = 0.034


    Private mCpWater As Double

    Private mCpMixture As Double

    Private mWaterDensity As Double

    Private mHeatLossSingle As Double

    ''' <summary>
    ''' Passed to the Solver as the function whose root is sought. After each solve its properties
    ''' hold the interfacial temperature (kelvin) and the rates read in calculateCondensationRates.
    ''' </summary>
    Private mCondFunction As condRateDiff = New condRateDiff()

    Private mMaxRadius As Double

    Private mTLCWaterFilmVelocity As Double

    Private mTLCDiameter As Double

    ''' <summary>
    ''' Kelvin value from the first solve, the one made with input flag 1. calculateHeatLoss uses it
    ''' when PartialBurialFlag is 1.
    ''' </summary>
    Private lInterfaceTemperaturePartialBurial As Double  'record the interface temperature at hemispheric condensation 

    Public Overrides Function getDescId() As String
        Return NameList.DESC_CONDENSATION_MODEL
    End Function

    ''' <summary>
    ''' Rejects outside temperatures at or above the bulk temperature. When they are equal, the gap
    ''' is zero and the solver bounds in calculateCondensationRates collapse to one point. When the
    ''' outside temperature is higher, the bracket is inverted.
    ''' </summary>
    Private Sub Validate()
        Dim tempBulk As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue()
        Dim tempOutside As Double = Me.getParameter(NameList.OUTSIDE_TEMPERATURE).getDoubleValue()

        If tempOutside > tempBulk Then
            Throw New MulticorpException(String.Format("WARNING: Invalid inputs, outside temperature ({0} celsius) exceeds bulk gas temperature ({1} celsius) ", tempOutside, tempBulk))

        ElseIf tempOutside = tempBulk Then
            Throw New MulticorpException(String.Format("WARNING: Invalid inputs, outside temperature ({0} celsius) equals bulk gas temperature ({1} celsius) ", tempOutside, tempBulk))
        End If


    End Sub


    Public Overrides Sub InitializeCalculation()
        Trace.WriteLine(String.Format(Messages.TRACE_MODEL_CALCULATION_STARTED, NameList.MODEL_NAME_CONDENSATION), TraceEventType.Start.ToString())
        MyBase.InitializeCalculation()

    End Sub

    Public Overrides Sub RunCalculation()

        MyBase.RunCalculation()

        ' Validation runs before any result parameter is written, so bad inputs leave the previous
        ' results in place.
        Validate()
        calCondensationModel()
        calTlcCompositionModel()

    End Sub

    Public Overrides Sub FinalizeCalculation()
        MyBase.FinalizeCalculation()
        Dim message As String = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, (NameList.MODEL_NAME_CONDENSATION))
        Trace.WriteLine(message, TraceEventType.Stop.ToString())
        Dim flowtype As Integer = mCorrosionCase.getParameter(NameList.CORROSION_TYPE).getIntegerValue()
        ' For corrosion types other than 1, the completion message is also logged at Information
        ' level.
        If flowtype <> 1 Then
            Trace.WriteLine(message, TraceEventType.Information.ToString())

        End If
    End Sub

    ''' <summary>
    ''' Uses the model already registered on the current case. It configures the model, then runs
    ''' only the rate calculation, with no validation and no TLC composition. It returns {rate,
    ''' interface temperature}, or Nothing after tracing if anything throws.
    ''' </summary>
    Public Shared Function calculateCondensationModel(ByVal vaporTemperature As Double, ByVal totalPressure As Double, ByVal CO2GasContent As Double, ByVal H2SGasContent As Double, ByVal equivalentThicknes As Double, ByVal equivalentConductivity As Double, ByVal outsideTemperature As Double) As Double()

        Try
            Dim model As CondensationModel
            model = CType(DataController.getCorrosionCase().getModel(NameList.MODEL_TYPE_CONDENSATION), CondensationModel)
            model.configureCondensationModel(vaporTemperature, totalPressure, CO2GasContent, H2SGasContent, equivalentThicknes, equivalentConductivity, outsideTemperature)
            model.calCondensationModel()

            Return model.getResults()
        Catch ex As Exception

            Trace.WriteLine("Failed to calculate condensation model")
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Overwrites shared case parameters to describe a stagnant stratified vapour in a 0.1 diameter
    ''' section with zero velocities, and sets this model's wall and outside inputs. Because the
    ''' parameters are shared, other models on the same case see these values afterwards.
    ''' </summary>
    Public Sub configureCondensationModel(ByVal vaporTemperature As Double, ByVal totalPressure As Double, ByVal CO2GasContent As Double, ByVal H2SGasContent As Double, ByVal equivalentThicknes As Double, ByVal equivalentConductivity As Double, ByVal outsideTemperature As Double)


        Trace.WriteLine("Configuring Autoclave model...", TraceEventType.Start.ToString())


        'Configure the default input to the already paramaters already existing inside CO2 model object
        mCorrosionCase.getParameter(NameList.TEMPERATURE).setValue(vaporTemperature)
        mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).setValue(totalPressure)

        mCorrosionCase.selectFlowType(3, True)

        ' Both gas contents arrive in mol percentage and are converted into the parameters' own
        ' units before being compared with the total pressure.
        Dim CO2pressure As Double = CType(mCorrosionCase.getParameter(NameList.CO2_GAS_CONTENT), Parameter).convertToPramaValue(CO2GasContent, Unit.MOL_PERCENTAGE)
        Dim H2Spressure As Double = CType(mCorrosionCase.getParameter(NameList.H2S_GAS_CONTENT), Parameter).convertToPramaValue(H2SGasContent, Unit.MOL_PERCENTAGE)

        Dim pressureTotal As Object = mCorrosionCase.getParameter(NameList.TOTAL_PRESSURE).getValue()

        ' This throw happens after TEMPERATURE and TOTAL_PRESSURE have already been written, so
        ' those two keep their new values on failure.
        If CO2pressure + H2Spressure > totalPressure Then
            Throw New Exception("The sum of CO2 and H2S pressure exceeds the total pressure.")
        End If

        CType(mCorrosionCase.getParameter(NameList.CO2_GAS_CONTENT), Parameter).setValue(CO2pressure)
        CType(mCorrosionCase.getParameter(NameList.H2S_GAS_CONTENT), Parameter).setValue(H2Spressure)

        mCorrosionCase.getParameter(NameList.SECTION_DIAMETER).setValue(0.1)
        mCorrosionCase.getParameter(NameList.SUPERFICIAL_GAS_VELOCITY).setValue(0)
        mCorrosionCase.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).setValue(0)
        mCorrosionCase.getParameter(NameList.SUPERFICIAL_OIL_VELOCITY).setValue(0)
        mCorrosionCase.getParameter(NameList.GAS_LAYER_VELOCITY).setValue(0)

        mCorrosionCase.getParameter(NameList.FLOW_PATTERN).setValue(NameList.FLOW_PATTERN_STRATIFIED)

        Me.getParameter(NameList.PIPE_THICKNESS).setValue(equivalentThicknes)
        Me.getParameter(NameList.PIPE_CONDUCTIVITY).setValue(equivalentConductivity)
        Me.getParameter(NameList.SOIL_CONDUCTIVITY).setValue(1)
        Me.getParameter(NameList.BURIAL_RATIO).setValue(0)
        Me.getParameter(NameList.OUTSIDE_TEMPERATURE).setValue(outsideTemperature)
        Me.getParameter(NameList.ENVIRONMENT_TYPE).setValue(3)


        Trace.WriteLine("Configuration of Autoclave model is done", TraceEventType.Stop.ToString())

    End Sub

    ''' <summary>
    ''' Index 0 is the condensation rate and index 1 is the interface temperature, which is stored
    ''' in Celsius by calculateCondensationRates.
    ''' </summary>
    Public Overrides Function getResults() As Double()
        Dim results As Double() = {Me.getParameter(NameList.CONDENSATION_RATE).getDoubleValue(),
                                   Me.getParameter(NameList.INTERFACE_TEMPERATURE).getDoubleValue()}
        Return results
    End Function

    'calculates Tlc Composition for Condensation Model
    Private Sub calTlcCompositionModel()


        Trace.WriteLine("TLC Composition calculation starting...", TraceEventType.Start.ToString())

        ' Clones the chemistry model and evaluates the clone at the film temperature. That
        ' temperature is the mean of the interface and bulk temperatures, so interface 40 and bulk
        ' 60 give 50. The shared TEMPERATURE parameter is then restored.
        mTLCCompositionModel = Nothing
        Dim pCompositionModel As CompositionModel = CType(mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL), CompositionModel)
        Dim ParaTemp As Parameter = CType(mCorrosionCase.getParameter(NameList.TEMPERATURE), Parameter)
        Dim currentvaue As Double = ParaTemp.getDoubleValue()

        mTLCCompositionModel = pCompositionModel.Clone(mCorrosionCase, True) 'Work out the composition of TLC

        mTLCCompositionModel.setCorrosionCase(mCorrosionCase)

        ParaTemp.setValue((Me.getParameter(NameList.INTERFACE_TEMPERATURE).getDoubleValue() + mCorrosionCase.getParameter(NameList.TEMPERATURE).getDoubleValue()) / 2)
        Dim CondensatedTLCmodel As CompositionModel = CType(mTLCCompositionModel, CompositionModel)

        CondensatedTLCmodel.TLCCalculate()
        ' Puts back the bulk temperature so that later models see the original value.
        ParaTemp.setValue(currentvaue)
        ' Re-registers the original composition model under the composition name, so the case
        ' keeps its pre-calculation model after the clone was bound to it.
        mCorrosionCase.setModel(NameList.MODEL_NAME_COMPOSITION, pCompositionModel)   'Set Composition Model of the corrosioncase as before calculation

        Trace.WriteLine("TLC Composition calculation is finished.", TraceEventType.Stop.ToString())

    End Sub
    ''' <summary>
    ''' Only the listed gas-liquid patterns run the solver. Any other pattern stores a zero rate and
    ''' leaves the interface temperature as it was. Both paths mark the calculation done with state
    ''' 2.
    ''' </summary>
    Private Sub calCondensationModel()


        Trace.WriteLine("Condensation calculation is starting...", TraceEventType.Start.ToString())

        Select Case mCorrosionCase.getParameter(NameList.FLOW_PATTERN).getStringValue()
            Case NameList.FLOW_PATTERN_SLUG, NameList.FLOW_PATTERN_STRATIFIED, NameList.FLOW_PATTERN_STRATIFIED_SMOOTH, NameList.FLOW_PATTERN_STRATIFIED_WAVY, NameList.FLOW_PATTERN_INTERMITTENT, NameList.FLOW_PATTERN_ANNULAR_MIST
                calculateCondensationRates()
            Case Else
                Me.getParameter(NameList.CONDENSATION_RATE).setValue(0)
        End Select

        MyBase.IsCalculationDone = True
        mState = 2

        Trace.WriteLine("Condensation calculation finished.", TraceEventType.Stop.ToString())


    End Sub

    ''' <summary>
    ''' Multiplies the rate by the condensing wall area, where arc length = radius × angle, and by
    ''' 0.0864, which is 86400 s/day divided by 1,000,000. VB "/" is floating-point division, so
    ''' this factor is not truncated to zero.
    ''' </summary>
    Public Overrides Function calcCondensationAmount() As Double

        Dim lFlowModel As FlowModel = CType(mCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL), FlowModel)
        Dim section As PipeSection = CType(mCorrosionCase.getCurrentSection(), PipeSection)

        Dim blt As Double = lFlowModel.getFlowCharacteristics().getLiquidLayerThickness()
        Dim diameter As Double = section.getDiameter()

        Dim radius As Double = diameter / 2

        Dim arcwidth As Double
        ' A liquid layer below mid-height leaves the upper half of the wall exposed, so the angle
        ' is π.
        If (blt < radius) Then   'hemispheric ring 

            arcwidth = Math.PI

        ElseIf (blt < diameter) Then  'annular ring

            ' Between half and full height, the angle is 2(π/2 − asin(blt/r − 1)). For example,
            ' blt = 1.5r gives 2(π/2 − π/6) = 2π/3, the arc above the liquid.
            Dim vfraction As Double = blt / radius - 1
            arcwidth = Math.PI / 2 - Math.Asin(vfraction)
            arcwidth = arcwidth * 2

        Else  'full pipe 

            ' A liquid layer at or above the diameter leaves no wall exposed, so the amount is
            ' zero.
            arcwidth = 0

        End If


        Dim lCondensationAmount As Double = Me.getParameter(NameList.CONDENSATION_RATE).getDoubleValue() * radius * arcwidth * section.getStepLength() * (24 * 60 * 60 / 1000000)

        Return lCondensationAmount
    End Function

    ''' <summary>
    ''' Solves for the interface temperature in kelvin, then copies the solver function's outputs
    ''' into this model's parameters and fields.
    ''' </summary>
    Private Sub calculateCondensationRates()


        Dim VapourTemperature As Double = mCorrosionCase.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)
        Dim OutsideAirTemperature As Double = Me.getParameter(NameList.OUTSIDE_TEMPERATURE).getModelValue(Unit.KELVIN)

        mCondFunction.setInputs(Me, CType(mCorrosionCase, AbstractCase))

        'transforming
        Dim LowBound As Double = OutsideAirTemperature + (VapourTemperature - OutsideAirTemperature) / 10000000000.0
        ' Each bound is pulled inward by 1e-10 of the temperature gap so the solver never
        ' evaluates exactly at the endpoints. For example, 333.15 K and 283.15 K give a 50 K gap
        ' and a 5e-9 K shift.
        Dim UpBound As Double = VapourTemperature - (VapourTemperature - OutsideAirTemperature) / 10000000000.0

        Dim lSolver As Solver = New Solver(mCondFunction)

        lSolver.lowbound = LowBound
        lSolver.upbound = UpBound

        Dim inputarray1(2) As Double
        inputarray1(0) = 1

        ' The first solve passes flag 1, and its interface temperature is kept for the
        ' partial-burial heat loss.
        lSolver.getSingleSolution(inputarray1)

        lInterfaceTemperaturePartialBurial = mCondFunction.InterfacialT

        inputarray1(0) = 0
        ' The results read below come from this second solve.
        lSolver.getSingleSolution()


        Dim lInterfacialTemperature As Double = Unit.CELSIUS.convertFrom(mCondFunction.InterfacialT, Unit.KELVIN)

        Me.getParameter(NameList.INTERFACE_TEMPERATURE).setValue(lInterfacialTemperature)

        Dim lRate As Double = 0
        ' A non-positive rate is stored as 1e-30, so the stored rate is always positive.
        If (mCondFunction.CondensationrateH2o <= 0) Then
            lRate = 1.0E-30
        Else
            lRate = mCondFunction.CondensationrateH2o
        End If


        Me.getParameter(NameList.CONDENSATION_RATE).setValue(lRate)
        mMaxRadius = mCondFunction.mMaxRadius
        getParameter(NameList.CONDENSATION_REGIME).setValue(NameList.CONDENSATION_REGIME_OPTIONS(mCondFunction.mCondensationRegime))
        getParameter(NameList.TOTAL_HYDROCARBON_CONDENSATION_RATE).setValue(mCondFunction.HCcondensationrate.Sum())
        getParameter(NameList.MAX_DROPLET).setValue(mCondFunction.mMaxDroplet / 1000)
        mTLCDiameter = mCondFunction.mTLCDiameter
        mTLCWaterFilmVelocity = mCondFunction.mTLCWaterFilmVelocity
        getParameter(NameList.MEG_CONDENSATION_RATE).setValue(mCondFunction.MEGcondensationrate)
        ' A negative MEG top content is stored as 1. Otherwise the percentage becomes a fraction,
        ' so 40 becomes 0.4.
        If (mCondFunction.MEGcontentTop < 0) Then
            getParameter(NameList.MEG_CONTENT_TOP).setValue(1)
        Else
            getParameter(NameList.MEG_CONTENT_TOP).setValue(mCondFunction.MEGcontentTop / 100)
        End If


    End Sub


    ''' <summary>
    ''' Recomputes the heat loss from a stored interface temperature in kelvin: the partial-burial
    ''' value when the flag is 1, otherwise the INTERFACE_TEMPERATURE parameter converted back from
    ''' Celsius. Both values exist only after calculateCondensationRates has run.
    ''' </summary>
    Public Overrides Function calculateHeatLoss(Optional ByVal PartialBurialFlag As Integer = 0) As Double


        Dim lHeatLoss As Double
        Dim ReadFileName As Integer = 1

        If PartialBurialFlag = 1 Then

            lHeatLoss = mCondFunction.calculateQtLeft(lInterfaceTemperaturePartialBurial, ReadFileName)

        Else

            lHeatLoss = mCondFunction.calculateQtLeft(Me.getParameter(NameList.INTERFACE_TEMPERATURE).getModelValue(Unit.KELVIN), ReadFileName)

        End If

        Return lHeatLoss

    End Function

    Public Overrides Sub addInsulationLayer()
        Try

            ' The new row is named after the row count before it is added, so a table with 2 rows
            ' gets "Layer2".
            Dim layername As String = "Layer" & CType(Me.getParamGroup(NameList.INSULATION), ParamTable).getNumberOfRow()
            CType(Me.getParamGroup(NameList.INSULATION), ParamTable).addNewRow(layername)
            Trace.WriteLine("Insulations Layer added successfully to condensation model.", TraceEventType.Information.ToString())
            Me.notifyListenerOnInsulationLayerAdded()
            ' Resetting after notifying clears results that are now stale for the new layer stack.
            ' Any failure is only traced and is not rethrown.
            Me.resetModel()
        Catch ex As Exception
            Trace.WriteLine("ERROR: Failed to add a new insulation layer. " + ex.Message, TraceEventType.Error.ToString)
        End Try
    End Sub


    Public Overrides Sub removeInsulationLayer()
        Try
            ' Removes the last row only, then notifies and resets in the same order as
            ' addInsulationLayer.
            CType(Me.getParamGroup(NameList.INSULATION), ParamTable).deleteLastRow()
            Trace.WriteLine("Insulation Layer removed successfully from condensation model.", TraceEventType.Information.ToString())
            Me.notifyListenerOnInsulationLayerDeleted()
            Me.resetModel()
        Catch ex As Exception
            Trace.WriteLine("Failed to remove a layer. " + ex.Message, TraceEventType.Error.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Calls only those listeners that implement InsulationLayerListener. Does nothing when no
    ''' listener list exists.
    ''' </summary>
    Public Sub notifyListenerOnInsulationLayerAdded()
        If mModelListener Is Nothing Then
            Return
        End If
        For Each listener As IListener In mModelListener
            If TypeOf listener Is InsulationLayerListener Then
                CType(listener, InsulationLayerListener).onInsulationLayerAdded()
            End If
        Next

    End Sub

    Public Sub notifyListenerOnInsulationLayerDeleted()

        If mModelListener Is Nothing Then
            Return
        End If
        For Each listener As IListener In mModelListener
            If TypeOf listener Is InsulationLayerListener Then
                CType(listener, InsulationLayerListener).onInsulationLayerDeleted()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Binds the new model to the given parent case, or to this model's case when parent is
    ''' Nothing. The new model's mTLCCompositionModel is set to this model's base composition model.
    ''' </summary>
    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel

        'Create new object of condensation model 
        Dim model As New CondensationModel

        If (parent Is Nothing) Then
            model.setCorrosionCase(Me.getCorrosionCase())
        Else
            model.setCorrosionCase(parent)
        End If

        model.mTLCCompositionModel = getComposition()

        Return model

    End Function


    ''' <summary>
    ''' Unlike RunCalculation, this path skips the base step and Validate. On an exception it only
    ''' traces, so state listeners are not notified, while afterCalculation runs in either case.
    ''' </summary>
    Public Overrides Sub calculating()
        Try
            calCondensationModel()
            calTlcCompositionModel()
            mIsCalculationDone = True
            mState = 2
            Me.notifyStateListeners()
            Dim message As String = String.Format(Messages.TRACE_MODEL_CALCULATION_DONE, MyBase.DisplayName)
            Trace.WriteLine(message, TraceEventType.Stop.ToString())
            Trace.WriteLine(message, TraceEventType.Information.ToString())
        Catch ex As Exception

            Trace.WriteLine(" Condensation calculation was aborted." + ex.Message, TraceEventType.Information.ToString())
        End Try

        afterCalculation()
    End Sub

    Public Overrides Function getComposition() As ChemistryModel
        Return MyBase.CompositionModel
    End Function

End Class
