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
        ' The source value in its type's base unit (bar for pressures) over parameter gives the
        ' base fraction. A parameter of 0 gives Infinity or NaN rather than an exception.
        Dim toBaseResult As Double = fromUnit.getUnitType.getBaseUnit.convertFrom(value, fromUnit) / parameter
        If toUnit.Equals(Me.getBaseUnit) Then
            result = toBaseResult
        Else
            result = toUnit.convertFrom(toBaseResult, Me.getBaseUnit, isIntervalValue)
        End If
        Return result
    End Function

    Public Overrides Function convertTo(ByVal value As Double, ByRef fromUnit As Unit, ByRef toUnit As Unit, ByVal parameter As Double, Optional ByVal isIntervalValue As Boolean = False) As Double
        Dim percentValue As Double
        ' The source as a fraction times parameter, in toUnit. For example, 50 %Mol and parameter
        ' 5 bar give 0.5 * 5 = 2.5 bar.
        percentValue = Me.getBaseUnit.convertFrom(value, fromUnit)
        Return toUnit.convertFrom(percentValue * parameter, toUnit.getUnitType.getBaseUnit)
    End Function


End Class
End Namespace
