''' <summary>
''' Stand-in for the native corrosion engine: the compiled simulator that the point models hand the
''' case folder and top-of-line data to (PointModel.setCaseDirAndName_F, setTLCData_F) and that reports
''' the simulation cut-off time (PointModel.SimCutOffTime). No registry serves that engine. This
''' stand-in runs no simulation; it keeps what it is handed so the callers have somewhere to go and a
''' reader can see what was passed.
''' </summary>
Public NotInheritable Class CorrosionEngine

    Private Sub New()
    End Sub

    ''' <summary>Last top-of-line data handed over: condensation rate, regime index, maximum droplet.</summary>
    Public Shared Property CondensationRate As Double
    Public Shared Property CondensationRegime As Integer
    Public Shared Property MaxDroplet As Double

    ''' <summary>Last "temp folder,case name" handed over.</summary>
    Public Shared Property CaseDirAndName As String = ""

    ''' <summary>Time up to which the engine's output records are dropped; none are dropped by default.</summary>
    Public Shared Property SimCutOffTime As Double = 0.0

    Public Shared Sub setTLCData(ByRef condensationRate As Double, ByRef regime As Integer, ByRef maxDroplet As Double)
        CorrosionEngine.CondensationRate = condensationRate
        CondensationRegime = regime
        CorrosionEngine.MaxDroplet = maxDroplet
    End Sub

    ''' <summary>The string comes with its length, as a native call takes it.</summary>
    Public Shared Sub setCaseDirAndName(ByVal dirAndName As String, ByVal length As Integer)
        CaseDirAndName = dirAndName.Substring(0, Math.Min(length, dirAndName.Length))
    End Sub

End Class
