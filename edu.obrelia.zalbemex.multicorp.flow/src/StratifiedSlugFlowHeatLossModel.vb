' Estimates heat loss from a stratified pipe to its surroundings. The pipe perimeter is split into
' parts whose weights are fractions derived from the burial ratio Zo and from an arc computed with
' calcArc, and areaHeatLoss is summed over those parts. heatLoss picks the partially or completely
' buried case. Both cases read the liquid layer thickness from the flow characteristics, using the
' combined water and oil thickness instead for water-wetted three-phase stratified flow. Per-area
' losses come from condensationHeatLoss and heatLossLiquid.
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports System.Math
Imports edu.obrelia.zalbemex.modeling.globalresources

''' <summary>
''' Heat loss to the surroundings for stratified flow, based on
''' Bendikson-Sundbrak's model.
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class StratifiedSlugFlowHeatLossModel
    Inherits HeatLossModel

    Sub New(ByRef flow As FlowCharacteristics, ByRef pipe As PipeSection)
        MyBase.new(flow, pipe)
    End Sub

    Public Overrides Function heatLoss() As Double
        Dim Y As Double
        Y = mPipe.getBurialRatio()
        ' A burial ratio below 1 selects the partially buried case; 1 or more is treated as
        ' completely buried.
        If (Y < 1) Then
            Return heatLossPartialyBuried()
        Else
            Return heatLossCompletelyBuried()
        End If
    End Function

    Private Function heatLossPartialyBuried() As Double
        Dim D As Double
        Dim Y, fraction As Double
        Dim q As Double
        Dim hL As Double
        Dim arc As Double
        Dim Zo As Double

        Y = mPipe.getBurialDepth()
        Zo = mPipe.getBurialRatio()
        ' D holds the radius, not the diameter, and is compared directly with Y and hL below.
        D = mPipe.getDiameter() / 2

        'find the liquid layer thickness
        hL = mFlow.getLiquidLayerThickness()

        'find the arc
        arc = calcArc(hL)

        Dim qgas As Double = Double.NaN
        Dim qliquid As Double = Double.NaN

        Dim index As Integer
        index = 0
        ' For three-phase flow that is water-wetting in a smooth, plain or wavy stratified
        ' pattern, hL and the arc are recomputed from the combined water and oil layer thickness.
        If TypeOf mFlow.flowModel Is ThreePhaseFlow Then
            If mFlow.flowModel.getParameter(NameList.WETTING_PHASE).getStringValue() = NameList.PHASE_WETTING_WATERWETTING Then
                If (mFlow.flowModel.getParameter(NameList.FLOW_PATTERN).getStringValue() = NameList.FLOW_PATTERN_STRATIFIED_SMOOTH Or _
                    mFlow.flowModel.getParameter(NameList.FLOW_PATTERN).getStringValue() = NameList.FLOW_PATTERN_STRATIFIED Or _
                    mFlow.flowModel.getParameter(NameList.FLOW_PATTERN).getStringValue() = NameList.FLOW_PATTERN_STRATIFIED_WAVY) Then
                    hL = mFlow.getWaterAndOilLayerThickness()
                    arc = calcArc(hL)
                End If
            End If
        End If
        ' Index 0 and index 1 give the two per-area losses used as qgas and qliquid.
        qgas = condensationHeatLoss(0)
        index = 1
        qliquid = condensationHeatLoss(index)

        ' The branch is chosen by isOrder on the three lengths hL, Y and D; if no test passes, q
        ' keeps its default of 0.
        If (isOrder(hL, Y, D)) Then
            'E
            fraction = 1 - Zo
            q = areaHeatLoss(qgas, fraction)
        ElseIf (isOrder(hL, D, Y)) Then
            'F & G
            'Fully Buried
            fraction = 1 - Zo
            q = areaHeatLoss(qgas, fraction)

            'Below the water level
            fraction = Zo - 1 / 2
            ' The fractions 1 - Zo and Zo - 1/2 sum to 1/2; Zo = 0.7 gives 0.3 and 0.2.
            q = q + areaHeatLoss(qliquid, fraction)
        ElseIf (isOrder(Y, hL, D) Or isOrder(Y, D, hL)) Then
            'Below the water level
            fraction = arc / PI
            Dim qgasint As Double
            qgasint = areaHeatLoss(qgas, fraction)
            Dim qrad As Double
            qrad = heatLossLiquid(0)

            'Above water level 
            fraction = 1 - arc / PI - Zo
            Dim qRadiationLoss As Object
            qRadiationLoss = areaHeatLoss(qrad, fraction)
            q = qgasint + qRadiationLoss

        ElseIf (isOrder(D, hL, Y)) Then
            'C&D
            'Fully Buried
            fraction = 1 - Zo
            Dim q1 As Double
            q1 = areaHeatLoss(qgas, fraction)

            'Below Water Level
            fraction = Zo - (1 - arc / PI)
            Dim q2 As Double
            q2 = areaHeatLoss(qliquid, fraction)

            '0.5 here is because of the differences
            ' (hL-D)/2 is chosen because half of the layer over the pipe is water
            fraction = 1 - arc / PI - 0.5
            Dim tmpo As Double
            ' The depth passed to heatLossLiquid is half the excess of hL over D plus the gap from
            ' hL to Y; D = 0.1, hL = 0.2 and Y = 0.3 give 0.05 + 0.1 = 0.15.
            tmpo = (hL - D) / 2 + (Y - hL)
            Dim q3 As Double
            q3 = areaHeatLoss(heatLossLiquid(tmpo), fraction)

            q = q1 + q2 + q3

        ElseIf (isOrder(D, Y, hL)) Then
            'B and A'
            'Below Water Level
            fraction = arc / PI
            Dim q1 As Double
            q1 = areaHeatLoss(qgas, fraction)

            fraction = 1 - arc / PI - Zo
            Dim q2 As Double
            q2 = areaHeatLoss(heatLossLiquid(0), fraction)

            'Completely Surrounded by Water
            fraction = Zo - 1 / 2
            Dim hLo As Double
            ' hLo = (Y - D)/2; Y = 0.3 and D = 0.1 give 0.1.
            hLo = (Y - D) / 2
            Dim q3 As Double
            q3 = areaHeatLoss(heatLossLiquid(hLo), fraction)

            q = q1 + q2 + q3

        End If

        index = 0

        Return q

    End Function

    Private Function heatLossCompletelyBuried() As Double
        Dim D As Double
        Dim fraction As Double
        Dim q As Double
        Dim hL As Double
        Dim arc As Double
        D = mPipe.getDiameter() / 2

        'find the liquid layer thickness
        hL = mFlow.getLiquidLayerThickness()

        'find the arc
        arc = calcArc(hL)
        Dim qr As Double = Double.NaN

        Trace.Write("need to define arccos and Heatlosssingle in heatLossCompletelyBuried in Stratified Flow")
        If TypeOf mFlow.flowModel Is ThreePhaseFlow Then
            If mFlow.flowModel.getParameter(NameList.WETTING_PHASE).getStringValue() = NameList.PHASE_WETTING_WATERWETTING Then
                If (mFlow.flowModel.getParameter(NameList.FLOW_PATTERN).getStringValue() = NameList.FLOW_PATTERN_STRATIFIED_SMOOTH Or _
                    mFlow.flowModel.getParameter(NameList.FLOW_PATTERN).getStringValue() = NameList.FLOW_PATTERN_STRATIFIED Or _
                    mFlow.flowModel.getParameter(NameList.FLOW_PATTERN).getStringValue() = NameList.FLOW_PATTERN_STRATIFIED_WAVY) Then
                    hL = mFlow.getWaterAndOilLayerThickness()
                    arc = calcArc(hL)
                End If
            End If
        End If

        Dim index As Double = 1
        qr = condensationHeatLoss(index)

        ' When hL is below the radius, half the perimeter is weighted with qr. Otherwise arc/PI
        ' and 1 - arc/PI - 1/2 again sum to 1/2, and the second part uses heatLossLiquid(hLo).
        If (hL < D) Then
            'G
            fraction = 1 / 2
            q = areaHeatLoss(qr, fraction)
        Else
            'A
            'Below water level
            fraction = arc / PI
            Dim q4 As Double
            q4 = areaHeatLoss(qr, fraction)

            'Above water level
            fraction = 1 - arc / PI - 1 / 2
            Dim hLo As Double
            ' With D = 0.1 and hL = 0.15, hLo = 0.2 - 0.15 + 0.025 = 0.075.
            hLo = 2 * D - hL + (hL - D) / 2
            Dim q5 As Double
            q5 = areaHeatLoss(heatLossLiquid(hLo), fraction)

            q = q4 + q5
        End If
        Return q
    End Function
End Class
