Imports edu.obrelia.zalbemex.freecorp.corrosion.transient

Namespace steadystate

    ''' <summary>
    ''' An anodic curve of the steady-state model. The one curve the model names,
    ''' "Iron_dissolution" (Fe -> Fe2+ + 2e-), is under charge-transfer (Tafel) control:
    ''' i = ke x 10^(E / b), E in V vs SHE, i in A/m^2. The constants are those of the transient
    ''' model (ElectroChemicalModel.calculateConstant): reversible potential -0.488 V, Tafel slope
    ''' 2.303RT/(1.5F), activation energy 37.5 kJ/mol with a 20 C reference, and a reference
    ''' exchange current that depends on the water: adsorbed HS- with H2S, 1 A/m^2 with CO2, and
    ''' the Frumkin coverage by OH- (so by pH) without either gas.
    ''' </summary>
    Public Class AnodicReaction

        Private mModel As SteadyStateModel
        Private mCurveName As String
        ''' <summary>Current density at 0 V vs SHE [A/m^2].</summary>
        Private ke As Double
        ''' <summary>Tafel slope [V/decade].</summary>
        Private b As Double

        Public ReadOnly Property curveName As String
            Get
                Return mCurveName
            End Get
        End Property

        ''' <summary>Creates the curve and registers it with the model (a name already held is skipped there).</summary>
        Public Sub New(ByVal model As SteadyStateModel, ByVal curveName As String)
            mModel = model
            mCurveName = curveName
            model.AddAnodicReactionCurve(Me)
        End Sub

        ''' <summary>
        ''' Works out the kinetic constants from the model's temperature and water. Must run after
        ''' the model's Initialize. Returns False for a curve name that has no kinetics, so the
        ''' model drops it.
        ''' </summary>
        Public Function Initialize() As Boolean
            If mCurveName <> "Iron_dissolution" Then Return False

            Dim T As Double = mModel.temperature
            Dim iref As Double
            If mModel.isH2S Then
                ' Coverage by adsorbed HS-, Langmuir form, over 4 sites.
                Dim FeSgrowth As Double = 3500000.0 * mModel.concHS / (1 + 3500000.0 * mModel.concHS)
                iref = FeSgrowth / 4
            ElseIf mModel.P_CO2 = 0 Then
                iref = ElectroChemicalModel.getioref_Frumkin(mModel.concOH, 1555440983.0, 4, 3.83)
            Else
                iref = 1.0
            End If

            b = 2.303 * 8.3143 * T / 96485.0 / 1.5
            ke = iref * Math.Exp(-37.5 * 1000 / 8.3143 * (1 / T - 1 / 293.15)) * 10 ^ (0.488 / b)
            Return True
        End Function

        ''' <summary>Anodic current density [A/m^2] at the potential E [V vs SHE].</summary>
        Public Function getCurrentDensity(ByVal E As Double) As Double
            Return ke * 10 ^ (E / b)
        End Function

    End Class
End Namespace
