' Computes liquid-only flow in one pipe section. The constructor runs calculate, which reads water
' velocity, density, viscosity, diameter and inclination. It gets a friction factor from the
' single-liquid model through the Reynolds number, stores the gravity-plus-friction pressure
' gradient, and marks the pipe as full of liquid. Heat loss and wetting factor are derived on
' demand.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports System.Math

''' <summary>
''' Flow characteristics of single phase flow
''' </summary>
''' <remarks></remarks>
<Serializable()> Public Class SinglePhaseCharacteristics
    Inherits FlowCharacteristics


    Public Sub New(ByVal flow As FlowModel, ByRef section As PipeSection)
        MyBase.New(flow, section)
        calculate()
    End Sub

    Public Overrides Sub calculate()

        Try
            Dim Vs As Double
            Dim rho As Double
            Dim c As Double
            Dim diameter As Double
            Dim incl As Double

            Vs = mFlowModel.getParameter(NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue
            rho = mFlowModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
            c = mFlowModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
            diameter = mFlowModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
            incl = mFlowModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * PI
            Dim N_Re As Double
            Dim dpdx_f As Double ' Friction pressure drop
            Dim f As Double ' Friction factor

            ' Reynolds number rho*V*D/mu, so Vs = 1, rho = 1000, D = 0.1 and c = 0.001 give
            ' 100000.
            N_Re = Vs * rho * diameter / c

            f = mSingleLiquidModel.calcFrictionFactor(N_Re)

            ' Average wall shear stress
            Dim tau_w As Double
            tau_w = 0.5 * f * rho * Vs ^ 2

            dpdx_f = -f * rho * Vs ^ 2 / (2 * diameter)

            Dim dpdx_g As Double
            Dim dpdx_fg As Double

            dpdx_g = -rho * GRAVACCELERATION * Math.Sin(incl)
            ' -4*tau_w/D expands to -2*f*rho*Vs^2/D for a full circular section.
            dpdx_fg = -4 * tau_w / diameter
            m_DPtotal = dpdx_g + dpdx_fg

            ' For a full pipe the thickness is the diameter, the holdup is 1, and the in-situ
            ' velocity equals the superficial velocity.
            m_hL = diameter
            m_Rl = 1
            m_Vl = Vs

            Trace.WriteLine("Flow Characteristics calculation for single phase is finished.")
        Catch ex As Exception
            Trace.WriteLine("Flow Characteristics for single phase are not computated correctly!", TraceEventType.Error.ToString)
        End Try

    End Sub

    Public Overrides Function heatLoss() As Double
        Return New SinglePhaseHeatLossModel(Me, mPipeSection).heatLoss()
    End Function

    ''' <summary>
    ''' PI is the half wetted angle of a full pipe, the value Acos(1 - 2*h/D) gives at h = D in the
    ''' three-phase model.
    ''' </summary>
    Public Overrides Function calcWettingFactor() As Double
        Return PI
    End Function
End Class
