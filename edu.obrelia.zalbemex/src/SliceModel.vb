' Builds a slice diagram: a 400 by 400 grid over two chosen parameters, with each point coloured
' by the iron species that has the lowest stability score there. calculate reads the fixed
' parameter values and lays the grid out as one chart series per Y row. It then overrides the axis
' parameters from each point's coordinates and fills the shared G1 to G10 fields with Gibbs
' results. getMinimumSlice picks the winning index from those fields through the shared stabArry.
' The axis label and limit overrides use the same parameter-name lookup as calculate, so the
' plotted axes match the grid.
Imports edu.obrelia.zalbemex.multicorp.thermocorp
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.util
Imports edu.obrelia.zalbemex.util.units
Imports System.Windows.Forms.DataVisualization.Charting
Imports edu.obrelia.zalbemex.modeling.param

Public Class SliceModel
    Inherits PourbaixModel

    Public Sub New()
        ' Only this constructor sets mModelName; newClone uses it, so clones get this name.
        mModelName = NameList.MODEL_NAME_SLICE_MODEL
    End Sub


    ''' <summary>
    ''' Hands the aggregate model to the base constructor and does not set mModelName here.
    ''' </summary>
    Public Sub New(ByRef cc As AggregateModel)
        MyBase.New(cc)
    End Sub


    Public Overrides Sub calculate()


        ' These are upper bounds, so each axis has 400 values and the grid has 400 rows of 400
        ' points. y is sized by m but filled up to n, and x the other way round, so the two bounds
        ' must stay equal.
        Dim m As Integer = 399
        Dim n As Integer = 399


        initCal()
        Dim stepx As Double
        Dim stepy As Double

        Dim pco2 As Double = getParameter(NameList.CO2_GAS_CONTENT_THERMOCORP).getDoubleValue()
        ' A zero content becomes 1e-20. This means the zero branches in getMinimumSlice are
        ' reached only when a gas on an axis supplies 0.
        If pco2 = 0 Then pco2 = 1.0E-20
        Dim ph2s As Double = getParameter(NameList.H2S_GAS_CONTENT_THERMOCORP).getDoubleValue()
        If ph2s = 0 Then ph2s = 1.0E-20
        Dim param As Parameter = CType(Me.getParameter(NameList.FE3PLUS), Parameter)
        ' The fixed Fe3+ setting is converted to mol/L before use, with iron's molar mass (Fe3+ has
        ' no entry in the water species table). A zero value becomes 1e-20, as for Fe2+.
        WaterSpecs.setupFactorsTable()
        ' setupFactorsTable runs first so get_molecular_weight reads from the prepared table. The
        ' shared MolPerLiter.molecular_weight must be set before convertFrom uses it.
        MolPerLiter.molecular_weight = WaterSpecs.get_molecular_weight(NameList.FE2PLUS)
        Dim pfe3p As Double = Unit.MOL_PER_LITER.convertFrom(param.getDoubleValue(), param.getParameterBaseUnit(), False)

        If pfe3p = 0 Then pfe3p = 1.0E-20
        ' Fe2+ is read directly in mol/L through getModelValue, so it needs no molar-mass step.
        Dim pfe2p As Double = Me.getParameter(NameList.FE2PLUS).getModelValue(Unit.MOL_PER_LITER)
        If pfe2p = 0 Then pfe2p = 1.0E-20

        ' The fixed temperature is read in kelvin. Axis values for temperature get 273.15 added
        ' below, so those are taken as degrees Celsius.
        Dim ptemperature As Double = Me.getParameter(NameList.TEMPERATURE).getModelValue(Unit.KELVIN)
        Dim pPotential As Double = getParameter(NameList.POTENTIAL).getDoubleValue
        Dim pPH As Double = getParameter(NameList.PH_THERMOCORP).getDoubleValue


        Dim y(m) As Double
        Dim x(n) As Double
        '-----------
        If mSeriesList IsNot Nothing Then
            mSeriesList.Clear()
        Else
            mSeriesList = New List(Of Series)
        End If
        chartListener.clearChart()

        Dim paramXName As String
        Dim paramYName As String

        ' The option index picks a name from SLICE_PARAMETERS. That name is the prefix of the
        ' limit parameters read next, so each axis parameter needs matching upper and lower limit
        ' entries.
        paramXName = NameList.SLICE_PARAMETERS(CType(getParameter(NameList.X_AXIS_PARAMETER), OptionParameter).getOptionIndex())
        paramYName = NameList.SLICE_PARAMETERS(CType(getParameter(NameList.Y_AXIS_PARAMETER), OptionParameter).getOptionIndex())

        Dim paramXMax As Double = getParameter(paramXName & NameList.X_AXIS_UPPER_LIMIT).getDoubleValue()
        Dim paramXMin As Double = getParameter(paramXName & NameList.X_AXIS_LOWER_LIMIT).getDoubleValue()
        Dim paramYMax As Double = getParameter(paramYName & NameList.Y_AXIS_UPPER_LIMIT).getDoubleValue()
        Dim paramYMin As Double = getParameter(paramYName & NameList.Y_AXIS_LOWER_LIMIT).getDoubleValue()


        ' x is filled from the end. For example, with min 0, max 14 and m 399, stepx is 14/399
        ' (about 0.0351). a = 0 gives x(399) = 14 and a = 399 gives x(0) = 0, so x ascends from
        ' min to max.
        For a As Integer = 0 To m

            stepx = (paramXMax - paramXMin) / m
            x(m - a) = paramXMax - stepx * a

        Next a

        ' Each pass builds one horizontal row, and every point in it has the same Y. For example,
        ' with Y limits -2 and 2, b = 0 gives -2 and b = n gives 2.
        For b As Integer = 0 To n

            Dim mySeries As Series

            For a As Integer = 0 To n
                stepy = (paramYMax - paramYMin) / n
                y(a) = paramYMax - stepy * (n - b)

            Next a
            mySeries = New Series("Series" + b.ToString())
            mySeries.ChartType = SeriesChartType.Point
            mySeries.Points.DataBindXY(x, y)
            mySeries.MarkerStyle = DataVisualization.Charting.MarkerStyle.Circle
            mySeries.IsVisibleInLegend = False

            Dim paramX As String
            Dim paramY As String
            ' The axis choice is compared by its string value against the NameList display names,
            ' while the limits above use the option index. An axis name that matches no branch
            ' leaves every variable at its fixed value.
            paramX = CType(getParameter(NameList.X_AXIS_PARAMETER), OptionParameter).getStringValue()
            paramY = CType(getParameter(NameList.Y_AXIS_PARAMETER), OptionParameter).getStringValue()

            For a As Integer = 0 To m

                ' Each point overwrites the same axis variables, so the variables not on an axis
                ' keep their fixed values throughout. Axis values for gases and iron ions are used
                ' as they stand, with no unit conversion and no lift from zero.
                If paramX = NameList.PH Then
                    pPH = mySeries.Points(a).XValue
                ElseIf paramX = NameList.CO2_GAS_CONTENT Then
                    pco2 = mySeries.Points(a).XValue
                ElseIf paramX = NameList.H2S_GAS_CONTENT Then
                    ph2s = mySeries.Points(a).XValue
                ElseIf paramX = NameList.TEMPERATURE Then
                    ptemperature = mySeries.Points(a).XValue
                    ptemperature += 273.15
                ElseIf paramX = NameList.FE2PLUS Then
                    pfe2p = mySeries.Points(a).XValue
                ElseIf paramX = NameList.FE3PLUS Then
                    pfe3p = mySeries.Points(a).XValue
                ElseIf paramX = NameList.POTENTIAL Then
                    pPotential = mySeries.Points(a).XValue
                End If

                If paramY = NameList.PH Then
                    pPH = mySeries.Points(a).YValues(0)
                ElseIf paramY = NameList.CO2_GAS_CONTENT Then
                    pco2 = mySeries.Points(a).YValues(0)
                ElseIf paramY = NameList.H2S_GAS_CONTENT Then
                    ph2s = mySeries.Points(a).YValues(0)
                ElseIf paramY = NameList.TEMPERATURE Then
                    ptemperature = mySeries.Points(a).YValues(0)
                    ptemperature += 273.15
                ElseIf paramY = NameList.FE2PLUS Then
                    pfe2p = mySeries.Points(a).YValues(0)
                ElseIf paramY = NameList.FE3PLUS Then
                    pfe3p = mySeries.Points(a).YValues(0)
                ElseIf paramY = NameList.POTENTIAL Then
                    pPotential = mySeries.Points(a).YValues(0)
                End If

                ' G1 to G10 are shared fields read by getMinimumSlice, so all of them must be set
                ' before it is called. The argument order of pH and potential differs between
                ' these functions, so each call must match its own signature.
                G1 = GibbsEquations.Fe_Fe2(pPotential, ptemperature, pfe2p)
                G2 = GibbsEquations.Fe_Fe3(pPotential, ptemperature, pfe3p)
                G3 = GibbsEquations.Fe_Fe2O3(pPH, pPotential, ptemperature)
                G4 = GibbsEquations.Fe_Fe3O4(pPotential, pPH, ptemperature)
                G6 = GibbsEquations.FeS_Mack(pPH, pPotential, ptemperature, ph2s)
                G8 = GibbsEquations.FeS_Greg(pPH, pPotential, ptemperature, ph2s)
                G7 = GibbsEquations.FeS_Pyrrhotite(pPH, pPotential, ptemperature, ph2s)
                G9 = GibbsEquations.FeS_Pyrite(pPH, pPotential, ptemperature, ph2s)
                G10 = GibbsEquations.Fe_FeCO3(pPH, ptemperature, pPotential, pco2)
                G5 = GibbsEquations.Fe_FeOH2(pPotential, pPH, ptemperature)

                ' The returned index selects both the marker colour and the species entry. This
                ' method only ever sets IsSelected and IsPresent to True, so after a run they mark
                ' every species that won at least one point.
                Select Case getMinimumSlice(pco2, ph2s)
                    Case 0
                        mySeries.Points(a).MarkerColor = Color.Crimson
                        getSpecies("Fe").IsSelected = True
                        getSpecies("Fe").IsPresent = True
                    Case 1
                        mySeries.Points(a).MarkerColor = Color.Yellow
                        getSpecies("Fe2+").IsSelected = True
                        getSpecies("Fe2+").IsPresent = True
                    Case 2
                        mySeries.Points(a).MarkerColor = Color.PaleGreen
                        getSpecies("Fe3+").IsSelected = True
                        getSpecies("Fe3+").IsPresent = True
                    Case 3
                        mySeries.Points(a).MarkerColor = Color.SkyBlue
                        getSpecies("Fe203").IsSelected = True
                        getSpecies("Fe203").IsPresent = True
                    Case 4
                        mySeries.Points(a).MarkerColor = Color.Orange
                        getSpecies("Fe304").IsSelected = True
                        getSpecies("Fe304").IsPresent = True
                    Case 5
                        mySeries.Points(a).MarkerColor = Color.Silver
                        getSpecies("FeOH2").IsSelected = True
                        getSpecies("FeOH2").IsPresent = True
                    Case 6
                        mySeries.Points(a).MarkerColor = Color.MediumPurple
                        getSpecies("Mackinawite").IsSelected = True
                        getSpecies("Mackinawite").IsPresent = True
                    Case 7
                        mySeries.Points(a).MarkerColor = Color.Beige
                        getSpecies("Pyrrhotite").IsSelected = True
                        getSpecies("Pyrrhotite").IsPresent = True
                    Case 8
                        mySeries.Points(a).MarkerColor = Color.Aqua
                        getSpecies("Gregite").IsSelected = True
                        getSpecies("Gregite").IsPresent = True
                    Case 9
                        mySeries.Points(a).MarkerColor = Color.Brown
                        getSpecies("Pyrite").IsSelected = True
                        getSpecies("Pyrite").IsPresent = True
                    Case 10
                        mySeries.Points(a).MarkerColor = Color.Pink
                        getSpecies("FeCO3").IsSelected = True
                        getSpecies("FeCO3").IsPresent = True
                End Select
            Next a
            ' Progress is reported once per finished row, as b out of n.
            mSeriesList.Add(mySeries)
            pBListener.updateOnProgressChange(b, n)
        Next b

        ' The chart is refreshed only after all 400 rows are in mSeriesList.
        chartListener.updateChart()
        chartListener.addSeries()
        chartListener.updateAxis(True)
        chartListener.updateAxis(False)
        chartListener.switchToPicture()
    End Sub

    ''' <summary>
    ''' Returns the index from 0 to 10 of the lowest entry in stabArry. Each entry is its own G
    ''' value minus the G values of the others the branch includes. The pCO2 and pH2S arguments
    ''' decide which G values are summed and which species are excluded.
    ''' </summary>
    Protected Function getMinimumSlice(ByRef pCO2 As Double, ByRef pH2S As Double) As Integer

        ' The zero-CO2 test comes first, so it applies whatever pH2S is.
        If pCO2 = 0 Then 'CO2 not considered

            stabArry(0) = -G1 - G2 - G3 - G4 - G5 - G6 - G7 - G8 - G9
            stabArry(1) = G1 - G2 - G3 - G4 - G5 - G6 - G7 - G8 - G9
            stabArry(2) = -G1 + G2 - G3 - G4 - G5 - G6 - G7 - G8 - G9
            stabArry(3) = -G1 - G2 + G3 - G4 - G5 - G6 - G7 - G8 - G9
            stabArry(4) = -G1 - G2 - G3 + G4 - G5 - G6 - G7 - G8 - G9
            stabArry(5) = -G1 - G2 - G3 - G4 + G5 - G6 - G7 - G8 - G9

        ElseIf pH2S = 0 Then 'H2S not considered

            stabArry(0) = -G1 - G2 - G3 - G4 - G5 - G10
            stabArry(1) = G1 - G2 - G3 - G4 - G5 - G10
            stabArry(2) = -G1 + G2 - G3 - G4 - G5 - G10
            stabArry(3) = -G1 - G2 + G3 - G4 - G5 - G10
            stabArry(4) = -G1 - G2 - G3 + G4 - G5 - G10
            stabArry(5) = -G1 - G2 - G3 - G4 + G5 - G10

        ElseIf pH2S = 0 And pCO2 = 0 Then 'H2S and CO2 not considered

            stabArry(0) = -G1 - G2 - G3 - G4 - G5
            stabArry(1) = G1 - G2 - G3 - G4 - G5
            stabArry(2) = -G1 + G2 - G3 - G4 - G5
            stabArry(3) = -G1 - G2 + G3 - G4 - G5
            stabArry(4) = -G1 - G2 - G3 + G4 - G5
            stabArry(5) = -G1 - G2 - G3 - G4 + G5

        Else

            ' With every G included, entry k equals 2·G_k minus the total, so the lowest G wins,
            ' and index 0 (Fe) wins when every competing G is positive. Example: G1 = -5, G2 = -3
            ' and the rest 0 give entry 0 = 8, entry 1 = -2 and entry 2 = 2, so index 1 (Fe2+)
            ' wins.
            stabArry(0) = -G1 - G2 - G3 - G4 - G5 - G6 - G7 - G8 - G9 - G10
            stabArry(1) = G1 - G2 - G3 - G4 - G5 - G6 - G7 - G8 - G9 - G10
            stabArry(2) = -G1 + G2 - G3 - G4 - G5 - G6 - G7 - G8 - G9 - G10
            stabArry(3) = -G1 - G2 + G3 - G4 - G5 - G6 - G7 - G8 - G9 - G10
            stabArry(4) = -G1 - G2 - G3 + G4 - G5 - G6 - G7 - G8 - G9 - G10
            stabArry(5) = -G1 - G2 - G3 - G4 + G5 - G6 - G7 - G8 - G9 - G10

        End If

        ' A gas on an axis competes by its axis value; otherwise by its fixed content.
        If (hasParamValue(NameList.H2S_GAS_CONTENT_THERMOCORP) Or isAxisParameter(NameList.H2S_GAS_CONTENT)) And pH2S > 0 Then
            ' Whenever sulfides compete, Fe3O4 is pushed out with 1e7. Mackinawite always competes
            ' here; the other three sulfides compete only when hasParamValue reports their
            ' parameter. An entry set to 1e7 can win only if every other entry is higher.
            stabArry(4) = 10000000.0
            stabArry(6) = -G1 - G2 - G3 - G4 - G5 + G6 - G7 - G8 - G9 - G10
            If hasParamValue(NameList.PYRRHOTITE) Then
                stabArry(7) = -G1 - G2 - G3 - G4 - G5 - G6 + G7 - G8 - G9 - G10
            Else
                stabArry(7) = 10000000.0
            End If
            If hasParamValue(NameList.GREIGITE) Then
                stabArry(8) = -G1 - G2 - G3 - G4 - G5 - G6 - G7 + G8 - G9 - G10
            Else
                stabArry(8) = 10000000.0
            End If
            If hasParamValue(NameList.PYRITE) Then
                stabArry(9) = -G1 - G2 - G3 - G4 - G5 - G6 - G7 - G8 + G9 - G10
            Else
                stabArry(9) = 10000000.0
            End If
        Else
            stabArry(6) = 10000000.0
            stabArry(7) = 10000000.0
            stabArry(8) = 10000000.0
            stabArry(9) = 10000000.0
        End If

        ' FeCO3 competes only when a CO2 content is set (or CO2 is on an axis) and is above zero;
        ' otherwise it is excluded with the same 1e7 value.
        If (hasParamValue(NameList.CO2_GAS_CONTENT_THERMOCORP) Or isAxisParameter(NameList.CO2_GAS_CONTENT)) And pCO2 > 0 Then stabArry(10) = -G1 - G2 - G3 - G4 - G5 - G6 - G7 - G8 - G9 + G10 Else stabArry(10) = 10000000.0

        Dim minValue As Double
        ' IndexOf returns the first match, so a tie goes to the lowest index.
        minValue = stabArry.Min()
        Return Array.IndexOf(stabArry, minValue)

    End Function

    ''' <summary>
    ''' True when the slice parameter of that name is on the X or the Y axis.
    ''' </summary>
    Private Function isAxisParameter(ByVal name As String) As Boolean
        ' Or evaluates both axis lookups. The result is true if either axis option's string equals
        ' the name.
        Return CType(getParameter(NameList.X_AXIS_PARAMETER), OptionParameter).getStringValue() = name Or
            CType(getParameter(NameList.Y_AXIS_PARAMETER), OptionParameter).getStringValue() = name
    End Function

    ''' <summary>
    ''' The clone starts from the parameterless constructor. It takes this model's corrosion case
    ''' when no parent is given, and the parent itself otherwise.
    ''' </summary>
    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel

        Dim _model As New SliceModel()

        If parent Is Nothing Then

            _model.setCorrosionCase(getCorrosionCase())

        Else

            _model.setCorrosionCase(parent)

        End If

        Return _model
    End Function


    Public Overrides Function getPlotName() As String
        Return NameList.SLICE_DIAGRAM
    End Function


    Public Overrides Function getXAxisLabel() As String
        ' The label is the option's display string, which is the same string calculate compares
        ' against the NameList names.
        Return CType(getParameter(NameList.X_AXIS_PARAMETER), OptionParameter).getStringValue()
    End Function

    Public Overrides Function getYAxisLabel() As String
        Return CType(getParameter(NameList.Y_AXIS_PARAMETER), OptionParameter).getStringValue()
    End Function

    ''' <summary>
    ''' Uses the same prefix-and-suffix lookup as calculate, so the axis range matches the grid's X
    ''' limits.
    ''' </summary>
    Public Overrides Function getXAxisMax() As Double
        Dim paramXName As String
        paramXName = NameList.SLICE_PARAMETERS(CType(getParameter(NameList.X_AXIS_PARAMETER), OptionParameter).getOptionIndex())

        Dim Max As Double = getParameter(paramXName & NameList.X_AXIS_UPPER_LIMIT).getDoubleValue()
        Return Max
    End Function

    ''' <summary>
    ''' Mirrors the lookup in getXAxisMax, reading the lower X limit.
    ''' </summary>
    Public Overrides Function getXAxisMin() As Double
        Dim paramXName As String
        paramXName = NameList.SLICE_PARAMETERS(CType(getParameter(NameList.X_AXIS_PARAMETER), OptionParameter).getOptionIndex())

        Dim Min As Double = getParameter(paramXName & NameList.X_AXIS_LOWER_LIMIT).getDoubleValue()
        Return Min
    End Function

    Public Overrides Function getYAxisMax() As Double
        Dim paramYName As String
        ' The Y name comes from the same SLICE_PARAMETERS lookup, so the axis follows the row
        ' values.
        paramYName = NameList.SLICE_PARAMETERS(CType(getParameter(NameList.Y_AXIS_PARAMETER), OptionParameter).getOptionIndex())

        Dim Max As Double = getParameter(paramYName & NameList.Y_AXIS_UPPER_LIMIT).getDoubleValue()
        Return Max
    End Function

    Public Overrides Function getYAxisMin() As Double
        Dim paramYName As String
        ' Returns the Y lower limit, which is the Y value of row 0 in calculate.
        paramYName = NameList.SLICE_PARAMETERS(CType(getParameter(NameList.Y_AXIS_PARAMETER), OptionParameter).getOptionIndex())

        Dim Min As Double = getParameter(paramYName & NameList.Y_AXIS_LOWER_LIMIT).getDoubleValue()
        Return Min
    End Function

End Class
