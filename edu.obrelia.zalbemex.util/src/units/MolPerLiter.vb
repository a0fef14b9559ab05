' A concentration unit whose conversions to and from the type's base unit scale by 1000 times the
' shared molecular_weight; other concentration units are reached through that base unit.
Namespace units
Public Class MolPerLiter
    Inherits Unit
    ''' <summary>
    ''' g/mol
    ''' </summary>
    Public Shared molecular_weight As Double = 1.0
    Public Sub New(ByVal name As String, ByVal type As UnitType)
        MyBase.New(name, type)
    End Sub

    Public Overloads Overrides Function convertFrom(ByVal value As Double, ByRef unit As Unit, Optional ByVal isIntervalValue As Boolean = False) As Double
        Dim result As Double
        If Me.myUnitType.Equals(unit.myUnitType) Then
            If unit.Equals(mType.getBaseUnit) Then
                ' molecular_weight is Shared, so one value serves every MolPerLiter; with 58.44, a
                ' base value of 5844 gives 5844 / 58440 = 0.1.
                result = value / (1000.0 * molecular_weight) ' g/L * mol/g
            Else
                result = Me.convertFrom(mType.getBaseUnit().convertFrom(value, unit), mType.getBaseUnit())
            End If
        Else
            result = Double.NaN
        End If
        Return result
    End Function

    Public Overloads Function convertTo(ByVal value As Double, ByVal unit As Unit, Optional ByVal isIntervalValue As Boolean = False) As Double
        Dim result As Double
        If unit.Equals(mType.getBaseUnit) Then
            ' Inverse of the branch above: 0.1 times 58440 gives 5844 again.
            result = value * (1000.0 * molecular_weight)
        Else
            result = unit.convertFrom(Me.convertTo(value, Me.myUnitType.getBaseUnit()), mType.getBaseUnit())
        End If
        Return result
    End Function
End Class
End Namespace
