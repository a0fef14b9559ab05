' Derives per-species diffusion and mass-transfer coefficients for a flow setup, and builds bulk
' water concentrations for a transient corrosion model. MassTransferConstants scales 21 reference
' diffusivities by a temperature correction. It turns each one into a flow coefficient from a
' Reynolds–Schmidt correlation chosen by equipment type, a scale-layer coefficient, their series
' combination and a boundary-layer thickness. WaterChemistry fills column 0 of a species-by-column
' concentration table, either from pH, gas pressures and equilibrium constants or from an external
' chemistry model, then sets dissolved iron from input or from solubility. Both classes share one
' species index order and read constants from a ChemicalReactionConstant.
Imports System.Math
Imports edu.obrelia.zalbemex.corrosion.Utility

Namespace transient
    Public Class MassTransferConstants
        Dim t As Double 'temperature in K
        Dim et As GlobalData.equipmentType
        Dim velocity As Double
        Dim diam As Double
        Dim rpm As Double
        Dim waterviscosity As Double
        Dim waterdensity As Double

        Dim diffTcorrection As Double
        Dim pCo2 As Double
        Dim ionic As Double

        ''' <summary>
        ''' Each array has 21 slots indexed by species, in the order listed in calculateconstant.
        ''' </summary>
        Public Diffref(20) As Double
        Public Diff(20) As Double
        Public km(20) As Double
        Public Delta_m(20) As Double
        Public kT(20) As Double
        Public ks(20) As Double
        Public Delta_x As Double
        Public Delta_r As Double

        Dim crc As ChemicalReactionConstant
        Dim cplg As CorrosionProductLayersGrowth

        Public Sub New(ByVal crc As ChemicalReactionConstant, ByVal cplg As CorrosionProductLayersGrowth, ByVal et As GlobalData.equipmentType, ByVal velocity As Double, ByVal rpm As Double, ByVal diam As Double, ByVal diffTCorr As Double, ByVal waterdensity As Double, ByVal waterviscosity As Double)
            Me.crc = crc
            Me.cplg = cplg
            Me.et = et
            Me.velocity = velocity
            Me.diam = diam
            Me.rpm = rpm
            Me.diffTcorrection = diffTCorr
            Me.waterdensity = waterdensity
            Me.waterviscosity = waterviscosity
            ' Every slot gets a default first, so slots 14 to 20, which calculateconstant never
            ' lists, still get nonzero coefficients. calculateconstant must run last because it
            ' reads crc.kb_CO2_hy and cplg.Delta_scale_m.
            Diffref = Enumerable.Repeat(1.0E-09, 21).ToArray()
            calculateconstant()
        End Sub


        Sub calculateconstant()
            Diffref(0) = 1.96 * 10 ^ -9 'CO2
            Diffref(1) = 2.0 * 10 ^ -9 'H2CO3
            Diffref(2) = 1.105 * 10 ^ -9 'HCO3
            Diffref(3) = 9.2 * 10 ^ -10 'CO3
            Diffref(10) = 9.31 * 10 ^ -9 'H+
            Diffref(9) = 5.26 * 10 ^ -9 'OH-
            Diffref(4) = 1.61 * 10 ^ -9 'H2S
            Diffref(5) = 2.0 * 10 ^ -9 'HS-
            Diffref(6) = 2.0 * 10 ^ -9 'S 2-
            Diffref(7) = 1.24 * 10 ^ -9 'HAC
            Diffref(8) = 1.089 * 10 ^ -9 'AC-
            Diffref(11) = 7.2 * 10 ^ -10 'Fe+2
            Diffref(12) = 1.334 * 10 ^ -9 'Na+
            Diffref(13) = 2.032 * 10 ^ -9 'Cl-

            For i = 0 To 20
                ' Each species' coefficients follow from its corrected diffusivity. Delta_m is the
                ' boundary-layer thickness implied by D/km; for example, D = 1e-9 and km = 1e-5
                ' give 1e-4.
                Diff(i) = Diffref(i) * diffTcorrection
                km(i) = getKm(Diff(i))
                ks(i) = getKs(Diff(i))
                kT(i) = getKT(Diff(i))
                Delta_m(i) = Diff(i) / km(i)
            Next
            ' Delta_x is one hundredth of the H+ (index 10) boundary layer. Delta_r is the square
            ' root of the H2CO3 diffusivity over crc's CO2 hydration rate constant.
            Delta_x = Delta_m(10) * 0.01
            Delta_r = Pow(Diff(1) / crc.kb_CO2_hy, 0.5)
        End Sub

        ''' <summary>
        ''' Computes km as Sh·D/diam, where Sh comes from a correlation in Re =
        ''' velocity·diam·density/viscosity and Sc = viscosity/(density·D). The coefficient and
        ''' exponents depend on the equipment type, and any other type returns 0.
        ''' </summary>
        Public Function getKm(ByVal Diff_i As Double) As Double
            Dim result As Double
            If et = GlobalData.equipmentType.RCE Then
                result = 0.0791 * Pow((velocity * diam * waterdensity / waterviscosity), 0.7) * Pow((waterviscosity / waterdensity / Diff_i), (0.356)) * Diff_i / diam
            ElseIf et = GlobalData.equipmentType.pipeline Then
                result = 0.0165 * Pow((velocity * diam * waterdensity / waterviscosity), 0.86) * Pow((waterviscosity / waterdensity / Diff_i), (0.33)) * Diff_i / diam
            ElseIf et = GlobalData.equipmentType.stirBar Then
                ' The stir bar uses diam/2·rpm/60 as its velocity term instead of the velocity
                ' field.
                result = 1.482201 * Pow(diam / 2.0 * rpm / 60.0 * diam * waterdensity / waterviscosity, 0.551096) * Pow(waterviscosity / waterdensity / Diff_i, 0.190522) * Diff_i / diam
            Else
                result = 0

            End If
            Return result
        End Function

        ''' <summary>
        ''' Scale-layer coefficient D/Delta_scale_m, floored at km/9 so a thick scale cannot push it
        ''' lower. With no scale (thickness zero or less) it is 0, and getKT then ignores it.
        ''' </summary>
        Public Function getKs(ByVal Diff_i As Double) As Double
            Dim result As Double
            Dim limitCoeff As Double
            limitCoeff = 1 / 9

            If cplg.Delta_scale_m > 0 Then
                result = Diff_i / cplg.Delta_scale_m
                If result < limitCoeff * getKm(Diff_i) Then
                    result = limitCoeff * getKm(Diff_i)
                End If
            Else
                result = 0
            End If
            Return result
        End Function

        Public Function getKT(ByVal Diff_i As Double) As Double
            Dim result As Double
            Dim limitCoeff As Double
            limitCoeff = 1 / 10

            If cplg.Delta_scale_m > 0 Then
                ' Flow and scale resistances add in series. Because getKs is floored at km/9, this
                ' is at least 1/(1/km + 9/km) = km/10, so the km/10 floor below is reached exactly
                ' when ks sits at its own floor.
                result = 1 / (1 / getKm(Diff_i) + 1 / getKs(Diff_i))
                If result < limitCoeff * getKm(Diff_i) Then
                    result = limitCoeff * getKm(Diff_i)
                End If
            Else
                ' Without scale, transport is limited by flow alone.
                result = getKm(Diff_i)
            End If
            Return result
        End Function
    End Class

    Public Class WaterChemistry
        Public concSpecies(20, 2) As Double 'x1000 store in mol/L
        Public pH(2) As Double
        Public pHb As Double
        Public pCO2 As Double
        Public HAcPPM As Double
        Public pH2S As Double
        Public FePPM As Double
        Dim Fetag As Boolean 'true means the water chemistry used soluble Iron concentration; false means using solubility control rather than soluble concentration
        Dim crc As ChemicalReactionConstant
        Public Sub New(ByVal crc As ChemicalReactionConstant, ByVal pHb As Double, ByVal pCO2 As Double, ByVal hacPPM As Double, ByVal pH2S As Double, ByVal FePPM As Double, ByVal Fetag As Boolean, ByVal concspecies(,) As Double)
            Me.crc = crc
            Me.pHb = pHb
            Me.pCO2 = pCO2
            Me.HAcPPM = hacPPM
            Me.pH2S = pH2S
            Me.FePPM = FePPM
            Me.Fetag = Fetag
            ' Arrays are reference types, so the caller's array replaces the declared one and sees
            ' every change. Slots this class never sets, such as 12 and 13, keep the caller's
            ' values.
            Me.concSpecies = concspecies

            calculatebulkConc()
        End Sub

        Public Sub calculatebulkConc()
            'based on input temperature, pH, gas pressures,
            pH(0) = pHb
            ' exp(-pH/0.4343) equals 10^-pH, since 0.4343 ≈ 1/ln 10; pH 4 gives about 1e-4. Every
            ' later species divides by or derives from this value, so it comes first.
            concSpecies(10, 0) = Exp(pHb * -1 / 0.4343)
            concSpecies(9, 0) = crc.Kwa_H2O / concSpecies(10, 0)
            ' Dissolved CO2 is the partial pressure times a solubility constant. Each later
            ' carbonate step multiplies by a dissociation constant and divides by [H+], giving
            ' H2CO3, then HCO3-, then CO3--.
            concSpecies(0, 0) = pCO2 * crc.K_CO2_sol
            concSpecies(1, 0) = crc.K_CO2_hy * concSpecies(0, 0)
            concSpecies(2, 0) = crc.K_CO2_ca * concSpecies(1, 0) / concSpecies(10, 0)
            concSpecies(3, 0) = crc.K_CO2_bi * concSpecies(2, 0) / concSpecies(10, 0)
            ' Converts ppm to molar units by dividing by 60 and then 1000.
            concSpecies(7, 0) = HAcPPM / 60 / 1000
            concSpecies(8, 0) = crc.K_HAc_ha * concSpecies(7, 0) / concSpecies(10, 0)
            ' H2S follows the same pattern: solubility, then two dissociation steps each divided
            ' by [H+].
            concSpecies(4, 0) = pH2S * crc.K_H2S_sol
            concSpecies(5, 0) = crc.K_H2S_hs * concSpecies(4, 0) / concSpecies(10, 0)
            concSpecies(6, 0) = crc.K_H2S_hsa * concSpecies(5, 0) / concSpecies(10, 0)

            If Fetag = True Then 'if using the soluble Fe concentration as boundary condition
                ' For example, 5 ppm gives 5/55.84/1e6·1000 ≈ 8.95e-5.
                concSpecies(11, 0) = (FePPM / 55.84 / 1000000) * 1000
            ElseIf Fetag = False Then
                ' Fe2+ is set by FeS solubility over [S2-] or ten times FeCO3 solubility over
                ' [CO3--], and the lower limit wins when both gases are present. If both pressures
                ' are zero, no branch runs and the slot keeps its earlier value.
                If pH2S > 0 And pCO2 > 0 Then
                    concSpecies(11, 0) = System.Math.Min(crc.Ksp_FeS_S / concSpecies(6, 0), 10 * crc.Ksp_FeCO3 / concSpecies(3, 0))
                ElseIf pH2S > 0 And pCO2 = 0 Then
                    concSpecies(11, 0) = crc.Ksp_FeS_S / concSpecies(6, 0)
                ElseIf pCO2 > 0 And pH2S = 0 Then
                    concSpecies(11, 0) = 10 * crc.Ksp_FeCO3 / concSpecies(3, 0)
                End If
            End If

            ' A common cap of 50/55.84/100 ≈ 0.00895 applies after either path.
            If concSpecies(11, 0) > 50 / 55.84 / 100 Then concSpecies(11, 0) = 50 / 55.84 / 100
        End Sub

        ''' <summary>
        ''' Fills column 0 like calculatebulkConc, but the concentrations come from the chemistry
        ''' model, including Na+ and Cl-. pH(0) still comes from pHb, and the iron branch still
        ''' tests the stored pCO2 and pH2S rather than the model's values.
        ''' </summary>
        Public Sub importBulkConc(ByVal chem As edu.obrelia.zalbemex.multicorp.basemodel.ChemistryModel)
            pH(0) = pHb
            concSpecies(10, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_H)
            concSpecies(9, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_OH)
            concSpecies(0, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_CO2)
            concSpecies(1, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_H2CO3)
            concSpecies(2, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_HCO3)
            concSpecies(3, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_CO3)
            concSpecies(7, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_HAC)
            concSpecies(8, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_AC)
            concSpecies(4, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_H2S)
            concSpecies(5, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_HS)
            concSpecies(6, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_S2)
            concSpecies(12, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_NA)
            concSpecies(13, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_Cl)

            If Fetag = True Then 'if using the soluble Fe concentration as boundary condition
                concSpecies(11, 0) = chem.getWaterSpeciesConcinMpL(modeling.globalresources.NameList.WATER_SPEC_FE2)
            ElseIf Fetag = False Then
                If pH2S > 0 And pCO2 > 0 Then
                    concSpecies(11, 0) = System.Math.Min(crc.Ksp_FeS_S / concSpecies(6, 0), 10 * crc.Ksp_FeCO3 / concSpecies(3, 0))
                ElseIf pH2S > 0 And pCO2 = 0 Then
                    concSpecies(11, 0) = crc.Ksp_FeS_S / concSpecies(6, 0)
                ElseIf pCO2 > 0 And pH2S = 0 Then
                    concSpecies(11, 0) = 10 * crc.Ksp_FeCO3 / concSpecies(3, 0)
                End If
            End If

            If concSpecies(11, 0) > 50 / 55.84 / 100 Then concSpecies(11, 0) = 50 / 55.84 / 100
        End Sub
    End Class
End Namespace
