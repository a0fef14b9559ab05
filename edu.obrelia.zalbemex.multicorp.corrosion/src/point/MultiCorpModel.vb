Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.postprocessing
Imports System.IO
Imports System.Threading

Namespace point
''' <summary>
''' The single-point model of the MULTICORP engine. A run writes the case file into the case's
''' temporary folder, hands "temp folder,case name" to the engine through PointModel, then reads
''' the engine's output file (see SinglePointModelResult) into the case's corrosion result. A
''' multiplex run calls simulate directly, once per combination or line point.
''' </summary>
<Serializable()> Public Class MultiCorpModel
    Inherits PointModel

    ''' <summary>The result of the last run; the case's corrosion result when it has one.</summary>
    Private mResult As SinglePointModelResult

    Public Sub New()
        mModelName = NameList.MODEL_NAME_MULTICORP
        mDisplayName = NameList.MODEL_NAME_MULTICORP_DISP
    End Sub

    Public Overrides Function getDescId() As String
        Return NameList.DESC_MULTICORP_MODEL
    End Function

    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        Dim newModel As New MultiCorpModel()
        If parent Is Nothing Then
            newModel.setCorrosionCase(getCorrosionCase())
        Else
            newModel.setCorrosionCase(parent)
        End If
        Return newModel
    End Function

    ''' <summary>The engine reads the simulation duration from the case file.</summary>
    Public Overrides Sub writeCaseFile(ByRef caseFileStream As StreamWriter)
        writeParamsToCaseFile(caseFileStream, {NameList.SIMU_DURATION})
    End Sub

    ''' <summary>Writes the whole case (header, case, sub-models, this model) as the engine's input.</summary>
    Public Overrides Sub generateCaseFile(ByVal fileName As String)
        Dim writer As New StreamWriter(fileName)
        Try
            getCorrosionCase().writeCaseFile(writer)
        Finally
            writer.Close()
        End Try
    End Sub

    Public Overrides Sub startSimulation()
        Try
            notifySimuDataListenerToClear()
            clearData()
            If Not prepareSimulation() Then
                Return
            End If
            thdRunSimu = New Thread(AddressOf simulate)
            thdRunSimu.Start()
            Trace.WriteLine("Simulation is started.", TraceEventType.Start.ToString)
        Catch ex As Exception
            Trace.WriteLine("Error occurs when starting simulation because of " & ex.Message & vbCrLf & ex.Source, _
                              TraceEventType.Information.ToString)
            simulationfinished()
        End Try
    End Sub

    Public Overrides Sub simulate()
        MyBase.simulate()
        changeSimulationState(SIMULATION_STATE.RUNNING)
        Try
            collectDataForCorrSim()
            Dim fm As InputFileManager = getCorrosionCase().fileManager
            ' A case not yet saved has no name; its ID names the files, as in generateOutputFileName.
            Dim caseName As String = If(fm.CaseName IsNot Nothing, fm.CaseName, fm.CaseID)
            generateCaseFile(fm.mtempFolderPath & caseName & NameList.MULTICORP_CASE_FILE_EXT)
            ' getLatestOutputFile looks for the output file named here.
            fm.generateOutputFileName()
            Dim caseDirAndName As String = fm.mtempFolderPath & "," & caseName
            PointModel.setCaseDirAndName_F(caseDirAndName, caseDirAndName.Length)

            mResult = TryCast(getCorrosionCase().getModel(NameList.MODEL_TYPE_CORROSION_RESULT), SinglePointModelResult)
            If mResult Is Nothing Then mResult = New SinglePointModelResult()
            mResult.unloadData()
            Dim outputFile As String = fm.getLatestOutputFile()
            If outputFile IsNot Nothing Then
                mResult.OutputPath = outputFile
                mResult.doLoadData()
            End If
            If mResult.hasData() Then
                getParameter(NameList.CORROSION_RATE).setValue(getCorrosionRate(), True, True, False)
            Else
                Trace.WriteLine("The corrosion engine left no output in " & fm.mtempFolderPath, TraceEventType.Error.ToString)
            End If
        Catch ex As Exception
            Trace.WriteLine("Simulation failed: " & ex.Message, TraceEventType.Error.ToString)
        End Try
        simulationfinished()
    End Sub

    ''' <summary>The last corrosion rate the engine wrote; NaN (no rate) without output.</summary>
    Public Overrides Function getCorrosionRate() As Double
        If mResult Is Nothing OrElse Not mResult.hasData() Then Return Double.NaN
        Return mResult.getFinalCR()
    End Function

    Public Overrides Function wasSimulationSuccess() As Boolean
        Return mResult IsNot Nothing AndAlso mResult.hasData()
    End Function

End Class
End Namespace
