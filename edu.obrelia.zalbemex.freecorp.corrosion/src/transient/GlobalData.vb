Namespace transient
    ''' <summary>
    ''' Data shared by the transient model's classes: the charge of each concSpecies row, the
    ''' potential gradient solved by ElectroChemicalModel, the test equipment that picks the
    ''' mass-transfer correlation, and the species offered as output options.
    ''' </summary>
    Public Class GlobalData

        ''' <summary>Charge number of each concSpecies row (0 to 20); FreeCorpModel.prepareSimulation fills it.</summary>
        Public Shared Zcharge(20) As Double

        ''' <summary>Potential gradient [V/m] at the bulk (0), in the scale (1) and at the surface (2).</summary>
        Public Shared potentialGradient(2) As Double

        ''' <summary>Equipment whose mass-transfer correlation MassTransferConstants.getKm uses.</summary>
        Public Enum equipmentType
            RCE
            pipeline
            stirBar
        End Enum

        ''' <summary>Water species in the order of the concSpecies rows (co2 = 0 ... cl = 13), then the other ions.</summary>
        Public Enum species
            co2
            h2co3
            hco3
            co3
            h2s
            hs
            s2
            hac
            ac
            oh
            h
            fe
            na
            cl
            ca
            ba
            kk
            Mg
            Sr
            so4
        End Enum

        Public Sub New()
        End Sub

    End Class
End Namespace
