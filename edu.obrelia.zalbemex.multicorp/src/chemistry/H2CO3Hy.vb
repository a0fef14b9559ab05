' Defines the hydration of CO2 and H2O into H2CO3: its stoichiometry and temperature-dependent
' rates.
Imports System.Math
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources.NameList

Namespace chemistry
Public Class H2CO3Hy
    Inherits Reaction

    Public Sub New(ByRef model As ChemistryModel)
        MyBase.New(model)
    End Sub

    Public Overrides Sub buildStoich()
        ' Negative coefficients mark consumed species, and positive ones mark produced species.
        mSpecStoich.Add(WATER_SPEC_CO2, -1)
        mSpecStoich.Add(WATER_SPEC_H2O, -1)
        mSpecStoich.Add(WATER_SPEC_H2CO3, 1)
    End Sub


    Public Overrides Sub calculateReactionRates()
        Dim temp As Double = getTemperature()
        ' The temperature is taken as Celsius and shifted to kelvin; multiplying the natural log
        ' by 0.4343 turns it into a base-10 log.
        fwRate = 10 ^ (195.3 - 63.59 * Log(temp + 273.15) * 0.4343 - 11715 / (temp + 273.15))
        Dim bw As Double = 0.0025800000000000001
        ' Dividing by a constant keeps fwRate/bwRate at 0.00258 for every temperature, so
        ' temperature changes only the speed.
        bwRate = fwRate / bw
    End Sub
End Class
End Namespace
