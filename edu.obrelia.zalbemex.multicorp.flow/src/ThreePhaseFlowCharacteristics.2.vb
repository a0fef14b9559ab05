' Holds three-phase flow results for a pipe section, adding a water layer thickness and velocity
' to the inherited holdup, velocity, shear and pressure-drop fields. calculate delegates to
' calFlowCharacteristic, and the getters return the stored fields. getParamValue looks names up
' across the liquid-liquid and gas-liquid submodels, and calcWettingFactor derives a wetted angle
' from the water layer thickness.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param
Imports System.Math

<Serializable()> Public Class ThreePhaseFlowCharacteristics
    Inherits FlowCharacteristics

    'hw, Vw, Vl, Vg
    Private m_hw As Double = 0
    Private m_Vw As Double
    ''' <summary>
    ''' The value set here is what getLiquidLayerThickness returns and calcWettingFactor uses; it
    ''' starts at 0.
    ''' </summary>
    Public Property WaterLayerThickness() As Double
        Get
            Return m_hw
        End Get
        Set(ByVal value As Double)
            m_hw = value
        End Set
    End Property
    Public Property WaterLayerVelocity() As Double
        Get
            Return m_Vw
        End Get
        Set(ByVal value As Double)
            m_Vw = value
        End Set
    End Property

    Public Overrides Sub calculate()
        calFlowCharacteristic()
    End Sub


    ''' <summary>
    ''' Calculate flow characteristic
    ''' </summary>
    ''' <remarks>
    ''' Call functions to get the value of parameter
    ''' </remarks>
    Private Sub calFlowCharacteristic()

    End Sub

    Public Overrides Function getLiquidLayerThickness() As Double
        Return m_hw
    End Function

    Public Overrides Function heatLoss() As Double
        Return New StratifiedSlugFlowHeatLossModel(Me, mPipeSection).heatLoss()
    End Function

    Public Overrides Function getTotalPressureDrop() As Double
        Return m_DPtotal
    End Function

    Public Overrides Function getLiquidHoldUp() As Double
        Return m_Rl
    End Function

    Public Overrides Function getWallLiquidShearStress() As Double
        Return m_taul
    End Function

    Public Overrides Function getInSituLiquidVelocity() As Double
        Return m_Vl
    End Function

    Public Overrides Function getInSituGasVelocity() As Double
        Return m_Vg
    End Function

    Public Overrides Function getHydraulicLiqDiameter() As Double
        Return m_Dhl
    End Function

    Public Function getParamValue(ByVal paraName As String) As Double
        ' mFlowModel must be a ThreePhaseFlow. The liquid-liquid model is searched first, so its
        ' value wins when both submodels define the name; if neither does, p stays Nothing and
        ' reading its value throws.
        Dim threePhaseModel As ThreePhaseFlow = mFlowModel
        Dim p As Parameter = DirectCast(threePhaseModel.getLiquidLiquidModel.getParameter(paraName), Parameter)
        If (p Is Nothing) Then
            p = DirectCast(threePhaseModel.getGasLiquidModel.getParameter(paraName), Parameter)
        End If

        Return p.getDoubleValue
    End Function

    Public Overrides Function calcWettingFactor() As Double

        ' Half wetted angle for layer thickness h in diameter D: h = 0 gives 0, h = D/2 gives pi/2
        ' and h = D gives pi. A thickness outside [0, D] gives NaN.
        Return Acos(1 - 2 * getLiquidLayerThickness() / mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue)
    End Function

End Class
