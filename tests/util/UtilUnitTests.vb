Imports edu.obrelia.zalbemex.util.units

Public Class UtilUnitTests
    Private Shared Sub Init()
        ' Called at every start and by every SimulationController: a repeat must be harmless.
        UnitType.setFactorList()
        UnitType.setFactorList()
        UnitType.populateBases()
    End Sub

    <Fact>
    Public Sub ConvertsAcrossUnitFamilies()
        Init()
        Assert.Equal(100, Unit.CELSIUS.convertFrom(212, Unit.getUnit("°F")), 6)
        Assert.Equal(373.15, Unit.KELVIN.convertFrom(212, Unit.FAHRENHEIT), 6)
        Assert.Equal(25.4, Unit.MILLIMETER.convertFrom(1, Unit.INCH), 6)
        Assert.Equal(120, Unit.MINUTE.convertFrom(2, Unit.HOUR), 6)
        Assert.Equal(10, Unit.API_GRAVITY.convertFrom(1000, Unit.KG_PER_CUBIC_METER), 6)
        Assert.Equal(1, Unit.BAR.convertFrom(14.5, Unit.PSI), 6)
        Assert.Equal(0.5, Unit.FRACTION.convertFrom(50, Unit.PERCENTAGE), 6)
        Assert.Equal(10000, Unit.PPMW.convertFrom(1, Unit.PERCENT_W), 6)
        ' An interval skips offsets: a rise of 18 °F is a rise of 10 K.
        Assert.Equal(10, Unit.KELVIN.convertFrom(18, Unit.FAHRENHEIT, True), 6)
        Assert.True(Double.IsNaN(Unit.METER.convertFrom(1, Unit.HOUR)))
    End Sub

    <Fact>
    Public Sub MendedConversions()
        Init()
        ' Corrosion rates are their own type, not velocities.
        Assert.Equal(1, Unit.MM_PER_YEAR.convertFrom(39.3700787401575, Unit.MIL_PER_YEAR), 6)
        Assert.True(Double.IsNaN(Unit.MM_PER_YEAR.convertFrom(1, Unit.METER_PER_SECOND)))
        Assert.Equal(5, Unit.PPMG.convertFrom(5, Unit.PPMG), 6)
        Assert.Equal(100000, Unit.PA.convertFrom(1, Unit.BAR), 6)
        Assert.Equal(1, Unit.BAR.convertFrom(100, Unit.KPA, 0), 6)
        ' Gas partial pressure vs mole percent at a total pressure of 10 bar.
        Assert.Equal(10, Unit.MOL_PERCENTAGE.convertFrom(14.5, Unit.PSI, 10), 6)
        Assert.Equal(14.5, Unit.PSI.convertFrom(10, Unit.MOL_PERCENTAGE, 10), 6)
        Assert.Equal(1, Unit.BAR.convertFrom(0.1, Unit.FRACTION, 10), 6)
        MolPerLiter.molecular_weight = 58.44
        Assert.Equal(5844, Unit.PPMW.convertFrom(0.1, Unit.MOL_PER_LITER), 6)
        Assert.Equal(0.1, Unit.MOL_PER_LITER.convertFrom(0.1, Unit.MOL_PER_LITER), 6)
    End Sub
End Class
