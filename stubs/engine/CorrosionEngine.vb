''' <summary>
''' Stand-in for the native corrosion engine: the compiled simulator that the point models hand the
''' case folder and top-of-line data to (PointModel.setCaseDirAndName_F, setTLCData_F) and that reports
''' the simulation cut-off time (PointModel.SimCutOffTime). No registry serves that engine. This
''' stand-in runs no simulation; it takes what it is handed so the callers have somewhere to go.
''' </summary>
Public NotInheritable Class CorrosionEngine

    Private Sub New()
    End Sub

    ''' <summary>Time up to which the engine's output records are dropped; none are dropped by default.</summary>
    Public Shared Property SimCutOffTime As Double = 0.0

    ''' <summary>Top-of-line data: condensation rate, regime index, maximum droplet.</summary>
    Public Shared Sub setTLCData(ByRef condensationRate As Double, ByRef regime As Integer, ByRef maxDroplet As Double)
    End Sub

    ''' <summary>"temp folder,case name", with its length, as a native call takes it.</summary>
    Public Shared Sub setCaseDirAndName(ByVal dirAndName As String, ByVal length As Integer)
    End Sub

End Class
