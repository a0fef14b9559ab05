' Holds flow results for a three-phase pipe section, and its getter overrides return stored fields
' rather than recomputing them. Construction runs calculate, which passes control to
' calFlowCharacteristic. The water-layer thickness set through WaterLayerThickness drives both
' getLiquidLayerThickness and calcWettingFactor. heatLoss hands this object to a stratified-slug
' heat-loss model.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources


<Serializable()> Public Class ThreePhaseFlowCharacteristics
    Inherits FlowCharacteristics

    Private m_hw As Double
    Private m_kL As Double
    Private m_Rl As Double
    Private m_taul As Double
    Private m_Vl As Double
    Private m_Vw As Double
    Private m_Vg As Double
    Private m_Dhl As Double
    Private Dhl As Double
    Private m_DPtotal As Double

    Private AO_min As Double
    Private funcF As Double
    Private funcG As Double
    Private UO As Double
    Private UG As Double
    Private UW As Double
    Private TauW As Double
    Private RL As Double
    Private tauG As Double
    Private SG As Double
    Private AG As Double

    Private tauI1 As Double
    Private SI1 As Double

    Property WaterLayerThickness As Double
        Get
            Return m_hw
        End Get
        Set(value As Double)
            m_hw = value
        End Set
    End Property

    Property WaterLayerVelocity As Double
        Get
            Return m_Vw
        End Get
        Set(value As Double)
            m_Vw = value
        End Set
    End Property

    ''' <summary>
    ''' The base constructor runs first so that mFlowModel and mPipeSection are set before calculate
    ''' uses them.
    ''' </summary>
    Public Sub New(ByVal flow As FlowModel, ByRef section As linetopography.PipeSection)
        MyBase.New(flow, section)
        calculate()
    End Sub

    Public Overrides Sub calculate()
        calFlowCharacteristic()
    End Sub

    Private Sub calFlowCharacteristic()

    End Sub


    Public Overrides Function getLiquidLayerThickness() As Double
        Return m_hw
    End Function

    Public Overrides Function heatLoss() As Double
        ' A new model is built on every call and is given this object so it can read the values
        ' exposed here.
        Dim model As HeatLossModel = New StratifiedSlugFlowHeatLossModel(Me, mPipeSection)
        Return model.heatLoss()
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

    ''' <summary>
    ''' Looks in the liquid-liquid model first and falls back to the gas-liquid model. The cast
    ''' throws if mFlowModel is not a ThreePhaseFlow, and a name found in neither model ends in a
    ''' NullReferenceException.
    ''' </summary>
    Public Overloads Function getParamValue(paraName As String) As Double
        Dim threePFlowModel = CType(mFlowModel, ThreePhaseFlow)
        Dim para = threePFlowModel.getLiquidLiquidModel().getParameter(paraName)
        If (para Is Nothing) Then
            para = threePFlowModel.getGasLiquidModel().getParameter(paraName)
        End If
        Return para.getDoubleValue()
    End Function

    Public Overrides Function calcWettingFactor() As Double
        ' Computes acos(1 - 2h/D) from thickness h and diameter D. For example, h = 0 gives 0, h =
        ' D/2 gives π/2 ≈ 1.571, and h = D gives π. An h outside 0..D gives NaN.
        Dim m As Double = Math.Acos(1 - 2 * getLiquidLayerThickness() / mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue())
        Return m
    End Function

End Class
