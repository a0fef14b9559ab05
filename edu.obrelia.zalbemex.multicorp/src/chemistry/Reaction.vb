Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources

Namespace chemistry
''' <summary>
''' A homogeneous reaction of the water chemistry: its stoichiometry (species name to coefficient,
''' negative for reactants) and its forward and backward rate constants at the case temperature.
''' The transport solver reads the rates and the stoichiometric matrix from these.
''' </summary>
<Serializable()> Public MustInherit Class Reaction

    Protected mModel As ChemistryModel
    Protected mSpecStoich As New Dictionary(Of String, Integer)
    Protected fwRate As Double
    Protected bwRate As Double

    Public Sub New(ByVal model As ChemistryModel)
        mModel = model
        buildStoich()
    End Sub

    Public MustOverride Sub buildStoich()
    Public MustOverride Sub calculateReactionRates()

    ''' <summary>The case temperature in Celsius.</summary>
    Protected Function getTemperature() As Double
        Return mModel.getCorrosionCase().getParameter(NameList.TEMPERATURE).getDoubleValue()
    End Function

    Public Function getForwardReactionRate() As Double
        Return fwRate
    End Function

    Public Function getBackwardRectionRate() As Double
        Return bwRate
    End Function

    ''' <summary>Stoichiometric coefficient of a species in this reaction, 0 when it takes no part.</summary>
    Public Function getSpecStoichPos(ByVal specName As String) As Integer
        If mSpecStoich.ContainsKey(specName) Then
            Return mSpecStoich(specName)
        End If
        Return 0
    End Function

    ''' <summary>The case-file line of this reaction: forward and backward rate constants.</summary>
    Public Function generateEquationDesc() As String
        Return fwRate.ToString(AbstractModel.caseFileNumberFormat) & NameList.CASE_FILE_DATA_SEPARATOR & _
               bwRate.ToString(AbstractModel.caseFileNumberFormat)
    End Function
End Class
End Namespace
