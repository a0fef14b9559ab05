' Converts between ppm by volume and a pressure, using the total pressure as parameter; the type
' argument is not read.
Namespace units
Public Class PPMVUnit
    Inherits UnitType

    Public Sub New(ByVal name As String, ByVal base As Unit)
        MyBase.New(name, base)
    End Sub


    'the paramter should be total pressure in pa
    Public Overrides Function convertFrom(ByVal value As Double, ByVal type As UnitType, ByVal parameter As Double, Optional ByVal isIntervalValue As Boolean = False) As Double
        ' Partial over total times a million: 50 against 100000 gives 500; a parameter of 0 gives
        ' Infinity or NaN.
        Return value * 10 ^ 6 / parameter
    End Function

    Public Overrides Function convertTo(ByVal value As Double, ByVal type As UnitType, ByVal parameter As Double, Optional ByVal isIntervalValue As Boolean = False) As Double
        Return value * parameter / 10 ^ 6
    End Function
End Class
End Namespace
