' Holds a list of SteadyStateResult rows, each pairing a potential (YValue) with currents for the
' individual reactions plus net anodic, net cathodic and sweep curves. The rows reach the object
' through setData or the constructors. getDataset turns one named column into a plot Series, and
' writeInExcel lays all columns out side by side in a worksheet. The inherited flags mHasData,
' mIsDataSet and mIsDisplayed drive the three state queries independently of the list's contents.
' getFirstResult expects at least one row to be present.
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.util.plot
Imports Excel = Microsoft.Office.Interop.Excel
Imports edu.obrelia.zalbemex.modeling.basemodel

Namespace postprocessing
    Public Class SteadyStateModelResult
        Inherits CorrosionResult

        Public Sub New()
            MyBase.New()
            mCorrosionResultName = NameList.MODEL_NAME_STEADYSTATE_MODEL_RESULT
            ' Starting with an empty list rather than Nothing lets hasData, getDataset and
            ' writeInExcel treat a fresh result as empty.
            data = New ArrayList()
        End Sub

        Public Sub New(ByVal cc As AggregateModel)
            MyBase.New(cc)
            mCorrosionResultName = NameList.MODEL_NAME_STEADYSTATE_MODEL_RESULT
            data = New ArrayList()
        End Sub

        ''' <summary>The clone shares this result's case and rows.</summary>
        Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
            Dim clone As New SteadyStateModelResult()
            clone.setCorrosionCase(Me.getCorrosionCase())
            clone.mCorrosionResultName = Me.mCorrosionResultName
            ' ArrayList.Clone is a shallow copy, so the clone gets its own list holding the same
            ' SteadyStateResult objects; adding or removing rows on one side does not affect the
            ' other.
            clone.data = CType(data.Clone(), ArrayList)
            clone.mHasData = mHasData
            Return clone
        End Function

        ''' <summary>
        ''' Keeps the caller's list by reference, so later changes the caller makes to it show up
        ''' here; mHasData is left as it was.
        ''' </summary>
        Public Sub setData(ByVal value As ArrayList)
            data = value
        End Sub

        Public Function getFirstResult() As SteadyStateResult
            ' Throws on an empty list, and throws a cast error if the first element is not a
            ' SteadyStateResult.
            Return CType(data(0), SteadyStateResult)
        End Function

        Public Overrides Sub doLoadData(ByVal newPath As String)
        End Sub

        ''' <summary>
        ''' Reads the mHasData flag rather than the list, so it can differ from hasData until that
        ''' flag is set.
        ''' </summary>
        Public Overrides Function getLoadState() As AbstractModel.ModelState
            If mHasData Then
                Return AbstractModel.ModelState.Ready
            Else
                Return AbstractModel.ModelState.ParameterReady
            End If
        End Function

        ''' <summary>
        ''' Maps mIsDataSet to Ready, otherwise ParameterReady.
        ''' </summary>
        Public Overrides Function getParameterSelectionState() As AbstractModel.ModelState
            If mIsDataSet Then
                Return AbstractModel.ModelState.Ready
            Else
                Return AbstractModel.ModelState.ParameterReady
            End If
        End Function

        ''' <summary>
        ''' Maps mIsDisplayed to Ready, otherwise ParameterReady.
        ''' </summary>
        Public Overrides Function getDisplayState() As AbstractModel.ModelState
            If mIsDisplayed Then
                Return AbstractModel.ModelState.Ready
            Else
                Return AbstractModel.ModelState.ParameterReady
            End If
        End Function

        ''' <summary>
        ''' Builds one point per row in list order, with the selected reaction's current as x and
        ''' YValue as y. An unrecognised dataName returns Nothing, so callers must check for
        ''' Nothing.
        ''' </summary>
        Public Function getDataset(ByVal dataName As String, ByVal indx As Integer, ByVal type As CorrosionResult.ANALYSIS_TYPE, Optional ByVal specName As String = Nothing) As Series
            ' Returns Nothing, not an empty Series, when there are no rows.
            If data Is Nothing OrElse data.Count = 0 Then Return Nothing

            Dim points As New ArrayList()
            Select Case dataName
                Case NameList.STEADYSTATE_OPTION_NODE_IRON_DISSOLUTION
                    ' The typed loop variable casts each element, so any list entry that is not a
                    ' SteadyStateResult throws here.
                    For Each result As SteadyStateResult In data
                        points.Add(New Point2D(result.IronDissolution, result.YValue))
                    Next
                    Return New Series(points, NameList.STEADYSTATE_OPTION_NODE_IRON_DISSOLUTION) With {.LineColor = Color.LightSkyBlue, .LineThickness = 1}
                Case NameList.STEADYSTATE_OPTION_NODE_HPLUS_REDUCTION
                    For Each result As SteadyStateResult In data
                        ' A single zero current anywhere drops the whole series, and the points
                        ' gathered so far are discarded. For example, if H+ currents are 0.5, 0
                        ' and 0.3, the loop returns Nothing at the second row.
                        If result.HPlusReduction = 0 Then Return Nothing
                        points.Add(New Point2D(result.HPlusReduction, result.YValue))
                    Next
                    Return New Series(points, NameList.STEADYSTATE_OPTION_NODE_HPLUS_REDUCTION) With {.LineColor = Color.Red, .LineThickness = 1}
                Case NameList.STEADYSTATE_OPTION_NODE_H2O_REDUCTION
                    For Each result As SteadyStateResult In data
                        ' Unlike H+, H2S, O2 and HAc, this curve keeps zero currents as ordinary
                        ' points; iron dissolution and H2CO3 do the same.
                        points.Add(New Point2D(result.H2OReduction, result.YValue))
                    Next
                    Return New Series(points, NameList.STEADYSTATE_OPTION_NODE_H2O_REDUCTION) With {.LineColor = Color.Green, .LineThickness = 1}
                Case NameList.STEADYSTATE_OPTION_NODE_H2CO3_REDUCTION
                    For Each result As SteadyStateResult In data
                        points.Add(New Point2D(result.H2CO3Reduction, result.YValue))
                    Next
                    Return New Series(points, NameList.STEADYSTATE_OPTION_NODE_H2CO3_REDUCTION) With {.LineColor = Color.LightPink, .LineThickness = 1}
                Case NameList.STEADYSTATE_OPTION_NODE_H2S_REDUCTION
                    For Each result As SteadyStateResult In data
                        If result.H2SReduction = 0 Then Return Nothing
                        points.Add(New Point2D(result.H2SReduction, result.YValue))
                    Next
                    Return New Series(points, NameList.STEADYSTATE_OPTION_NODE_H2S_REDUCTION) With {.LineColor = Color.Lime, .LineThickness = 1}
                Case NameList.STEADYSTATE_OPTION_NODE_O2_REDUCTION
                    For Each result As SteadyStateResult In data
                        If result.O2Reduction = 0 Then Return Nothing
                        points.Add(New Point2D(result.O2Reduction, result.YValue))
                    Next
                    Return New Series(points, NameList.STEADYSTATE_OPTION_NODE_O2_REDUCTION) With {.LineColor = Color.Chocolate, .LineThickness = 1}
                Case NameList.STEADYSTATE_OPTION_NODE_HAC_REDUCTION
                    For Each result As SteadyStateResult In data
                        If result.HAcReduction = 0 Then Return Nothing
                        points.Add(New Point2D(result.HAcReduction, result.YValue))
                    Next
                    Return New Series(points, NameList.STEADYSTATE_OPTION_NODE_HAC_REDUCTION) With {.LineColor = Color.DarkSlateGray, .LineThickness = 1}
                Case NameList.STEADYSTATE_OPTION_NODE_NET_ANODIC_CURVE
                    For Each result As SteadyStateResult In data
                        points.Add(New Point2D(result.NetAnodicCurve, result.YValue))
                    Next
                    ' The net curves are drawn at thickness 3 and the sweep at 5, so they stand
                    ' out over the thickness-1 reaction curves.
                    Return New Series(points, NameList.STEADYSTATE_OPTION_NODE_NET_ANODIC_CURVE) With {.LineColor = Color.Blue, .LineThickness = 3}
                Case NameList.STEADYSTATE_OPTION_NODE_NET_CATHODIC_CURVE
                    For Each result As SteadyStateResult In data
                        points.Add(New Point2D(result.NetCathodicCurve, result.YValue))
                    Next
                    Return New Series(points, NameList.STEADYSTATE_OPTION_NODE_NET_CATHODIC_CURVE) With {.LineColor = Color.MediumPurple, .LineThickness = 3}
                Case NameList.STEADYSTATE_OPTION_NODE_SWEEP_CURVE
                    For Each result As SteadyStateResult In data
                        points.Add(New Point2D(result.SweepCurve, result.YValue))
                    Next
                    Return New Series(points, NameList.STEADYSTATE_OPTION_NODE_SWEEP_CURVE) With {.LineColor = Color.Black, .LineThickness = 5}
            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Each curve takes a pair of columns (potential, current) followed by an empty spacer
        ''' column, giving a stride of 3. Names go in the start row, units in the next row, and
        ''' values from two rows below. The returned array is the unchanged start position, not the
        ''' end of the written block.
        ''' </summary>
        Public Overrides Function writeInExcel(ByVal sheet As Excel.Worksheet, ByVal row As Integer, ByVal column As Integer) As Integer()
            Dim indx As Integer() = {row, column}
            If data Is Nothing OrElse data.Count = 0 Then Return indx

            ' With row=1 and column=1, iron dissolution fills columns 1–2, H+ fills 4–5, and so on
            ' up to the sweep curve in 28–29, with column 3, 6, … left blank.
            sheet.Cells(indx(0), indx(1)).Value = NameList.STEADYSTATE_OPTION_NODE_IRON_DISSOLUTION
            sheet.Cells(indx(0) + 1, indx(1)).Value = "E/V"
            sheet.Cells(indx(0) + 1, indx(1) + 1).Value = "i/(A/m^2)"
            sheet.Cells(indx(0), indx(1) + 3).Value = NameList.STEADYSTATE_OPTION_NODE_HPLUS_REDUCTION
            sheet.Cells(indx(0) + 1, indx(1) + 3).Value = "E/V"
            sheet.Cells(indx(0) + 1, indx(1) + 4).Value = "i/(A/m^2)"
            sheet.Cells(indx(0), indx(1) + 6).Value = NameList.STEADYSTATE_OPTION_NODE_H2O_REDUCTION
            sheet.Cells(indx(0) + 1, indx(1) + 6).Value = "E/V"
            sheet.Cells(indx(0) + 1, indx(1) + 7).Value = "i/(A/m^2)"
            ' The column order here puts H2S before H2CO3 and HAc before O2, which differs from
            ' the order of the cases in getDataset.
            sheet.Cells(indx(0), indx(1) + 9).Value = NameList.STEADYSTATE_OPTION_NODE_H2S_REDUCTION
            sheet.Cells(indx(0) + 1, indx(1) + 9).Value = "E/V"
            sheet.Cells(indx(0) + 1, indx(1) + 10).Value = "i/(A/m^2)"
            sheet.Cells(indx(0), indx(1) + 12).Value = NameList.STEADYSTATE_OPTION_NODE_H2CO3_REDUCTION
            sheet.Cells(indx(0) + 1, indx(1) + 12).Value = "E/V"
            sheet.Cells(indx(0) + 1, indx(1) + 13).Value = "i/(A/m^2)"
            sheet.Cells(indx(0), indx(1) + 15).Value = NameList.STEADYSTATE_OPTION_NODE_HAC_REDUCTION
            sheet.Cells(indx(0) + 1, indx(1) + 15).Value = "E/V"
            sheet.Cells(indx(0) + 1, indx(1) + 16).Value = "i/(A/m^2)"
            sheet.Cells(indx(0), indx(1) + 18).Value = NameList.STEADYSTATE_OPTION_NODE_O2_REDUCTION
            sheet.Cells(indx(0) + 1, indx(1) + 18).Value = "E/V"
            sheet.Cells(indx(0) + 1, indx(1) + 19).Value = "i/(A/m^2)"
            sheet.Cells(indx(0), indx(1) + 21).Value = NameList.STEADYSTATE_OPTION_NODE_NET_ANODIC_CURVE
            sheet.Cells(indx(0) + 1, indx(1) + 21).Value = "E/V"
            sheet.Cells(indx(0) + 1, indx(1) + 22).Value = "i/(A/m^2)"
            sheet.Cells(indx(0), indx(1) + 24).Value = NameList.STEADYSTATE_OPTION_NODE_NET_CATHODIC_CURVE
            sheet.Cells(indx(0) + 1, indx(1) + 24).Value = "E/V"
            sheet.Cells(indx(0) + 1, indx(1) + 25).Value = "i/(A/m^2)"
            sheet.Cells(indx(0), indx(1) + 27).Value = NameList.STEADYSTATE_OPTION_NODE_SWEEP_CURVE
            sheet.Cells(indx(0) + 1, indx(1) + 27).Value = "E/V"
            sheet.Cells(indx(0) + 1, indx(1) + 28).Value = "i/(A/m^2)"

            ' Row offset within the data block; row i lands at sheet row start+i+2, below the name
            ' and unit rows.
            Dim i As Integer = 0
            For Each result As SteadyStateResult In data
                ' YValue is repeated under every curve's "E/V" header so that each column pair can
                ' be read on its own.
                sheet.Cells(indx(0) + i + 2, indx(1)).Value = result.YValue
                sheet.Cells(indx(0) + i + 2, indx(1) + 1).Value = result.IronDissolution
                sheet.Cells(indx(0) + i + 2, indx(1) + 3).Value = result.YValue
                sheet.Cells(indx(0) + i + 2, indx(1) + 4).Value = result.HPlusReduction
                sheet.Cells(indx(0) + i + 2, indx(1) + 6).Value = result.YValue
                sheet.Cells(indx(0) + i + 2, indx(1) + 7).Value = result.H2OReduction
                sheet.Cells(indx(0) + i + 2, indx(1) + 9).Value = result.YValue
                ' Zero currents are written as they are here, unlike getDataset, which drops the
                ' H2S, H+, O2 and HAc series on a zero.
                sheet.Cells(indx(0) + i + 2, indx(1) + 10).Value = result.H2SReduction
                sheet.Cells(indx(0) + i + 2, indx(1) + 12).Value = result.YValue
                sheet.Cells(indx(0) + i + 2, indx(1) + 13).Value = result.H2CO3Reduction
                sheet.Cells(indx(0) + i + 2, indx(1) + 15).Value = result.YValue
                sheet.Cells(indx(0) + i + 2, indx(1) + 16).Value = result.HAcReduction
                sheet.Cells(indx(0) + i + 2, indx(1) + 18).Value = result.YValue
                sheet.Cells(indx(0) + i + 2, indx(1) + 19).Value = result.O2Reduction
                sheet.Cells(indx(0) + i + 2, indx(1) + 21).Value = result.YValue
                sheet.Cells(indx(0) + i + 2, indx(1) + 22).Value = result.NetAnodicCurve
                sheet.Cells(indx(0) + i + 2, indx(1) + 24).Value = result.YValue
                sheet.Cells(indx(0) + i + 2, indx(1) + 25).Value = result.NetCathodicCurve
                sheet.Cells(indx(0) + i + 2, indx(1) + 27).Value = result.YValue
                sheet.Cells(indx(0) + i + 2, indx(1) + 28).Value = result.SweepCurve
                i += 1
            Next
            Return indx
        End Function

        Public Overrides Function hasData() As Boolean
            ' Based on the list contents rather than the mHasData flag, so an empty list reports
            ' no data even if the flag says otherwise.
            Return data IsNot Nothing AndAlso data.Count > 0
        End Function

        Public Overrides Function getDescId() As String
            ' Returns a fixed description key from NameList; the key does not depend on the rows.
            Return NameList.STEADY_STATE_MODEL_RESULT_DESC
        End Function

        Public Overrides Sub generateFlotoolsReport(ByVal path As String)
        End Sub
    End Class
End Namespace
