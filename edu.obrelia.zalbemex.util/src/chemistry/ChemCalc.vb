Namespace chemistry
''' <summary>
''' Physical properties of water, gases and air used by the flow, heat-loss and condensation
''' models. SI units: heat capacities in J/(kg·K), viscosities in Pa·s, densities in kg/m³,
''' pressures in bar.
''' </summary>
Public Class ChemCalc

    ''' <summary>Ideal-gas heat capacity from cubic a + bT + cT² + dT³ in kJ/(kmol·K), returned in J/(kg·K).</summary>
    Private Shared Function cpPolynomial(ByVal T As Double, ByVal a As Double, ByVal b As Double, ByVal c As Double, ByVal d As Double, ByVal molarMass As Double) As Double
        Return (a + b * T + c * T ^ 2 + d * T ^ 3) / molarMass * 1000
    End Function

    ''' <summary>Water vapour, T in K. Ideal-gas cubic (Kyle / Cengel Table A-2c, 273-1800 K).</summary>
    Public Shared Function getCpWater(ByVal T As Double) As Double
        Return cpPolynomial(T, 32.24, 0.001923, 0.00001055, -0.000000003595, 18.015)
    End Function

    ''' <summary>CO2, T in K. Ideal-gas cubic (Kyle / Cengel Table A-2c, 273-1800 K).</summary>
    Public Shared Function getCpCO2(ByVal T As Double) As Double
        Return cpPolynomial(T, 22.26, 0.05981, -0.00003501, 0.000000007469, 44.01)
    End Function

    ''' <summary>CH4, T in K. Ideal-gas cubic (Kyle / Cengel Table A-2c, 273-1500 K).</summary>
    Public Shared Function getCpCH4(ByVal T As Double) As Double
        Return cpPolynomial(T, 19.89, 0.05024, 0.00001269, -0.00000001101, 16.043)
    End Function

    ''' <summary>H2S, T in K. NIST Shomate equation (298-1400 K), J/(mol·K) turned into J/(kg·K).</summary>
    Public Shared Function getCpH2S(ByVal T As Double) As Double
        Dim t1 As Double = T / 1000
        Dim cpMolar As Double = 26.88412 + 18.67809 * t1 + 3.434203 * t1 ^ 2 - 3.378702 * t1 ^ 3 + 0.135882 / t1 ^ 2
        Return cpMolar / 34.081 * 1000
    End Function

    ''' <summary>Liquid water heat capacity at 25 °C, J/(kg·K).</summary>
    Public Shared Function getCpWaterliq() As Double
        Return 4181.3
    End Function

    ''' <summary>
    ''' Saturation pressure of pure water in bar, T in K. Wagner-Pruss (IAPWS 1992) equation, valid
    ''' from 273.16 K to the critical point.
    ''' </summary>
    Public Shared Function H2Opressure(ByVal T As Double) As Double
        Const Tc As Double = 647.096
        Const Pc As Double = 220.64
        Dim tau As Double = 1 - T / Tc
        Dim lnPr As Double = Tc / T * (-7.85951783 * tau + 1.84408259 * tau ^ 1.5 - 11.7866497 * tau ^ 3 _
                                        + 22.6807411 * tau ^ 3.5 - 15.9618719 * tau ^ 4 + 1.80122502 * tau ^ 7.5)
        Return Pc * Math.Exp(lnPr)
    End Function

    ''' <summary>Liquid water density at 1 atm in kg/m³, T in °C. Kell (1975) correlation, 0-150 °C.</summary>
    Public Shared Function calcWaterDensity(ByVal T As Double) As Double
        Return (999.83952 + 16.945176 * T - 0.0079870401 * T ^ 2 - 0.000046170461 * T ^ 3 _
                + 0.00000010556302 * T ^ 4 - 0.00000000028054253 * T ^ 5) / (1 + 0.01687985 * T)
    End Function

    ''' <summary>
    ''' Gas density at standard conditions in kg/Sm³ from the density at T (K) and P (bar), by the
    ''' ideal-gas law. Standard conditions are those of FlowModel.getReferenceDensity: 1 bar, 298 K.
    ''' </summary>
    Public Shared Function calStdDensity(ByVal T As Double, ByVal P As Double, ByVal density As Double) As Double
        Return density * (1.0 / P) * (T / 298.0)
    End Function

    ''' <summary>Dry-air heat capacity in J/(kg·K), T in K. Ideal-gas cubic (Kyle / Cengel Table A-2c, 273-1800 K).</summary>
    Public Shared Function calcCpAir(ByVal T As Double) As Double
        Return cpPolynomial(T, 28.11, 0.001967, 0.000004802, -0.000000001966, 28.97)
    End Function

    ''' <summary>Dry-air viscosity in Pa·s, T in K. Sutherland's law (mu0 1.716E-5 Pa·s at 273.15 K, S = 110.4 K).</summary>
    Public Shared Function calcMuAir(ByVal T As Double) As Double
        Return 0.00001716 * (T / 273.15) ^ 1.5 * (273.15 + 110.4) / (T + 110.4)
    End Function

    ''' <summary>Dry-air density in kg/m³ at 1 atm, T in K. Ideal-gas law with M = 28.965 g/mol.</summary>
    Public Shared Function calcAirDensity(ByVal T As Double) As Double
        Return 101325.0 * 0.028965 / (8.314462 * T)
    End Function

    ''' <summary>Liquid water viscosity in Pa·s, T in K. Vogel equation 2.414E-5·10^(247.8/(T-140)).</summary>
    Public Shared Function calcMuWater(ByVal T As Double) As Double
        Return 0.00002414 * 10 ^ (247.8 / (T - 140))
    End Function

End Class
End Namespace
