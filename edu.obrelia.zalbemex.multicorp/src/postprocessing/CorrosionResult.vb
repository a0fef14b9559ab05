' Abstract base for a corrosion simulation result that is post-processed after a run. Subclasses
' load the output file, report the state of each post-processing step (load, parameter selection,
' display), and write a report. The base ties the result into the model framework. It is ready to
' run only after the corrosion model's simulation has finished, and it is complete only when all
' three steps report FINISHED. The displayed and data-selected flags are Shared, so every instance
' reads and writes one pair of values. The base also gives subclasses culture-aware number
' parsing, and notifies data-loaded and analysis-type listeners.
Imports System.Globalization
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.observer

Namespace postprocessing
<Serializable()> _
Public MustInherit Class CorrosionResult
    Inherits AbstractModel

    ''' <summary>
    ''' Shared across all results, so setting IsGraphDisplayed on one instance changes it for every
    ''' instance.
    ''' </summary>
    Protected Shared mIsDisplayed As Boolean = False
    Public Property IsGraphDisplayed() As Boolean
        Get
            Return CorrosionResult.mIsDisplayed
        End Get
        Set(ByVal value As Boolean)
            CorrosionResult.mIsDisplayed = value
        End Set
    End Property

    ''' <summary>
    ''' Also shared across all instances, like the displayed flag.
    ''' </summary>
    Protected Shared mIsDataSet As Boolean = False
    Public Property IsDataSelected() As Boolean
        Get
            Return CorrosionResult.mIsDataSet
        End Get
        Set(ByVal value As Boolean)
            CorrosionResult.mIsDataSet = value
        End Set
    End Property


    'Members
    Protected mHasData As Boolean = False
    Protected mCorrosionResultName As String
    ''' <summary>The reader of the output file being loaded.</summary>
    <NonSerialized()> Protected outputFileReader As System.IO.StreamReader
    <NonSerialized()> Protected progress As SimulationProgressListener
    ''' <summary>Output file the result was loaded from.</summary>
    Protected _outputPath As String
    ''' <summary>One LoopResult per time step, the species names and the layer positions of a point run.</summary>
    Protected dataOfLoops As ArrayList
    Protected speciesNames As String()
    Protected mLayer As Double()
    ''' <summary>The result rows of a steady-state run.</summary>
    Protected data As ArrayList
    ''' <summary>
    ''' Wraps the per-instance mHasData flag, unlike the two shared flags above.
    ''' </summary>
    Public Property IsDataLoaded() As Boolean
        Get
            Return Me.mHasData
        End Get
        Set(ByVal value As Boolean)
            Me.mHasData = value
        End Set
    End Property

    Public Enum ANALYSIS_TYPE
        Deterministic
        Dynamic
        History
        Profile
        STEADY_STATE
    End Enum
    Private currAnalysisType As ANALYSIS_TYPE
    Public Property CurrentAnalysisType() As ANALYSIS_TYPE
        Get
            Return Me.currAnalysisType
        End Get
        Set(ByVal value As ANALYSIS_TYPE)
            Me.currAnalysisType = value
        End Set
    End Property
    'Constructors
    Sub New()
        ' The parameterless form only sets the name and type; it does not register with a case or
        ' identify its state.
        mModelName = NameList.MODEL_NAME_CORROSION_RESULT
        mModelType = NameList.MODEL_TYPE_CORROSION_RESULT
    End Sub

    ''' <summary>
    ''' Registers itself in the given aggregate under the result model name, then derives its
    ''' initial state. A null aggregate skips the registration.
    ''' </summary>
    Sub New(ByRef cc As AggregateModel)
        MyBase.New(cc, NameList.MODEL_NAME_CORROSION_RESULT)

        If (cc IsNot Nothing) Then
            cc.setModel(NameList.MODEL_NAME_CORROSION_RESULT, Me)
        End If
        mModelType = NameList.MODEL_TYPE_CORROSION_RESULT
        Me.identifyState()
    End Sub

    ''' <summary>Reads the result data from an output file.</summary>
    Public MustOverride Sub doLoadData(ByVal newPath As String)

    ''' <summary>Markers of the post-processing steps: data loaded, parameters selected, graph shown.</summary>
    Public MustOverride Function getLoadState() As AbstractModel.ModelState
    Public MustOverride Function getParameterSelectionState() As AbstractModel.ModelState
    Public MustOverride Function getDisplayState() As AbstractModel.ModelState

    ''' <summary>Writes the result as a flow-tools report file at path.</summary>
    Public MustOverride Sub generateFlotoolsReport(ByVal path As String)

    ''' <summary>
    ''' The body is empty, so this returns False unless a subclass overrides it.
    ''' </summary>
    Public Overridable Function hasData() As Boolean

    End Function

    ''' <summary>
    ''' The result counts as ready only when a corrosion model exists and its simulation state is
    ''' Finished. A missing model gives False instead of an error.
    ''' </summary>
    Public Overrides Function arePreprocsDone() As Boolean
        ' Don't make the soilcorrosion autoupdate when 
        ' section statistics change. Corrosion always need to be user
        ' initialized.
        Dim model As CorrosionModel = DirectCast(mCorrosionCase.getModel(NameList.MODEL_TYPE_CORROSION_MODEL), CorrosionModel)
        If model Is Nothing OrElse model.SimulationState <> CorrosionModel.SIMULATION_STATE.Finished Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' All three post-processing states must be FINISHED; the checks run in order load, selection,
    ''' display and stop at the first one that is not finished.
    ''' </summary>
    Public Overrides Function areSubProcsDone() As Boolean
        If getLoadState <> ModelState.FINISHED Then
            Return False
        End If

        If getParameterSelectionState <> ModelState.FINISHED Then
            Return False
        End If
        If getDisplayState <> ModelState.FINISHED Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Listens only to the corrosion model, the same model that arePreprocsDone checks.
    ''' </summary>
    Public Overrides Sub listenToPrerequisiteModels()
        MyBase.listenToModel(mCorrosionCase.getModel(NameList.MODEL_TYPE_CORROSION_MODEL))
    End Sub

    ''' <summary>
    ''' Shared, so it clears the result held by CorrosionResultManager rather than any one instance.
    ''' </summary>
    Public Shared Sub clear()
        CorrosionResultManager.setCorrosionResult(Nothing)
    End Sub

    Public Sub loadCurrentData()
    End Sub

    Public Sub loadSelectData(ByVal filePath As String)
        doLoadData(filePath)
    End Sub

    Public Overrides Function getModelType() As String
        Return Me.ModelType
    End Function

#Region "INPUT"
    Protected Function parseDoublesFromString(ByVal str As String) As Double()
        parseDoublesFromString = parseDoublesFromString(str, CultureInfo.CurrentCulture)
    End Function
    ''' <summary>
    ''' Fields are split on the culture's list separator and parsed with the same culture's number
    ''' format. For example, with a list separator of ";" and "," as the decimal mark, "1,5;2" gives
    ''' {1.5, 2}. A null string returns Nothing. An empty string yields one field, which fails to
    ''' parse.
    ''' </summary>
    Protected Function parseDoublesFromString(ByVal str As String, ByRef culture As CultureInfo) As Double()
        If str Is Nothing Then Return Nothing
        Dim strings() As String = str.Split(culture.TextInfo.ListSeparator)
        Dim temp(strings.Length - 1) As Double
        For i As Integer = 0 To strings.Length - 1
            Try
                temp(i) = Double.Parse(strings(i), culture.NumberFormat)
            Catch e As Exception
                Trace.WriteLine("ERROR: String " & strings(i) & " can not be parsed into double." & ControlChars.NewLine & _
                                        "It is part of " & str, TraceEventType.Error.ToString)
                temp(i) = Double.NaN
                ' The parse error is traced and then rethrown, so the whole line fails, and the
                ' NaN placeholder is never returned.
                Throw e
            End Try
        Next
        parseDoublesFromString = temp
    End Function
#End Region

    Public Overrides Sub addSection()
    End Sub
    Public Overrides Sub addSection(ByVal modelName As String, Optional ByVal displayName As String = Nothing)
    End Sub

    ''' <summary>
    ''' A request for Dynamic leaves the current analysis type unchanged, yet listeners are still
    ''' notified in every case.
    ''' </summary>
    Public Sub selectAnalysisType(ByVal analysisType As edu.obrelia.zalbemex.multicorp.postprocessing.CorrosionResult.ANALYSIS_TYPE)
        If Not analysisType = CorrosionResult.ANALYSIS_TYPE.Dynamic Then
            CurrentAnalysisType = analysisType
        End If

        Me.notifyAnalysisTypeListener()
    End Sub


#Region "listener/observer"
    ''' <summary>
    ''' Calls onOutputDataLoaded only on listeners that implement OutputResultListener. A missing
    ''' listener list is ignored.
    ''' </summary>
    Public Sub notifyDataListener()
        If mModelListener IsNot Nothing Then
            For Each item As edu.obrelia.zalbemex.modeling.observer.IListener In mModelListener
                If (TypeOf item Is OutputResultListener) Then
                    DirectCast(item, OutputResultListener).onOutputDataLoaded()
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Calls onAnalysisTypeChanged only on listeners that implement AnalysisTypeListener.
    ''' selectAnalysisType invokes this.
    ''' </summary>
    Public Sub notifyAnalysisTypeListener()
        If mModelListener IsNot Nothing Then
            For Each item As edu.obrelia.zalbemex.modeling.observer.IListener In mModelListener
                If (TypeOf item Is AnalysisTypeListener) Then
                    DirectCast(item, AnalysisTypeListener).onAnalysisTypeChanged()
                End If
            Next
        End If
    End Sub
#End Region

End Class 'CorrosionResult
End Namespace
