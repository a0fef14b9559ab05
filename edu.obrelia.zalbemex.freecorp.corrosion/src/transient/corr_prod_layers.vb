' Computes temperature-, CO2-pressure- and ionic-strength-dependent equilibrium and rate constants
' for water, carbonic, sulfide and acetic acid chemistry and FeCO3/FeS solubility, then uses them
' to advance a corrosion product layer by one time step. ChemicalReactionConstant fills every
' constant in its constructor. CorrosionProductLayersGrowth receives that object with a
' concentration table, corrosion rate, porosity array and current thicknesses, and runs calculate
' at once. calculate first derives supersaturations and precipitation rates for positions 0 to 2.
' If position 2 is supersaturated, it then updates porosity and tortuosity there and grows both
' thicknesses.
Namespace transient
Public Class ChemicalReactionConstant

    Public temp As Double '(C)
    Private pCo2, ionic As Double '(pCo2 in psi, ionic is at the interface)
    Public Kwa_H2O As Double '(H2O <-> H+ + OH-) - case 1
    Public kb_wa, kf_wa As Double '(H2O <-> H+ + OH-) - case 1
    Public K_CO2_sol As Double '(CO2(g) <-> CO2(aq)) - case 3
    Public K_CO2_hy, kf_CO2_hy, kb_CO2_hy As Double '(CO2(aq) +  H2O <-> H2CO3) - case 3
    Public K_CO2_ca, kf_ca, kb_ca As Double '(H2CO3 <-> H+ + HCO3-)- case 3
    Public K_CO2_bi, kf_bi, kb_bi As Double '(HCO3- <-> CO3 2- + H+) - case 3
    Public K_H2S_sol As Double '(H2S <-> H2S(aq))
    Public K_H2S_hs, kf_H2S, kb_H2S As Double '(H2S(AQ) <-> HS- + H+)
    Public K_H2S_hsa, kf_HS, kb_HS As Double '(HS- <-> S2- + H+)
    Public K_HAc_sol As Double '(HAc(g) <-> HAc(aq))
    Public K_HAc_ha As Double '(HAc(aq) <-> Ac-+H+)
    Public Ksp_FeCO3 As Double '(Fe2++CO32 <-> FeCO3(s))
    Public akr_FeCO3 As Double
    Public Ksp_FeS_H2S As Double '(Fe2++S2- <->FeS(s))
    Public Ksp_FeS_HS As Double '(Fe2++S2- <->FeS(s))
    Public Ksp_FeS_S As Double '(Fe2++S2- <->FeS(s))
    Public akr_FeS As Double

    Public Sub New(temperature As Double, pCo2 As Double, ionic As Double)
        Me.temp = temperature
        Me.pCo2 = pCo2
        Me.ionic = ionic
        calculateConstant()
    End Sub

    Public Sub calculateConstant()

        ' Uses absolute temperature in kelvin, quadratic in the log-exponent.
        Kwa_H2O = 10 ^ -(29.3868 - 0.0737549 * (temp + 273.15) + 0.0000747881 * (temp + 273.15) ^ 2) '(H2O <-> H+ + OH-)
        kb_wa = 7.85 * 10 ^ 10 '(H2O <-> H+ + OH-) - case 1
        ' Each forward rate is derived as K times the backward rate, or each backward rate as
        ' forward rate divided by K, so that kf/kb always equals the equilibrium constant; the
        ' same pattern recurs for every reaction below.
        kf_wa = Kwa_H2O * kb_wa '(H2O <-> H+ + OH-) - case 1

        ' Here the temperature is in Fahrenheit: temp 25 gives 77 in the polynomial.
        K_CO2_sol = 14.5 * 10 ^ -(2.27 + 0.00565 * (temp * 9 / 5 + 32) - 0.00000806 * (temp * 9 / 5 + 32) ^ 2 + 0.075 * ionic) / (1.00258) '(CO2(g) <-> CO2(aq)) - case 3
        K_CO2_hy = 0.00258 '(CO2(aq) +  H2O <-> H2CO3) - case 3
        ' Math.Log(x)/Math.Log(10) gives the base-10 logarithm of the absolute temperature.
        kf_CO2_hy = 10 ^ (329.85 - 110.541 * Math.Log(temp + 273.15) / Math.Log(10) - 17265.4 / (temp + 273.15)) '(CO2(aq) +  H2O <-> H2CO3) - case 3
        kb_CO2_hy = kf_CO2_hy / K_CO2_hy '(CO2(aq) +  H2O <-> H2CO3) - case 3

        K_CO2_ca = 387.6 * 10 ^ -(6.41 - 0.001594 * (temp * 9 / 5 + 32) + 0.00000852 * (temp * 9 / 5 + 32) ^ 2 - 0.0000307 * pCo2 * 14.5 - 0.4772 * ionic ^ 0.5 + 0.118 * ionic) '(H2CO3 <-> H+ + HCO3-)- case 3
        kf_ca = 10 ^ (5.71 + 0.0526 * temp - 2.94 * 10 ^ -4 * temp ^ 2 + 7.91 * 10 ^ -7 * temp ^ 3) '(H2CO3 <-> H+ + HCO3-)- case 3
        kb_ca = kf_ca / K_CO2_ca '(H2CO3 <-> H+ + HCO3-)- case 3

        K_CO2_bi = 10 ^ -(10.61 - 0.00497 * (temp * 9 / 5 + 32) + 0.00001331 * (temp * 9 / 5 + 32) ^ 2 - 0.00002624 * pCo2 * 14.5 - 1.166 * ionic ^ 0.5 + 0.3466 * ionic) '(HCO3- <-> CO3 2- + H+) - case 3
        kf_bi = 1000000000 '(HCO3- <-> CO3 2- + H+) - case 3
        kb_bi = kf_bi / K_CO2_bi '(HCO3- <-> CO3 2- + H+) - case 3

        K_H2S_sol = 10 ^ -(634.27 + 0.2709 * (temp + 273.15) - 0.00011132 * (temp + 273.15) ^ 2 - 16719 / (temp + 273.15) - 261.9 * Math.Log(temp + 273.15) / Math.Log(10)) '(H2S <-> H2S(aq))
        ' Unlike the line above, Math.Log here is the natural logarithm, not divided by
        ' Math.Log(10).
        K_H2S_hs = 10 ^ (782.43945 + 0.36126 * (temp + 273.15) - 0.00016722 * (temp + 273.15) ^ 2 - 20565.7315 / (temp + 273.15) - 142.7417222 * Math.Log(temp + 273.15)) '(H2S(AQ) <-> HS- + H+)
        kf_H2S = 10000.0 '(H2S(aq) +  OH- <-> HS- + H2O)
        kb_H2S = kf_H2S / K_H2S_hs '(H2S(aq) +  OH- <-> HS- + H2O)

        K_H2S_hsa = 10 ^ (-23.93 + 0.030446 * (temp + 273.15) - 0.000024831 * (temp + 273.15) ^ 2) '(HS- <-> S2- + H+)
        kf_HS = 1 '(HS- <-> S2- + H+)
        kb_HS = kf_HS / K_H2S_hsa '(HS- <-> S2- + H+)

        K_HAc_sol = 4046 * 10 ^ (2716.3 / (temp + 273.15) - 9.1105) '(HAc(g) <-> HAc(aq))
        K_HAc_ha = 10 ^ (-6.66104 + 0.0134916 * (temp + 273.15) - 0.0000237856 * (temp + 273.15) ^ 2) '(HAc(aq) <-> Ac- +H+)

        Ksp_FeCO3 = 10 ^ (-59.3498 - 0.041377 * (temp + 273.15) - 2.1963 / (temp + 273.15) + 24.5724 * Math.Log(temp + 273.15) / Math.Log(10) + 2.518 * ionic ^ 0.5 - 0.657 * ionic) '(Fe2++CO32 <-> FeCO3(s))
        ' Arrhenius form exp(A - E/(R*T)) with R = 8.3143 and T in kelvin.
        akr_FeCO3 = Math.Exp(52.4 - 119800 / (273.15 + temp) / 8.3143)

        Ksp_FeS_H2S = 10 ^ (2848.779 / (temp + 273.15) - 6.347) '(Fe2++S2- <->FeS(s))
        ' The H2S-based solubility is multiplied by the first dissociation constant, and then also
        ' by the second, to refer it to HS- and S2-. Only Ksp_FeS_S is used by the growth class.
        Ksp_FeS_HS = 10 ^ (2848.779 / (temp + 273.15) - 6.347) * K_H2S_hs '(Fe2++S2- <->FeS(s))
        Ksp_FeS_S = 10 ^ (2848.779 / (temp + 273.15) - 6.347) * K_H2S_hs * K_H2S_hsa '(Fe2++S2- <->FeS(s))
        ' The exponent subtracts a fixed reciprocal temperature, so akr_FeS equals exp of the
        ' leading constant when 1/(temp+273.15) equals that value.
        akr_FeS = Math.Exp(34.376400000000004 - 50000 * (1 / (temp + 273.15) - 0.002831657935721365) / 8.314)

    End Sub

End Class

Public Class CorrosionProductLayersGrowth

    ''' <summary>
    ''' Shared by every supersaturation and precipitation calculation below.
    ''' </summary>
    Private crc As ChemicalReactionConstant 'will not be changed
    Public porosity(2) As Double 'it could be changed in transient Time
    Public Tortuosity(2) As Double 'could be changed 
    ''' <summary>
    ''' Rows are species and columns are positions 0 to 2. Only rows 3, 6 and 11 are read.
    ''' </summary>
    Private concSpecies(20, 2), Delta_t, CR As Double
    ''' <summary>
    ''' Cell width used both in the area-to-volume ratios and in the precipitation rates.
    ''' </summary>
    Public Delta_x As Double = 0.000001
    Public Delta_scale As Double '(dm)
    Private Delta_delta_scale As Double = 0
    Public Delta_scale_m As Double '(dm)
    Private Delta_delta_scale_m As Double = 0
    Public SS_FeCO3(2), prmm_FeCO3(2), ST_FeCO3(2), ATOV_FeCO3(2), fraction_FeCO3(2), SS_FeS(2), Prmm_FeS(2), ST_FeS(2), ATOV_FeS(2), fraction_FeS(2) As Double

    Public Sub New(crc As ChemicalReactionConstant, conc(,) As Double, CR As Double, porosity() As Double, Delta_scale As Double, delta_scale_m As Double, Delta_t As Double)
        Me.crc = crc
        concSpecies = conc
        Me.CR = CR
        ' Arrays are references, so porosity updates at index 2 also change the caller's array.
        Me.porosity = porosity
        Me.Delta_scale = Delta_scale
        Me.Delta_scale_m = delta_scale_m
        Me.Delta_t = Delta_t
        ' Construction performs one complete time step.
        calculate()

    End Sub

    Public Sub calculate()
        initialize()
        ' Only position 2 decides whether the layer grows.
        If SS_FeS(2) > 1 Or SS_FeCO3(2) > 1 Then
            'FeS calculations take precedence
            If SS_FeS(2) > 1 Then
                ' If both solids are supersaturated, only FeS is treated. Either branch sets
                ' Tortuosity(2) before it is used as a divisor below.
                fraction_FeS(2) = 1
                fraction_FeCO3(2) = 0
                porosity_FeS_time()
            ElseIf SS_FeS(2) <= 1 And SS_FeCO3(2) > 1 Then
                fraction_FeS(2) = 0
                fraction_FeCO3(2) = 1
                porosity_FeCO3_time()
            End If

            'Running the actual scale thickness calculations
            Delta_delta_scale = CR * 0.001 / (60 * 60 * 24 * 365) * Delta_t
            ' Converts the per-year rate to per second (31,536,000 s) and multiplies by Delta_t.
            ' For example, CR = 1 and Delta_t = 3600 gives about 1.14e-7.
            Delta_scale = Delta_scale + Delta_delta_scale
            ' Porosity 0.25 gives tortuosity 0.5, so the increment is divided by 0.125, making it
            ' eight times larger.
            Delta_delta_scale_m = Delta_delta_scale / (porosity(2) * Tortuosity(2))
            Delta_scale_m = Delta_scale_m + Delta_delta_scale_m
        Else
            ' With neither solid supersaturated, porosity and thicknesses keep their incoming
            ' values.
            porosity = porosity
            Delta_scale = Delta_scale
            Delta_scale_m = Delta_scale_m
        End If

    End Sub

    Public Sub initialize()

        For a As Integer = 0 To 2
            ' FeCO3 uses a porosity exponent of 1.5 and FeS uses 2. At porosity 0.5 this gives
            ' about 176,777 and 125,000 with Delta_x = 1e-6.
            ATOV_FeCO3(a) = porosity(a) ^ 1.5 * (1 - porosity(a)) / Delta_x
            ATOV_FeS(a) = porosity(a) ^ 2 * (1 - porosity(a)) / Delta_x
            ' Supersaturation is the ion product over Ksp, and values above 1 mean precipitation.
            ' PrFECO3 receives row 3 as conc_CO3 and row 11 as conc_Fe.
            SS_FeCO3(a) = concSpecies(3, a) * concSpecies(11, a) / crc.Ksp_FeCO3 'careful about the position of Fe+2 and CO3-2
            SS_FeS(a) = concSpecies(6, a) * concSpecies(11, a) / crc.Ksp_FeS_S
            ' The rate is scaled by fixed factors and seconds per year, then divided by the solid
            ' fraction, so porosity must stay below 1.
            prmm_FeCO3(a) = (PrFECO3(concSpecies(3, a), concSpecies(11, a), ATOV_FeCO3(a))) * 0.001 * 116 / 3900 * 365 * 24 * 3600 * 1000 / (1 - porosity(a))
            Prmm_FeS(a) = (PrFES(concSpecies(6, a), concSpecies(11, a), ATOV_FeS(a))) * 0.001 * 87.911 / 4200 * 365 * 24 * 3600 * 1000 / (1 - porosity(a))
            ' Ratio of precipitation rate to corrosion rate, so CR must be nonzero.
            ST_FeCO3(a) = prmm_FeCO3(a) / CR
            ST_FeS(a) = Prmm_FeS(a) / CR
        Next

    End Sub

    Public Sub porosity_FeCO3_time()
        'This function calculates the change in porosity over time.
        Dim growthFactor As Double = 5000
        ' The old value is kept so that porosity can only fall or stay the same within a step.
        Dim porCalcold As Double = porosity(2)

        ' Explicit Euler step: the corrosion term opens pores in proportion to the solid fraction,
        ' the precipitation term fills them, and the net change is amplified by growthFactor.
        porosity(2) = porosity(2) + growthFactor * Delta_t * (CR * (0.001) / (60 * 60 * 24 * 365) * (1 - porosity(2)) - PrFECO3(concSpecies(3, 2), concSpecies(11, 2), ATOV_FeCO3(2)) * 0.001 * 116 / 3900)

        'we calculate the porosity by making FeCO3PPD =0
        If porosity(2) > porCalcold Then
            ' Porosity is never allowed to rise within a step.
            porosity(2) = porCalcold
        End If

        ' The clamp to [0.001, 0.999] keeps 1 - porosity and porosity*tortuosity away from zero.
        If porosity(2) < 0.001 Then
            porosity(2) = 0.001
        ElseIf porosity(2) > 0.999 Then
            porosity(2) = 0.999
        End If

        Tortuosity(2) = Tortuositycalc(porosity(2))
    End Sub

    Public Sub porosity_FeS_time()
        Dim porCalcold As Double = porosity(2)
        Dim growthFactor As Double = 50000
        ' Same scheme as FeCO3, with a growthFactor ten times larger and Delta_t applied inside
        ' each term.
        porosity(2) = porosity(2) + growthFactor * (CR * (1 - porosity(2)) * 0.001 / (60 * 60 * 24 * 365) * Delta_t - PrFES(concSpecies(6, 2), concSpecies(11, 2), ATOV_FeS(2)) * 0.001 * 87.911 / 4200 * Delta_t)

        'we calculate the porosity by making FeSPPD =0
        If porosity(2) > porCalcold Then
            porosity(2) = porCalcold
        End If
        If porosity(2) < 0.001 Then
            porosity(2) = 0.001
        ElseIf porosity(2) > 0.999 Then
            porosity(2) = 0.999
        End If
        Tortuosity(2) = Tortuositycalc(porosity(2))

    End Sub

    Public Function Tortuositycalc(proc As Double) As Double
        Dim Tortuositycalc_measure As Double
        ' Square root of porosity. The porosity routines clamp at 0.001, giving about 0.0316, so
        ' the 0.0303 floor applies only to smaller inputs.
        Tortuositycalc_measure = proc ^ 0.5
        If Tortuositycalc_measure < 0.0003 Then
            Tortuositycalc_measure = 0.0003
        End If
        Return Tortuositycalc_measure
    End Function

    Public Function PrFES(conc_S As Double, conc_Fe As Double, ATOV As Double) As Double
        Dim PrFES_measure As Double = 0
        ' Zero unless the ion product exceeds Ksp. Otherwise the rate equals
        ' Delta_x*ATOV*akr*(product - Ksp), which is linear in each concentration.
        If conc_S * conc_Fe > crc.Ksp_FeS_S Then
            PrFES_measure = Delta_x * ATOV * crc.akr_FeS * crc.Ksp_FeS_S * (conc_S * conc_Fe / crc.Ksp_FeS_S - 1)
        Else
            PrFES_measure = 0
        End If
        Return PrFES_measure
    End Function


    ''' <summary>
    ''' Partial derivative of PrFES with respect to conc_Fe. Ksp cancels, leaving conc_S, and the
    ''' result is zero below saturation.
    ''' </summary>
    Public Function dPrFeSdFe(conc_S As Double, conc_Fe As Double, ATOV As Double) As Double
        If conc_S * conc_Fe > crc.Ksp_FeS_S Then
            dPrFeSdFe = ATOV * Delta_x * crc.akr_FeS * conc_S
        Else
            dPrFeSdFe = 0
        End If
    End Function
    ''' <summary>
    ''' Partial derivative of PrFES with respect to conc_S, leaving conc_Fe.
    ''' </summary>
    Public Function dPrFeSdS(conc_S As Double, conc_Fe As Double, ATOV As Double) As Double
        If conc_S * conc_Fe > crc.Ksp_FeS_S Then
            dPrFeSdS = ATOV * Delta_x * crc.akr_FeS * conc_Fe
        Else
            dPrFeSdS = 0
        End If
    End Function

    ''' <summary>
    ''' Same form as PrFES, using the FeCO3 solubility and rate constants.
    ''' </summary>
    Public Function PrFECO3(conc_CO3 As Double, conc_Fe As Double, ATOV As Double) As Double

        Dim PrFECO3_measure As Double = 0

        'This function calculates the precipitation of FeCO3

        If conc_CO3 * conc_Fe > crc.Ksp_FeCO3 Then
            PrFECO3_measure = ATOV * Delta_x * crc.akr_FeCO3 * crc.Ksp_FeCO3 * (conc_CO3 * conc_Fe / crc.Ksp_FeCO3 - 1)
        Else
            PrFECO3_measure = 0
        End If
        Return PrFECO3_measure
    End Function
    ''' <summary>
    ''' Partial derivative of PrFECO3 with respect to conc_Fe, and zero below saturation.
    ''' </summary>
    Public Function dPrFECO3dFe(conc_CO3 As Double, conc_Fe As Double, ATOV As Double) As Double
        If conc_CO3 * conc_Fe > crc.Ksp_FeCO3 Then
            dPrFECO3dFe = ATOV * Delta_x * crc.akr_FeCO3 * conc_CO3
        Else
            dPrFECO3dFe = 0
        End If
    End Function
    ''' <summary>
    ''' Partial derivative of PrFECO3 with respect to conc_CO3, and zero below saturation.
    ''' </summary>
    Public Function dPrFECO3dCO3(conc_CO3 As Double, conc_Fe As Double, ATOV As Double) As Double
        If conc_CO3 * conc_Fe > crc.Ksp_FeCO3 Then
            dPrFECO3dCO3 = ATOV * Delta_x * crc.akr_FeCO3 * conc_Fe
        Else
            dPrFECO3dCO3 = 0
        End If
    End Function

End Class


End Namespace
