Imports edu.obrelia.zalbemex.common
Imports edu.obrelia.zalbemex.modeling.basemodel

<Serializable()>
Public MustInherit Class GasLiquidFlowCharacteristics
    Inherits basemodel.FlowCharacteristics


    ''' <summary>
    ''' This base never assigns it; subclasses hold their gas-liquid model here.
    ''' </summary>
    Protected mGasLiquidModel As GasLiquidFlow

End Class
