Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports System.Math
Imports edu.obrelia.zalbemex.multicorp.constitutiverelation

''' <summary>
''' SinglePhaseCharacteristics is a class inherited from FlowCharacteristics
''' and represents the flow characteristics for single phase flow.
''' It works as an intermediate layer to handle something that can be applied
''' for all single phase flow patterns
''' </summary>
<Serializable()> _
Public Class SinglePhaseCharacteristics
    Inherits FlowCharacteristics

#Region "Primary Variables"

    ''' <summary>
    ''' Wall shear stress
    ''' </summary>
    ''' <remarks></remarks>

    Protected m_tauw As Double

#End Region

#Region "Primary Methods"


    ''' <summary>
    ''' constructor
    ''' </summary>
    ''' <param name="flow"></param>
    ''' <param name="section">Pipe section</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal flow As FlowModel, ByRef section As PipeSection)
        MyBase.New(flow, section)
        ' calculate is Overridable, so a derived class's override runs here, before that
        ' class's own constructor body.
        calculate()
    End Sub

    ''' <summary>
    ''' implementation of methods in InterfaceFlowCharacteristics
    ''' , i.e., calculate all variables that can be used to show characteristics for this flow pattern
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub calculate()

    End Sub

    'the following methods are specific to single phase flow pattern

    ''' <summary>
    '''  calculate the heat loss for single phase flow pattern
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function heatLoss() As Double

        Dim hl As HeatLossModel

        ' Single-phase flow wets the whole wall, so its heat loss uses the single-phase model.
        hl = New SinglePhaseHeatLossModel(Me, mPipeSection)

        Return hl.heatLoss
    End Function

    ''' <summary>
    ''' This function calculates the wetted perimeter factor for single phase.
    ''' It returns the value of pi.
    ''' </summary>
    ''' <remarks></remarks>
    Overrides Function calcWettingFactor() As Double
        ' PI is what Acos(1 - 2 * hL / D) gives at hL = D, the full-pipe value of the
        ' stratified wetting factor. Single-phase flow therefore counts the whole wall as
        ' wetted.
        Return Math.PI
    End Function

#End Region


End Class
