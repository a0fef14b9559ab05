Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.multicorp.basemodel

''' <summary>
''' The program's plain view of a corrosion simulation: registered with the corrosion model, it
''' writes the progress, the data updates (the current corrosion rate) and the state changes to the
''' console, and lets the caller wait until the model reports the simulation done.
''' </summary>
Public Class ConsoleSimulationView
    Implements SimulationProgressListener, SimulationDataListener, SimulationStateListener, SimulationDoneListener

    Private ReadOnly mModel As CorrosionModel
    Private ReadOnly mDone As New Threading.ManualResetEvent(False)
    Private mLastStep As Integer = -1

    Public Sub New(ByVal model As CorrosionModel)
        mModel = model
        model.registerListener(Me)
    End Sub

    ''' <summary>Waits until the model reports the simulation done; False when it did not in time.</summary>
    Public Function waitForFinish(ByVal timeout As TimeSpan) As Boolean
        Return mDone.WaitOne(timeout)
    End Function

    Public Sub updateOnProgressChange(ByVal value As Double, ByVal max As Double) Implements SimulationProgressListener.updateOnProgressChange
        Dim stepDone As Integer = CInt(Math.Floor(value / max * 10))
        If stepDone <> mLastStep Then
            mLastStep = stepDone
            Console.WriteLine("Simulating: " & (stepDone * 10).ToString() & "%")
        End If
    End Sub

    Public Sub clearData() Implements SimulationDataListener.clearData
        mLastStep = -1
    End Sub

    ''' <summary>The corrosion rate, and for a transient run the simulated time it was reached at.</summary>
    Public Sub onRetriveDataFromCorrSim() Implements SimulationDataListener.onRetriveDataFromCorrSim
        Dim line As String = describe(NameList.CORROSION_RATE)
        If mModel.getParameter(NameList.SIMU_TIME) IsNot Nothing Then line &= " at " & describe(NameList.SIMU_TIME)
        Console.WriteLine(line)
    End Sub

    Public Sub onSimulationStateChange() Implements SimulationStateListener.onSimulationStateChange
        Console.WriteLine("Simulation state: " & CType(CInt(mModel.SimulationState), CorrosionModel.SIMULATION_STATE).ToString())
    End Sub

    Public Sub onSimulationFinished() Implements SimulationDoneListener.onSimulationFinished
        mDone.Set()
    End Sub

    ''' <summary>"name: value unit" of a model parameter in its display unit.</summary>
    Private Function describe(ByVal name As String) As String
        Dim p As Parameter = TryCast(mModel.getParameter(name), Parameter)
        If p Is Nothing Then Return name & ": -"
        Return name & ": " & p.getViewValue(p.getCurrentUnit()) & " " & p.getCurrentUnitName()
    End Function
End Class
