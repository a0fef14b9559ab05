' Collects per-loop simulation results and species names through setData and setSpecies, then lays
' them out as a table on an Excel worksheet in writeInExcel. Loading from a file does nothing, so
' the only data source is the two setters. writeInExcel reads both the loop list and the species
' names, so both setters are expected to run before it. The table has a name row, a
' Bulk/Scale/Surface row, a units row, then one row per loop.
Imports edu.obrelia.zalbemex.multicorp.postprocessing
Imports edu.obrelia.zalbemex.modeling
Imports Microsoft.Office.Interop
Imports edu.obrelia.zalbemex.util
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.basemodel

Namespace postprocessing
    Public Class FreePostProcessingResult
        Inherits SinglePointModelResult
#Region "service"
        Public Sub New()
            mCorrosionResultName = NameList.MODEL_NAME_SINGLE_POINT_MODEL_RESULT
        End Sub

        ''' <summary>
        ''' Sets the same result name as the parameterless constructor and also passes the case to
        ''' the base class.
        ''' </summary>
        Public Sub New(ByVal cc As AbstractCase)
            MyBase.New(cc)
            mCorrosionResultName = NameList.MODEL_NAME_SINGLE_POINT_MODEL_RESULT
        End Sub

#End Region

#Region "data access"
        Public Overrides Sub doLoadData(ByVal newPath As String)
            ' Nothing should be done here since no old file will be loaded.
        End Sub


        Public Sub setData(ByVal data As ArrayList)
            dataOfLoops = data
        End Sub

        Public Sub setSpecies(ByVal species() As String)
            speciesNames = species
        End Sub

        ''' <summary>
        ''' Returns the position of the units row, which is (row + 2, column), not the row after the
        ''' data.
        ''' </summary>
        Public Overrides Function writeInExcel(ByVal sheet As Excel.Worksheet, ByVal row As Integer, ByVal column As Integer) As Integer()
            Dim iPosition() As Integer = New Integer() {row, column}

            ' With no loops, nothing is written and the starting position comes back unchanged.
            If (dataOfLoops Is Nothing) OrElse (dataOfLoops.Count = 0) Then
                Return iPosition
            End If


            sheet.Cells(iPosition(0), iPosition(1)).Value = NameList.SIMU_TIME


            sheet.Cells(iPosition(0), iPosition(1) + 1).Value = NameList.CORROSION_RATE


            sheet.Cells(iPosition(0), iPosition(1) + 2).Value = NameList.PH
            ' These fixed addresses cover the three pH columns only when row and column are both
            ' 1. The porosity merge below depends on the same condition.
            sheet.Range("C1:E1").Merge()
            sheet.Range("C1:E1").HorizontalAlignment = Excel.Constants.xlCenter

            sheet.Cells(iPosition(0), iPosition(1) + 5).Value = NameList.POROSITY
            sheet.Range("F1:H1").Merge()
            sheet.Range("F1:H1").HorizontalAlignment = Excel.Constants.xlCenter


            ' Each species gets a three-column group starting at offset 8. With column 1, species
            ' 0 spans columns 9 to 11 and species 1 spans 12 to 14.
            For iIndex As Integer = 0 To speciesNames.Count() - 1
                sheet.Cells(iPosition(0), iPosition(1) + 8 + 3 * iIndex).Value = speciesNames(iIndex)
                sheet.Range(sheet.Cells(iPosition(0), iPosition(1) + 8 + 3 * iIndex), _
                sheet.Cells(iPosition(0), iPosition(1) + 10 + 3 * iIndex)).Merge()
                sheet.Range(sheet.Cells(iPosition(0), iPosition(1) + 8 + 3 * iIndex), _
                sheet.Cells(iPosition(0), iPosition(1) + 10 + 3 * iIndex)).HorizontalAlignment = Excel.Constants.xlCenter
            Next

            sheet.Range("A1:BS1").Style = "Heading 3"

            iPosition(0) += 1

            ' Runs speciesNames.Count + 2 times. The first two groups label pH (offset 2) and
            ' porosity (offset 5), and the rest label the species groups. For example, 3 species
            ' give 5 groups covering offsets 2 to 16.
            For iIndex As Integer = 0 To 1 + speciesNames.Count()
                sheet.Cells(iPosition(0), iPosition(1) + 2 + 3 * iIndex).Value = "Bulk"
                sheet.Cells(iPosition(0), iPosition(1) + 3 + 3 * iIndex).Value = "Scale"
                sheet.Cells(iPosition(0), iPosition(1) + 4 + 3 * iIndex).Value = "Surface"
            Next


            iPosition(0) += 1

            sheet.Cells(iPosition(0), iPosition(1)).Value = Unit.MINUTE.getName()

            sheet.Cells(iPosition(0), iPosition(1) + 1).Value = Unit.MM_PER_YEAR.getName()

            sheet.Range("A3:BS3").Style = "Heading 4"

            ' Loop i is written at the units row + i + 1, so the first loop lands directly below
            ' the units row.
            For iIndex As Integer = 0 To dataOfLoops.Count - 1
                ' Each element must be a LoopResult. Indexes 0, 1 and 2 of PHValue, Porosity and
                ' each concentration entry map to Bulk, Scale and Surface.
                Dim tempResult As LoopResult = dataOfLoops(iIndex)

                sheet.Cells(iPosition(0) + iIndex + 1, iPosition(1)).Value = tempResult.Simulation_Time
                sheet.Cells(iPosition(0) + iIndex + 1, iPosition(1) + 1).Value = tempResult.Corrosion_Rate

                sheet.Cells(iPosition(0) + iIndex + 1, iPosition(1) + 2).Value = tempResult.PHValue(0)
                sheet.Cells(iPosition(0) + iIndex + 1, iPosition(1) + 3).Value = tempResult.PHValue(1)
                sheet.Cells(iPosition(0) + iIndex + 1, iPosition(1) + 4).Value = tempResult.PHValue(2)

                sheet.Cells(iPosition(0) + iIndex + 1, iPosition(1) + 5).Value = tempResult.Porosity(0)
                sheet.Cells(iPosition(0) + iIndex + 1, iPosition(1) + 6).Value = tempResult.Porosity(1)
                sheet.Cells(iPosition(0) + iIndex + 1, iPosition(1) + 7).Value = tempResult.Porosity(2)

                For jIndex As Integer = 0 To speciesNames.Count() - 1
                    ' Species_Concentration is indexed by species position, so its order must
                    ' match speciesNames.
                    sheet.Cells(iPosition(0) + iIndex + 1, iPosition(1) + 8 + 3 * jIndex).Value = tempResult.Species_Concentration(jIndex)(0)
                    sheet.Cells(iPosition(0) + iIndex + 1, iPosition(1) + 9 + 3 * jIndex).Value = tempResult.Species_Concentration(jIndex)(1)
                    sheet.Cells(iPosition(0) + iIndex + 1, iPosition(1) + 10 + 3 * jIndex).Value = tempResult.Species_Concentration(jIndex)(2)
                Next

            Next

            ' Only columns A through F are auto-fitted. The species columns keep their width.
            sheet.Range("A1:F1").EntireColumn.AutoFit()

            Return iPosition
        End Function


#End Region


        Public Overrides Function getDescId() As String
            Return NameList.FREECORP_MODEL_RESULT_DESC
        End Function

    End Class
End Namespace
