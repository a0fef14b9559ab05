Namespace steadystate

    ''' <summary>
    ''' A cathodic curve of the steady-state model, returned as a positive current density in
    ''' A/m^2 at a potential E in V vs SHE. Charge transfer follows the transient model's kinetics
    ''' (ElectroChemicalModel.calculateConstant / CurrentDensity_cathodic, same constants):
    ''' i_ct = iref x exp(-Ea/R (1/T - 1/293.15)) x 0.01 x (c / cref)^order x 10^(-E / b), with
    ''' b = 2.303RT/(0.5F) and c the bulk concentration in mol/L. Where the model offers a
    ''' mass-transfer (or, for H2CO3, hydration) limit, the two act in series:
    ''' 1/i = 1/i_ct + 1/i_lim. Water needs no limit; oxygen, whose reversible potential lies far
    ''' above the swept range, is taken at its mass-transfer limit.
    ''' </summary>
    Public Class CathodicReaction

        Private mModel As SteadyStateModel
        Private mCurveName As String
        ''' <summary>Charge-transfer current density at 0 V vs SHE [A/m^2].</summary>
        Private ke As Double
        ''' <summary>Tafel slope [V/decade].</summary>
        Private b As Double

        ''' <summary>Share of this curve in the total cathodic current at the corrosion potential.</summary>
        Public Property Contribution As Double

        Public ReadOnly Property curveName As String
            Get
                Return mCurveName
            End Get
        End Property

        ''' <summary>Creates the curve and registers it with the model (a name already held is skipped there).</summary>
        Public Sub New(ByVal model As SteadyStateModel, ByVal curveName As String)
            mModel = model
            mCurveName = curveName
            model.AddCathodicReactionCurve(Me)
        End Sub

        ''' <summary>
        ''' Works out the kinetic constants from the model's temperature and bulk water. Must run
        ''' after the model's Initialize. Returns False when the reactant is absent or the name has
        ''' no kinetics, so the model drops the curve.
        ''' </summary>
        Public Function Initialize() As Boolean
            Dim T As Double = mModel.temperature
            Dim h2s As Boolean = mModel.isH2S
            b = 2.303 * 8.3143 * T / 96485.0 / 0.5

            Select Case mCurveName
                Case "H+_reduction"
                    Dim conc As Double = 10 ^ (-mModel.pH)
                    ke = kineticConstant(0.03, 30, T) * (conc / 0.0001)
                    Return conc > 0
                Case "H2S_reduction"
                    ke = kineticConstant(0.0006, 60, T) * (mModel.concH2S / 0.0001) ^ 0.2
                    Return mModel.concH2S > 0
                Case "H2CO3_reduction"
                    ke = kineticConstant(If(h2s, 0.2 * 0.014, 0.014), 50, T) * (mModel.concH2CO3 / 0.0001) ^ 0.5
                    Return mModel.concH2CO3 > 0
                Case "HAc_reduction"
                    ke = kineticConstant(If(h2s, 0.2 * 0.04, 0.04), 55, T) * (mModel.concHAc / 0.00142) ^ 0.5
                    Return mModel.concHAc > 0
                Case "H2O_reduction"
                    If h2s Then
                        ke = kineticConstant(0.000001, 90, T) * 0.0001 ^ 0.1
                    ElseIf mModel.P_CO2 = 0 Then
                        ke = kineticConstant(0.00002, 30, T)
                    Else
                        ke = kineticConstant(0.0001, 30, T)
                    End If
                    Return True
                Case "O2_reduction"
                    Return mModel.Conc_O2 > 0
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Reference exchange current [A/m^2] corrected from 20 C to T [K] with the activation
        ''' energy [kJ/mol], times 0.01 (the square root of the 1e-4 mol/L H+ reference) as in the
        ''' transient model.
        ''' </summary>
        Private Shared Function kineticConstant(ByVal iref As Double, ByVal activationEnergy As Double, ByVal T As Double) As Double
            Return iref * Math.Exp(-activationEnergy * 1000 / 8.3143 * (1 / T - 1 / 293.15)) * 0.0001 ^ 0.5
        End Function

        ''' <summary>Cathodic current density [A/m^2, positive] at the potential E [V vs SHE].</summary>
        Public Function getCurrentDensity(ByVal E As Double) As Double
            Dim ict As Double = ke * 10 ^ (-E / b)
            Select Case mCurveName
                Case "H+_reduction"
                    Return 1 / (1 / ict + 1 / mModel.getlimitcur_Hplus())
                Case "H2S_reduction"
                    Return 1 / (1 / ict + 1 / mModel.getlimitcur_H2S())
                Case "H2CO3_reduction"
                    Return 1 / (1 / ict + 1 / mModel.getlimitcur_H2CO3())
                Case "HAc_reduction"
                    Return 1 / (1 / ict + 1 / mModel.getlimitcur_HAc())
                Case "O2_reduction"
                    Return mModel.getlimitcur_O2()
                Case Else
                    Return ict
            End Select
        End Function

    End Class
End Namespace
