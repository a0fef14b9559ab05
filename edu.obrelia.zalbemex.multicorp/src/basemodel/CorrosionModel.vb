Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.controller

Imports System.Globalization

Imports edu.obrelia.zalbemex.util.plot

Namespace basemodel


    '''*****************************************************************************************************
    ''' Abstract class CorrosionModel, for all corrosion models
    ''' 
    ''' This class implements observer design pattern       
    ''' GOF Design pattern: Observer
    ''' 
    ''' This is an abstract class for ULM (universal line model) and other corrosion models (which may only require data inputs from process models)
    '''*****************************************************************************************************
    <Serializable()> _
    Partial Public MustInherit Class CorrosionModel
        Inherits AbstractModel
        Implements simulateBehavior, ParameterValueChangeListener

        ''*****Member Variables*****

        ''' List separator of the language selected for the GUI
        Public Shared listSeparator As String = ""

        '''*#Summary The current state of simulation progress
        '''*#CodeGeneration None
        '''*#FileSource Constructor
        '''*#Units None
        Protected mIsResume As Boolean = False

#Region "Simulation state"
        '''*#Summary The state of simulation: READY, DONE, RESUME, PAUSED
        '''*#CodeGeneration None  
        '''*#FileSource Corrosion model
        '''*#Units None
        Protected mSimuState As Integer = SIMULATION_STATE.NOT_READY

        '''*#Summary Interval between each call of CorrosionAnimationCtrl, default value is 10, i.e., when the simulation steps is increased by 10 new data will be retrived from CCODE
        '''*#CodeGeneration None  
        '''*#FileSource Correlation
        '''*#Units None
        Protected mDataRetriveInterval As Integer = 10

        ''' Only retrieve paramters from CCODE in 50 intervals
        Protected mCurveUpdateInterval As Integer = 50

#End Region

        ''' <summary>
        ''' Sets only the model name. No corrosion case is attached, so methods that read
        ''' mCorrosionCase need one set later.
        ''' </summary>
        Public Sub New()
            mModelName = NameList.MODEL_NAME_CORROSION_MODEL
        End Sub

        Public Sub New(ByRef cc As AggregateModel)
            MyBase.New(cc, NameList.MODEL_NAME_CORROSION_MODEL)
        End Sub

        Public Sub New(ByRef cc As AggregateModel, ByVal name As String)
            MyBase.New(cc, name)
            ' Only this overload calls setCorrosionCase after the base constructor.
            MyBase.setCorrosionCase(cc)
        End Sub

#Region "PROBABILITY_OF_CO2_CORROSION"
#Region "Corrosion Allowance"
        ''*****Getters/Setters/Settor Methods*****

        Public Overrides Function getModelType() As String
            Return NameList.MODEL_TYPE_CORROSION_MODEL '   "Corrosion model"
        End Function

#End Region

#Region "Simulation States"
        '''*#Summary Get current simulation state of ULM model
        '''*#CodeGeneration None  
        '''*#FileSource corrosion model
        '''*#Units None 
        ReadOnly Property SimulationState() As Object
            Get
                ' An Integer boxed as Object, so callers must cast it back.
                Return mSimuState
            End Get
        End Property
#End Region

#End Region

        Public Overridable Sub generateCaseFile(ByVal fileName As String)
            'as a placeholder
        End Sub

        Public Overridable Sub setData()
            'as a placeholder
        End Sub

        ''' Set up what outputs should be avaiable to user for selection        
        Public Overridable Sub buildOutputOptions()
        End Sub

        ''' In the soft limit concept, this model's values are out of range
        Public Overridable Function collectDataForCorrSim() As Boolean
            'as a placeholder
            Return False
        End Function

        ''' Test if the local corrosion is possible
        Public Function isLocalizedCorrosionPossible() As Boolean

            ' A TLC case returns False before the type test. Only a PointModel in a non-TLC case
            ' returns True.
            If getCorrosionCase().getParameter(NameList.CORROSION_TYPE).getStringValue().Equals(NameList.TLC_CORROSION) Then
                Return False
            ElseIf Not TypeOf Me Is PointModel Then
                Return False
            Else
                Return True
            End If

        End Function

        ''' 
        ''' clear out calculation data for the model
        ''' do not change the values of non-calculation status parameters (that input
        ''' parameters)
        Public Overridable Sub clearData()
            'as a placeholder
        End Sub

        ''' determine whether all parameters' values are ready for simulation
        Public Overridable Function isReadyForSimulation(Optional ByVal showMessage As Boolean = True) As Boolean
            'as a placeholder
            Return True
        End Function

        ''' change the simulation state to the new state s
        ''' depends on implementing class to take actions to define what will happen when we
        ''' change the simulation state, or what will cause a state change
        Public Overridable Sub changeSimulationState(ByVal s As CorrosionModel.SIMULATION_STATE)
            ' The state is assigned before listeners are told, so they read the new value. mState
            ' is not updated here; identifyState does that.
            mSimuState = s
            notifySimulationStateListeners()
        End Sub

        ''' Sets the list separator according to the language selected for the GUI
        Public Overridable Sub simulate()

            ' The setting is used as an index into LANGUAGE_OPTIONS. An index outside that array,
            ' or a name CultureInfo does not accept, throws here.
            Dim indexOfLanguage As Integer = DataController.getSettingValueByName(NameList.LANGUAGE)
            Dim language As String = NameList.LANGUAGE_OPTIONS(indexOfLanguage)
            Dim ci As New CultureInfo(language)
            ' listSeparator is Shared, so the last model to call simulate sets the separator used
            ' by every model.
            listSeparator = ci.TextInfo.ListSeparator

        End Sub

        '''*#Summary Get the actual simulation time
        '''*#CodeGeneration None  
        '''*#FileSource corrosion model
        '''*#Units Day 
        Public Overridable Function getSimulationTime() As Double
            Return 0
        End Function

        '''*#Summary Get the corrosion rate
        '''*#CodeGeneration None  
        '''*#FileSource corrosion model
        '''*#Units mm/day 
        Public Overridable Function getCorrosionRate() As Double
            Return 0
        End Function

        ''' Inform listeners that simulation is starting
        Public Overridable Sub startSimulation() Implements simulateBehavior.startSimulation

            Try

                '' trigger simulation observers to remove all old data
                notifySimuDataListenerToClear()

                'Return function if preconditions for simulation to run are not met
                If Not prepareSimulation() Then
                    Exit Sub
                End If

                Trace.WriteLine("Simulation is started.", TraceEventType.Start.ToString())

            Catch e As Exception

                ' Exceptions are logged as errors and rethrown, so a caller does not see a normal
                ' return when the start failed.
                Trace.WriteLine("Error occurs when starting simulation because of " + e.Message + vbCrLf + e.Source, TraceEventType.Error.ToString())
                Throw

            End Try

        End Sub

        ''' Release the simulators
        ''' CodeGenerationAction: none
        Public Overridable Sub continueSimulation() Implements simulateBehavior.continueSimulation
            ' The state is assigned directly rather than through changeSimulationState, so an
            ' override of that method does not run on resume.
            mSimuState = SIMULATION_STATE.RESUME
            notifySimulationStateListeners()
        End Sub

        ''' Return to the simulation's paused state.
        ''' CodeGenerationAction: none
        Public Overridable Sub pauseSimulation() Implements simulateBehavior.pauseSimulation
            ' Like resume, pause bypasses changeSimulationState and any override of it.
            mSimuState = SIMULATION_STATE.PAUSED
            notifySimulationStateListeners()
        End Sub

        ''' update model state to simulation being aborted early
        ''' CodeGenerationAction: none
        Public Overridable Sub abortSimulation() Implements simulateBehavior.abortSimulation
            'Placeholder
            mSimuState = SIMULATION_STATE.NOT_READY
        End Sub

        ''' Change model state to simulation ending early 
        Public Overridable Sub stopSimulation() Implements simulateBehavior.stopSimulation
            Dim listener As Diagnostics.TraceListener = DirectCast(DataController.TraceManager.getTraceListener("ArchiveListener"), Diagnostics.TraceListener)
            listener.WriteLine("Simulation is stopping...", TraceEventType.Warning.ToString)
            ' The state is set before any notification, so every listener called below sees
            ' NOT_READY.
            mSimuState = SIMULATION_STATE.NOT_READY
            ' notifyListeners ignores its message and only calls onSimulationFinished. A stop
            ' therefore also fires the finished callback on SimulationDoneListener instances.
            notifyListeners("")
            ' model state changes, notify listeners (GUI controls) that this state is changed
            notifySimulationStateListeners()

            notifyStateListeners()
        End Sub

        ''' Change model state to simulation finished
        Public Overridable Sub simulationfinished() Implements simulateBehavior.simulationfinished
            ' Both state fields are set to DONE before listeners run. identifyState is not called,
            ' so prerequisites are not rechecked here.
            mSimuState = SIMULATION_STATE.DONE
            mState = STATE.DONE

            notifyListeners("")
            notifyStateListeners()
            ' model state changes, notify listeners (GUI controls) that this state is changed
            notifySimulationStateListeners()

            ' The success check only chooses the trace message. The states stay DONE either way.
            If wasSimulationSuccess() Then
                Trace.WriteLine("Simulation completed successfully.", TraceEventType.Information.ToString())
            Else
                Trace.WriteLine("Simulation ended unexpectedly!", TraceEventType.Error.ToString())
            End If


        End Sub

        Public Sub updateCorrosionAllowance(ByVal corrosionRate As Double)
            Dim o As Integer
            o = getCorrosionCase().getParameter(NameList.CORROSION_TYPE).getIntegerValue()

            ' Storing TIME_INHIBITOR_IS_ADDED
            Dim inhAv As Double = getParameter(NameList.INHIBITOR_AVAILABILITY).getDoubleValue()
            ' 8760 is the number of hours in a 365-day year, so inhAv = 0.9 stores 7884.
            Dim timeAdded As Double = inhAv * 8760.0 ' current available parameter, not good to update in correlation
            getParameter(NameList.TIME_INHIBITOR_IS_ADDED).setValue(timeAdded, True, True, False)

            ' m is used as the inhibited rate for the whole inhibited share of life. No ramp-up
            ' period is modelled.
            Dim m As Double = getParameter(NameList.INHIBITED_CORROSION_RATE).getDoubleValue() ' it instantially becomes inhibited corr rate as the field is equipped with the chemical dosing unit
            Dim CorrosionAllowance As Double = 0.0
            Dim lolOfPipeline As Double = getParameter(NameList.LIFE_TIME_OF_LINE).getDoubleValue()
            ' m: corr. rate after inh. available, corrosionRate: corr. rate before inh. available
            CorrosionAllowance = (m * inhAv * lolOfPipeline / 8760 + corrosionRate * (1 - inhAv) * lolOfPipeline / 8760) / 1000

            ' The allowance weights two rates by inhAv, read as the fraction of life with
            ' inhibitor: m for that share and corrosionRate for the rest. Each term is scaled by
            ' life / 8760 and the sum by 1 / 1000. Example: m = 0.1, corrosionRate = 1, inhAv =
            ' 0.9, life = 175200 gives life / 8760 = 20, then (0.1 * 0.9 * 20 + 1 * 0.1 * 20) /
            ' 1000 = 3.8 / 1000 = 0.0038.
            getParameter(NameList.CORROSION_ALLOWANCE).setValue(CorrosionAllowance, True, True, False)

            ' Before the inhibitor is added the overall corrosion rate corresponds to the corrosion rate calculated by the model,
            ' after that it is the inhibited corrosion rate
            Dim overallCorrosionRate As Double = m * inhAv + corrosionRate * (1 - inhAv)


            ' The same weighting without the life and 1000 scaling. With the numbers above: 0.1 *
            ' 0.9 + 1 * 0.1 = 0.19, and 0.19 * 20 / 1000 gives back the 0.0038 allowance. Change
            ' both formulas together or they stop agreeing.
            getParameter(NameList.OVERALL_CORROSION_RATE).setValue(overallCorrosionRate, True, True, False)

        End Sub

        ''' Every time the simulation state changes, need to update related parameters (tells if they are 'in progress', viewable), states - parameters of certains models can be updated
        Public Overridable Sub updateStatesWhenSimulation() Implements simulateBehavior.updateStatesWhenSimulation
        End Sub

        '''This function retrieves some simulation data.
        Protected Overridable Sub getSimulationDataCorrSim()
            'as a placeholder
        End Sub

        Public Overridable Function getScatterPlot() As ScatterPlot
            Return Nothing
        End Function

        ''' Registers each param model as a listener to model
        Public Sub registerModelToParams()
            For Each p As AbstractParameter In MyBase.getAllParameters()
                p.registerListener(Me)
            Next
        End Sub

        ''' When a parameter in the model gets changed, the model will make itself changed too
        Public Overridable Sub onParamValueChanged(ByRef param As AbstractParameter) Implements ParameterValueChangeListener.onParamValueChanged
            ' Any parameter change recomputes the state first and then notifies state listeners,
            ' so a DONE model can fall back to READY or CANNOT_RUN.
            identifyState()
            notifyStateListeners()

        End Sub

        Public Overloads Sub markOutOfSoftLimits(ByVal resultOfCheck As String) Implements ParameterValueChangeListener.markOutOfSoftLimits

        End Sub

        Public Overrides Sub notifyListeners(ByVal msg As String)
            ' Only SimulationDoneListener instances are called; the message is never passed on.
            If mModelListener IsNot Nothing Then
                For Each listener As IListener In mModelListener
                    If TypeOf listener Is SimulationDoneListener Then
                        CType(listener, SimulationDoneListener).onSimulationFinished()
                    End If
                Next
            End If
        End Sub

        ''' Inform list that the state of the model has changed 
        Public Overridable Sub notifySimulationStateListeners()
            If mModelListener IsNot Nothing Then
                For Each listener As IListener In mModelListener
                    If TypeOf listener Is SimulationStateListener Then
                        CType(listener, SimulationStateListener).onSimulationStateChange()
                    End If
                Next
            End If
        End Sub

#Region "Output Options"
        ''' Set OUTPUT_CHOICE_LIST parameter value to list of outputs
        Public Overridable Sub setOutputOptions(ByVal opts As List(Of String))
            'as a placeholder
        End Sub

        ''' Adds output to the report
        Public Overridable Sub selectOutputOption(ByVal optName As String)
            Try
                ' This class returns Nothing from getOutputOptions. Without an override the call
                ' throws, and only the failure trace is written; state is not refreshed.
                getOutputOptions().Selected(optName, True)
                ' State is recomputed before listeners are told, so they read the updated state.
                identifyState()
                notifyStateListeners()
                Trace.WriteLine("Include " + optName + " into output", TraceEventType.Information.ToString())
            Catch ex As Exception
                Trace.WriteLine("Failed to include " + optName + " into output", TraceEventType.Error.ToString())
            End Try
        End Sub

        ''' Removes output from the report
        Public Overridable Sub deselectOutputOption(ByVal optName As String)
            Try
                ' Same as selectOutputOption: with no override, only the failure trace is written.
                getOutputOptions().Selected(optName, False)
                identifyState()
                notifyStateListeners()
                Trace.WriteLine("Exclude " + optName + " from output", TraceEventType.Information.ToString())
            Catch ex As Exception
                Trace.WriteLine("Failed to exclude " + optName + " from output", TraceEventType.Error.ToString())
            End Try
        End Sub

        ''' Returns OUTPUT_CHOICE_LIST parameter
        Public Overridable Function getOutputOptions() As ListParameter
            'as a placeholder
            Return Nothing
        End Function

        ''' Returns OUTPUT_OPTIONS parameter as a string;
        ''' the value is this way when saving to XML
        Public Overridable Function getOutputOptionsAsString() As String
            Return getParameter(NameList.OUTPUT_OPTIONS).getStringValue()
        End Function

#End Region

        ''' are the preprocs done?
        Public Overrides Function arePreprocsDone() As Boolean 'AS
            ' The checks run in order: the case itself, chemistry, corrosion type, condensation
            ' and then flow. The first failure returns False.
            If Not mCorrosionCase.IsDone Then
                Return False
            End If
            If Not mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).IsDone Then
                Return False
            End If
            Select Case mCorrosionCase.getParameter(NameList.CORROSION_TYPE).getIntegerValue
                ' Corrosion type 0 can never run.
                Case 0
                    Return False
                ' Types 2 and 3 also need condensation. listenToPrerequisiteModels uses the same
                ' 2-or-3 rule, so keep the two in step.
                Case 2, 3
                    If Not mCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION).IsDone Then
                        Return False
                    End If
            End Select
            'Next, check "model of Flow can not be None"
            Dim judgeMultiphase As Integer = mCorrosionCase.getParameter(NameList.FLOW_TYPE).getIntegerValue()
            ' Flow type 0 always blocks the run, whatever the state of the flow model.
            If (judgeMultiphase = AbstractCase.FlowTypeEnum.NONE) Then
                Return False
            Else
                If Not mCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL).IsDone Then
                    Return False
                End If
            End If
            Return True
        End Function

        ''' all subprocess done?        
        Public Overrides Function areSubProcsDone() As Boolean 'AS

            ' True only after simulationfinished. A paused, resumed or stopped run counts as not
            ' done.
            If mSimuState <> SIMULATION_STATE.DONE Then
                Return False
            Else
                Return True
            End If

        End Function

        ''' Set the ShowInReport for SIMU_TIME, SIMU_COUNT_CURRENT and OUTPUT_CHOICE_LIST parameters to false
        Protected Overrides Sub selectReportParameters()

            ' Each parameter may be absent from a given model, so each one is looked up and
            ' checked on its own.
            If getParameter(NameList.SIMU_TIME) IsNot Nothing Then
                getParameter(NameList.SIMU_TIME).ShowInReport = False
            End If

            If getParameter(NameList.SIMU_COUNT_CURRENT) IsNot Nothing Then
                getParameter(NameList.SIMU_COUNT_CURRENT).ShowInReport = False
            End If

            If getParameter(NameList.OUTPUT_CHOICE_LIST) IsNot Nothing Then
                getParameter(NameList.OUTPUT_CHOICE_LIST).ShowInReport = False
            End If
        End Sub

        ''' Override resetmodel as we need to inform simulation observers the upcoming change of model states etc
        ''' 
        Public Overrides Sub resetModel()
            ' mSimuState is set before the base reset so that any state worked out during that
            ' reset reads READY rather than the previous simulation state.
            mSimuState = SIMULATION_STATE.READY
            MyBase.resetModel()
        End Sub

        ''' an abstract method defined in AbstractModel
        Public Overrides Sub identifyState()

            ' Failing prerequisites also drop mSimuState back to READY, so a DONE or PAUSED run is
            ' discarded as soon as an upstream model changes.
            If Not arePreprocsDone() Then
                mState = STATE.CANNOT_RUN
                'When reset CORR_MODEL, indirectly TLC and POINT are reset too, when reset(PIPELINE) was executed, it calls listenToPrerequisiteModels()
                'and identifyState(), then the simulation state has to be set back to ready.
                mSimuState = SIMULATION_STATE.READY
                Exit Sub
            ElseIf Not isCorrosionPossible() = True Then
                mState = STATE.CANNOT_RUN
                mSimuState = SIMULATION_STATE.READY
                Exit Sub
            End If

            'Set state according to current state of simulation              
            Select Case mSimuState
                Case SIMULATION_STATE.DONE
                    mState = STATE.DONE
                Case SIMULATION_STATE.PAUSED
                    mState = STATE.PAUSED
                Case SIMULATION_STATE.RESUME
                    mState = STATE.IN_PROGRESS
                Case SIMULATION_STATE.READY
                    mState = STATE.READY
                Case Else
                    mState = STATE.VALUE_CHANGED
            End Select

        End Sub

        Public Overrides Sub listenToPrerequisiteModels()

            ' Chemistry and flow are listened to for every corrosion type, even when flow type 0
            ' already blocks the run.
            MyBase.listenToModel(mCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL))
            MyBase.listenToModel(mCorrosionCase.getModel(NameList.MODEL_TYPE_FLOW_MODEL))

            Dim o As Integer
            o = mCorrosionCase.getParameter(NameList.CORROSION_TYPE).getIntegerValue()


            If o = 2 Or o = 3 Then
                MyBase.listenToModel(mCorrosionCase.getModel(NameList.MODEL_TYPE_CONDENSATION))
            End If

            Dim iSimuType As Integer = mCorrosionCase.getParameter(NameList.SIMU_TYPE).getIntegerValue()
            ' The pipeline model is listened to only when SIMU_TYPE is 3.
            If iSimuType = 3 Then
                MyBase.listenToModel(mCorrosionCase.getModel(NameList.MODEL_TYPE_PIPELINE))
            End If

        End Sub

        ''' get corr model's id
        Public Overrides Function getXMLId(ByVal docType As Integer) As String
            ' docType is ignored, so the same id is returned for every document type.
            Return NameList.MODEL_NAME_CORROSION_MODEL

        End Function

        ''' Update data in CORR_SIM_DATA_LIST to reflect the changes in ccode output 
        Public Sub notifySimuDataListenerToUpdate()
            ' Unlike notifyListeners, this loop has no Nothing check, so mModelListener must be
            ' set before it is called. The same holds for the three notify methods below.
            For Each listener As IListener In mModelListener
                If TypeOf listener Is SimulationDataListener Then
                    CType(listener, SimulationDataListener).onRetriveDataFromCorrSim()
                End If
            Next
        End Sub

        ''Remove any old data from the simulation data value objects.
        ''Thus far, this is called by the start simulation method of the corrosion model
        Public Sub notifySimuDataListenerToClear()
            For Each listener As IListener In mModelListener
                If TypeOf listener Is SimulationDataListener Then
                    CType(listener, SimulationDataListener).clearData()
                End If
            Next
        End Sub
        ''' Update the progress bar of the simulation when this method is called
        '''     fire the progress event
        Public Sub notifySimuProgressListenerToUpdate(ByVal current As Double, ByVal max As Double)
            For Each listener As IListener In mModelListener
                If TypeOf listener Is SimulationProgressListener Then
                    CType(listener, SimulationProgressListener).updateOnProgressChange(current, max)
                End If
            Next
        End Sub

        ''' Show the status of the simulation
        Public Sub notifySimuStatusListenerToShow(ByVal msg As String, Optional ByVal timeout As Integer = 0)
            For Each listener As IListener In mModelListener
                If TypeOf listener Is SimulationStatusListener Then
                    CType(listener, SimulationStatusListener).showStatus(msg, timeout)
                End If
            Next
        End Sub

        ''' Notifies anyone listening that the corrosion animation should be updated.
        ''' @param porFeCO3 fiCorrPoro
        ''' @param porFeS fiSulfPoro
        ''' @param distance meters from the end of the pipeline
        ''' @param por the whole 2-D array being used by CCode
        Public Sub notifyCorrosionAnimationToUpdate(ByVal porFeCO3 As Double, ByVal porFeS As Double, ByVal distance As Double, ByVal por As Double(,))
            If mModelListener IsNot Nothing Then
                For Each listener As IListener In mModelListener
                    If TypeOf listener Is CorrosionAnimationListener Then
                        CType(listener, CorrosionAnimationListener).UpdateAnimation(porFeCO3, porFeS, distance, por)
                    End If
                Next
            End If
        End Sub

#Region "Implement abstract methods of AbstractModel"
        Public Overrides Sub addSection()
        End Sub

        Public Overrides Sub addSection(ByVal modelName As String, Optional ByVal displayName As String = Nothing)
        End Sub
#End Region

        Private Function simulateTask() As Boolean

            startSimulation()

            ' Blocks the caller until wasSimulationSuccess returns True; it never returns False.
            Do
            Loop Until wasSimulationSuccess() 'Simulation ends

            Return True

        End Function

    End Class
End Namespace
