' Pressure type whose cross-type conversion hands the work to the source unit's own type, so a
' source such as %Mol is converted by that type's convertTo with dependedParameter passed through.
Namespace units
Public Class Pressure
    Inherits UnitType
    ''' <summary>
    ''' unit in pa
    ''' </summary>
    Dim total_pressure As Double

    Public Sub New(ByVal name As String, ByVal base As Unit)
        MyBase.New(name, base)
    End Sub

    Public Overloads Overrides Function convertFrom(ByVal value As Double, ByRef fromUnit As Unit, ByRef toUnit As Unit, ByVal dependedParameter As Double, Optional ByVal isIntervalValue As Boolean = False) As Double
        Return fromUnit.getUnitType.convertTo(value, fromUnit, toUnit, dependedParameter, isIntervalValue)
    End Function
End Class
End Namespace
