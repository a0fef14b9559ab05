Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources.NameList

Namespace chemistry
''' <summary>Water dissociation, H2O = H+ + OH-.</summary>
Public Class H2ODecomposition
    Inherits Reaction

    Public Sub New(ByRef model As ChemistryModel)
        MyBase.New(model)
    End Sub

    Public Overrides Sub buildStoich()
        mSpecStoich.Add(WATER_SPEC_H2O, -1)
        mSpecStoich.Add(WATER_SPEC_H, 1)
        mSpecStoich.Add(WATER_SPEC_OH, 1)
    End Sub

    Public Overrides Sub calculateReactionRates()
        ' H+ and OH- recombine at the diffusion limit, 1.4e11 L/(mol s); the forward rate follows
        ' from the ion product of water, so fwRate/bwRate equals Kw.
        bwRate = 140000000000.0
        fwRate = bwRate * mModel.getK_water()
    End Sub
End Class
End Namespace
