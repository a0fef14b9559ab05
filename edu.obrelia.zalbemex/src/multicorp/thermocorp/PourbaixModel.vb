' Builds an iron Pourbaix diagram: each point on a 400 × 400 grid of pH against potential is
' coloured by the iron species found most stable there. calculating picks the progress and chart
' listeners from the model's listeners and then runs calculate. calculate reads the concentration,
' temperature and axis-bound parameters, lays out the pH axis, and builds one point Series per
' potential row. For every point it evaluates the GibbsEquations terms into the shared G1–G10
' fields, and getMinimum turns them into an index into stabArry. The point's colour and the
' matching ThermocorpSpecies flags follow from that index, and getLegends later reports the
' flagged species.
Imports System.Threading
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting
Imports edu.obrelia.zalbemex.util.units

Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.corrosioncase
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports System.Drawing

Namespace multicorp.thermocorp
    ''' <summary>
    ''' Grid state is shared between methods: G1–G10 are written by calculate and read by
    ''' getMinimum, so getMinimum is only meaningful right after those assignments.
    ''' </summary>
    Public Class PourbaixModel
        Inherits AbstractModel

        ''' <summary>
        ''' Maps the species names used in calculate's Select Case to their ThermocorpSpecies.
        ''' initCal fills it, and it stays Nothing until then, so getSpecies and getLegends need a
        ''' prior calculate.
        ''' </summary>
        Private mSpeciesHashTable As Hashtable
        ' 0  - Fe
        ' 1  - Fe2+
        ' 2  - Fe3+
        ' 3  - Fe2O3
        ' 4  - Fe3O4
        ' 5  - Fe(OH)2
        ' 6  - Mackinawite
        ' 7  - Pyrrhotite
        ' 8  - greigite
        ' 9  - pyrite
        ' 10 - Fe CO3
        Protected stabArry(0 To 10) As Double

        ' Fe<-->Fe2         
        Protected G1 As Double
        ' Fe2<-->Fe3
        Protected G2 As Double
        ' Fe<-->Fe2O3
        Protected G3 As Double
        ' Fe3O4<-->Fe
        Protected G4 As Double
        ' Fe<-->Fe(OH)2
        Protected G5 As Double
        ' Fe<-->mackinawite
        Protected G6 As Double
        ' Fe<-->pyrrhotite
        Protected G7 As Double
        ' Fe<-->gregite
        Protected G8 As Double
        ' Fe<-->pyrite
        Protected G9 As Double
        ' Fe<-->FeCO3
        Protected G10 As Double

        ''' <summary>
        ''' These are set from parameters at the start of calculate and returned by the axis
        ''' getters. They stay 0 until the first calculation.
        ''' </summary>
        Protected emin, emax, pHMax, pHMin As Double


        ''' <summary>
        ''' Holds one Series per potential row, so a full run leaves 400 entries. calculate empties
        ''' it at the start of each run.
        ''' </summary>
        Public mSeriesList As List(Of Series)
        Public pBListener As SimulationProgressListener = Nothing
        Public chartListener As ThermocorpChartListener = Nothing
        Public calThread As System.Threading.Thread


        ''' <summary>
        ''' Sets only the model name and type. newClone uses this constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.mModelName = NameList.MODEL_NAME_POURBAIX_MODEL
            Me.mModelType = NameList.MODEL_TYPE_THERMOCORP_MODEL
        End Sub

        ''' <summary>
        ''' Also registers this instance with the aggregate under the thermocorp model type, when
        ''' one is given.
        ''' </summary>
        Public Sub New(ByRef cc As AggregateModel)
            MyBase.New(cc, NameList.MODEL_TYPE_THERMOCORP_MODEL)
            If (cc IsNot Nothing) Then
                cc.setModel(NameList.MODEL_TYPE_THERMOCORP_MODEL, Me)
            End If
        End Sub

        Public Overrides Function getModelType() As String
            getModelType = NameList.MODEL_TYPE_THERMOCORP_MODEL
        End Function

        Public Overrides Sub setupParamsDependency()
            CType(getParameter(NameList.CO2_GAS_CONTENT_THERMOCORP), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
            CType(getParameter(NameList.H2S_GAS_CONTENT_THERMOCORP), Parameter).setDependingParam(NameList.TOTAL_PRESSURE)
        End Sub

        ''' <summary>
        ''' If several listeners of the same type are registered, the last one wins. The calculation
        ''' runs only when both a progress listener and a chart listener were found.
        ''' </summary>
        Public Overrides Sub calculating()
            Trace.WriteLine(String.Format(Messages.getTranslatedMsgDesc(Messages.TRACE_MODEL_CALCULATION_STARTED), NameList.MODEL_NAME_COMPOSITION), TraceEventType.Start.ToString())

            ' retrieve the Listeners
            If mModelListener IsNot Nothing Then
                For Each listener As IListener In mModelListener
                    If TypeOf listener Is SimulationProgressListener Then
                        pBListener = listener
                    ElseIf TypeOf listener Is ThermocorpChartListener Then
                        chartListener = listener
                    End If
                Next
            End If

            If (pBListener IsNot Nothing And chartListener IsNot Nothing) Then
                calculate()
            Else
                Trace.WriteLine("Critical error while retrieving the listeners")
            End If
        End Sub

        ''' <summary>
        ''' Precondition: mModelListener must contain a SimulationProgressListener and a
        ''' ThermocorpChartListener, because progress and chart are used without null checks.
        ''' calculating checks this before calling.
        ''' </summary>
        Public Overridable Sub calculate()

            Dim nx, i As Integer
            Dim ny, j As Integer
            Dim nx_step As Integer = 399
            Dim ny_step As Integer = 399
            Dim dx, dy, K1, K2, K3, K4, K5, K6, K7, K8 As Double
            Dim pH1D, cCO2, y0D As Double
            Dim E1D, A1D, B1D As Double
            Dim cFe2plus, cFe3plus, cH2S As Double

            Dim category As Integer

            ' Rebuilds the species table so that presence flags reflect only this run.
            initCal()

            'bicarbonate
            cCO2 = getParameter(NameList.CO2_GAS_CONTENT_THERMOCORP).getDoubleValue()
            ' A zero content is replaced by 1e-20 so GibbsEquations never receives an exact zero.
            ' Fe3+ and Fe2+ get the same treatment below.
            If cCO2 = 0 Then
                cCO2 = 0.00000000000000000001
            End If

            'sulfide
            cH2S = getParameter(NameList.H2S_GAS_CONTENT_THERMOCORP).getDoubleValue()
            If cH2S = 0 Then
                cH2S = 0.00000000000000000001
            End If

            ' The molar masses for the mol/L conversions come from the water species table.
            WaterSpecs.setupFactorsTable()
            With CType(getParameter(NameList.FE3PLUS), Parameter)
                ' Fe3+ has no entry in the water species table; iron's molar mass (that of Fe2+)
                ' converts its base unit to mol/L.
                MolPerLiter.molecular_weight = WaterSpecs.get_molecular_weight(NameList.FE2PLUS)
                ' MolPerLiter.molecular_weight must be assigned before this conversion, because
                ' the conversion reads it.
                cFe3plus = UNIT.MOL_PER_LITER.convertFrom(.getDoubleValue(), .getParameterBaseUnit(), False)
            End With
            If cFe3plus = 0 Then
                cFe3plus = 0.00000000000000000001
            End If

            ' Fe2+ is converted through getModelValue, unlike the manual Fe3+ path above.
            cFe2plus = getParameter(NameList.FE2PLUS).getModelValue(UNIT.MOL_PER_LITER)
            If cFe2plus = 0 Then
                cFe2plus = 0.00000000000000000001
            End If

            ' The temperature in kelvin is passed to every Gibbs equation below.
            y0D = getParameter(NameList.TEMPERATURE).getModelValue(UNIT.KELVIN)

            emin = getParameter(NameList.MIN_POTENTIAL).getDoubleValue()
            emax = getParameter(NameList.MAX_POTENTIAL).getDoubleValue()
            pHMax = getParameter(NameList.MAX_PH).getDoubleValue()
            pHMin = getParameter(NameList.MIN_PH).getDoubleValue()

            ' Both arrays hold 400 entries (indices 0 to 399 inclusive), one per grid column or
            ' row.
            Dim phRange(0 To nx_step) As Double
            Dim ePoint(0 To ny_step) As Double

            Dim progress As SimulationProgressListener = Nothing
            Dim chart As ThermocorpChartListener = Nothing
            For Each listener As IListener In mModelListener
                If TypeOf listener Is SimulationProgressListener Then
                    progress = listener
                ElseIf TypeOf listener Is ThermocorpChartListener Then
                    chart = listener
                End If
            Next

            ' Series from an earlier run are discarded, so repeated runs don't stack rows.
            If mSeriesList IsNot Nothing Then
                mSeriesList.Clear()
            Else
                mSeriesList = New List(Of Series)
            End If

            chart.clearChart()

            ' Loop that will calculate  PH range
            For nx = 0 To nx_step
                ' The pH axis descends from pHMax to pHMin. For pHMin 2 and pHMax 12, dx = 10/399
                ' ≈ 0.02506, so phRange(0) = 12 and phRange(399) = 2.
                dx = (pHMax - pHMin) / nx_step
                phRange(nx) = pHMax - dx * nx
            Next

            For ny = 0 To ny_step
                ' Processes pending UI messages once per row, so a window hosting the chart can
                ' repaint during the 400-row loop.
                Application.DoEvents()

                ' Every ePoint entry gets the same value, so each series is a horizontal row at
                ' one potential. For emin −1 and emax 1, dy = 2/399 ≈ 0.005013: row 0 sits at 1 V
                ' and row 399 at −1 V.
                For j = 0 To ny_step
                    dy = (emax - emin) / ny_step
                    ePoint(j) = emax - (dy * ny)
                Next

                ' Series names run from Series0 to Series399, one per row.
                Dim series As New Series("Series" + System.Convert.ToString(ny))
                series.ChartType = SeriesChartType.Point
                ' Binding pairs phRange(i) with ePoint(i), giving 400 points whose X is pH and
                ' whose Y is the row potential. They are read back below.
                series.Points.DataBindXY(phRange, ePoint)
                series.MarkerStyle = MarkerStyle.Circle
                series.IsVisibleInLegend = False
                Console.WriteLine("PhRange" & CStr(phRange.Max) & "-" & CStr(phRange.Max))
                For i = 0 To nx_step
                    pH1D = CDbl(series.Points(i).XValue)
                    E1D = CDbl(series.Points(i).YValues(0))
                    A1D = GibbsEquations.Fe_Fe2(E1D, y0D, cFe2plus)
                    B1D = GibbsEquations.Fe_Fe3(E1D, y0D, cFe3plus)
                    K1 = GibbsEquations.Fe_Fe2O3(pH1D, E1D, y0D)
                    K3 = GibbsEquations.Fe_Fe3O4(E1D, pH1D, y0D)
                    K2 = GibbsEquations.FeS_Mack(pH1D, E1D, y0D, cH2S)
                    K5 = GibbsEquations.FeS_Greg(pH1D, E1D, y0D, cH2S)
                    K4 = GibbsEquations.FeS_Pyrrhotite(pH1D, E1D, y0D, cH2S)
                    K6 = GibbsEquations.FeS_Pyrite(pH1D, E1D, y0D, cH2S)
                    K7 = GibbsEquations.Fe_FeCO3(pH1D, y0D, E1D, cCO2)
                    K8 = GibbsEquations.Fe_FeOH2(E1D, pH1D, y0D)


                    ' Data for Gibbs Free Energy of Formation 
                    G1 = A1D
                    ' G1 to G10 are filled in stabArry order (Gn is the one added in stabArry(n)),
                    ' so the K variables are mapped out of sequence. For example, K8 from Fe_FeOH2
                    ' becomes G5 for Fe(OH)2.
                    G2 = B1D
                    G3 = K1
                    G4 = K3
                    G5 = K8
                    G6 = K2
                    G7 = K4
                    G8 = K5
                    G9 = K6
                    G10 = K7
                    ' End of Gibbs Energy

                    category = getMinimum()
                    ' category is the stabArry index. Each case uses the same colour the species
                    ' got in initCal and sets its flags, which getLegends then reads. The string
                    ' keys must match initCal exactly, including "Fe203" and "Fe304".
                    Select Case (category)
                        Case 0
                            series.Points(i).MarkerColor = Color.Crimson
                            getSpecies("Fe").IsSelected = True
                            getSpecies("Fe").IsPresent = True
                        Case 1
                            series.Points(i).MarkerColor = Color.Yellow
                            getSpecies("Fe2+").IsSelected = True
                            getSpecies("Fe2+").IsPresent = True
                        Case 2
                            series.Points(i).MarkerColor = Color.PaleGreen
                            getSpecies("Fe3+").IsSelected = True
                            getSpecies("Fe3+").IsPresent = True
                        Case 3
                            series.Points(i).MarkerColor = Color.SkyBlue
                            getSpecies("Fe203").IsSelected = True
                            getSpecies("Fe203").IsPresent = True
                        Case 4
                            series.Points(i).MarkerColor = Color.Orange
                            getSpecies("Fe304").IsSelected = True
                            getSpecies("Fe304").IsPresent = True
                        Case 5
                            series.Points(i).MarkerColor = Color.Silver
                            getSpecies("FeOH2").IsSelected = True
                            getSpecies("FeOH2").IsPresent = True
                        Case 6
                            series.Points(i).MarkerColor = Color.MediumPurple
                            getSpecies("Mackinawite").IsSelected = True
                            getSpecies("Mackinawite").IsPresent = True
                        Case 7
                            series.Points(i).MarkerColor = Color.Beige
                            getSpecies("Pyrrhotite").IsSelected = True
                            getSpecies("Pyrrhotite").IsPresent = True
                        Case 8
                            series.Points(i).MarkerColor = Color.Aqua
                            getSpecies("Gregite").IsSelected = True
                            getSpecies("Gregite").IsPresent = True
                        Case 9
                            series.Points(i).MarkerColor = Color.Brown
                            getSpecies("Pyrite").IsSelected = True
                            getSpecies("Pyrite").IsPresent = True
                        Case 10
                            series.Points(i).MarkerColor = Color.Pink
                            getSpecies("FeCO3").IsSelected = True
                            getSpecies("FeCO3").IsPresent = True
                    End Select
                Next
                mSeriesList.Add(series)
                ' Progress is reported after each completed row as (row, 399).
                progress.updateOnProgressChange(ny, ny_step)
            Next

            ' Runs only after all 400 rows are in mSeriesList. The chart is refreshed, series
            ' added, both axes updated, then switched to its picture view.
            chart.updateChart()

            chart.addSeries()

            chart.updateAxis(True)

            chart.updateAxis(False)

            chart.switchToPicture()
        End Sub

        ''' <summary>
        ''' Returns the stabArry index with the smallest value. If two entries are equal,
        ''' Array.IndexOf returns the lower index.
        ''' </summary>
        Protected Function getMinimum() As Integer
            Dim min As Double
            ' With S = G1+…+G10, stabArry(0) = −S and stabArry(n) = −S + 2·Gn. The minimum is
            ' therefore index 0 when no active Gn is negative, and otherwise the index of the most
            ' negative active Gn. Example: nine G values of 0.5 and G3 = −0.2 give S = 4.3,
            ' stabArry(0) = −4.3, stabArry(3) = −4.7 and the others −3.3, so index 3 wins.
            stabArry(0) = -G1 - G2 - G3 - G4 - G5 - G6 - G7 - G8 - G9 - G10
            stabArry(1) = G1 - G2 - G3 - G4 - G5 - G6 - G7 - G8 - G9 - G10
            stabArry(2) = -G1 + G2 - G3 - G4 - G5 - G6 - G7 - G8 - G9 - G10
            stabArry(3) = -G1 - G2 + G3 - G4 - G5 - G6 - G7 - G8 - G9 - G10
            stabArry(4) = -G1 - G2 - G3 + G4 - G5 - G6 - G7 - G8 - G9 - G10
            stabArry(5) = -G1 - G2 - G3 - G4 + G5 - G6 - G7 - G8 - G9 - G10

            ' Sulfide species compete only when the H2S content is nonzero. Mackinawite then
            ' always competes; pyrrhotite, greigite and pyrite each also need their own flag
            ' parameter.
            If (hasParamValue(NameList.H2S_GAS_CONTENT_THERMOCORP)) Then
                stabArry(6) = -G1 - G2 - G3 - G4 - G5 + G6 - G7 - G8 - G9 - G10
                If (hasParamValue(NameList.PYRRHOTITE)) Then
                    stabArry(7) = -G1 - G2 - G3 - G4 - G5 - G6 + G7 - G8 - G9 - G10
                Else
                    ' A value of 1e10 keeps the entry from winning as long as the real sums stay
                    ' below it.
                    stabArry(7) = 10000000000
                End If
                If (hasParamValue(NameList.GREIGITE)) Then
                    stabArry(8) = -G1 - G2 - G3 - G4 - G5 - G6 - G7 + G8 - G9 - G10
                Else
                    stabArry(8) = 10000000000
                End If

                If (hasParamValue(NameList.PYRITE)) Then
                    stabArry(9) = -G1 - G2 - G3 - G4 - G5 - G6 - G7 - G8 + G9 - G10
                Else
                    stabArry(9) = 10000000000
                End If
            Else
                stabArry(6) = 10000000000
                stabArry(7) = 10000000000
                stabArry(8) = 10000000000
                stabArry(9) = 10000000000
            End If

            ' This tests the raw CO2 parameter value, not the 1e-20 substitute used in calculate.
            ' With zero CO2, FeCO3 is still evaluated but excluded here.
            If (getParameter(NameList.CO2_GAS_CONTENT_THERMOCORP).getValue() <> 0) Then
                stabArry(10) = -G1 - G2 - G3 - G4 - G5 - G6 - G7 - G8 - G9 + G10
            Else
                stabArry(10) = 10000000000
            End If



            min = Enumerable.Min(stabArry)

            getMinimum = Array.IndexOf(stabArry, min)

        End Function

        ''' <summary>
        ''' Recreates all eleven species with both flags False and a zero energy. Colours match
        ''' those assigned in calculate's Select Case.
        ''' </summary>
        Protected Sub initCal()
            If mSpeciesHashTable Is Nothing Then
                mSpeciesHashTable = New Hashtable()
            Else
                mSpeciesHashTable.Clear()
            End If
            mSpeciesHashTable.Add("Fe", New ThermocorpSpecies("Fe", Color.Crimson, False, False, 0))
            mSpeciesHashTable.Add("Fe2+", New ThermocorpSpecies("Fe2+", Color.Yellow, False, False, 0))
            mSpeciesHashTable.Add("Fe3+", New ThermocorpSpecies("Fe3+", Color.PaleGreen, False, False, 0))
            mSpeciesHashTable.Add("Fe203", New ThermocorpSpecies("Fe203", Color.SkyBlue, False, False, 0))
            mSpeciesHashTable.Add("Fe304", New ThermocorpSpecies("Fe304", Color.Orange, False, False, 0))
            mSpeciesHashTable.Add("FeOH2", New ThermocorpSpecies("FeOH2", Color.Silver, False, False, 0))
            mSpeciesHashTable.Add("Mackinawite", New ThermocorpSpecies("Mackinawite", Color.MediumPurple, False, False, 0))
            mSpeciesHashTable.Add("Pyrrhotite", New ThermocorpSpecies("Pyrrhotite", Color.Beige, False, False, 0))
            mSpeciesHashTable.Add("Gregite", New ThermocorpSpecies("Gregite", Color.Aqua, False, False, 0))
            mSpeciesHashTable.Add("Pyrite", New ThermocorpSpecies("Pyrite", Color.Brown, False, False, 0))
            mSpeciesHashTable.Add("FeCO3", New ThermocorpSpecies("FeCO3", Color.Pink, False, False, 0))
        End Sub

        ''' <summary>
        ''' Hashtable lookup returns Nothing for a name not added by initCal.
        ''' </summary>
        Public Function getSpecies(ByVal speciesName As String) As ThermocorpSpecies
            Return mSpeciesHashTable(speciesName)
        End Function

        ''' <summary>
        ''' Returns True for a Parameter with a nonzero value or a CheckBoxParameter that is
        ''' checked. It returns False for a missing parameter, and for any other parameter type,
        ''' since neither branch assigns then.
        ''' </summary>
        Public Function hasParamValue(paramName As String) As Boolean
            Dim param As AbstractParameter = getParameter(paramName)

            If (param IsNot Nothing) Then
                If (TypeOf param Is Parameter) Then
                    If (param.getValue() <> 0) Then
                        hasParamValue = True
                    Else
                        hasParamValue = False
                    End If
                ElseIf (TypeOf param Is CheckBoxParameter) Then
                    If (CBool(param.getValue) = True) Then
                        hasParamValue = True
                    Else
                        hasParamValue = False
                    End If
                End If
            Else
                hasParamValue = False
            End If

        End Function

        ''' <summary>
        ''' Only the corrosion case is set here. When parent is given, the caller's variable is
        ''' reassigned to the clone through ByRef.
        ''' </summary>
        Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
            Dim clone As PourbaixModel = New PourbaixModel()

            If (parent Is Nothing) Then
                clone.setCorrosionCase(Me.getCorrosionCase())
            Else
                clone.setCorrosionCase(parent)
                parent = clone
            End If

            Return clone
        End Function

        Public Overrides Sub addSection()

        End Sub

        Public Overrides Sub addSection(ByVal modelName As String, Optional ByVal displayName As String = Nothing)

        End Sub

        Public Overridable Function getPlotName() As String
            Return NameList.POURBAIX_DIAGRAM
        End Function

        Public Overridable Function getYAxisLabel() As String
            Return "E vs SHE / V"
        End Function

        Public Overridable Function getXAxisLabel() As String
            Return NameList.PH
        End Function

        ''' <summary>
        ''' The four axis getters return the bounds stored by the latest calculate.
        ''' </summary>
        Public Overridable Function getXAxisMin() As Double
            Return pHMin
        End Function

        Public Overridable Function getXAxisMax() As Double
            Return pHMax
        End Function

        Public Overridable Function getYAxisMin() As Double
            Return emin
        End Function

        Public Overridable Function getYAxisMax() As Double
            Return emax
        End Function

        ''' <summary>
        ''' Returns only species that won at least one grid point in the latest run. The order
        ''' follows Hashtable enumeration, not the insertion order in initCal.
        ''' </summary>
        Public Function getLegends() As ThermocorpSpecies()
            Dim result As List(Of ThermocorpSpecies) = New List(Of ThermocorpSpecies)
            For Each species As ThermocorpSpecies In mSpeciesHashTable.Values
                If species.IsPresent Then
                    result.Add(species)
                End If
            Next

            Return result.ToArray()
        End Function

    End Class

    ''' <summary>
    ''' Data holder for one diagram species. initCal always passes zero for GibbsFreeEnergy, and
    ''' calculate sets IsSelected and IsPresent together.
    ''' </summary>
    Public Class ThermocorpSpecies

        Public Property SpeciesName As String = ""
        Public Property SpeciesColor As Color = Color.Chocolate
        Public Property IsSelected As Boolean = False
        Public Property IsPresent As Boolean = False

        Public Property GibbsFreeEnergy As Double = 0

        Public Sub New(ByVal speciesName As String, ByVal color As Color, Optional ByVal isSelected As Boolean = False, Optional ByVal isPresent As Boolean = False, Optional ByVal gibbsEnergy As Double = 0)
            Me.SpeciesName = speciesName
            Me.SpeciesColor = color
            Me.IsSelected = isSelected
            Me.IsPresent = isPresent
            Me.GibbsFreeEnergy = gibbsEnergy
        End Sub
    End Class
End Namespace
