#Region "Imports"



#End Region

#Region "Class Velocity"

Namespace units
''' <remarks>Velocity Unit types </remarks>
Public Class Velocity
    Inherits UnitType

#Region "Constructor"
    Public Sub New(ByVal name As String, ByVal base As Unit)
        MyBase.New(name, base)
    End Sub

#End Region

#Region "conver()velocity()"
    ''' <summary>
    ''' Conversion calculations are made for velocity.
    ''' </summary>
    ''' <param name="value">Value to be converted. </param>
    ''' <param name="type">Type to be converted. </param>
    ''' <param name="parameter">Independent variable to be used for conversion</param>
    ''' <param name="isIntervalValue">Indicated if value is in non real measurements.</param>
    ''' <remarks>If this method is successfully completed a Double value is returned.
    ''' </remarks>    
    Public Overrides Function convertFrom(ByVal value As Double, ByVal type As UnitType, _
                        ByVal parameter As Double, Optional ByVal isIntervalValue As Boolean = False) As Double

        Dim result As Double


        ' Any type other than ROTATIONAL_VELOCITY yields NaN rather than an exception, so callers
        ' must check for NaN.
        If type.Equals(UnitType.ROTATIONAL_VELOCITY) Then
            ' For example, value 2 with parameter 30 gives 2 × 30 × π / 60 = π ≈ 3.14.
            result = value * parameter * Math.PI / 60
            Return result
        Else
            Return Double.NaN
        End If

    End Function
#End Region

End Class

#End Region

End Namespace
