Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports System.Globalization
Imports System.IO

Namespace multiplex
''' <summary>
''' The parametric (batch) run: one point run for each combination of the values of the varying
''' parameters. The output file holds a header "name{v1/v2/...}" per varied parameter and one row
''' per run, the combination then its corrosion rate, as MultiplexModelResult reads it. The case
''' keeps its own values once the runs are over.
''' </summary>
<Serializable()> Public Class BatchModel
    Inherits MultiPlexModel

    Private mCombinations As List(Of ACombination)
    Private mNextCombination As Integer
    Private mCurrentCombination As ACombination
    ''' <summary>Values (base units) of the case parameters the runs vary, restored afterwards.</summary>
    Private mBaseValues As Dictionary(Of Parameter, Double)

    Public Sub New()
        MyBase.New()
        mModelName = NameList.MODEL_NAME_BATCH_MODEL
        mDisplayName = NameList.DISPLAY_NAME_BATCH_MODEL
    End Sub

    Public Overrides Function getDescId() As String
        Return NameList.SIMULATION_PARAMETRIC_MODEL_DESC
    End Function

    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        Dim newMod As New BatchModel()
        newMod.setCorrosionCase(getCorrosionCase())
        Return newMod
    End Function

    Public Overrides Function useSelectParamButton() As Boolean
        Return True
    End Function

    ''' <summary>The groups of range parameters ("Composition(V)", ...) the user picks from.</summary>
    Public Overrides Sub collectDoubleParameters()
        mDoubleParamGroupList.Clear()
        For Each G As ParamGroup In getParamGroups()
            Dim params As ArrayList = G.getAllParameters()
            If params.Count > 0 AndAlso params.ToArray().All(Function(p) TypeOf p Is LinearRangeParameter) Then
                mDoubleParamGroupList.Add(G)
            End If
        Next
    End Sub

    Protected Overrides Sub createHeaderForOutputFile(ByVal fs As StreamWriter)
        Dim ci As CultureInfo = CultureInfo.CurrentCulture
        fs.WriteLine("#Culture")
        fs.WriteLine(ci.Name)
        fs.WriteLine("#")
        Dim header As New List(Of String)
        For Each P As VaryingParameter In mVaryingParams
            header.Add(P.BaseParam.ParamName & "{" & String.Join("/", P.getValues().Select(Function(v) v.ToString(ci))) & "}")
        Next
        header.Add(NameList.CORROSION_RATE)
        fs.WriteLine(String.Join(ci.TextInfo.ListSeparator, header))
    End Sub

    Public Overrides Function prepareSimulation() As Boolean
        mCombinations = genCombinations(genValuesMatrix())
        mNextCombination = 0
        mBaseValues = New Dictionary(Of Parameter, Double)
        For Each P As VaryingParameter In mVaryingParams
            mBaseValues(P.BaseParam) = P.BaseParam.getDoubleValue()
        Next
        getParameter(NameList.SIMU_COUNT_TOTAL).setValue(mCombinations.Count, True, True, False)
        getParameter(NameList.SIMU_COUNT_CURRENT).setValue(0, True, True, False)
        Return mCombinations.Count > 0
    End Function

    Protected Overrides Function hasNextSimulation() As Boolean
        Return mCombinations IsNot Nothing AndAlso mNextCombination < mCombinations.Count
    End Function

    ''' <summary>
    ''' Sets the case parameters to the next combination (range values are in the parameters'
    ''' display units) and makes the point model that runs it.
    ''' </summary>
    Protected Overrides Function scheduleNextSimulation() As PointModel
        mCurrentCombination = mCombinations(mNextCombination)
        mNextCombination += 1
        For Each P As VaryingParameter In mVaryingParams
            P.BaseParam.setValue(mCurrentCombination.getValue(P), P.BaseParam.getCurrentUnit(), False, True)
        Next
        Dim cc As AbstractCase = getCorrosionCase()
        Dim pm As PointModel = makeNewPointModel(cc)
        ' The batch model stays the case's corrosion model: setModel keeps the first one.
        pm.setCorrosionCase(cc)
        Return pm
    End Function

    Protected Overrides Sub saveCurrentSimuResult(ByVal fs As StreamWriter, ByVal rate As Double)
        Dim ci As CultureInfo = CultureInfo.CurrentCulture
        Dim row As New List(Of String)
        For Each P As VaryingParameter In mVaryingParams
            row.Add(mCurrentCombination.getValue(P).ToString(ci))
        Next
        row.Add(rate.ToString(ci))
        fs.WriteLine(String.Join(ci.TextInfo.ListSeparator, row))
        getParameter(NameList.SIMU_COUNT_CURRENT).setValue(mNextCombination, True, True, False)
    End Sub

    Public Overrides Sub simulate()
        MyBase.simulate()
        changeSimulationState(SIMULATION_STATE.RUNNING)
        Try
            ' A stop (state NOT_READY) closes the output file and ends the runs.
            While hasNextSimulation() AndAlso mSimuState <> SIMULATION_STATE.NOT_READY
                mCurSinglePModel = scheduleNextSimulation()
                mCurSinglePModel.simulate()
                saveCurrentSimuResult(outputWriter, mCurSinglePModel.getCorrosionRate())
            End While
        Catch ex As Exception
            Trace.WriteLine("Parametric run failed: " & ex.Message, TraceEventType.Error.ToString)
        Finally
            For Each kv As KeyValuePair(Of Parameter, Double) In mBaseValues
                kv.Key.setValue(kv.Value, False, False)
            Next
            outputWriter.Close()
        End Try
        simulationfinished()
    End Sub

End Class
End Namespace
