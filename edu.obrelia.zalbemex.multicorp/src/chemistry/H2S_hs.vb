' Defines H2S splitting into H and HS, with a fixed forward rate and a backward rate set so that
' their ratio equals a temperature-dependent constant.
Imports System.Math
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources.NameList

Namespace chemistry
Public Class H2S_hs
    Inherits Reaction

    Public Sub New(ByRef model As ChemistryModel)
        MyBase.New(model)
    End Sub

    Public Overrides Sub buildStoich()
        mSpecStoich.Add(WATER_SPEC_H2S, -1)
        mSpecStoich.Add(WATER_SPEC_H, 1)
        mSpecStoich.Add(WATER_SPEC_HS, 1)
    End Sub

    Public Overrides Sub calculateReactionRates()
        Dim T As Double = getTemperature()
        fwRate = 10000
        ' fwRate/bwRate equals K_H2S_hs(T); at T = 25 the exponent comes to about -7.03.
        bwRate = fwRate / K_H2S_hs(T)

    End Sub

    Function K_H2S_hs(ByVal Temperature As Double) As Double
        Return 10 ^ (-15.345 + 0.045676 * (Temperature + 273.15) - 5.9666 * 10 ^ -05 * (Temperature + 273.15) ^ 2)
    End Function
End Class
End Namespace
