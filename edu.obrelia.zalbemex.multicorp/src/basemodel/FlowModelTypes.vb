Imports edu.obrelia.zalbemex.modeling.globalresources

Namespace basemodel

    ''' <summary>
    ''' The flow-type codes and flow-map styles of the flow models, and what each flow model must
    ''' answer: its pressure drop and whether its flow map has log axes.
    ''' </summary>
    Partial Public MustInherit Class FlowModel

        ''' <summary>Flow-type codes written to the case file (1 water, 2 oil-water, 3 gas-water, 4 gas-oil-water).</summary>
        Public Enum FlowType
            [Single] = 1
            SinglePhase = 1
            LiquidLiquid = 2
            GasLiquid = 3
            ThreePhase = 4
        End Enum

        ''' <summary>Axes of an oil-water flow map: water cut against mixture velocity, or water against oil velocity.</summary>
        Public Enum FlowMapStyle
            WC_VS_MV = 0
            VSW_VS_VSO = 1
        End Enum

        Protected mFlowMapStyle As Integer = FlowMapStyle.WC_VS_MV
        Protected mFlowProperties As List(Of FlowProperties)
        ''' <summary>Set to ask a running flow-map calculation to stop.</summary>
        Protected Shared _stopFlowMapCalculation As Boolean = False

        ''' <summary>The flow-type code of this model; by default the case's flow type option.</summary>
        Public Overridable Function getFlowType() As Integer
            Return mCorrosionCase.getParameter(NameList.FLOW_TYPE).getIntegerValue()
        End Function

        ''' <summary>True when the flow map is drawn on log axes.</summary>
        Public MustOverride Function IsLogScale() As Boolean

        Public MustOverride Function calcPressureDrop() As Double

        ''' <summary>
        ''' Computes the oil density and viscosity where a model has a correlation for them; by
        ''' default the entered values stand.
        ''' </summary>
        Public Overridable Sub calcOilDensityAndViscosity()
        End Sub

    End Class
End Namespace
