Namespace units
Public Class Rotationalvelocity
    Inherits UnitType

    Public Sub New(ByVal name As String, ByVal base As Unit)
        MyBase.New(name, base)

    End Sub

    Public Overrides Function convertFrom(ByVal value As Double, ByVal type As UnitType, ByVal parameter As Double, Optional ByVal isIntervalValue As Boolean = False) As Double

        ' Linear velocity to revolutions: value * 60 / (π * parameter). For example, 1 with
        ' parameter 0.1 gives about 191. Other types give NaN.
        If type.Equals(UnitType.VELOCITY) Then
            Return (value * 60.0 / Math.PI / parameter)
        Else
            Return Double.NaN
        End If
    End Function
End Class
End Namespace
