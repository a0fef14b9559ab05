' Computes temperature-dependent Gibbs free energies in J mol-1 for iron, water, gases and iron
' compounds, and combines them into reaction expressions in volts for iron forming ions, oxides,
' hydroxide, carbonate and sulfides. Each Fe_ or FeS_ function sums the G_ values of its products
' minus its reactants at one Temperature and divides by 96485. It then subtracts electron and pH
' terms and adds or subtracts RT/F log terms for activity or partial pressure. The G_ functions
' share no state and can be called in any order.
Namespace multicorp.thermocorp
''' <summary>
''' Every member is Shared, so callers use the class without creating an instance.
''' </summary>
Friend Class GibbsEquations
    ''' <summary>
    ''' The result is zero where the listed terms cancel. At 298.15 the G_Fe and G_H2 values are 0
    ''' and G_Fe2 is -91500, so with Fe2 = 1 (log term 0) this gives -0.948 - 2E, which is zero at E
    ''' ≈ -0.474. Fe2 must be positive, because Math.Log returns -Infinity at 0 and NaN below it.
    ''' </summary>
    Shared Function Fe_Fe2(ByVal E As Double, ByVal Temperature As Decimal, ByVal Fe2 As Double) As Double
        Return (G_Fe2(Temperature) - G_Fe(Temperature) + G_H2(Temperature)) / 96485.0 - 2.0 * E + 8.314472 * Temperature / 96485.0 * Math.Log(Fe2)
    End Function
    ''' <summary>
    ''' At 298.15 with Fe3 = 1 this gives -17240 / 96485 - 3E ≈ -0.179 - 3E, which is zero near E =
    ''' -0.0596.
    ''' </summary>
    Shared Function Fe_Fe3(ByVal E As Double, ByVal Temperature As Decimal, ByVal Fe3 As Double) As Double
        Return (G_Fe3(Temperature) - G_Fe(Temperature) + 1.5 * G_H2(Temperature)) / 96485.0 - 3.0 * E + 8.314472 * Temperature / 96485.0 * Math.Log(Fe3)
    End Function
    ''' <summary>
    ''' Parameter order differs between these functions (E, pH, Temperature here; pH, Temperature,
    ''' E, pCO2 in Fe_FeCO3), so positional calls must follow each signature. Each pH unit subtracts
    ''' 2 × 19.148229016 × T / 96485, about 0.118 at 298.15.
    ''' </summary>
    Shared Function Fe_FeOH2(ByVal E As Double, ByVal pH As Double, ByVal Temperature As Decimal) As Double
        Return (G_FeOH2(Temperature) - 2 * G_H2O(Temperature) - G_Fe(Temperature) + G_H2(Temperature)) / 96485 - 2 * (19.148229016000002 * Temperature / 96485) * pH - 2 * E
    End Function
    ''' <summary>
    ''' The 1/3, 4/3 and 8/3 factors scale every species, pH and electron term by the same amount,
    ''' so the expression is one third of a reaction with 1, 4, 4 and 8 units.
    ''' </summary>
    Shared Function Fe_Fe3O4(ByVal E As Double, ByVal pH As Double, ByVal Temperature As Decimal) As Double
        Return ((1 / 3) * G_Fe3O4(Temperature) - (4 / 3) * G_H2O(Temperature) - G_Fe(Temperature) + (4 / 3) * G_H2(Temperature)) / 96485 - (8 / 3) * (19.148229016000002 * Temperature / 96485) * pH - (8 / 3) * E
    End Function
    ''' <summary>
    ''' pCO2 must be positive for Math.Log. A larger pCO2 lowers the result by RT/F times its
    ''' natural log.
    ''' </summary>
    Shared Function Fe_FeCO3(ByVal pH As Double, ByVal Temperature As Decimal, ByVal E As Double, ByVal pCO2 As Double) As Double
        Return (G_FeCO3(Temperature) - G_H2O(Temperature) - G_CO2(Temperature) - G_Fe(Temperature) + G_H2(Temperature)) / 96485 - 2 * (19.148229016000002 * Temperature / 96485) * pH - 2 * E - 8.314472 * Temperature / 96485 * Math.Log(pCO2)
    End Function
    ''' <summary>
    ''' The factors 0.5, 1.5 and 3 scale the whole reaction by one half, the same way the thirds do
    ''' in Fe_Fe3O4.
    ''' </summary>
    Shared Function Fe_Fe2O3(ByVal pH As Double, ByVal E As Double, ByVal Temperature As Decimal) As Double 'gamma Fe2O3 formation
        Return (0.5 * G_Fe2O3(Temperature) - 1.5 * G_H2O(Temperature) - G_Fe(Temperature) + 1.5 * G_H2(Temperature)) / 96485 - 3 * (19.148229016000002 * Temperature / 96485) * pH - 3 * E
    End Function
    ''' <summary>
    ''' pH2S enters with coefficient 1, matching the single G_H2S term.
    ''' </summary>
    Shared Function FeS_Mack(ByVal pH As Double, ByVal E As Double, ByVal Temperature As Decimal, ByVal pH2S As Double) As Double
        Return (G_FeS_Mack(Temperature) - G_Fe(Temperature) - G_H2S(Temperature) + G_H2(Temperature)) / 96485.0 - 2.0 * (19.148229016000002 * Temperature / 96485.0) * pH - 2.0 * E - 8.314472 * Temperature / 96485.0 * Math.Log(pH2S)
    End Function
    Shared Function FeS_Greg(ByVal pH As Double, ByVal E As Double, ByVal Temperature As Decimal, ByVal pH2S As Double) As Double
        ' 11.085962666666667 equals 4/3 × 8.314472, so the log term carries the same 4/3 factor as
        ' G_H2S.
        Return ((1 / 3) * G_FeS_Greg(Temperature) - (4 / 3) * G_H2S(Temperature) - G_Fe(Temperature) + (4 / 3) * G_H2(Temperature)) / 96485.0 - (8 / 3) * (19.148229016000002 * Temperature / 96485.0) * pH - (8 / 3) * E - 11.085962666666667 * Temperature / 96485.0 * Math.Log(pH2S)
    End Function
    Shared Function FeS_Pyrrhotite(ByVal pH As Double, ByVal E As Double, ByVal Temperature As Decimal, ByVal pH2S As Double) As Double
        Return (G_FeS_Pyrrhotite(Temperature) - G_Fe(Temperature) - G_H2S(Temperature) + G_H2(Temperature)) / 96485.0 - 2.0 * (19.148229016000002 * Temperature / 96485.0) * pH - 2.0 * E - 8.314472 * Temperature / 96485.0 * Math.Log(pH2S)
    End Function
    Shared Function FeS_Pyrite(ByVal pH As Double, ByVal E As Double, ByVal Temperature As Decimal, ByVal pH2S As Double) As Double
        ' 4 × 4.157236 equals 2 × 8.314472, matching the two H2S terms in the reaction.
        Return (G_FeS_Pyrite(Temperature) - G_Fe(Temperature) - 2.0 * G_H2S(Temperature) + 2.0 * G_H2(Temperature)) / 96485 - 4.0 * (19.148229016000002 * Temperature / 96485.0) * pH - 4.0 * E - 4 * 4.157236 * Temperature / 96485.0 * Math.Log(pH2S)
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    'Free energy functions
    Private Shared Function G_Fe(ByVal Temperature As Decimal) As Double 'Fe(s) J mol-1
        ' Each G_ function accumulates into its implicit return variable. It starts from the
        ' 298.15 value, adds a heat-capacity integral from 298.15 to Temperature, subtracts
        ' Temperature times the matching integral of that capacity over T, then subtracts (T -
        ' 298.15) times a constant. The paired coefficients must stay consistent: here -0.00366 in
        ' the first line is half of -0.00732 in the second. Changing one without the other breaks
        ' the function.
        G_Fe = 0.0
        ' 1 / Temperature is Decimal division, so a zero Temperature throws DivideByZeroException.
        ' A negative one gives NaN from Math.Log. The ^ operator converts to Double.
        G_Fe += 28.18 * (Temperature - 298.15) - 0.00366 * (Temperature ^ 2 - 298.15 ^ 2) + 290000 * (1 / Temperature - 1 / 298.15) + 8.333333333333334E-06 * (Temperature ^ 3 - 298.15 ^ 3)
        G_Fe -= Temperature * (28.18 * Math.Log(Temperature / 298.15) - 0.00732 * (Temperature - 298.15) + 145000 * (1.0 / Temperature ^ 2 - 1 / 298.15 ^ 2) + 0.0000125 * (Temperature ^ 2 - 298.15 ^ 2))
        G_Fe -= (Temperature - 298.15) * 27.28
    End Function
    Private Shared Function G_H2O(ByVal Temperature As Decimal) As Double 'H2O(l) J mol-1
        ' At Temperature = 298.15 every correction term is zero, so the result is exactly -237141.
        G_H2O = -237141.0
        G_H2O += 20.335 * (Temperature - 298.15) + 0.054599 * (Temperature ^ 2 - 298.15 ^ 2) - 2033000 * (1 / Temperature - 1 / 298.15)
        G_H2O -= Temperature * (20.335 * Math.Log(Temperature / 298.15) + 0.109198 * (Temperature - 298.15) - 1016500 * (1.0 / Temperature ^ 2 - 1 / 298.15 ^ 2))
        G_H2O -= (Temperature - 298.15) * 69.948
    End Function
    Private Shared Function G_Fe2O3(ByVal Temperature As Decimal) As Double 'gamma hematite J mol-1
        G_Fe2O3 = -743523.0
        G_Fe2O3 += -838.61 * (Temperature - 298.15) - 1.1717 * (Temperature ^ 2 - 298.15 ^ 2) + 0.00020173 * (Temperature ^ 3 - 298.15 ^ 3) + 57.68333333333334 * (Temperature ^ 1.5 - 298.15 ^ 1.5) + 27821 * Math.Log(Temperature / 298.15)
        G_Fe2O3 -= Temperature * (-838.61 * Math.Log(Temperature / 298.15) - 2.3434 * (Temperature - 298.15) + 0.000302595 * (Temperature ^ 2 - 298.15 ^ 2) + 173.05 * (Temperature ^ 0.5 - 298.15 ^ 0.5) - 27821 * (1 / Temperature - 1 / 298.15))
        G_Fe2O3 -= (Temperature - 298.15) * 87.4
    End Function
    Private Shared Function G_Fe3O4(ByVal Temperature As Decimal) As Double 'Fe3O4(s) J mol-1
        G_Fe3O4 = -1017438.0
        ' The square-root terms pair: the T^0.5 integral here corresponds to the T^-0.5 entropy
        ' term on the next line.
        G_Fe3O4 += 2659.1 * (Temperature - 298.15) - 1.260765 * (Temperature ^ 2 - 298.15 ^ 2) - 20734000 * (1 / Temperature - 1 / 298.15) + 0.000456 * (Temperature ^ 3 - 298.15 ^ 3) + -72920 * (Temperature ^ 0.5 - 298.15 ^ 0.5)
        G_Fe3O4 -= Temperature * (2659.1 * Math.Log(Temperature / 298.15) - 2.52153 * (Temperature - 298.15) - 10367000 * (1.0 / Temperature ^ 2 - 1 / 298.15 ^ 2) + 0.000684 * (Temperature ^ 2 - 298.15 ^ 2) - -72920 * (Temperature ^ -0.5 - 298.15 ^ -0.5))
        G_Fe3O4 -= (Temperature - 298.15) * 146.14
    End Function
    Private Shared Function G_FeOH2(ByVal Temperature As Decimal) As Double 'Fe(OH)2(am) J mol-1
        G_FeOH2 = -491969.0
        G_FeOH2 += 116.064 * (Temperature - 298.15) + 0.008648 / 2 * (Temperature ^ 2 - 298.15 ^ 2) + 2874000 * (1 / Temperature - 1 / 298.15)
        G_FeOH2 -= Temperature * (116.064 * Math.Log(Temperature / 298.15) + 0.008648 * (Temperature - 298.15) + 1437000 * (1.0 / Temperature ^ 2 - 1 / 298.15 ^ 2))
        G_FeOH2 -= (Temperature - 298.15) * 87.864
    End Function
    Private Shared Function G_CO2(ByVal Temperature As Decimal) As Double 'CO2(g) J mol-1
        G_CO2 = -394509.0
        G_CO2 += 51.13 * (Temperature - 298.15) + (0.00437 / 2.0) * (Temperature ^ 2 - 298.15 ^ 2) + 1470000 * (1 / Temperature - 1 / 298.15)
        G_CO2 -= Temperature * (51.13 * Math.Log(Temperature / 298.15) + 0.00437 * (Temperature - 298.15) + 735000 * (1.0 / Temperature ^ 2 - 1 / 298.15 ^ 2))
        G_CO2 -= (Temperature - 298.15) * 213.74
    End Function
    Private Shared Function G_FeCO3(ByVal Temperature As Decimal) As Double 'FeCO3(am) J mol-1
        G_FeCO3 = -682300.0
        G_FeCO3 += 257.38 * (Temperature - 298.15) - 0.0231 * (Temperature ^ 2 - 298.15 ^ 2) - 2 * 3081.9 * (Temperature ^ 0.5 - 298.15 ^ 0.5) - 1523000 * (1 / Temperature - 1.0 / 298.15)
        G_FeCO3 -= Temperature * (257.38 * Math.Log(Temperature / 298.15) - 0.0462 * (Temperature - 298.15) + 2 * 3081.9 * (Temperature ^ -0.5 - 298.15 ^ -0.5) - 761500 * (1.0 / Temperature ^ 2 - 1 / 298.15 ^ 2))
        G_FeCO3 -= (Temperature - 298.15) * 95.47
    End Function
    Private Shared Function G_Fe2(ByVal Temperature As Decimal) As Double 'Fe2+ J mol-1, corrected from 216.7kJ/mol
        ' The heat capacity is a constant -2, so only linear and logarithmic terms appear.
        G_Fe2 = -91500
        G_Fe2 += 2 * -1 * (Temperature - 298.15)
        G_Fe2 -= Temperature * -2 * Math.Log(Temperature / 298.15)
        G_Fe2 -= (Temperature - 298.15) * -105.6
    End Function
    Private Shared Function G_Fe3(ByVal Temperature As Decimal) As Double 'Fe3+ J mol-1
        G_Fe3 = -17240
        G_Fe3 += -143 * (Temperature - 298.15)
        G_Fe3 -= Temperature * -143 * Math.Log(Temperature / 298.15)
        G_Fe3 -= (Temperature - 298.15) * -276.94
    End Function
    ''' <summary>
    ''' Unlike the other G_ functions this one is not Private. It returns 0 at 298.15, so the G_H2
    ''' terms drop out of every reaction at that temperature.
    ''' </summary>
    Shared Function G_H2(Temperature As Decimal) As Double 'H2(g), J mol-1
        G_H2 = 0.0
        G_H2 += 26.882 * (Temperature - 298.15) + 0.001795 * (Temperature ^ 2 - 298.15 ^ 2) - 105000 * (1 / Temperature - 1 / 298.15)
        G_H2 -= Temperature * (26.882 * Math.Log(Temperature / 298.15) + 0.00359 * (Temperature - 298.15) - 52500 * (1.0 / Temperature ^ 2 - 1 / 298.15 ^ 2))
        G_H2 -= (Temperature - 298.15) * 130.679
    End Function
    Private Shared Function G_H2S(ByVal Temperature As Decimal) As Double 'H2S(g) J mol-1
        G_H2S = -33329.0
        G_H2S += 34.911 * (Temperature - 298.15) + 0.005343 * (Temperature ^ 2 - 298.15 ^ 2) + 448000 * (1 / Temperature - 1 / 298.15)
        G_H2S -= Temperature * (34.911 * Math.Log(Temperature / 298.15) + 0.010686 * (Temperature - 298.15) + 224000 * (1 / Temperature ^ 2 - 1 / 298.15 ^ 2))
        G_H2S -= (Temperature - 298.15) * 205.757
    End Function
    Private Shared Function G_FeS_Mack(ByVal Temperature As Decimal) As Double 'FeS(Mack) J mol-1
        G_FeS_Mack = -100070.0
        G_FeS_Mack += 44.685 * (Temperature - 298.15) + 0.0095185 * (Temperature ^ 2 - 298.15 ^ 2) + 289000 * (1 / Temperature - 1.0 / 298.15)
        G_FeS_Mack -= Temperature * (44.685 * Math.Log(Temperature / 298.15) + 0.019037 * (Temperature - 298.15) + 144500 * (1.0 / Temperature ^ 2 - 1.0 / 298.15 ^ 2))
        G_FeS_Mack -= (Temperature - 298.15) * 56.52
    End Function
    Private Shared Function G_FeS_Greg(ByVal Temperature As Decimal) As Double 'FeS(Greg) J mol-1
        G_FeS_Greg = -290370.0
        ' No inverse-temperature terms appear, so this function has no Decimal division by
        ' Temperature.
        G_FeS_Greg += 143.344 * (Temperature - 298.15) + 0.0382835 * (Temperature ^ 2 - 298.15 ^ 2)
        G_FeS_Greg -= Temperature * (143.344 * Math.Log(Temperature / 298.15) + 0.076567 * (Temperature - 298.15))
        G_FeS_Greg -= (Temperature - 298.15) * 182.13
    End Function
    Private Shared Function G_FeS_Pyrrhotite(ByVal Temperature As Decimal) As Double 'FeS group
        ' Temperatures up to and including 411 use the polynomial heat capacity. Above 411, a
        ' constant heat capacity is continued from the values reached at 411.
        If Temperature <= 411 Then 'Pyrrhotite
            G_FeS_Pyrrhotite = -101950.0
            G_FeS_Pyrrhotite += -0.502 * (Temperature - 298.15) + 0.0853535 * (Temperature ^ 2 - 298.15 ^ 2)
            G_FeS_Pyrrhotite -= Temperature * (-0.502 * Math.Log(Temperature / 298.15) + 0.170707 * (Temperature - 298.15))
            G_FeS_Pyrrhotite -= (Temperature - 298.15) * 60.291
        Else 'Pyrite + hexagonal?  Cp -> 36.4010 at about 411 K -> this all occurs at over 411K
            ' This constant is the lower branch's enthalpy part evaluated at 411: -101950 - 0.502
            ' × 112.85 + 0.0853535 × (411² - 298.15²) ≈ -95176.02.
            G_FeS_Pyrrhotite = -95176.01686385374
            ' Above 411 the heat capacity is the constant 2 × 36.4010 = 72.802.
            G_FeS_Pyrrhotite += 2 * 36.4010 * (Temperature - 411)
            ' 19.264284950000004 equals 0.170707 × (411 - 298.15), so this line is the lower
            ' branch's entropy integral fixed at 411.
            G_FeS_Pyrrhotite -= Temperature * (-0.502 * Math.Log(411 / 298.15) + 19.264284950000004)
            ' This adds the entropy gained from 411 to Temperature at the constant heat capacity.
            G_FeS_Pyrrhotite -= Temperature * (2 * 36.4010 * Math.Log(Temperature / 411))
            G_FeS_Pyrrhotite -= (Temperature - 298.15) * 60.291
        End If
    End Function
    Private Shared Function G_FeS_Pyrite(ByVal Temperature As Decimal) As Double 'FeS(s,pyrite) J mol-1
        G_FeS_Pyrite = -160060.0
        ' The heat capacity here is 68.952 + 0.0141 T - 987000 / T², following the same pairing
        ' rule as G_Fe.
        G_FeS_Pyrite += 68.952 * (Temperature - 298.15) + 0.00705 * (Temperature ^ 2 - 298.15 ^ 2) + 987000 * (1 / Temperature - 1 / 298.15)
        G_FeS_Pyrite -= Temperature * (68.952 * Math.Log(Temperature / 298.15) + 0.0141 * (Temperature - 298.15) + 493500 * (1 / Temperature ^ 2 - 1 / 298.15 ^ 2))
        G_FeS_Pyrite -= (Temperature - 298.15) * 52.928
    End Function
End Class
End Namespace
