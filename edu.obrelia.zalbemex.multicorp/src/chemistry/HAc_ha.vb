' Defines HAC splitting into H and AC, with a fixed forward rate and a backward rate derived from
' K_HAc_ha.
Imports System.Math
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources.NameList

Namespace chemistry
Public Class HAC_ha
    Inherits Reaction

    Public Sub New(ByRef model As ChemistryModel)
        MyBase.New(model)
    End Sub

    Public Overrides Sub buildStoich()
        mSpecStoich.Add(WATER_SPEC_HAC, -1)
        mSpecStoich.Add(WATER_SPEC_H, 1)
        mSpecStoich.Add(WATER_SPEC_AC, 1)
    End Sub

    Public Overrides Sub calculateReactionRates()
        Dim T As Double = getTemperature()
        fwRate = 320000
        bwRate = fwRate / K_HAc_ha(T)
    End Sub

    ''' <summary>
    ''' Shared, so it can be called without an instance; it expects Celsius, and at T = 25 the
    ''' exponent comes to about -4.75.
    ''' </summary>
    Public Shared Function K_HAc_ha(ByVal Temperature As Double) As Double
        Return 10 ^ (-6.66104 + 0.0134916 * (Temperature + 273.15) - 2.37856 * 10 ^ -05 * (Temperature + 273.15) ^ 2)
    End Function

End Class
End Namespace
