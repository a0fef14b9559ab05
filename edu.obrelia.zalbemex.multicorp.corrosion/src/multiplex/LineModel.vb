Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports System.Globalization
Imports System.IO

Namespace multiplex
''' <summary>
''' The run along the pipeline: one point run per point of each section. A section of N steps has
''' points 0 to N; the sections after the first start at point 1, their point 0 being the end of
''' the section before, so the line has PipeLine.getTotalPointCount points. Each row of the output
''' file holds the section, point, length along the line, corrosion rate, pH, temperature,
''' pressure and flow pattern, as LineModelResult reads it.
''' </summary>
<Serializable()> Public Class LineModel
    Inherits MultiPlexModel

    Private mPipeLine As PipeLine
    Private mSection As PipeSection
    ''' <summary>Section and point of the run in progress, for its output row.</summary>
    Private mRunSection As PipeSection
    Private mRunPoint As Integer
    Private mRunCount As Integer

    ''' <summary>The columns of a row, in the order LineModelResult reads them.</summary>
    Private Shared ReadOnly COLUMNS As String() = {NameList.SECTION_NAME, NameList.SECTION_POINT, NameList.SECTION_LENGTH,
        NameList.CORROSION_RATE, NameList.PH, NameList.TEMPERATURE, NameList.TOTAL_PRESSURE, NameList.FLOW_PATTERN}

    Public Sub New()
        MyBase.New()
        mModelName = NameList.MODEL_NAME_LINE_MODEL
        mDisplayName = NameList.MODEL_NAME_LINE_MODEL_DISP
    End Sub

    Public Overrides Function getDescId() As String
        Return NameList.DESC_LINE_MODEL
    End Function

    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        Dim newMod As New LineModel()
        newMod.setCorrosionCase(getCorrosionCase())
        Return newMod
    End Function

    Protected Overrides Sub createHeaderForOutputFile(ByVal fs As StreamWriter)
        Dim ci As CultureInfo = CultureInfo.CurrentCulture
        fs.WriteLine("#Culture")
        fs.WriteLine(ci.Name)
        fs.WriteLine("#")
        fs.WriteLine(String.Join(ci.TextInfo.ListSeparator, COLUMNS))
    End Sub

    Public Overrides Function prepareSimulation() As Boolean
        mPipeLine = CType(getCorrosionCase().getModel(NameList.MODEL_TYPE_PIPELINE), PipeLine)
        mSection = Nothing
        mRunCount = 0
        If mPipeLine Is Nothing OrElse mPipeLine.getAllSections().Count = 0 Then Return False
        mPipeLine.resetPipeLine()
        mSection = mPipeLine.getSection(0)
        getParameter(NameList.SIMU_COUNT_TOTAL).setValue(mPipeLine.getTotalPointCount(), True, True, False)
        getParameter(NameList.SIMU_COUNT_CURRENT).setValue(0, True, True, False)
        Return True
    End Function

    Protected Overrides Function hasNextSimulation() As Boolean
        If mSection Is Nothing Then Return False
        Return Not (mSection.isSimulated() AndAlso mPipeLine.isLastSection(mSection))
    End Function

    ''' <summary>
    ''' Moves the case to the next point of the line, works out the flow there and makes the point
    ''' model that runs it.
    ''' </summary>
    Protected Overrides Function scheduleNextSimulation() As PointModel
        If mSection.isSimulated() Then
            mSection = mPipeLine.getNextSection(mSection)
            mSection.currentPoint = 1
        End If
        mRunSection = mSection
        mRunPoint = CInt(mSection.currentPoint)
        Dim cc As AbstractCase = getCorrosionCase()
        cc.setCurrentSection(mSection)
        cc.setCurrentPoint(mRunPoint)
        cc.getModel(NameList.MODEL_TYPE_FLOW_MODEL).calculating()
        mSection.moveToNext()
        Dim pm As PointModel = makeNewPointModel(cc)
        ' The line model stays the case's corrosion model: setModel keeps the first one.
        pm.setCorrosionCase(cc)
        Return pm
    End Function

    Protected Overrides Sub saveCurrentSimuResult(ByVal fs As StreamWriter, ByVal rate As Double)
        Dim ci As CultureInfo = CultureInfo.CurrentCulture
        Dim cc As AbstractModel = getCorrosionCase()
        ' Length along the line: the sections before this one, then the steps into it.
        Dim length As Double = mRunPoint * mRunSection.getStepLength()
        For i As Integer = 0 To mPipeLine.getAllSections().Count - 1
            If mPipeLine.getSection(i) Is mRunSection Then Exit For
            length += mPipeLine.getSection(i).getLength()
        Next
        ' Only the multiphase flow models have a flow pattern.
        Dim pattern As AbstractParameter = cc.getParameter(NameList.FLOW_PATTERN)
        Dim row As String() = {mRunSection.DisplayName, mRunPoint.ToString(ci), length.ToString(ci), rate.ToString(ci),
            cc.getParameter(NameList.PH).getDoubleValue().ToString(ci),
            cc.getParameter(NameList.TEMPERATURE).getDoubleValue().ToString(ci),
            cc.getParameter(NameList.TOTAL_PRESSURE).getDoubleValue().ToString(ci),
            If(pattern Is Nothing, "", pattern.getStringValue())}
        fs.WriteLine(String.Join(ci.TextInfo.ListSeparator, row))
        mRunCount += 1
        getParameter(NameList.SIMU_COUNT_CURRENT).setValue(mRunCount, True, True, False)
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
            Trace.WriteLine("Line run failed: " & ex.Message, TraceEventType.Error.ToString)
        Finally
            outputWriter.Close()
        End Try
        simulationfinished()
    End Sub

End Class
End Namespace
