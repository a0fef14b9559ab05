Imports edu.obrelia.zalbemex.modeling.basemodel
Imports System.Xml
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.flow
Imports edu.obrelia.zalbemex.multicorp.composition
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.multicorp.factory
Imports edu.obrelia.zalbemex.multicorp.postprocessing
Imports System.Reflection
Imports System.IO
Imports Microsoft.Office.Interop.Excel
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.corrosion.multiplex
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.multicorp.prototype
Imports edu.obrelia.zalbemex.multicorp.condensation
Imports edu.obrelia.zalbemex.util
Imports edu.obrelia.zalbemex.freecorp.corrosion

Namespace multicorp.corrcase
''' <summary>
''' The case representing a corrosion problem.
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class CorrosionCase
    Inherits AbstractCase

    ''' <summary>
    ''' mIsEmptyFlowModel chooses between the real and empty flow models in genFlowModelByType.
    ''' </summary>
    Private mIsEmptyCompositionModel As Boolean = False
    Private mIsEmptyFlowModel As Boolean = False
    Private mIsEmptyCondensationModel As Boolean = False
    Private mIsEmptuSimulationModel As Boolean = False

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Create a new corrosion case.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal caseFileName As String, ByVal action As Integer)
        MyBase.New()
        Try
            ' A name that sets the file structure holds at least two backslash-separated segments:
            ' the case folder and the input file inside it.
            Dim strArray() As String = caseFileName.Split("\"c)
            ' This takes the last two path segments, for example "C:\work\CaseA\CaseA" plus the
            ' input file extension. That gives filePath "\CaseA\CaseA" plus the extension,
            ' caseFilePath "C:\work" and caseName "CaseA". A name with no backslash leaves the
            ' file structure unset.
            If strArray.Count >= 2 Then
                Dim filePath As String = "\" & strArray(strArray.Count - 2) & "\" & strArray(strArray.Count - 1)
                Dim caseFilePath As String = caseFileName.Replace(filePath, "")
                Dim caseName As String = strArray(strArray.Count - 1).Replace(NameList.MULTICORP_INPUT_FILE_EXT, "")
                fileManager.setFileStructure(caseName, caseFilePath)
            End If

            initialize(caseFileName, action)

            ' Handlers are attached only after initialize, so option changes made while
            ' initializing do not rebuild sub-models.
            AddHandler CType(getParameterByName(NameList.FLOW_TYPE), OptionParameter).optionChanged, AddressOf onFlowTypeChanged
            AddHandler CType(getParameterByName(NameList.CORROSION_TYPE), OptionParameter).optionChanged, AddressOf onCorrosionTypeChanged
            AddHandler CType(getParameterByName(NameList.SIMU_TYPE), OptionParameter).optionChanged, AddressOf onSimulationTypeChanged
            AddHandler CType(getParameterByName(NameList.SIMULATION_ENGINE), OptionParameter).optionChanged, AddressOf onSimulationEngineChanged

            ' Engine changes reach the simulation type parameter through this registration.
            getParameter(NameList.SIMULATION_ENGINE).registerListener(getParameter(NameList.SIMU_TYPE))

            Trace.WriteLine("--------> Done With Construction " & Me.getClassName())
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="newCaseName">The name of the case</param>
    ''' <param name="casePath">The path that contains the file.</param>
    ''' <param name="action">Tell whether to create a new case.</param>
    ''' <remarks>Create a new corrosion case.</remarks>
    Public Sub New(ByVal newCaseName As String, ByVal casePath As String, ByVal action As Integer)
        MyBase.New()
        Try
            fileManager.setFileStructure(newCaseName, casePath)
            fileManager.createDirectory()
            initialize(fileManager.InputFilePath, action)

            'Add Handler to UI switch.
            AddHandler CType(getParameterByName(NameList.FLOW_TYPE), OptionParameter).optionChanged, AddressOf onFlowTypeChanged
            AddHandler CType(getParameterByName(NameList.CORROSION_TYPE), OptionParameter).optionChanged, AddressOf onCorrosionTypeChanged
            AddHandler CType(getParameterByName(NameList.SIMU_TYPE), OptionParameter).optionChanged, AddressOf onSimulationTypeChanged
            AddHandler CType(getParameterByName(NameList.SIMULATION_ENGINE), OptionParameter).optionChanged, AddressOf onSimulationEngineChanged

            getParameter(NameList.SIMULATION_ENGINE).registerListener(getParameter(NameList.SIMU_TYPE))

            Trace.WriteLine("-------->Done With Construction " & Me.getClassName())
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Public Overrides Function getModelType() As String
        Return NameList.MODEL_TYPE_CORROSION_CASE
    End Function

    ''' <summary>
    ''' Initialize corrosion case.
    ''' </summary>
    ''' <param name="caseFileName">The name of the "Multicorp_input.xml". If the file name is null, it indicates that the user want to create a new case.</param>
    ''' <remarks>Since, it is convenient to create submodels in this step.
    ''' Create all the submodels contained in the "Multicorp_input.xml"</remarks>
    Public Sub initialize(ByVal caseFileName As String, ByVal action As Integer)
        Try
            Me.CASE_ACTION = action

            Select Case Me.CASE_ACTION
                ' Action 1 takes the language from the application settings. It also marks the
                ' case modified, so the next save writes its XML.
                Case 1
                    Dim m_langRadio As Integer = DataController.getSettingValueByName(NameList.LANGUAGE)
                    language = NameList.LANGUAGE_OPTIONS(m_langRadio)
                    getParameter(NameList.CASE_LANGUAGE).setValue(m_langRadio, True, True, False)

                    MyBase.mIsModified = True
                Case 2
            End Select

            Me.setupParamsDependency()

            ' An option value of 0 means nothing selected, so only non-zero values count as user
            ' input.
            If getParameter(NameList.FLOW_TYPE).getIntegerValue <> FlowTypeEnum.NONE Then
                getParameter(NameList.FLOW_TYPE).HasUseInput = True
            End If
            If getParameter(NameList.CORROSION_TYPE).getIntegerValue <> 0 Then
                getParameter(NameList.CORROSION_TYPE).HasUseInput = True
            End If
            If getParameter(NameList.SIMU_TYPE).getIntegerValue <> 0 Then
                getParameter(NameList.SIMU_TYPE).HasUseInput = True
            End If

            ' autoCalculate runs after dependencies are set up and before the state is identified.
            autoCalculate()

            identifyState()
        Catch ex As Exception
            Trace.WriteLine(ex, Messages.getTranslatedMsgDesc(Messages.ERR_FAILED_TO_CREATE_CORROSIONCASE))
            Throw ex
        End Try
    End Sub


    Public Overrides Sub performPreInitializationTasks()
        'nothing yet. 
    End Sub

    ''' <summary>
    ''' This repeats the handler and listener wiring of the parameterized constructors. AddHandler
    ''' does not check for an existing subscription, so each call adds another one.
    ''' </summary>
    Public Overrides Sub performPostInitializationTasks()

        'Add Handler to UI switch.
        AddHandler CType(getParameterByName(NameList.FLOW_TYPE), OptionParameter).optionChanged, AddressOf onFlowTypeChanged
        AddHandler CType(getParameterByName(NameList.CORROSION_TYPE), OptionParameter).optionChanged, AddressOf onCorrosionTypeChanged
        AddHandler CType(getParameterByName(NameList.SIMU_TYPE), OptionParameter).optionChanged, AddressOf onSimulationTypeChanged
        AddHandler CType(getParameterByName(NameList.SIMULATION_ENGINE), OptionParameter).optionChanged, AddressOf onSimulationEngineChanged
        getParameter(NameList.SIMULATION_ENGINE).registerListener(getParameter(NameList.SIMU_TYPE))

        Dim m_langRadio As Integer = DataController.getSettingValueByName(NameList.LANGUAGE)
        language = NameList.LANGUAGE_OPTIONS(m_langRadio)
        getParameter(NameList.CASE_LANGUAGE).setValue(m_langRadio, True, True, False)

        setupParamsDependency()

        If getParameter(NameList.FLOW_TYPE).getIntegerValue <> FlowTypeEnum.NONE Then
            getParameter(NameList.FLOW_TYPE).HasUseInput = True
        End If

        If getParameter(NameList.CORROSION_TYPE).getIntegerValue <> 0 Then
            getParameter(NameList.CORROSION_TYPE).HasUseInput = True
        End If
        If getParameter(NameList.SIMU_TYPE).getIntegerValue <> 0 Then
            getParameter(NameList.SIMU_TYPE).HasUseInput = True
        End If
        identifyState()
        Trace.WriteLine("-------->Done With Construction " & Me.getClassName())
    End Sub

    ''' <summary>
    ''' Open the xml input file
    ''' </summary>
    ''' <returns>An XMLDocument.</returns>
    ''' <remarks></remarks>
    Public Function loadInputFile(ByVal inputFilePath As String) As XmlDocument
        Try
            Dim xDoc As New XmlDocument()
            ' This returns Nothing on any load or parse failure, after tracing the message, so
            ' callers must check the result.
            xDoc.Load(inputFilePath)
            Return xDoc
        Catch ex As Exception
            Trace.WriteLine("Error when reading xml input file. " & ex.Message, TraceEventType.Error.ToString)
            Return Nothing
        End Try
    End Function

#Region "Framework Interface Method"


    ''' <summary>
    ''' Calculate the parameters automatically when enter the new value (input/output) to the related parameters.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub autoCalculate()
        ' This only flags the flow map for recalculation, and does nothing when no flow model
        ' exists.
        Dim currentFlow As FlowModel = getModel(NameList.MODEL_TYPE_FLOW_MODEL)
        If currentFlow IsNot Nothing Then
            currentFlow.flowMapNeedRecalculation()
        End If
    End Sub

    ''' <summary>
    ''' Identify whether this case is a new case.
    ''' </summary>
    ''' <returns>True: the current case is a new case. False: the current case is an opened existing case.</returns>
    ''' <remarks></remarks>
    Public Function isNewCase() As Boolean
        Return Me.CASE_ACTION = AggregateModel.CaseAction.[New]
    End Function

    ''' <summary>
    ''' Create a model instance from the xml file.
    ''' </summary>
    ''' <returns>A new corrosion case instance</returns>
    ''' <remarks></remarks>
    Public Shared Function createInstance() As CorrosionCase
        Return New CorrosionCase("", AggregateModel.CaseAction.[New])
    End Function

    ''' <summary>
    ''' Use Composition module;
    ''' </summary>
    ''' <param name="useEmptyModel">Tell whether it's a fake model.</param>
    ''' <remarks>Corrosion case can touch the composition model.
    ''' The respective classes can only touch the model.
    ''' This corrosion case has a composition class. The composition class is used to manage the composition model.</remarks>
    Public Overrides Sub useCompositionModel(ByVal useEmptyModel As Boolean)
        'do nothing
    End Sub

    ''' <summary>
    ''' The condensation flow case uses the condensation model. Before using this condensation, it will check whether the condensation model is loaded.
    ''' </summary>
    ''' <remarks>The corrosion case uses the condensation model filling in with the parameters in the specified files. 
    '''<b></b>
    ''' When using this condensation flow case, following steps should be respected:
    ''' 1. Start modeling system.
    ''' 2. Set corrosion type. Then Multicorp will call the corrosion factory to generate a new condensation object.
    ''' 3. Read/write condensation. QuickRun - Automatic read/write.
    ''' QuickRun - Automatically create flow model sub-models.
    ''' 4. Quickrun - createCorrosionResult should be called before automatically calculate multicorp in the batch model.
    ''' 
    ''' </remarks>
    Public Overrides Sub useCondensation(ByVal corrosionType As Integer, ByVal useEmptyModel As Boolean)
        'do nothing
    End Sub

    ''' <summary>
    ''' Setup flow type.
    ''' </summary>
    ''' <param name="flowType">the flow type. Please check types in the documentation.</param>
    ''' <remarks></remarks>
    Public Overrides Sub selectFlowType(ByVal flowType As Integer, ByVal useEmptyModel As Boolean)
        ' The flag is set before the option changes, so anything reading it during the rebuild
        ' sees the new choice.
        mIsEmptyFlowModel = useEmptyModel 'If only use fake model, create fake field in the properties in each model.
        getParameter(NameList.FLOW_TYPE).setValue(flowType, True, True, False)
        ' The rebuild clears any existing flow model first. If setValue also raises optionChanged,
        ' the second run replaces the model rather than adding one.
        onFlowTypeChanged()
    End Sub

    ''' <summary>
    ''' Select simulation options.
    ''' </summary>
    ''' <param name="simulationType">The corrosion loss prediction type.</param>
    ''' <param name="useEmptyModel">Tell whether is a fake model.</param>
    ''' <remarks></remarks>
    Public Overrides Sub selectSimulationType(ByVal simulationType As Integer, ByVal useEmptyModel As Boolean)
        ' The flag is stored before the simulation type changes, the same way as for the flow
        ' type.
        mIsEmptuSimulationModel = useEmptyModel 'same as above method.
        getParameter(NameList.SIMU_TYPE).setValue(simulationType, True, True, False)
        onSimulationTypeChanged()
    End Sub


#End Region

#Region "Observer Pattern"
    ''' <summary>
    ''' Get the name and ID of a model.
    ''' </summary>
    ''' <param name="model">The specified model.</param>
    ''' <returns>The name with the ID.</returns>
    ''' <remarks>A model could be a sub-model or a real numeric model.</remarks>
    Public Function getNameAndID(ByRef model As AbstractModel) As String
        If model IsNot Nothing Then
            ' A null model yields "no-model" rather than throwing.
            Return model.ModelName & "[" & model.ID & "]"
        End If
        Return "no-model"
    End Function

    ''' <summary>
    ''' Helper function in tracing function. This function will trace the model.
    ''' </summary>
    ''' <param name="model">The specified model.</param>
    ''' <returns>The name of the model and the name of the corresponding corrosion case</returns>
    ''' <remarks></remarks>
    Public Function traceModel(ByRef model As AbstractModel) As String
        If model IsNot Nothing Then
            Return model.ModelName & "[" & model.ID & "]" & " ->" & model.getCorrosionCase.ModelName & "[" & model.getCorrosionCase.ID & "]"
        End If
        Return "no-model"
    End Function

#End Region

#Region "UI Method - MODEL_ACTION = 1"

    ''' <summary>
    ''' Change the flow type.
    ''' </summary>
    ''' <remarks>The flow type may be changed automatically when the new model information is read. 
    ''' In that case, the case will not call the method.</remarks>
    Public Overrides Sub onFlowTypeChanged()
        Try
            ' MODEL_ACTION is shared on AbstractCase, so setting it affects every case, not only
            ' this one.
            AbstractCase.MODEL_ACTION = 1
            If getModel(NameList.MODEL_TYPE_FLOW_MODEL) IsNot Nothing Then
                ' The old model stops listening before it is cleared, so the discarded model no
                ' longer receives notifications from its prerequisite models.
                getModel(NameList.MODEL_TYPE_FLOW_MODEL).quitListeningToPrerequisiteModels()
                clearModel(NameList.MODEL_TYPE_FLOW_MODEL)
            End If

            If getParameter(NameList.FLOW_TYPE).getIntegerValue <> FlowTypeEnum.NONE Then
                CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.FLOW), FlowFactory).createModel(Me, getParameter(NameList.FLOW_TYPE).getIntegerValue)
                ' Flow, condensation and the line model all share one pipeline. It is created only
                ' if absent, and its first section becomes the current section.
                If getModel(NameList.MODEL_TYPE_PIPELINE) Is Nothing Then
                    CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.PIPELINE), PipeLineFactory).createModel(Me)
                    setCurrentSection(CType(getModel(NameList.MODEL_TYPE_PIPELINE), PipeLine).getSection(0))
                End If
                getModel(NameList.MODEL_TYPE_PIPELINE).IsVisible = False 'The pipeline it self is not visible at flow model mode.

                'usually, the pipe properties group and soil properties group will be imported to the flow model. Then the flow model can calculate the velocity and other properties.
                getModel(NameList.MODEL_TYPE_FLOW_MODEL).importParamGroups(getModel(NameList.MODEL_TYPE_PIPELINE), "Pipe Properties")

                'change the order of the pipe_properties in the flow model.
                getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParamGroup("Pipe Properties").DisplayOrder = 0                   'Change the order of the pipe properties to the top of all the input parameters.


                ' The last assignment wins, so the pipe properties group ends at display order 1.
                getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParamGroup("Pipe Properties").DisplayOrder = 1                   'Change the order of the pipe properties behind the flow quality.

                ' Case-level temperature and pressure changes reach the flow model through these
                ' registrations.
                getParameter(NameList.TEMPERATURE).registerListener(getModel(NameList.MODEL_TYPE_FLOW_MODEL))
                getParameter(NameList.TOTAL_PRESSURE).registerListener(getModel(NameList.MODEL_TYPE_FLOW_MODEL))

                getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).registerListener(getModel(NameList.MODEL_TYPE_FLOW_MODEL))
                getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.SECTION_DIAMETER).registerListener(getModel(NameList.MODEL_TYPE_FLOW_MODEL))
                getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.SHOW_LESS).registerListener(getModel(NameList.MODEL_TYPE_FLOW_MODEL))

                'don't forget this. especially after reading the case file.
                getModel(NameList.MODEL_TYPE_FLOW_MODEL).setupParamsDependency()

                'change the oil-water flow model limits
                '2-2 to 1-0.05
                changeLimitsForOilWaterFlowModel()
            End If

            'need to refresh the corrosion model in case that the flow model depends from the corrosion model. Might reset the TLC.
            If getModel(NameList.MODEL_TYPE_CORROSION_MODEL) IsNot Nothing Then
                getModel(NameList.MODEL_TYPE_CORROSION_MODEL).listenToPrerequisiteModels()
                setLinearRangeParamsForSim()
            End If

            ' HasUseInput mirrors the selection, where 0 means none. Listeners are told the new
            ' input state.
            getParameter(NameList.FLOW_TYPE).HasUseInput = (getParameter(NameList.FLOW_TYPE).getIntegerValue > 0)
            getParameter(NameList.FLOW_TYPE).notifyParamInputStateListeners(getParameter(NameList.FLOW_TYPE).HasUseInput)

            notifyFlowTypeListeners()
            identifyState()
        Catch ex As Exception
            Trace.WriteLine(ex.Message & String.Format(Messages.getTranslatedMsgDesc(Messages.ERR_CHANGE_FLOW_TYPE), NameList.FLOW_TYPE_OPTIONS(getParameter(NameList.FLOW_TYPE).getIntegerValue)), TraceEventType.Error.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' This is only reached when a flow type is selected. Choosing none leaves whatever limits were
    ''' last applied.
    ''' </summary>
    Private Sub changeLimitsForOilWaterFlowModel()
        Try
            If TypeOf (getModel(NameList.MODEL_TYPE_FLOW_MODEL)) Is OilWaterWWFlow Then
                ' Oil-water flow gets a diameter hard range of 0.015 to 2.0 and a roughness hard
                ' range of 0.0 to 0.05. In both branches the soft range lies inside the hard
                ' range. The parameters are resolved through the overridden getParameter, so the
                ' first match across the case and its sub-models is the one changed.
                CType(getParameter(NameList.SECTION_DIAMETER), edu.obrelia.zalbemex.modeling.param.Parameter).setHardLimits(0.015, 2.0)
                CType(getParameter(NameList.SECTION_DIAMETER), edu.obrelia.zalbemex.modeling.param.Parameter).setSoftLimits(0.0254, 1.0)
                CType(getParameter(NameList.PIPE_ROUGHNESS), edu.obrelia.zalbemex.modeling.param.Parameter).setHardLimits(0.0, 0.05)
                CType(getParameter(NameList.PIPE_ROUGHNESS), edu.obrelia.zalbemex.modeling.param.Parameter).setSoftLimits(0.0, 0.01)
            Else
                CType(getParameter(NameList.SECTION_DIAMETER), edu.obrelia.zalbemex.modeling.param.Parameter).setHardLimits(0.0254, 1.0)
                CType(getParameter(NameList.SECTION_DIAMETER), edu.obrelia.zalbemex.modeling.param.Parameter).setSoftLimits(0.0254, 0.91)
                CType(getParameter(NameList.PIPE_ROUGHNESS), edu.obrelia.zalbemex.modeling.param.Parameter).setHardLimits(0.0, 1.0)
                CType(getParameter(NameList.PIPE_ROUGHNESS), edu.obrelia.zalbemex.modeling.param.Parameter).setSoftLimits(0.0, 1.0)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Change Corrosion Type and create sub models.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub onCorrosionTypeChanged()
        Try
            Dim corrosionTypeOption As Integer = getParameter(NameList.CORROSION_TYPE).getIntegerValue

            'If want to select a corrosion type, the composition must be set.
            If corrosionTypeOption <> 0 Then
                ' A non-zero type always rebuilds the chemistry model. Type 0 also clears the
                ' Pourbaix and slice models.
                clearModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL)
                CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.COMPOSITION), CompositionFactory).createModel(Me, corrosionTypeOption)
            Else
                clearModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL)
                clearModel(NameList.MODEL_NAME_POURBAIX_MODEL)
                clearModel(NameList.MODEL_NAME_SLICE_MODEL)
            End If


            ' Only types 2, 3 and 4 get a condensation model; types 0 and 1 lose any existing one.
            ' Unlike readSubModels, type 4 also gets a condensation model here.
            Select Case corrosionTypeOption
                Case 1, 0
                    clearModel(NameList.MODEL_TYPE_CONDENSATION)
                Case 2, 3, 4
                    clearModel(NameList.MODEL_TYPE_CONDENSATION)
                    CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.CONDENSATION), CondensationFactory).createModel(Me, corrosionTypeOption)

                    If getModel(NameList.MODEL_TYPE_PIPELINE) Is Nothing Then
                        CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.PIPELINE), PipeLineFactory).createModel(Me)
                        setCurrentSection(CType(getModel(NameList.MODEL_TYPE_PIPELINE), PipeLine).getSection(0))
                    End If
                    getModel(NameList.MODEL_TYPE_PIPELINE).IsVisible = False

                    getModel(NameList.MODEL_TYPE_CONDENSATION).importParamGroups(getModel(NameList.MODEL_TYPE_PIPELINE), "Pipe Properties")
                    ' Display orders 2, 3, 4 and 5 place pipe properties, soil, outside
                    ' environment and insulation in that order.
                    getModel(NameList.MODEL_TYPE_CONDENSATION).getParamGroup("Pipe Properties").DisplayOrder = 2
                    getModel(NameList.MODEL_TYPE_CONDENSATION).importParamGroups(getModel(NameList.MODEL_TYPE_PIPELINE), "Insulation")           'Move it out of the TLC
                    getModel(NameList.MODEL_TYPE_CONDENSATION).getParamGroup("Insulation").DisplayOrder = 5

                    ' Soil and outside environment groups are imported only for type 2.
                    If corrosionTypeOption = 2 Then
                        getModel(NameList.MODEL_TYPE_CONDENSATION).importParamGroups(getModel(NameList.MODEL_TYPE_PIPELINE), "Soil Properties")
                        getModel(NameList.MODEL_TYPE_CONDENSATION).getParamGroup("Soil Properties").DisplayOrder = 3
                        getModel(NameList.MODEL_TYPE_CONDENSATION).importParamGroups(getModel(NameList.MODEL_TYPE_PIPELINE), "Outside Environment")
                        getModel(NameList.MODEL_TYPE_CONDENSATION).getParamGroup("Outside Environment").DisplayOrder = 4
                    End If

            End Select

            ' The chemistry model listens to its own SHOW_LESS parameter.
            If getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL) IsNot Nothing Then
                getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.SHOW_LESS).registerListener(getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL))
            End If

            'need to refresh the corrosion model in case that the chemistry model depends from the corrosion model.
            If getModel(NameList.MODEL_TYPE_FLOW_MODEL) IsNot Nothing Then
                getModel(NameList.MODEL_TYPE_FLOW_MODEL).listenToPrerequisiteModels()
            End If

            'need to refresh the flow model in case that the corrosion model depends from the flow model. 
            If getModel(NameList.MODEL_TYPE_CORROSION_MODEL) IsNot Nothing Then
                getModel(NameList.MODEL_TYPE_CORROSION_MODEL).listenToPrerequisiteModels()
                setLinearRangeParamsForSim()
            End If

            ' Only simulation type 1 is rebuilt on a corrosion type change. Other simulation types
            ' keep their current corrosion model apart from re-listening below.
            If getParameter(NameList.SIMU_TYPE).getIntegerValue = ModelType.POINT Then
                onSimulationTypeChanged() 'change simulation as well if needed.
            End If

            getParameter(NameList.CORROSION_TYPE).HasUseInput = (corrosionTypeOption > 0)
            getParameter(NameList.CORROSION_TYPE).notifyParamInputStateListeners(getParameter(NameList.CORROSION_TYPE).HasUseInput)

            'The chemistry model state uncertain. It depends on the app. The flow model is determined by this state.
            identifyState()
            notifyCorrosionTypeListeners()
        Catch ex As Exception
            Trace.WriteLine("Failed to switch to corrosion type: " & NameList.CORROSION_TYPE_OPTIONS(getParameter(NameList.CORROSION_TYPE).getIntegerValue), TraceEventType.Error.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Change the Simulation Type and Create corresponding sub Models
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub onSimulationTypeChanged()
        Try
            ' The existing corrosion model is always discarded first. It stops listening before
            ' removal.
            If getModel(NameList.MODEL_TYPE_CORROSION_MODEL) IsNot Nothing Then
                getModel(NameList.MODEL_TYPE_CORROSION_MODEL).quitListeningToPrerequisiteModels()
                clearModel(NameList.MODEL_TYPE_CORROSION_MODEL)
            End If

            'special case for the line model. Recreate/Show the Pipeline hidden in the Flow Model if any.
            If getParameter(NameList.SIMU_TYPE).getIntegerValue = ModelType.LINE Then
                If getModel(NameList.MODEL_TYPE_PIPELINE) Is Nothing Then
                    CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.PIPELINE), PipeLineFactory).createModel(Me)
                    setCurrentSection(CType(getModel(NameList.MODEL_TYPE_PIPELINE), PipeLine).getSection(0))
                Else
                    getModel(NameList.MODEL_TYPE_PIPELINE).IsVisible = True
                End If
            End If

            'If No Simulation Model is selected then the Case has no Submodel to create.
            If getParameter(NameList.SIMU_TYPE).getIntegerValue <> 0 Then
                ' Without a corrosion type the method leaves here, after the old corrosion model
                ' has already been cleared. The HasUseInput update, the rebuilt corrosion result,
                ' identifyState and the simulation type notification are all skipped.
                If getParameter(NameList.CORROSION_TYPE).getIntegerValue <> 0 Then
                    CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.CORROSION), CorrosionFactory).createModel(Me, getParameter(NameList.SIMU_TYPE).getIntegerValue, getParameter(NameList.CORROSION_TYPE).getIntegerValue)
                    setLinearRangeParamsForSim()

                Else
                    Trace.WriteLine("Please select corrosion type first!", TraceEventType.Warning.ToString)
                    Exit Sub
                End If
            End If


            getParameter(NameList.SIMU_TYPE).HasUseInput = (getParameter(NameList.SIMU_TYPE).getIntegerValue > 0)
            getParameter(NameList.SIMU_TYPE).notifyParamInputStateListeners(getParameter(NameList.SIMU_TYPE).HasUseInput)

            'recreate Corrosion Results
            CorrosionResultManager.clearInstance()
            clearModel(NameList.MODEL_TYPE_CORROSION_RESULT)
            CorrosionResultManager.getInstance()
            createCorrosionResult()

            identifyState()
            notifySimulationTypeListeners()
        Catch ex As Exception
            Trace.WriteLine("Failed to switch to simulation type: " & NameList.SIMU_TYPE_OPTIONS(getParameter(NameList.SIMU_TYPE).getIntegerValue) & ex.Message & vbCrLf & ex.StackTrace.ElementAt(0).ToString, TraceEventType.Error.ToString)
        End Try
    End Sub

    Public Sub setLinearRangeParamsForSim()
        ' Only a BatchModel is adjusted. This runs after each corrosion model rebuild and after
        ' flow or corrosion type changes, so its parameter lists match the current sub-models.
        If TypeOf (getModel(NameList.MODEL_TYPE_CORROSION_MODEL)) Is BatchModel Then
            'meg
            If getParameter(NameList.CORROSION_TYPE).getIntegerValue = 1 Then
                Dim Group As ParamGroup = getModel(NameList.MODEL_TYPE_CORROSION_MODEL).getParamGroup("Composition(V)")
                If Not IsNothing(Group.getParameter(NameList.MEG_DEG & "(V)")) Then
                    Group.removeParameter(Group.getParameter(NameList.MEG_DEG & "(V)"))
                End If
            End If
            Dim abstractBatch As MultiPlexModel = getModel(NameList.MODEL_TYPE_CORROSION_MODEL)
            ' Collection must come before updateBaseParams and unSelectParameters, which work on
            ' the collected list.
            abstractBatch.collectDoubleParameters()
            abstractBatch.updateBaseParams()
            abstractBatch.unSelectParameters()
        End If
    End Sub

    ''' <summary>
    ''' Change the available simulation for corrosion type and corrosion predicting model combination
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub onSimulationEngineChanged()
        Try
            Dim simuType As OptionParameter = getParameter(NameList.SIMU_TYPE)
            Dim simuEng As OptionParameter = getParameter(NameList.SIMULATION_ENGINE)
            simuTypeOptions = simuType.getOptions

            'If no simulation engine is selected, all simulation types are disabled;
            'if the Freecorp engine is selected, all simulation types are enabled.
            If simuEng.getStringValue.Equals(NameList.TO_SELECT) Then
                For Each st As String In simuTypeOptions
                    If Not st.Equals(NameList.TO_SELECT) Then
                        ' Each option string is mapped to its index in NameList.SIMU_TYPE_OPTIONS.
                        ' Array.IndexOf gives -1 for a string not in that array.
                        simuType.setOptionEnabled(Array.IndexOf(NameList.SIMU_TYPE_OPTIONS, st), False)
                    End If
                Next
            ElseIf simuEng.getStringValue.Equals(NameList.FREECORP) Then
                For Each st As String In simuTypeOptions
                    If Not st.Equals(NameList.TO_SELECT) Then
                        simuType.setOptionEnabled(Array.IndexOf(NameList.SIMU_TYPE_OPTIONS, st), True)
                    End If
                Next
            End If
            simuType.notifyOptionsResetListeners()
            ' Every engine change resets the simulation type to option 0, so a previous selection
            ' is dropped.
            simuType.setOption(0)
            notifySimulationEngineListeners()
        Catch ex As Exception
            Trace.WriteLine(ex.Message, TraceEventType.Error.ToString)
        End Try
    End Sub

    Public Shared Function makeVersionText() As String
        Dim txt As String = ""
        For Each versionInfo As String In getModules()
            txt &= versionInfo & ", "
        Next
        ' This strips the trailing ", ", so "A, B, " becomes "A, B". getModules never returns an
        ' empty list here; an empty string would make Remove throw.
        Return txt.Remove(txt.Length - 2)
    End Function

    Public Shared Function getModules() As List(Of String)
        'This is the list of modules
        Return New List(Of String) From {(New MulticorpVersion).getBasicInfo,
                               (New CorrosionCaseVersion).getBasicInfo,
                               (New CompositionVersion).getBasicInfo,
                               (New FlowVersion).getBasicInfo,
                               (New UtilVersion).getBasicInfo,
                               (New FreecorpVersion).getBasicInfo}


    End Function
#End Region

#Region "ModelManager Overriden - MODEL_ACTION = 4"
    ''' <summary>
    ''' Create submodels for the corrosion case only.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub createCorrosionResult()
        ' Defaults are read only into a result model already registered with the case, and only
        ' then is it attached to its prerequisites.
        If getModel(NameList.MODEL_TYPE_CORROSION_RESULT) IsNot Nothing Then
            getModel(NameList.MODEL_TYPE_CORROSION_RESULT).readDefaultValue(DataController.getDefaultXDoc(), True)
            getModel(NameList.MODEL_TYPE_CORROSION_RESULT).listenToPrerequisiteModels()
        End If
    End Sub

    ''' <summary>
    ''' Read the name of the model.
    ''' </summary>
    ''' <param name="xDoc">The xml document related to this corrosion case.</param>
    ''' <param name="modelTagName">Name of the model tag that you want to read display name from xml.</param>
    ''' <returns>The display name that read from the xml.</returns>
    ''' <remarks></remarks>
    Protected Function readDisplayName(ByVal xDoc As XmlDocument, ByVal modelTagName As String) As String
        Dim retrievedModel As XmlElement = Nothing
        ' This returns Nothing both when the node is missing and when it has no displayName
        ' attribute.
        retrievedModel = getNode(xDoc, 1, modelTagName)
        If retrievedModel Is Nothing Then
            Return Nothing
        ElseIf retrievedModel.HasAttribute("displayName") Then
            Return retrievedModel.GetAttribute("displayName")
        End If
        Return Nothing
    End Function

    Public Function createContentForXMLFile(ByVal inputXMLDoc As XDocument) As XDocument
        Try
            ' The document must already have the input root element. The case element is appended
            ' to it, and the same document is returned.
            Dim caseElement As XElement = inputXMLDoc.Element(NameList.TAG_NAME_MULTICORP_INPUT)
            If caseElement Is Nothing Then
                Throw New Exception("Root node [CorrosionCase] is not found.")
            End If

            caseElement.Add(createXElement())

            Return inputXMLDoc
        Catch ex As Exception
            Trace.WriteLine("ERROR: Cannot create input file for corrosion case." & vbCrLf & "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString)
            Throw ex
        End Try
    End Function

#End Region


#Region "XML IO" 'Writing out and reading input
    ''' <summary>
    ''' Override the base one.
    ''' </summary>
    ''' <remarks>Add all variables for the corrosion case here.</remarks>
    Public Overrides Sub createModelAttributes()
        MyBase.createModelAttributes()
        Dim modelLang As String = getParameter(NameList.CASE_LANGUAGE).getStringValue()

        ' The language and version attributes follow the base attributes.
        modelAttributes.Add(New XAttribute("language", modelLang))
        modelAttributes.Add(New XAttribute("version", makeVersionText))
    End Sub
    ''' <summary>
    ''' Build the input or output xml file. Include all the sub_model information.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function getChildrenElement() As XElement()
        Dim childElementList As New List(Of XElement)

        ' Every sub-model is written, including hidden ones and the corrosion result, in modelMap
        ' enumeration order.
        For Each m As AbstractModel In modelMap.Values
            childElementList.Add(m.createXElement)
        Next

        Return childElementList.ToArray
    End Function


    ''' <summary>
    ''' read sub models including pipeline and flow model and Simulation model.
    ''' Simulation model may add a pipeline into the flow model.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub readSubModels(ByVal inputDoc As XDocument)
        Try
            Dim corrosionTypeOption As Integer

            '0.1 Corrosion or Composition model
            'Determine if the Corrosion Type has been Selected
            'If no Corrosion Type is selected then no composition will need to be created
            corrosionTypeOption = getParameter(NameList.CORROSION_TYPE).getIntegerValue
            ' The case was first built as a new case: each of its sub-models gives way to the one
            ' read here (setModel keeps the first model per key).
            clearModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL)
            ' A chemistry model is created and read only when a corrosion type is selected.
            If corrosionTypeOption > 0 Then
                'Only do the Composition read if there is a Composition present
                '1. Composition will be created by the factory
                '2.  Composition will read in and internalize the data input
                'This can be done becasue the way the factory pull now reads the input file data.

                'create and read basic composition sub-model.
                CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.COMPOSITION), CompositionFactory).createModel(Me, corrosionTypeOption) 'Chemistry model
                If getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL) IsNot Nothing Then
                    getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).readInputValue(inputDoc)   'Chemistry model
                    getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).setInputsAndOutputs()
                End If


            End If

            'create and read basic flow models
            If getModel(NameList.MODEL_TYPE_FLOW_MODEL) IsNot Nothing Then
                getModel(NameList.MODEL_TYPE_FLOW_MODEL).quitListeningToPrerequisiteModels()
                clearModel(NameList.MODEL_TYPE_FLOW_MODEL)
            End If
            CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.FLOW), FlowFactory).createModel(Me, getParameter(NameList.FLOW_TYPE).getIntegerValue)
            If getModel(NameList.MODEL_TYPE_PIPELINE) Is Nothing Then
                CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.PIPELINE), PipeLineFactory).createModel(Me)
                setCurrentSection(CType(getModel(NameList.MODEL_TYPE_PIPELINE), PipeLine).getSection(0))
            End If
            getModel(NameList.MODEL_TYPE_PIPELINE).IsVisible = False
            getModel(NameList.MODEL_TYPE_FLOW_MODEL).importParamGroups(getModel(NameList.MODEL_TYPE_PIPELINE), "Pipe Properties")
            getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParamGroup("Pipe Properties").DisplayOrder = 0
            getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParamGroup("Pipe Properties").DisplayOrder = 1

            getParameter(NameList.TEMPERATURE).registerListener(getModel(NameList.MODEL_TYPE_FLOW_MODEL))
            getParameter(NameList.TOTAL_PRESSURE).registerListener(getModel(NameList.MODEL_TYPE_FLOW_MODEL))
            ' The chemistry model listens to its own SHOW_LESS parameter only when it exists,
            ' which requires a selected corrosion type.
            If getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL) IsNot Nothing Then
                getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).getParameter(NameList.SHOW_LESS).registerListener(getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL))
            End If

            getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).registerListener(getModel(NameList.MODEL_TYPE_FLOW_MODEL))
            getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.SECTION_DIAMETER).registerListener(getModel(NameList.MODEL_TYPE_FLOW_MODEL))
            getModel(NameList.MODEL_TYPE_FLOW_MODEL).getParameter(NameList.SHOW_LESS).registerListener(getModel(NameList.MODEL_TYPE_FLOW_MODEL))

            If getModel(NameList.MODEL_TYPE_FLOW_MODEL) IsNot Nothing Then getModel(NameList.MODEL_TYPE_FLOW_MODEL).readInputValue(inputDoc)

            'Only create Condensation Model if the selected corrosion is TLC or Wet CO2
            corrosionTypeOption = getParameter(NameList.CORROSION_TYPE).getIntegerValue
            ' On reading, a condensation model is built only for types 2 and 3.
            clearModel(NameList.MODEL_TYPE_CONDENSATION)
            If corrosionTypeOption = 2 Or corrosionTypeOption = 3 Then
                'create and read the condensation model.
                CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.CONDENSATION), CondensationFactory).createModel(Me, corrosionTypeOption) ' 2 for TLC model.

                If getModel(NameList.MODEL_TYPE_PIPELINE) Is Nothing Then
                    CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.PIPELINE), PipeLineFactory).createModel(Me)
                    setCurrentSection(CType(getModel(NameList.MODEL_TYPE_PIPELINE), PipeLine).getSection(0))
                End If
                getModel(NameList.MODEL_TYPE_PIPELINE).IsVisible = False

                getModel(NameList.MODEL_TYPE_CONDENSATION).importParamGroups(getModel(NameList.MODEL_TYPE_PIPELINE), "Pipe Properties")
                getModel(NameList.MODEL_TYPE_CONDENSATION).getParamGroup("Pipe Properties").DisplayOrder = 2
                getModel(NameList.MODEL_TYPE_CONDENSATION).importParamGroups(getModel(NameList.MODEL_TYPE_PIPELINE), "Insulation")           'Move it out of the TLC
                getModel(NameList.MODEL_TYPE_CONDENSATION).getParamGroup("Insulation").DisplayOrder = 5
                If corrosionTypeOption = 2 Then
                    getModel(NameList.MODEL_TYPE_CONDENSATION).importParamGroups(getModel(NameList.MODEL_TYPE_PIPELINE), "Soil Properties")
                    getModel(NameList.MODEL_TYPE_CONDENSATION).getParamGroup("Soil Properties").DisplayOrder = 3
                    getModel(NameList.MODEL_TYPE_CONDENSATION).importParamGroups(getModel(NameList.MODEL_TYPE_PIPELINE), "Outside Environment")
                    getModel(NameList.MODEL_TYPE_CONDENSATION).getParamGroup("Outside Environment").DisplayOrder = 4
                End If


                If getModel(NameList.MODEL_TYPE_CONDENSATION) IsNot Nothing Then getModel(NameList.MODEL_TYPE_CONDENSATION).readInputValue(inputDoc)

            End If


            'create and read the Corrosion submodels.
            If getModel(NameList.MODEL_TYPE_CORROSION_MODEL) IsNot Nothing Then
                getModel(NameList.MODEL_TYPE_CORROSION_MODEL).quitListeningToPrerequisiteModels()
                clearModel(NameList.MODEL_TYPE_CORROSION_MODEL)
            End If
            If getParameter(NameList.SIMU_TYPE).getIntegerValue <> 0 Then
                CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.CORROSION), CorrosionFactory).createModel(Me, getParameter(NameList.SIMU_TYPE).getIntegerValue, getParameter(NameList.CORROSION_TYPE).getIntegerValue) 'simulation type
            End If

            If getModel(NameList.MODEL_TYPE_CORROSION_MODEL) IsNot Nothing Then
                getModel(NameList.MODEL_TYPE_CORROSION_MODEL).readInputValue(inputDoc)
                ' A batch model needs its double parameters collected after its input is read.
                If TypeOf (getModel(NameList.MODEL_TYPE_CORROSION_MODEL)) Is BatchModel Then
                    TryCast(getModel(NameList.MODEL_TYPE_CORROSION_MODEL), MultiPlexModel).collectDoubleParameters()
                End If

                'create line topography model.
                If getParameter(NameList.SIMU_TYPE).getIntegerValue = ModelType.LINE Then
                    If getModel(NameList.MODEL_TYPE_PIPELINE) Is Nothing Then
                        CType(AbstractModelFactory.getFactory(AbstractModelFactory.AbstractModels.PIPELINE), PipeLineFactory).createModel(Me)
                        setCurrentSection(CType(getModel(NameList.MODEL_TYPE_PIPELINE), PipeLine).getSection(0))
                    Else
                        getModel(NameList.MODEL_TYPE_PIPELINE).IsVisible = True
                    End If
                    getModel(NameList.MODEL_TYPE_PIPELINE).readInputValue(inputDoc)
                End If
            End If

            'read the corrosion results.
            CorrosionResultManager.clearInstance()
            clearModel(NameList.MODEL_TYPE_CORROSION_RESULT)
            Dim corrosionResult As CorrosionResult = CorrosionResultManager.getInstance()
            If corrosionResult IsNot Nothing Then
                corrosionResult.readInputValue(inputDoc)
                CorrosionResultManager.setCorrosionResult(corrosionResult)
                corrosionResult.listenToPrerequisiteModels()
                corrosionResult.loadCurrentData()


            End If
        Catch ex As Exception
            Trace.WriteLine("Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace)
            Throw ex
        End Try
    End Sub

    Public Overrides Sub readDefaultValue()
        MyBase.readDefaultValue()

    End Sub

#End Region

#Region "Dynamic generation of delegated classes"

    Private Function genFlowModelByType()
        If mIsEmptyFlowModel Then
            Return genEmptyFlowModelByType()
        Else
            Return genRealFlowModelByType()
        End If
    End Function

    Private Function genRealFlowModelByType() As FlowModel
        Dim flowTypeOption As Integer
        flowTypeOption = getParameter(NameList.FLOW_TYPE).getIntegerValue
        Select Case flowTypeOption
            ' Options 2 and 3 map to the liquid-liquid and gas-liquid models respectively, not in
            ' declaration order.
            Case 0 : Return Nothing 'none' option
            Case 1 : Return ProtoManager.getProtoManager.getModel(NameList.MODEL_NAME_SINGLE_PHASE_FLOW)
            Case 3 : Return ProtoManager.getProtoManager.getModel(NameList.MODEL_NAME_GAS_LIQUID_MODEL)
            Case 2 : Return ProtoManager.getProtoManager.getModel(NameList.MODEL_NAME_LIQUID_LIQUID_MODEL)
            Case 4 : Return ProtoManager.getProtoManager.getModel(NameList.MODEL_NAME_THREE_PHASE_FLOW)
            Case Else : Return Nothing
        End Select
    End Function

    Private Function genEmptyFlowModelByType() As FlowModel
        Dim flowTypeOption As Integer
        flowTypeOption = getParameter(NameList.FLOW_TYPE).getIntegerValue
        Select Case flowTypeOption
            Case 0 : Return Nothing 'none' option
            Case 1 : Return Nothing
            ' Only option 3 has an empty model; every other option yields Nothing.
            Case 3 : Return New EmptyGasLiquidFlow(Me)
            Case 2 : Return Nothing
            Case 4 : Return Nothing
            Case Else : Return Nothing
        End Select
    End Function

    Public Overrides Function makeNewPointModel() As PointModel
        Select Case getParameter(NameList.CORROSION_TYPE).getIntegerValue
            Case 0 : Return Nothing 'none option
            ' Only corrosion type 1 produces a point model.
            Case 1 : Return ProtoManager.getProtoManager.getModel(NameList.MODEL_NAME_MULTICORP)
            Case Else : Return Nothing
        End Select
    End Function

    Private Function genCorrosionResultByType() As CorrosionResult
        Select Case getParameter(NameList.SIMU_TYPE).getIntegerValue
            Case ModelType.NONE : Return Nothing 'none option
            ' Point, batch and line simulations map to single point, multiplex and line results.
            Case ModelType.POINT : Return New SinglePointModelResult(Me)
            Case ModelType.BATCH : Return New MultiplexModelResult(Me)
            Case ModelType.LINE : Return New LineModelResult(Me)
            Case Else : Return Nothing
        End Select
    End Function

#End Region

#Region "Setup Parameters' Dependency"
    Public Overloads Overrides Sub setupParamsDependency()
        Try
            ' The chemistry dependencies are set up before the flow dependencies. A failure is
            ' traced and the remaining setup is skipped.
            If getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL) IsNot Nothing Then
                getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).setupParamsDependency()
            End If

            If getModel(NameList.MODEL_TYPE_FLOW_MODEL) IsNot Nothing Then
                getModel(NameList.MODEL_TYPE_FLOW_MODEL).setupParamsDependency()
            End If
        Catch ex As Exception
            Trace.WriteLine("Failed to set up parameters' dependency.", TraceEventType.Error.ToString())
        End Try
    End Sub

#End Region

#Region "For consistenyc--> Set/Get Current Section and Current Point that are used in multicorp and other unknown places."

    Public Overrides Sub setCurrentSection(ByRef section As ParamRow)
        mCurrentSection = section
    End Sub
    Public Overrides Sub setCurrentPoint(ByRef point As Integer)
        mCurrentPoint = point
    End Sub
    Public Overrides Function getCurrentSection() As ParamRow
        Return CType(mCurrentSection, ParamRow)
    End Function

    Public Overrides Function getCurrentPoint() As Integer
        Return mCurrentPoint
    End Function
#End Region

#Region "Batchmodel Modifications"
    Public Overrides Sub writeCaseFile(ByRef fStream As StreamWriter)
        MyBase.writeCaseFile(fStream)
        fStream.Write("#Corrosion Type : 1->BLC, 2->TLC, 3->CO2, 4->MIC" & vbCrLf)
        fStream.Write("#Flow Type : 1->Water Flow, 2->Oil-Water Flow, 3-> Gas-Water Flow, 4->Gas-Oil-Water-Flow, 5->Wet Co2 Flow" & vbCrLf)

        ' The corrosion type is read from the case registered with DataController, not from this
        ' instance. The two agree only when this case is the registered one.
        Dim [cType] As Integer = DataController.getCorrosionCase.getParameter(NameList.CORROSION_TYPE).getIntegerValue
        Dim Te As Double
        If [cType] = 2 Or [cType] = 3 Then
            ' Types 2 and 3 write the mean of the interface and bulk temperatures. For example, an
            ' interface temperature of 20 and a bulk temperature of 60 give 40. This needs the
            ' condensation model to exist for those types.
            Te = (getModel(NameList.MODEL_TYPE_CONDENSATION).getParameter(NameList.INTERFACE_TEMPERATURE).getDoubleValue + getParameter(NameList.TEMPERATURE).getDoubleValue) / 2
        Else
            Te = getParameter(NameList.TEMPERATURE).getValue
        End If

        ' Values pair with names by position. The corrosion and flow types come from the chemistry
        ' and flow sub-models, so both must exist when this runs.
        writeParamsToCaseFile(fStream, {NameList.CORROSION_TYPE, NameList.FLOW_TYPE, NameList.TEMPERATURE, NameList.TOTAL_PRESSURE},
                              New Double() {CType(getCorrosionCase.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL), ChemistryModel).getCorrosionType, CType(getModel(NameList.MODEL_TYPE_FLOW_MODEL), FlowModel).getFlowType,
                               Te, CDbl(getParameter(NameList.TOTAL_PRESSURE).getValue)})
        fStream.Write(vbCrLf)

        ' Type 2 writes the composition held by the condensation model. Every other type writes
        ' the chemistry model's composition, if one exists.
        If getParameter(NameList.CORROSION_TYPE).getIntegerValue = 2 Then
            CType(getModel(NameList.MODEL_TYPE_CONDENSATION), AbstractCondensationModel).getComposition.writeCaseFile(fStream)
        Else
            If getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL) IsNot Nothing Then
                getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).writeCaseFile(fStream)
            End If
        End If

        If getParameter(NameList.FLOW_TYPE).getIntegerValue > 0 Then
            getModel(NameList.MODEL_TYPE_FLOW_MODEL).writeCaseFile(fStream)
        End If

        If [cType] = 2 Or [cType] = 3 Then
            getModel(NameList.MODEL_TYPE_CONDENSATION).writeCaseFile(fStream)
        End If

        ' The corrosion model section is written only when a simulation type is selected, after
        ' the composition, flow and condensation sections.
        If getParameter(NameList.SIMU_TYPE).getIntegerValue > 0 Then
            getModel(NameList.MODEL_TYPE_CORROSION_MODEL).writeCaseFile(fStream)
        End If
    End Sub
#End Region

#Region "OVERRIDE GETPARAMETERS IN PARENT OBJECT GETS CALLED"
    ''' <summary>
    ''' Get the parameter by specified name.
    ''' </summary>
    ''' <param name="paraName">the name of the parameter</param>
    ''' <returns>the parameter by veen given name. Returns nothing if not found.</returns>
    ''' <remarks></remarks>
    Public Overrides Function getParameter(ByVal paraName As String) As AbstractParameter
        ' The case's own parameters are searched first, then each sub-model in modelMap key order.
        ' The first match wins, so a name defined in both the case and a sub-model resolves to the
        ' case's parameter.
        getParameter = MyBase.getParameter(paraName)
        If getParameter IsNot Nothing Then
            Return getParameter
        End If
        For Each key As String In modelMap.Keys
            If getModel(key) IsNot Nothing Then
                getParameter = getModel(key).getParameter(paraName)
                If getParameter IsNot Nothing Then
                    Return getParameter
                End If
            End If
        Next
        Return getParameter
    End Function

    ''' <summary>
    ''' Get the parameter by the specified display name
    ''' </summary>
    ''' <param name="paraName">The display name of the parameter.</param>
    ''' <returns>Get the parameter by the specified display name.</returns>
    ''' <remarks></remarks>
    Public Overrides Function getParameterByDisplayName(ByVal paraName As String) As AbstractParameter
        getParameterByDisplayName = MyBase.getParameterByDisplayName(paraName)
        If getParameterByDisplayName IsNot Nothing Then
            Return getParameterByDisplayName
        End If
        For Each key As String In modelMap.Keys
            If getModel(key) IsNot Nothing Then
                getParameterByDisplayName = getModel(key).getParameterByDisplayName(paraName)
                If getParameterByDisplayName IsNot Nothing Then
                    Return getParameterByDisplayName
                End If
            End If
        Next
        Return getParameterByDisplayName
    End Function


    ''' <summary>
    ''' Get the parameter group by the specified name.
    ''' </summary>
    ''' <param name="groupName">The parameter group name.</param>
    ''' <returns>the parameter group found by specified name. Return nothing if not found.</returns>
    ''' <remarks></remarks>
    Public Overrides Function getParamGroup(ByVal groupName As String) As ParamGroup
        getParamGroup = MyBase.getParamGroup(groupName)
        If getParamGroup IsNot Nothing Then
            Return getParamGroup
        End If
        For Each key As String In modelMap.Keys
            If getModel(key) IsNot Nothing Then
                getParamGroup = getModel(key).getParamGroup(groupName)
                If getParamGroup IsNot Nothing Then
                    Return getParamGroup
                End If
            End If
        Next
        Return getParamGroup
    End Function

#End Region

#Region "State Identification"

    ''' <summary>
    ''' Is the flow type selected.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isFlowTypeSelected() As Boolean
        ' Option 0 means none, so only positive options count as selected.
        Return CType(getParameter(NameList.FLOW_TYPE), OptionParameter).CurrentOption > 0
    End Function

    ''' <summary>
    ''' Is the corrosion selected.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isCorrosionSelected() As Boolean
        Return CType(getParameter(NameList.CORROSION_TYPE), OptionParameter).CurrentOption > 0
    End Function

    ''' <summary>
    ''' Is the simulation type selected.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function isSimulationSelected() As Boolean
        Return CType(getParameter(NameList.SIMU_TYPE), OptionParameter).CurrentOption > 0
    End Function
#End Region

#Region "Corrosion Case Notification"
    Private Sub notifyFlowTypeListeners()

        'updating the flow type listeners (views)
        If mModelListener IsNot Nothing Then
            ' Only listeners implementing the matching interface are called; other listeners are
            ' ignored.
            For Each listener As IListener In mModelListener
                If TypeOf (listener) Is FlowTypeChangeListener Then
                    CType(listener, FlowTypeChangeListener).onFlowTypeChanged()
                End If
            Next
        End If
    End Sub

    Private Sub notifyCorrosionTypeListeners()
        'updating the corrosion type listeners (views)
        If mModelListener IsNot Nothing Then
            For Each listener As IListener In mModelListener
                If TypeOf (listener) Is CorrosionTypeListener Then
                    CType(listener, CorrosionTypeListener).onCorrosionTypeChanged()
                End If
            Next
        End If
    End Sub

    Private Sub notifySimulationEngineListeners()
        'updating the simulation engine listeners (views)
        If mModelListener IsNot Nothing Then
            For Each listener As IListener In mModelListener
                If TypeOf (listener) Is SimulationEngineListener Then
                    CType(listener, SimulationEngineListener).onSimulationEngineChanged()
                End If
            Next
        End If
    End Sub

    Private Sub notifySimulationTypeListeners()
        'updating the simulation type listeners (views)
        If mModelListener IsNot Nothing Then
            For Each listener As IListener In mModelListener
                If TypeOf (listener) Is SimulationTypeListener Then
                    CType(listener, SimulationTypeListener).onSimulationTypeChanged()
                End If
            Next
        End If
    End Sub

#End Region

#Region "Resetting a Corrosion Case"
    ''' <remarks>Will be called by MulticorpController</remarks>
    Public Overrides Sub resetModel()
        If isCorrosionSelected() Then
            ' Each reset is guarded by its selection. Only the corrosion model is also checked for
            ' existence before reset.
            getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL).resetModel()
        End If
        If isFlowTypeSelected() Then
            getModel(NameList.MODEL_TYPE_FLOW_MODEL).resetModel()
        End If
        If isTLCSelected() Then
            getModel(NameList.MODEL_TYPE_CONDENSATION).resetModel()
        End If
        If isSimulationSelected() And getModel(NameList.MODEL_TYPE_CORROSION_MODEL) IsNot Nothing Then
            getModel(NameList.MODEL_TYPE_CORROSION_MODEL).resetModel()
        End If
    End Sub
#End Region

#Region "Check if corrosion case is ready to create a CorrosionResult"
    ''' <summary>
    ''' Are sub processes done?
    ''' </summary>
    ''' <returns>True: all selected sub processes are done. Ready to create a CorrosionResult.
    ''' False: some selected sub processes are not done. Not ready to create a CorrosionResult.</returns>
    ''' <remarks></remarks>
    Public Overrides Function areSubProcsDone() As Boolean
        'return true if all the selected procedures are all done.
        Return isCorrosionSelected() And isFlowTypeSelected() And isSimulationSelected()
    End Function
#End Region

#Region "Create Case for Condenstion"
    Public Shared Sub createCaseForCondensation()
        'Need to generate a new corrosion Case. Make multicorp controller create a new corrosion case and register it.
        DataController.initialize()
        DataController.setCorrosionCase(CorrosionCase.createInstance)
        DataController.getCorrosionCase.selectCorrosionType(CorrosionType.TLC)
    End Sub
#End Region

#Region "Used for MDI Form Title."
    Public Overrides Sub onModelStateChanged(ByVal sender As AbstractModel)
        ' Any sub-model state change rebuilds the language attribute.
        makeLanguageXMLAttribute()
    End Sub

    Public Overrides Sub identifyState()
        ' Listeners are notified only after the base class has updated the state.
        MyBase.identifyState()
        notifyStateListeners()
    End Sub
#End Region

#Region "Clone Behavior"
    Public Overrides Function Clone() As Object
        Return MyBase.Clone()
    End Function

    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        Dim copyCorrosionCase As New CorrosionCase

        'Clone and add all paramters from this CorrosionCase to the copyCorrosionCase
        For Each para As AbstractParameter In getAllParameters()
            ' Parameters are cloned with the copy as their parent, not this case.
            copyCorrosionCase.addParameter(para.Clone(copyCorrosionCase))
        Next

        'Add the current section and point being monitored
        copyCorrosionCase.mCurrentSection = mCurrentSection
        copyCorrosionCase.mCurrentPoint = mCurrentPoint

        'Copy as a string and set the language of the copyCorrosionCase
        copyCorrosionCase.language = New String(Me.language)

        'Clone all models contained in the currnet corrosion case
        For Each key As String In modelMap.Keys
            ' The corrosion result is not copied, so the clone starts without a result model.
            If Not key = NameList.MODEL_TYPE_CORROSION_RESULT Then
                copyCorrosionCase.setModel(key, getModel(key).Clone(copyCorrosionCase, True))
            End If
        Next

        'Clone the file manager with all information meaning the copy corrosion case will have 
        'a defined file structure location that has mostly different now after being copied
        If Not Me.fileManager Is Nothing Then
            copyCorrosionCase.fileManager = fileManager.clone()
        End If

        Return copyCorrosionCase
    End Function
#End Region

#Region "Plume FileManagerAPI Implementation"
    Public Overrides Function generateInputXMLDoc() As XDocument
        Return fileManager.generateInputFile()
    End Function

    Public Overrides Function getDescId() As String
        Return NameList.GENERAL_DESC
    End Function

    Public Overrides Function getOutputXMLPath() As String
        Return fileManager.getInputFilePath()
    End Function

    ''' <summary>
    ''' Save All information contained in the corrosion case 
    ''' </summary>
    ''' <param name="inTemp"></param>
    ''' <param name="saveAs"></param>
    ''' <param name="saveFloReport"></param>
    ''' <param name="newfileName"></param>
    ''' <remarks></remarks>
    Public Overrides Sub save(ByVal inTemp As Boolean, ByVal saveAs As Boolean, ByVal saveFloReport As Boolean, Optional ByVal newfileName As String = "")
        'Only Save if any file information has been modified
        If isModified() Then
            ' The temporary write uses newfileName when given; the default empty string is passed
            ' through unchanged.
            fileManager.saveXMLTemp(createContentForXMLFile(generateInputXMLDoc), newfileName)
            setModified(False)

            'Only save Flotools Report if the File has a CorrosionResults object
            If saveFloReport AndAlso getModel(NameList.MODEL_TYPE_CORROSION_RESULT) IsNot Nothing Then
                ' The report path comes from the registered case's file manager, not necessarily
                ' this case's.
                CType(getModel(NameList.MODEL_TYPE_CORROSION_RESULT), CorrosionResult).generateFlotoolsReport(DataController.getCorrosionCase.fileManager.getFlotoolsFile)
            End If

            Dim inputXML As XDocument = generateInputXMLDoc()
            Dim cNode As XElement = inputXML.Element(NameList.TAG_NAME_MULTICORP_INPUT)
            If cNode IsNot Nothing Then
                ' The configuration is created only if the regenerated input document has the root
                ' element. It is saved either way.
                DataController.createConfiguration(cNode)
            End If

            DataController.saveConfiguration(inputXML)

            If Not inTemp Then
                ' With saveAs, a permanent save always runs. The isSaved check then skips a second
                ' one if the first succeeded.
                If saveAs Then savePermanenetly()

                If Not isSaved Then
                    savePermanenetly()
                Else
                    Trace.WriteLine("The model " & ModelName & " has already been saved to file " & fileManager.CaseName _
                    , TraceEventType.Information.ToString)
                End If
            End If
        Else
            ' An unmodified case still saves permanently when inTemp is False; with inTemp nothing
            ' is written.
            If Not inTemp Then
                savePermanenetly()
            Else
                Trace.WriteLine("The model " & ModelName & " has already been saved to file " & fileManager.CaseName _
                    , TraceEventType.Information.ToString)
            End If
        End If
    End Sub

    Private Sub savePermanenetly()
        ' isSaved is set only when saveMCORP reports success, so a failed save is attempted again
        ' next time.
        If fileManager.saveMCORP() Then
            isSaved = True
            Trace.WriteLine("Saved " & ModelName & " successfully to file " & fileManager.CaseName, TraceEventType.Information.ToString)
        End If
    End Sub
#End Region

#Region "Excel Manager Method Interface - Write MULTICORP Case information to Excel"
    Public Overrides Function writeInExcel(ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer) As Integer()
        Dim nextPosition() As Integer = New Integer() {row, column}
        ' With row 1 and column 1, the title goes in (1,1), the date in (2,1)-(2,2) and the case
        ' ID in (3,1)-(3,2). Case data then starts at row 5.
        sheet.Cells(nextPosition(0), nextPosition(1)).value = "Multicorp Report"
        sheet.Cells(nextPosition(0), nextPosition(1)).Style = "Heading 2"
        nextPosition(0) += 1
        sheet.Cells(nextPosition(0), nextPosition(1)).value = "Date"
        sheet.Cells(nextPosition(0), nextPosition(1)).Style = "Heading 3"
        sheet.Cells(nextPosition(0), nextPosition(1) + 1).value = Date.Now.ToString
        nextPosition(0) += 1
        sheet.Cells(nextPosition(0), nextPosition(1)).value = "Case ID"
        sheet.Cells(nextPosition(0), nextPosition(1)).Style = "Heading 3"
        sheet.Cells(nextPosition(0), nextPosition(1) + 1).value = fileManager.CaseName

        nextPosition(0) += 2

        Dim startColumn As Short = nextPosition(1) ' Column where each model starts writing

        'Start Writing A Model Low Level Data
        'Write in the corrosion case.
        nextPosition = MyBase.writeInExcel(sheet, nextPosition(0), nextPosition(1))

        'Write in the chemistry model
        Dim subModel As AbstractModel = getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL)
        ' Hidden sub-models are skipped, such as the pipeline while it is hidden in flow mode.
        ' Each visible model starts one row below the previous model, back at startColumn.
        If subModel IsNot Nothing AndAlso subModel.IsVisible Then
            nextPosition(1) = startColumn ' Move backwards so the model is aligned wit the rest of the case
            nextPosition(0) += 1 'Move rows down
            nextPosition = subModel.writeInExcel(sheet, nextPosition(0), nextPosition(1))
        End If

        'Write in the condensation
        subModel = getModel(NameList.MODEL_TYPE_CONDENSATION)
        If subModel IsNot Nothing AndAlso subModel.IsVisible Then
            nextPosition(1) = startColumn
            nextPosition(0) += 1
            nextPosition = subModel.writeInExcel(sheet, nextPosition(0), nextPosition(1))
        End If

        'Write in the flowModel
        subModel = getModel(NameList.MODEL_TYPE_FLOW_MODEL)
        If subModel IsNot Nothing AndAlso subModel.IsVisible Then
            nextPosition(1) = startColumn
            nextPosition(0) += 1
            nextPosition = subModel.writeInExcel(sheet, nextPosition(0), nextPosition(1))
        End If

        'Write in the topography
        subModel = getModel(NameList.MODEL_TYPE_PIPELINE)
        If subModel IsNot Nothing AndAlso subModel.IsVisible Then
            nextPosition(1) = startColumn
            nextPosition(0) += 1
            nextPosition = subModel.writeInExcel(sheet, nextPosition(0), nextPosition(1))
        End If

        'Write in the Corrosion Model
        subModel = getModel(NameList.MODEL_TYPE_CORROSION_MODEL)
        If subModel IsNot Nothing AndAlso subModel.IsVisible Then
            nextPosition(1) = startColumn
            nextPosition(0) += 1
            nextPosition = subModel.writeInExcel(sheet, nextPosition(0), nextPosition(1))
        End If


        'Only write in a CorrosionResult if one exists and is visible, which may not be the case
        Dim corrResult As CorrosionResult = CorrosionResultManager.getInstance
        ' A result is exported only when it is both visible and holds data.
        If corrResult IsNot Nothing AndAlso (corrResult.IsVisible And corrResult.hasData) Then
            'The Core of a CorrosionResult data is stored in a separate sheet, simple called "Data"
            nextPosition = New Integer() {1, 1}

            ' Result data goes on a new sheet placed after the report sheet, starting at (1,1).
            ' The returned position then refers to that sheet, not the one passed in.
            Dim dataSheet As Worksheet = CType(DataController.getCorrosionCase.fileManager.ExcelBook.Worksheets.Add(After:=sheet), Worksheet)
            ' Excel rejects a duplicate sheet name, so a workbook that already holds a sheet with
            ' this name makes this assignment throw.
            dataSheet.Name = NameList.SIM_DATA_PREFIX
            nextPosition = corrResult.writeInExcel(dataSheet, nextPosition(0), nextPosition(1))

        End If

        Return nextPosition
    End Function
#End Region
End Class
End Namespace
