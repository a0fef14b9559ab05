' Computes, for one time step, the surface speciation, surface pH, corrosion potential Ecorr and
' Tafel-type current densities of a corroding surface. The constructor runs calculateConstant for
' temperature-corrected rate constants. SurfacepH then bisects on fx_Hplus, and each fx_Hplus call
' re-solves the linear speciation in LUMatrix, derives Ecorr, recomputes the currents and returns
' a charge-flux residual. After that, a final solve and Major_species_Egrad fill in two remaining
' species and the potential gradient. All results are written into column 2 of the shared
' WaterChemistry concSpecies array and into public fields. Column 0 is tied to column 2 through
' the mass-transfer coefficients kT, and LUDCMP/LUBKSB do every linear solve.
Imports edu.obrelia.zalbemex.freecorp.gas
Imports edu.obrelia.zalbemex.freecorp.solids
Imports edu.obrelia.zalbemex.freecorp


Namespace transient
    ''' <summary>
    ''' <para type="description">This Class file is for Electro Chemical Model for Corrosion</para>
    ''' </summary>
    ''' <remarks>
    ''' <para type="description">Electrochemical Reaction Module</para>
    ''' <para type="description">based on electrochemical fundamentals</para>
    ''' </remarks>
    Public Class ElectroChemicalModel

        ''' <summary>
        ''' Each reaction has a parameter group. ke is the rate constant built in calculateConstant,
        ''' i is the current density written by CurrentDensity_cathodic or CurrentDensity_anodic,
        ''' and b is the Tafel slope in volts per decade. iref, tref (°C), ActivEnergy (kJ/mol) and
        ''' concref feed ke through an Arrhenius correction.
        ''' </summary>
        Public ke_Fe, i_Fe, io_Fe, iref_Fe, tref_Fe, Erev_Fe, ActivEnergy_Fe, b_Fe As Double
        Public ke_HPlus, i_HPlus, io_HPlus, iref_HPlus, concref_HPlus, tref_HPlus, Erev_HPlus, ActivEnergy_HPlus, b_HPlus As Double

        Public ke_H2S, i_H2S, io_H2S, iref_H2S, concref_H2S, tref_H2S, Erev_H2S, ActivEnergy_H2S, b_H2S As Double
        Public ke_HAc, i_HAc, io_HAc, iref_HAc, concref_HAc, tref_HAc, Erev_HAc, ActivEnergy_HAc, b_HAc As Double
        Public ke_H2O, i_H2O, io_H2O, iref_H2O, iref_H2O_H2S, iref_H2O_H2CO3, tref_H2O, Erev_H2O, ActivEnergy_H2O, ActivEnergy_H2O_H2S, b_H2O As Double
        Public ke_H2CO3, i_H2CO3, io_H2CO3, iref_H2CO3, concref_H2CO3, tref_H2CO3, Erev_H2CO3, ActivEnergy_H2CO3, b_H2CO3 As Double

        ''' <summary>
        ''' lgEcorr holds a power-law ratio, not a logarithm; Ecorr is its base-10 logarithm times
        ''' b_HPlus. i_net is set only by getNetCurrentDensity.
        ''' </summary>
        Public lgEcorr, mratio, i_net As Double
        Public ilimreactionH2CO3, flowfactor As Double

        ''' <summary>
        ''' These stay zero unless pCO2 &gt; 0 in calculateConstant. While they are zero, row 0 of
        ''' LUMatrix reduces to pure mass transfer of species 0.
        ''' </summary>
        Public kf_CO2_hys As Double = 0.0#
        Public kb_CO2_hys As Double = 0.0#

        Public Ecorr, CR As Double
        ''' <summary>
        ''' pH_old refers to the array the caller passed, and only element 2 is read. Delta_t only
        ''' chooses the bisection range in SurfacepH.
        ''' </summary>
        Private pH_old(2), Delta_t As Double

        Dim wc As WaterChemistry
        Dim ms As MassTransferConstants
        Dim crc As ChemicalReactionConstant
        Dim cplg As CorrosionProductLayersGrowth


        ''' <summary>
        ''' The call order matters. The constants must exist before fx_Hplus uses them, and
        ''' Major_species_Egrad needs every other surface concentration already solved.
        ''' </summary>
        Sub New(ByVal wc As WaterChemistry, ByVal cplg As CorrosionProductLayersGrowth, ByVal ms As MassTransferConstants, ByVal crc As ChemicalReactionConstant, ByVal CR As Double, ByVal pH As Double(), ByVal Delta_t As Double)
            Me.wc = wc
            Me.cplg = cplg
            Me.ms = ms
            Me.crc = crc
            Me.CR = CR

            pH_old = pH
            Me.Delta_t = Delta_t

            calculateConstant()
            SurfacepH()
            ' Re-solves the speciation at the converged pH so that columns 0 to 10 and the
            ' currents match wc.pH(2).
            LUMatrix(wc.pH(2))
            CurrentDensity_cathodic(Ecorr)
            CurrentDensity_anodic(Ecorr)
            Major_species_Egrad()
        End Sub

        ''' <summary>
        ''' Solves a 3×3 system for the column-2 concentrations of species 12 and 13 and the
        ''' potential gradient. Rows 0 and 1 are flux balances with a migration term of opposite
        ''' sign, and row 2 enforces electroneutrality.
        ''' </summary>
        Private Sub Major_species_Egrad()
            Dim n As Integer
            Dim a(n, n) As Double
            Dim b() As Double
            Dim INDX() As Integer
            Dim D As Integer

            Dim i As Integer

            Dim nn As Integer = 3

            ReDim INDX(nn - 1)
            ReDim a(nn - 1, nn - 1)
            ReDim b(nn - 1)

            a(0, 0) = ms.kT(12)
            ' F/RT uses temperature in °C. At 25 °C it is 96485/(8.3143·298.15) ≈ 38.9 per volt.
            a(0, 2) = ms.kT(12) * 96485.0 / (8.3143 * (273.15 + crc.temp)) * wc.concSpecies(12, 0)
            a(1, 1) = ms.kT(13)
            a(1, 2) = -ms.kT(13) * 96485.0 / (8.3143 * (273.15 + crc.temp)) * wc.concSpecies(13, 0)
            ' The electroneutrality row makes Zcharge·c summed over the 21 column-2 species equal
            ' zero. It assumes indices 0 to 20 are all filled.
            a(2, 0) = GlobalData.Zcharge(12)
            a(2, 1) = GlobalData.Zcharge(13)

            b(0) = ms.kT(12) * wc.concSpecies(12, 0)
            b(1) = ms.kT(13) * wc.concSpecies(13, 0)
            b(2) = 0.0#
            For i = 0 To 20
                If i <> 12 AndAlso i <> 13 Then b(2) = b(2) - GlobalData.Zcharge(i) * wc.concSpecies(i, 2)
            Next
            ' The parity D is never used. Only the factors and INDX matter for LUBKSB.
            LUDCMP(a, nn, INDX, D)
            LUBKSB(a, nn, INDX, b)

            wc.concSpecies(12, 2) = b(0)
            wc.concSpecies(13, 2) = b(1)
            GlobalData.potentialGradient(2) = b(2)
        End Sub

        ''' <summary>
        ''' Finds the surface pH by bisection on fx_Hplus. Each evaluation overwrites the surface
        ''' concentrations, Ecorr and the currents, so the object's state follows the last point
        ''' tried.
        ''' </summary>
        Public Sub SurfacepH()
            Dim truepH As Double
            Dim a, C, m, n As Double

            n = 2.0#                        'lower bound of surface pH
            m = 10.0#                       'upper bound of surface pH
            ' After the first step (0.01 x 1.1 s, a hair above 0.011 in floating point; the second
            ' is 0.0121 s), the search covers only 0.5 either side of the previous surface pH.
            If Delta_t > 0.0115 Then
                n = pH_old(2) - 0.5
                m = pH_old(2) + 0.5
            End If
            ' From the full range 2 to 10 this takes 27 halvings to reach a width under 1e-7; from
            ' a ±0.5 window it takes 24.
            Do While (m - n > 0.0000001)
                a = n
                Dim f_a As Double = fx_Hplus(a)

                truepH = (m + n) / 2.0#
                Dim f_true As Double = fx_Hplus(truepH)
                ' The sign is tested against the left end. A zero product, which happens when a
                ' root is hit exactly, moves the right bound in.
                If f_a * f_true > 0 Then
                    n = truepH
                    m = m
                Else
                    m = truepH
                End If
            Loop
            ' The last fx_Hplus call was at this truepH, so Ecorr and the concentrations already
            ' correspond to it.
            wc.pH(2) = truepH
        End Sub

        'surface function to determine surface pH
        Public Function fx_Hplus(ByVal surfacepH As Double) As Double
            ' Fixes [H+] from the trial pH and re-solves the linear speciation, giving the
            ' concentrations used below.
            LUMatrix(surfacepH)
            ' This comes from equating anodic and cathodic currents. Every cathodic b equals
            ' b_HPlus and porosity cancels, so ke_Fe·10^(E/b_Fe) = S·10^(-E/b_HPlus) gives E =
            ' b_HPlus·log10((S/ke_Fe)^(1/(1+mratio))). The concentration exponents here must match
            ' CurrentDensity_cathodic.
            lgEcorr = ((ke_HPlus * (wc.concSpecies(10, 2) / concref_HPlus) ^ 1 + ke_H2S * (wc.concSpecies(4, 2) / concref_H2S) ^ 0.2 + ke_HAc * (wc.concSpecies(7, 2) / concref_HAc) ^ 0.5 + ke_H2CO3 * (wc.concSpecies(1, 2) / concref_H2CO3) ^ 0.5 + ke_H2O) / ke_Fe) ^ (1.0# / (1 + mratio))
            ' mratio is (X/0.5)/(X/1.5) = 3, so the exponent is 1/4. A ratio S/ke_Fe of 1e-8 gives
            ' Ecorr = -2·b_HPlus.
            Ecorr = (Math.Log(lgEcorr) / Math.Log(10.0#)) * b_HPlus
            CurrentDensity_cathodic(Ecorr)
            CurrentDensity_anodic(Ecorr)

            'charge balance
            Dim fx_charge As Double = i_HPlus + i_H2S + i_H2O + i_HAc + i_H2CO3 - ms.kT(10) * (wc.concSpecies(10, 0) - wc.concSpecies(10, 2)) * 1000 * 96485.0 - ms.kT(4) * (wc.concSpecies(4, 0) - wc.concSpecies(4, 2)) * 1000 * 96485.0 - ms.kT(7) * (wc.concSpecies(7, 0) - wc.concSpecies(7, 2)) * 1000 * 96485.0 + ms.kT(9) * (wc.concSpecies(9, 0) - wc.concSpecies(9, 2)) * 1000 * 96485.0 - ms.kT(6) * (wc.concSpecies(6, 2) - wc.concSpecies(6, 0)) * 1000 * 96485.0 - ms.kT(1) * (wc.concSpecies(1, 0) - wc.concSpecies(1, 2)) * 96485.0 * 1000 - ms.kT(3) * (wc.concSpecies(3, 2) - wc.concSpecies(3, 0)) * 96485.0 * 1000 - ms.kT(0) * (wc.concSpecies(0, 0) - wc.concSpecies(0, 2)) * 1000 * 96485.0
            ' fx_charge sums the cathodic currents and subtracts the mass-transfer fluxes of the
            ' proton-bearing species, each scaled by 1000·96485. SurfacepH looks for the pH where
            ' this residual changes sign. When a scale layer exists, current consumed by FeCO3 and
            ' FeS precipitation in the solid fraction is also removed.
            If (cplg.Delta_scale > 0) Then
                fx_charge = fx_charge - (1 - cplg.porosity(2)) * CR * cplg.fraction_FeCO3(2) / 1.16 / 2.0# / 4.143 - (1 - cplg.porosity(2)) * CR * cplg.fraction_FeS(2) / 1.16 / 2.0# / 2.918
            End If
            ' Species 11 is set so that its mass-transfer flux kT·1000·(c2 − c0) equals the anodic
            ' current porosity·ke_Fe·10^(Ecorr/b_Fe) divided by 2·96485.
            wc.concSpecies(11, 2) = (cplg.porosity(2) * ke_Fe * (10 ^ (Ecorr / b_Fe)) / 2.0# / 96485.0 + ms.kT(11) * wc.concSpecies(11, 0) * 1000) / (ms.kT(11) * 1000)
            If (cplg.Delta_scale > 0) Then
                ' With scale present, the precipitated amounts, proportional to (1 − porosity)·CR
                ' times each solid fraction, are taken out of the source before dividing.
                wc.concSpecies(11, 2) = (cplg.porosity(2) * ke_Fe * (10 ^ (Ecorr / b_Fe)) / 2.0# / 96485.0 + ms.kT(11) * wc.concSpecies(11, 0) * 1000 - (1 - cplg.porosity(2)) * CR * cplg.fraction_FeCO3(2) * 0.001 / 31536000.0 * 3900 / 0.116 - (1 - cplg.porosity(2)) * CR * cplg.fraction_FeS(2) * 0.001 / 31536000.0 * 4200 / 0.087911) / (ms.kT(11) * 1000)
            End If
            Return fx_charge
        End Function

        ''' <summary>
        ''' Builds and solves a 10×10 linear system for column-2 species 0 to 9 at a fixed [H+].
        ''' Because [H+] is fixed, every equilibrium becomes linear.
        ''' </summary>
        Public Sub LUMatrix(ByVal surface_pH As Double)

            wc.concSpecies(10, 2) = 10 ^ (-surface_pH)
            Dim i As Integer
            Dim n As Integer = 10
            Dim D As Integer
            Dim INDX(n - 1) As Integer
            Dim a(n - 1, n - 1) As Double
            Dim Cv(n - 1) As Double
            ' Row 0 is the species-0 balance: transport in plus the forward pore reaction, against
            ' the backward reaction from species 1.
            a(0, 0) = ms.kT(0) + kf_CO2_hys * cplg.porosity(2)
            a(0, 1) = -kb_CO2_hys * cplg.porosity(2)
            ' Row 1 conserves the combined flux of species 0 to 3.
            a(1, 0) = ms.kT(0)
            a(1, 1) = ms.kT(1)
            a(1, 2) = ms.kT(2)
            a(1, 3) = ms.kT(3)
            ' Rows 2 and 3 are equilibria, K·c_prev = [H+]·c_next. At pH 4 this gives c2 =
            ' K_CO2_ca·c1/1e-4.
            a(2, 1) = crc.K_CO2_ca
            a(2, 2) = -wc.concSpecies(10, 2)
            a(3, 2) = crc.K_CO2_bi
            a(3, 3) = -wc.concSpecies(10, 2)
            ' Rows 4 to 6 repeat the flux-plus-equilibria pattern for species 4 to 6, and rows 7
            ' to 8 do the same for species 7 to 8.
            a(4, 4) = ms.kT(4)
            a(4, 5) = ms.kT(5)
            a(4, 6) = ms.kT(6)
            a(5, 4) = crc.K_H2S_hs
            a(5, 5) = -wc.concSpecies(10, 2)
            a(6, 5) = crc.K_H2S_hsa
            a(6, 6) = -wc.concSpecies(10, 2)
            a(7, 7) = ms.kT(7)
            a(7, 8) = ms.kT(8)
            a(8, 7) = crc.K_HAc_ha
            a(8, 8) = -wc.concSpecies(10, 2)
            ' Row 9 is [H+]·c9 = Kwa_H2O, so c9 = Kwa_H2O/[H+].
            a(9, 9) = wc.concSpecies(10, 2)


            Cv(0) = ms.kT(0) * wc.concSpecies(0, 0)
            Cv(1) = ms.kT(0) * wc.concSpecies(0, 0) + ms.kT(1) * wc.concSpecies(1, 0) + ms.kT(2) * wc.concSpecies(2, 0) + ms.kT(3) * wc.concSpecies(3, 0)
            Cv(2) = 0.0#
            Cv(3) = 0.0#
            Cv(4) = ms.kT(4) * wc.concSpecies(4, 0) + ms.kT(5) * wc.concSpecies(5, 0) + ms.kT(6) * wc.concSpecies(6, 0)
            Cv(5) = 0.0#
            Cv(6) = 0.0#
            Cv(7) = ms.kT(7) * wc.concSpecies(7, 0) + ms.kT(8) * wc.concSpecies(8, 0)
            Cv(8) = 0.0#
            Cv(9) = crc.Kwa_H2O


            ' Precipitation into the scale lowers the transported totals for the species 0 to 3
            ' group and the species 4 to 6 group.
            If (cplg.Delta_scale > 0) Then
                Cv(1) = Cv(1) - (1 - cplg.porosity(2)) * CR * cplg.fraction_FeCO3(2) * 0.001 / 31536000.0 * 3900 / 0.116 * 0.001
                Cv(4) = Cv(4) - (1 - cplg.porosity(2)) * CR * cplg.fraction_FeS(2) * 0.001 / 31536000.0 * 4200 / 0.087911 * 0.001
            End If

            LUDCMP(a, n, INDX, D)
            LUBKSB(a, n, INDX, Cv)
            ' Only indices 0 to 9 are written here. Index 10 was set above, and index 11 is set by
            ' fx_Hplus.
            For i = 0 To n - 1
                wc.concSpecies(i, 2) = Cv(i)
            Next i
        End Sub

        ''' <summary>
        ''' Each cathodic current is ke·porosity·(c/concref)^order·10^(−E/b), with orders 1, 0.2,
        ''' 0.5 and 0.5.
        ''' </summary>
        Public Sub CurrentDensity_cathodic(ByVal E As Double)

            i_HPlus = ke_HPlus * cplg.porosity(2) * (wc.concSpecies(10, 2) / concref_HPlus) ^ 1 * 10 ^ (-E / b_HPlus)
            i_H2S = ke_H2S * cplg.porosity(2) * (wc.concSpecies(4, 2) / concref_H2S) ^ 0.2 * 10 ^ (-E / b_H2S)
            i_HAc = ke_HAc * cplg.porosity(2) * (wc.concSpecies(7, 2) / concref_HAc) ^ 0.5 * 10 ^ (-E / b_HAc)
            i_H2CO3 = ke_H2CO3 * cplg.porosity(2) * (wc.concSpecies(1, 2) / concref_H2CO3) ^ 0.5 * 10 ^ (-E / b_H2CO3)

            ' Water reduction has no concentration factor, which matches the bare ke_H2O term in
            ' lgEcorr.
            i_H2O = ke_H2O * cplg.porosity(2) * 10 ^ (-E / b_H2O)
        End Sub

        ''' <summary>
        ''' At the Ecorr from fx_Hplus this equals the sum of the cathodic currents, because
        ''' porosity cancels on both sides.
        ''' </summary>
        Public Sub CurrentDensity_anodic(ByVal E As Double)
            i_Fe = cplg.porosity(2) * ke_Fe * 10 ^ (E / b_Fe)
        End Sub

        ''' <summary>
        ''' The result is near zero, up to rounding, when the currents were last computed at that
        ''' Ecorr.
        ''' </summary>
        Public Sub getNetCurrentDensity()
            i_net = i_Fe - i_HPlus - i_H2S - i_H2CO3 - i_H2O - i_HAc
        End Sub

        ''' <summary>
        ''' Applies the Arrhenius factor exp(−Ea·1000/R·(1/T − 1/Tref)), which is 1 at 20 °C. Each
        ''' cathodic ke also multiplies by concref_HPlus^0.5 = 0.01.
        ''' </summary>
        Public Sub calculateConstant()
            Dim gd As New GlobalData()

            Dim ioref_Fe, iorefFeCO3, iorefFeS As Double

            Dim a, fe, C, Beta As Double
            a = 1.555440983 * 10 ^ 9
            fe = 4
            C = 3.83
            Beta = 3.5 * 10 ^ 6
            Dim z As Double = 4

            ' With H2S present, iref_Fe is a coverage term. For example, c5 = 1e-6 gives 3.5/4.5 ≈
            ' 0.778, and divided by z = 4 this is ≈ 0.194. The three branches cover every
            ' combination of pH2S and pCO2.
            If wc.pH2S <> 0 Then
                Dim FeSgrowth As Double
                FeSgrowth = ((Beta * wc.concSpecies(5, 0)) / (1 + (Beta * wc.concSpecies(5, 0))))
                iref_Fe = ((1 / z) * FeSgrowth)
            ElseIf wc.pH2S = 0 And wc.pCO2 = 0 Then
                ' Arguments map by position: conc is c9, k = 1.555e9, a = 4 and f = 3.83, so the
                ' parameter names inside the function do not follow the local names here.
                ioref_Fe = getioref_Frumkin(wc.concSpecies(9, 0), a, fe, C)
                iref_Fe = ioref_Fe
            ElseIf wc.pH2S = 0 And wc.pCO2 <> 0 Then
                ioref_Fe = 1.0#
                iref_Fe = ioref_Fe
            End If
            tref_Fe = 20
            ActivEnergy_Fe = 37.5
            ' At 20 °C b_Fe ≈ 0.0388 V, and b_HPlus and the other cathodic slopes ≈ 0.116 V.
            b_Fe = 2.303 * 8.3143 * (crc.temp + 273.15) / 96485.0 / 1.5
            ' The factor 10^(0.488/b_Fe) is about 10^12.6 at 20 °C.
            ke_Fe = iref_Fe * Math.Exp(-ActivEnergy_Fe * 1000 / 8.3143 * (1 / (crc.temp + 273.15) - 1 / (tref_Fe + 273.15))) * 10 ^ (0.488 / b_Fe)
            'pH        
            iref_HPlus = 3 * 10 ^ (-2)
            tref_HPlus = 20
            concref_HPlus = 10 ^ (-4)
            ActivEnergy_HPlus = 30
            b_HPlus = 2.303 * 8.3143 * (crc.temp + 273.15) / 96485.0 / 0.5
            ke_HPlus = iref_HPlus * Math.Exp(-ActivEnergy_HPlus * 1000 / 8.3143 * (1 / (crc.temp + 273.15) - 1 / (tref_HPlus + 273.15))) * (concref_HPlus ^ 0.5)
            mratio = b_HPlus / b_Fe 'm_H++/m_Fe++

            'H2S
            iref_H2S = 6 * 10 ^ (-4)
            concref_H2S = 10 ^ (-4)
            tref_H2S = 20
            ActivEnergy_H2S = 60
            b_H2S = 2.303 * 8.3143 * (crc.temp + 273.15) / 96485.0 / 0.5
            ke_H2S = iref_H2S * Math.Exp(-ActivEnergy_H2S * 1000 / 8.3143 * (1 / (crc.temp + 273.15) - 1 / (tref_H2S + 273.15))) * (concref_HPlus ^ 0.5)

            'H2CO3
            iref_H2CO3 = 1.4 * 10 ^ (-2)
            ' The presence of H2S cuts the H2CO3 reference current to a fifth. HAc below gets the
            ' same treatment.
            If wc.pH2S <> 0 Then
                iref_H2CO3 = 0.2 * iref_H2CO3
            Else
                iref_H2CO3 = 1.4 * 10 ^ (-2)
            End If
            concref_H2CO3 = 10 ^ (-4)
            tref_H2CO3 = 20
            ActivEnergy_H2CO3 = 50
            b_H2CO3 = 2.303 * 8.3143 * (crc.temp + 273.15) / 96485.0 / 0.5
            ke_H2CO3 = iref_H2CO3 * Math.Exp(-ActivEnergy_H2CO3 * 1000 / 8.3143 * (1 / (crc.temp + 273.15) - 1 / (tref_H2CO3 + 273.15))) * (concref_HPlus ^ 0.5)

            ' (1+e^(−2x))/(1−e^(−2x)) is coth(x) with x = Delta_m(1)/Delta_r. This grows without
            ' bound as Delta_m(1) approaches 0.
            flowfactor = (1 + Math.Exp(-2 * ms.Delta_m(1) / ms.Delta_r)) / (1 - Math.Exp(-2 * ms.Delta_m(1) / ms.Delta_r))
            ilimreactionH2CO3 = flowfactor * 96485.0 * wc.concSpecies(0, 0) * 1000 * (ms.Diff(1) * crc.K_CO2_hy * crc.kf_CO2_hy) ^ 0.5


            If wc.pCO2 > 0 Then
                ' Picks the forward pore rate so that species 0 transport matches the limiting
                ' reaction current. kb_CO2_hys keeps the kf/kb ratio of crc.
                Dim Kf_CO2_eff_hys_organic_salt As Double = (ms.km(0) * wc.concSpecies(0, 0) + ms.km(1) * wc.concSpecies(1, 0) - ilimreactionH2CO3 / (96485.0 * 1000.0#)) / ms.km(0)
                kf_CO2_hys = ms.km(0) * (wc.concSpecies(0, 0) - Kf_CO2_eff_hys_organic_salt) / Kf_CO2_eff_hys_organic_salt
                kb_CO2_hys = kf_CO2_hys / crc.kf_CO2_hy * crc.kb_CO2_hy
            End If
            'HAC
            iref_HAc = 4 * 10 ^ (-2)
            If wc.pH2S <> 0 Then
                iref_HAc = 0.2 * iref_HAc
            Else
                iref_HAc = iref_HAc
            End If

            concref_HAc = 1.42 * 10 ^ (-3)
            tref_HAc = 20
            ActivEnergy_HAc = 55
            ' This is −2.303RT/F·pH using wc.pH(2) as it stands before SurfacepH runs. At 25 °C
            ' and pH 4 it gives ≈ −0.237 V.
            Erev_HAc = -2.303 * 8.3143 * (crc.temp + 273.15) / 96485.0 * wc.pH(2)
            b_HAc = 2.303 * 8.3143 * (crc.temp + 273.15) / 96485.0 / 0.5
            ke_HAc = iref_HAc * Math.Exp(-ActivEnergy_HAc * 1000 / 8.3143 * (1 / (crc.temp + 273.15) - 1 / (tref_HAc + 273.15))) * (concref_HPlus ^ 0.5)


            'H2O reaction
            iref_H2O = 2 * 10 ^ (-5)
            iref_H2O_H2S = 1 * 10 ^ (-6)
            iref_H2O_H2CO3 = 1 * 10 ^ (-4)

            tref_H2O = 20
            ActivEnergy_H2O = 30
            ActivEnergy_H2O_H2S = 90
            Erev_H2S = -2.303 * 8.3143 * (crc.temp + 273.15) / 96485.0 * wc.pH(2)
            b_H2O = 2.303 * 8.3143 * (crc.temp + 273.15) / 96485.0 / 0.5

            If wc.pH2S <> 0 Then
                ' concref_H2S^0.1 = 10^(−0.4) ≈ 0.398, paired with the higher 90 kJ/mol activation
                ' energy.
                ke_H2O = iref_H2O_H2S * Math.Exp(-ActivEnergy_H2O_H2S * 1000 / 8.3143 * (1 / (crc.temp + 273.15) - 1 / (tref_H2O + 273.15))) * concref_H2S ^ (0.1) * (concref_HPlus ^ 0.5)
            ElseIf wc.pH2S = 0 And wc.pCO2 = 0 Then
                ke_H2O = iref_H2O * Math.Exp(-ActivEnergy_H2O * 1000 / 8.3143 * (1 / (crc.temp + 273.15) - 1 / (tref_H2O + 273.15))) * (concref_HPlus ^ 0.5)
            ElseIf wc.pH2S = 0 And wc.pCO2 > 0 Then
                ke_H2O = iref_H2O_H2CO3 * Math.Exp(-ActivEnergy_H2O * 1000 / 8.3143 * (1 / (crc.temp + 273.15) - 1 / (tref_H2O + 273.15))) * (concref_HPlus ^ 0.5)
            End If

        End Sub

        'get io,ref (exchange current density) based on Frumkin model
        Public Shared Function getioref_Frumkin(ByVal conc As Double, ByVal k As Double, ByVal a As Double, ByVal f As Double) As Double
            ' Bisects g(θ) = k·conc − aθ/(1−aθ)·e^(−f·aθ) on [1e-8, 1/a]. The upper end is where
            ' aθ reaches 1, and midpoints stay below it.
            Dim ioref_Fe As Double

            Dim low_a As Double = 10 ^ (-8)
            Dim high_a As Double = 1 / a
            Dim FeS_a As Double
            Dim tempFeS_a As Double
            Dim innerbracket, fctemp As Double
            Do
                FeS_a = low_a
                innerbracket = k * conc - (a * FeS_a / (1 - (a * FeS_a)) * Math.Exp(-f * a * FeS_a))
                tempFeS_a = (low_a + high_a) / 2.0#
                fctemp = k * conc - (a * tempFeS_a / (1 - (a * tempFeS_a)) * Math.Exp(-f * a * tempFeS_a))
                If innerbracket * fctemp > 0 Then
                    low_a = tempFeS_a
                    high_a = high_a
                Else
                    high_a = tempFeS_a
                End If
            Loop Until Math.Abs(innerbracket) / conc < 0.1
            ' The loop stops on the relative residual at the lower bound, |g(low)|/conc < 0.1. It
            ' returns the last midpoint, not that bound.
            ioref_Fe = tempFeS_a
            Return ioref_Fe
        End Function

        ''' <summary>
        ''' Factors a in place into a unit-lower L (below the diagonal) and U (on and above it),
        ''' using row pivoting scaled by each row's largest entry. INDX records the row swapped into
        ''' each position.
        ''' </summary>
        Public Shared Sub LUDCMP(ByRef a As Double(,), ByVal n As Integer, ByRef INDX As Integer(), ByVal D As Integer)
            Dim TINY As Double = 1.0E-20
            ' The fixed size limits n to 101 rows.
            Dim VV(100) As Double

            Dim i, j, k As Integer
            Dim imax As Integer = Nothing
            Dim aamax, dum As Double
            Dim sum_loc, AAAA As Double
            ' D is passed ByVal, so the parity computed here never reaches the caller.
            D = 1
            ReDim INDX(n - 1)
            For i = 0 To n - 1
                aamax = 0.0#
                For j = 0 To n - 1
                    If Math.Abs(a(i, j)) > aamax Then aamax = Math.Abs(a(i, j))
                Next j
                VV(i) = 1.0# / aamax
            Next
            For j = 0 To n - 1
                If j > 0 Then
                    For i = 0 To j - 1
                        sum_loc = a(i, j)
                        If (i > 0) Then
                            For k = 0 To i - 1
                                sum_loc = sum_loc - a(i, k) * (a(k, j))
                            Next k
                            a(i, j) = sum_loc
                        End If
                    Next i
                End If
                aamax = 0.0#
                For i = j To n - 1
                    sum_loc = a(i, j)
                    If (j > 0) Then
                        For k = 0 To j - 1
                            sum_loc = sum_loc - a(i, k) * (a(k, j))
                        Next k
                        a(i, j) = sum_loc
                    End If
                    AAAA = (VV(i)) * Math.Abs(sum_loc)
                    ' The >= test picks the last row among equal scaled pivots.
                    If ((AAAA) >= aamax) Then
                        imax = i
                        aamax = AAAA
                    End If
                Next i
                If (j <> imax) Then
                    For k = 0 To n - 1
                        dum = a(imax, k)
                        a(imax, k) = a(j, k)
                        a(j, k) = dum
                    Next k
                    D = -(D)
                    VV(imax) = VV(j)
                End If
                INDX(j) = imax
                If (j <> n - 1) Then
                    ' A zero pivot becomes 1e-20 so the division stays finite.
                    If (a(j, j) = 0.0#) Then a(j, j) = TINY
                    dum = 1.0# / (a(j, j))
                    For i = j + 1 To n - 1
                        a(i, j) = a(i, j) * dum
                    Next i
                End If
            Next
            If ((a(n - 1, n - 1)) = 0.0#) Then a(n - 1, n - 1) = TINY
        End Sub

        ''' <summary>
        ''' Solves using the factors and INDX from LUDCMP, overwriting B with the solution. The
        ''' permutation is undone while doing forward substitution.
        ''' </summary>
        Public Shared Sub LUBKSB(ByRef a As Double(,), ByVal n As Integer, ByRef INDX As Integer(), ByRef B As Double())
            ' ii marks the first nonzero right-hand entry, so the earlier zero terms are skipped
            ' in the forward sums.
            Dim ii As Integer = -1
            Dim ip As Double
            Dim sumLUBKSB As Double
            Dim i, j As Integer
            For i = 0 To n - 1
                ip = INDX(i)
                sumLUBKSB = B(ip)
                B(ip) = B(i)
                If (ii <> -1) Then
                    For j = ii To i - 1
                        sumLUBKSB = sumLUBKSB - a(i, j) * B(j)
                    Next j
                ElseIf (sumLUBKSB <> 0.0#) Then
                    ii = i
                End If
                B(i) = sumLUBKSB
            Next
            ' Back substitution divides by U's diagonal, which LUDCMP keeps nonzero.
            For i = n - 1 To 0 Step -1
                sumLUBKSB = B(i)
                If i < n - 1 Then
                    For j = i + 1 To n - 1
                        sumLUBKSB = sumLUBKSB - a(i, j) * B(j)
                    Next j
                End If
                B(i) = sumLUBKSB / (a(i, i))
            Next i
        End Sub

    End Class
End Namespace
