' Heat-loss model for annular flow that splits a pipe into exposed and buried portions by its
' burial ratio. It weights base-class heat losses at chosen depths by area fractions. heatLoss
' takes the fully buried path only when the ratio is exactly 1.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.linetopography
<Serializable>
Public Class AnnularFlowHeatLossModel
    Inherits HeatLossModel

    Public Sub New(ByRef flow As FlowCharacteristics, ByRef pipe As PipeSection)
        MyBase.New(flow, pipe)
    End Sub


    Public Overrides Function heatLoss() As Double
        Dim tBurialRatio = mPipe.getBurialRatio()
        If (tBurialRatio = 1) Then
            Return heatLossCompletelyBuried()
        Else
            Return heatLossPartialyBuried()
        End If
    End Function

    Public Function heatLossPartialyBuried() As Double
        Dim burialDepth As Double = mPipe.getBurialDepth()
        Dim burialRatio As Double = mPipe.getBurialRatio()
        Dim radius As Double = mPipe.getDiameter() / 2
        Dim myAns As Double
        Dim areaRatio As Double
        ' Up to half burial, only the exposed fraction counts, using the loss at depth 0.
        If (burialRatio <= 0.5) Then
            areaRatio = 1 - burialRatio
            Dim surfaceLoss As Double = heatLossLiquid(0)
            Dim exposedLoss As Double = areaHeatLoss(surfaceLoss, areaRatio)
            myAns = exposedLoss
        Else
            areaRatio = 1 - burialRatio
            Dim surfaceLoss As Double = heatLossLiquid(0)
            Dim exposedLoss As Double = areaHeatLoss(surfaceLoss, areaRatio)
            ' Above half burial, the buried share counted is ratio - 0.5, evaluated at half of
            ' (depth - radius). For example, ratio 0.8 weights the surface loss by 0.2 and the
            ' buried loss by 0.3.
            areaRatio = burialRatio - 0.5
            Dim buriedDepth As Double = (burialDepth - radius) / 2
            Dim buriedLoss As Double = heatLossLiquid(buriedDepth)
            Dim buriedAreaLoss As Double = areaHeatLoss(buriedLoss, areaRatio)
            myAns = exposedLoss + buriedAreaLoss
        End If
        Return myAns

    End Function

    Public Function heatLossCompletelyBuried() As Double
        Dim diameter = mPipe.getDiameter() / 2
        Dim burielDepth As Double = mPipe.getBurialDepth()
        Dim myAns As Double
        Dim radiiRatio = 0.5
        ' The local named diameter holds half the pipe diameter, so the depth is a quarter of the
        ' diameter plus the burial depth. The loss is then weighted by a fixed 0.5.
        Dim depth As Double = diameter / 2 + burielDepth
        Dim baseLoss As Double = heatLossLiquid(depth)
        Dim areaLoss As Double = areaHeatLoss(baseLoss, radiiRatio)
        myAns = areaLoss
        Return myAns
    End Function
End Class
