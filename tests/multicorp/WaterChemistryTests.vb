Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.composition
Imports edu.obrelia.zalbemex.multicorp.condensation
Imports edu.obrelia.zalbemex.multicorp.factory

Public Class WaterChemistryTests

    ''' <summary>
    ''' The chemistry of a new case (corrosion type 1): water at 25 C under 10 bar with 0.01 bar
    ''' H2S, 10 ppm Fe2+ and 0.01 eq/L alkalinity, calculated in the given pH mode.
    ''' </summary>
    Private Shared Function calc(mode As String, pCO2 As Double) As CompositionModel
        Dim cc = AppTests.newCase()
        cc.getParameter(NameList.TOTAL_PRESSURE).setValue(10.0, False)
        Dim comp As CompositionModel = cc.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL)
        comp.getParameter(NameList.PH_TYPE).setValue(Array.IndexOf(NameList.PH_TYPE_OPTIONS, mode))
        comp.getParameter(NameList.CO2_GAS_CONTENT).setValue(pCO2, False)
        comp.getParameter(NameList.H2S_GAS_CONTENT).setValue(0.01, False)
        comp.getParameter(NameList.WATER_SPEC_FE2).setValue(10.0, False)
        comp.getParameter(NameList.ALKALINITY).setValue(0.01, False)
        comp.getParameter(NameList.PH).setValue(5.0, False)
        cc.preCalculate()
        Assert.True(comp.IsCalculationDone)
        Return comp
    End Function

    Private Shared Function value(comp As CompositionModel, name As String) As Double
        Return comp.getParameter(name).getDoubleValue()
    End Function

    <Fact>
    Public Sub UnknownPhModesGiveLowerPhForMoreCO2()
        ' Condensed water: pure water under CO2, pH about 3.9 at 1 bar; the ions are left out.
        Dim low = calc(NameList.OPT_CONDENSED_WATER, 0.1), high = calc(NameList.OPT_CONDENSED_WATER, 1.0)
        Assert.InRange(value(high, NameList.PH), 3.8, 4.0)
        Assert.True(value(high, NameList.PH) < value(low, NameList.PH) - 0.4)
        Assert.Equal(0.0, value(high, NameList.FECO3_SATURATION_LEVEL))
        ' Known alkalinity (0.01 eq/L): bicarbonate carries it, pH falls about one unit per decade of CO2.
        low = calc(NameList.OPT_ALKALINITY_KNOWN, 0.1) : high = calc(NameList.OPT_ALKALINITY_KNOWN, 1.0)
        Assert.InRange(value(low, NameList.PH), 6.6, 7.0)
        Assert.InRange(value(high, NameList.PH) - value(low, NameList.PH), -1.1, -0.8)
        Assert.InRange(value(low, NameList.WATER_SPEC_HCO3), 550, 650)
        Assert.True(value(low, NameList.FECO3_SATURATION_LEVEL) > value(high, NameList.FECO3_SATURATION_LEVEL))
        Assert.True(value(low, NameList.FES_SATURATION_LEVEL) > 1)
    End Sub

    <Fact>
    Public Sub KnownPhKeepsPhAndScalesBicarbonateWithCO2()
        Dim low = calc(NameList.OPT_PH_KNOWN, 0.1), high = calc(NameList.OPT_PH_KNOWN, 1.0)
        Assert.Equal(5.0, value(high, NameList.PH))
        Assert.InRange(value(high, NameList.WATER_SPEC_HCO3) / value(low, NameList.WATER_SPEC_HCO3), 9.5, 10.5)
        Assert.InRange(value(high, NameList.FECO3_SATURATION_LEVEL), 0.01, 1)
        Assert.True(value(high, NameList.WATER_SPEC_HS) > 0)
        ' The rate matrix for the transport solver: water first, forward over backward = Kw.
        Dim rates(,) As Double = high.generateRectionRatesMx()
        Assert.InRange(rates(0, 0) / rates(1, 0), 0.8E-14, 1.3E-14)
    End Sub

    <Fact>
    Public Sub OpenedCaseTakesTheRolesOfItsPhMode()
        ' A new case (pH 5, 1 bar CO2, 25 C) saved, then opened with known alkalinity 0.01 M.
        Dim doc = AppTests.saved()
        AppTests.p(doc, "Composition", NameList.PH_TYPE).@currentSelection = Array.IndexOf(NameList.PH_TYPE_OPTIONS, NameList.OPT_ALKALINITY_KNOWN).ToString()
        AppTests.p(doc, "Composition", NameList.ALKALINITY).@currentValue = "0.01"
        Dim file = AppTests.caseFile(doc, "alk.mcinput")
        Dim cc = CaseFactory.getCaseFactory().createModel(Path.GetFileName(file), Path.GetDirectoryName(file) & Path.DirectorySeparatorChar)
        cc.preCalculate()
        Dim chem = cc.getModel(NameList.MODEL_TYPE_CHEMISTRY_MODEL)
        Assert.InRange(value(chem, NameList.PH), 5.8, 5.87)
        ' 0.01 M of bicarbonate, 61 g/mol.
        Assert.InRange(value(chem, NameList.WATER_SPEC_HCO3), 590, 630)
    End Sub

    <Fact>
    Public Sub GasDensityOfTwoCompositions()
        ' Peng-Robinson through flashCalculation.cubicV: 13 mole fractions (CO2, N2, H2S, H2O, C1-C8, MEG).
        Dim co2(12) As Double, methane(12) As Double
        co2(0) = 1.0 : methane(4) = 1.0
        ' Nearly ideal at 1 bar: P M / (R T) = 1.775 g/L for CO2 at 298.15 K.
        Assert.InRange(CDbl(New GasDensityEoS().CalcGasDensity(298.15, 1.0, co2)), 1.77, 1.80)
        ' Methane at 50 bar is about 10% denser than ideal (Z about 0.90): 32.4 / 0.90 g/L.
        Assert.InRange(CDbl(New GasDensityEoS().CalcGasDensity(298.15, 50.0, methane)), 35.2, 36.5)
    End Sub
End Class
