Imports edu.obrelia.zalbemex.common
Imports edu.obrelia.zalbemex.modeling.basemodel

<Serializable()>
Public MustInherit Class GasLiquidFlowCharacteristics
    Inherits basemodel.FlowCharacteristics


    ''' <summary>
    ''' The gas-liquid model whose parameters and geometry functions the subclasses use.
    ''' </summary>
    Protected mGasLiquidModel As GasLiquidFlow

    Public Sub New(ByVal glf As GasLiquidFlow, ByRef section As linetopography.PipeSection)
        MyBase.New(glf, section)
        mGasLiquidModel = glf
    End Sub

End Class
