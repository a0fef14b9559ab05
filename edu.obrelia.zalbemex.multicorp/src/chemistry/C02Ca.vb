Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources.NameList

Namespace chemistry
''' <summary>First dissociation of carbonic acid, H2CO3 = H+ + HCO3-.</summary>
Public Class C02Ca
    Inherits Reaction

    Public Sub New(ByRef model As ChemistryModel)
        MyBase.New(model)
    End Sub

    Public Overrides Sub buildStoich()
        mSpecStoich.Add(WATER_SPEC_H2CO3, -1)
        mSpecStoich.Add(WATER_SPEC_H, 1)
        mSpecStoich.Add(WATER_SPEC_HCO3, 1)
    End Sub

    Public Overrides Sub calculateReactionRates()
        Dim T As Double = getTemperature()
        ' Forward rate in 1/s with T in Celsius; the backward rate keeps fwRate/bwRate equal to
        ' the dissociation constant.
        fwRate = 10 ^ (5.71 + 0.0526 * T - 0.000294 * T ^ 2 + 0.000000791 * T ^ 3)
        bwRate = fwRate / mModel.getK_CO2_ca()
    End Sub
End Class
End Namespace
