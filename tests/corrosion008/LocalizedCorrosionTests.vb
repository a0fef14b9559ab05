Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.corrosion.point
Imports edu.obrelia.zalbemex.multicorp.postprocessing

Public Class LocalizedCorrosionTests

    Private Class Canvas
        Implements LocalizedCorrosionListener
        Public Ratios As New List(Of Double)
        Public Sub Draw(b As Brush, r As Rectangle) Implements LocalizedCorrosionListener.Draw
        End Sub
        Public Sub DrawString(s As String, p As Point, Optional f As Font = Nothing, Optional b As Brush = Nothing) Implements LocalizedCorrosionListener.DrawString
        End Sub
        Public Sub UpdatePlot(pr As Double, t As Double) Implements LocalizedCorrosionListener.UpdatePlot
            Ratios.Add(pr)
        End Sub
        Public Function getAnimationHeight() As Integer Implements LocalizedCorrosionListener.getAnimationHeight
            Return 400
        End Function
        Public Function getAnimationWidth() As Integer Implements LocalizedCorrosionListener.getAnimationWidth
            Return 20
        End Function
        Public Sub RefreshAnimation() Implements LocalizedCorrosionListener.RefreshAnimation
        End Sub
        Public Sub clearChart() Implements LocalizedCorrosionListener.clearChart
        End Sub
    End Class

    ' The uniform run's engine output gives 2 mm/y after 10 h; the automaton (20 x 400 grid) then
    ' plots finite ratios and names the condition of the maximum ratio.
    <Fact>
    Public Sub AutomatonGivesPittingRatioAndConditionFromUniformRate()
        Dim canvas As New Canvas()
        Dim pitting = automaton(canvas)
        pitting.simulate()

        Assert.NotEmpty(canvas.Ratios)
        Assert.All(canvas.Ratios, Sub(r) Assert.True(r >= 1 AndAlso r < 1000, "ratio " & r))
        Dim maxRatio As Double = pitting.getParameter(NameList.MAX_PITTING_RATIO).getDoubleValue()
        Assert.Equal(canvas.Ratios.Max(), maxRatio)
        Dim expected As String = If(maxRatio < 3, "No Pitting Expected", If(maxRatio <= 5, "Pitting Possible", "Pitting Probable"))
        Assert.Equal(expected, pitting.getParameter(NameList.PITTING_CONDITION).getStringValue())
        ' early rates are floored at the uniform rate
        Assert.True(pitting.getParameter(NameList.CORROSION_RATE).getDoubleValue() >= 2)
    End Sub

    <Fact>
    Public Sub FailedAutomatonIsNotReportedAsSuccess()
        ' A canvas 10 high is too short for the automaton's grid, and the run fails.
        Dim pitting = automaton(New Canvas())
        pitting.DefaultAnimationHeight = 10
        pitting.simulate()
        Assert.Equal(CorrosionModel.SIMULATION_STATE.IDLE, pitting.SimulationState)
    End Sub

    ''' <summary>
    ''' A single run (simulation type 1, which a new case leaves disabled), joined by the case's
    ''' own handler: the uniform model, with the localized model listening to it and drawing on the
    ''' canvas (20 x 400).
    ''' </summary>
    Private Shared Function automaton(canvas As Canvas) As LocalizedCorrosionModel
        Dim cc = AppTests.newCase()
        CType(cc.getParameter(NameList.SIMU_TYPE), OptionParameter).CurrentOption = 1
        cc.onSimulationTypeChanged()
        Dim uniform As MultiCorpModel = cc.getModel(NameList.MODEL_TYPE_CORROSION_MODEL)
        Dim pitting = uniform.getListeners().OfType(Of LocalizedCorrosionModel)().Single()
        Dim output As String = Path.GetTempFileName()
        File.WriteAllLines(output, {"#Species Names", "Fe++", "#Loop", "10,2,100,1,0.1", "0.5", "6", "1", "0"})
        Dim result As New SinglePointModelResult(cc)
        result.doLoadData(output)
        File.Delete(output)

        pitting.DefaultAnimationWidth = 20
        pitting.DefaultAnimationHeight = 400
        pitting.registerListener(canvas)
        uniform.changeSimulationState(CorrosionModel.SIMULATION_STATE.SUCCESS)
        Return pitting
    End Function

End Class
