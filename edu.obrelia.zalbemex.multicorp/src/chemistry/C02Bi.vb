Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources.NameList

Namespace chemistry
''' <summary>Dissociation of bicarbonate, HCO3- = H+ + CO3--.</summary>
Public Class C02Bi
    Inherits Reaction

    Public Sub New(ByRef model As ChemistryModel)
        MyBase.New(model)
    End Sub

    Public Overrides Sub buildStoich()
        mSpecStoich.Add(WATER_SPEC_HCO3, -1)
        mSpecStoich.Add(WATER_SPEC_H, 1)
        mSpecStoich.Add(WATER_SPEC_CO3, 1)
    End Sub

    Public Overrides Sub calculateReactionRates()
        ' A proton transfer as fast as 1e9 1/s; the backward rate keeps fwRate/bwRate equal to the
        ' dissociation constant.
        fwRate = 1000000000.0
        bwRate = fwRate / mModel.getK_CO2_bi()
    End Sub
End Class
End Namespace
