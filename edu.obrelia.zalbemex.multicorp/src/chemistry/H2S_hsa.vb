' Same pattern as above for HS splitting into H and S2, but with a forward rate of 1.
Imports System.Math
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources.NameList

Namespace chemistry
Public Class H2S_hsa
    Inherits Reaction

    Public Sub New(ByRef model As ChemistryModel)
        MyBase.New(model)
    End Sub

    Public Overrides Sub buildStoich()
        mSpecStoich.Add(WATER_SPEC_HS, -1)
        mSpecStoich.Add(WATER_SPEC_H, 1)
        mSpecStoich.Add(WATER_SPEC_S2, 1)
    End Sub

    Public Overrides Sub calculateReactionRates()
        Dim T As Double = getTemperature()
        fwRate = 1
        bwRate = fwRate / K_H2S_hsa(T)
    End Sub

    Function K_H2S_hsa(ByVal Temperature As Double) As Double
        ' At T = 25 the exponent is about -17.06, so bwRate is roughly 1e17 times fwRate.
        Return 10 ^ (-23.93 + 0.030446 * (Temperature + 273.15) - 2.4831 * 10 ^ -05 * (Temperature + 273.15) ^ 2)
    End Function

End Class
End Namespace
