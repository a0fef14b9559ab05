Namespace units
Public Class Percent
    Inherits UnitType
    Dim scaleFactor As Double

    Public Sub New(ByVal name As String, ByVal base As Unit, ByVal scale As Double)
        MyBase.New(name, base)
        scaleFactor = scale
    End Sub

    Public Overrides Function convertFrom(ByVal value As Double, ByRef fromUnit As Unit, ByRef toUnit As Unit, ByVal parameter As Double, Optional ByVal isIntervalValue As Boolean = False) As Double
        Dim result As Double
        ' parameter scales the value to the base unit. A parameter of 0 gives Infinity or NaN
        ' rather than an exception.
        Dim toBaseResult As Double = value / parameter
        If toUnit.Equals(Me.getBaseUnit) Then
            result = toBaseResult
        Else
            result = toUnit.convertFrom(toBaseResult, Me.getBaseUnit, isIntervalValue)
        End If
        Return result
    End Function

    Public Overrides Function convertTo(ByVal value As Double, ByRef fromUnit As Unit, ByRef toUnit As Unit, ByVal parameter As Double, Optional ByVal isIntervalValue As Boolean = False) As Double
        Dim percentValue As Double
        ' For example, scaleFactor 100 and parameter 5 turn 50 into 0.5 * 5 = 2.5.
        percentValue = value / scaleFactor
        Return percentValue * parameter
    End Function


End Class
End Namespace
