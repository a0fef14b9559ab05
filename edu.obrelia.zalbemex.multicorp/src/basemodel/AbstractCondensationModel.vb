Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources

Namespace basemodel

    ''' <summary>
    ''' A condensation model of the case: the condensation at the top of the line, the heat lost
    ''' through the wall and its insulation, and the water chemistry of the condensed liquid.
    ''' </summary>
    <Serializable()> Public MustInherit Class AbstractCondensationModel
        Inherits AbstractModel

        ''' <summary>The water chemistry of the liquid condensed at the top of the line.</summary>
        Protected mTLCCompositionModel As ChemistryModel

        Public Sub New()
            mModelName = NameList.MODEL_NAME_CONDENSATION
            mModelType = NameList.MODEL_TYPE_CONDENSATION
        End Sub

        Public ReadOnly Property CompositionModel As ChemistryModel
            Get
                Return mTLCCompositionModel
            End Get
        End Property

        Public Overrides Function getModelType() As String
            Return NameList.MODEL_TYPE_CONDENSATION
        End Function

        ''' <summary>The composition the corrosion models take at the top of the line.</summary>
        Public Overridable Function getComposition() As ChemistryModel
            Return mTLCCompositionModel
        End Function

        ''' <summary>The amount condensed over the current pipe step.</summary>
        Public MustOverride Function calcCondensationAmount() As Double

        ''' <summary>Heat lost through the wall; flag 1 takes the partial-burial interface temperature.</summary>
        Public MustOverride Function calculateHeatLoss(Optional ByVal PartialBurialFlag As Integer = 0) As Double

        Public MustOverride Sub addInsulationLayer()

        Public MustOverride Sub removeInsulationLayer()

        Public Overrides Sub addSection()
        End Sub

        Public Overrides Sub addSection(ByVal modelName As String, Optional ByVal displayName As String = Nothing)
        End Sub

    End Class
End Namespace
