' Stand-in for the data classes of System.Windows.Forms.DataVisualization.Charting (the .NET
' Framework chart control). Mono ships that assembly only as a shell (adding a ChartArea throws
' NotImplementedException, a new Series' Points is Nothing), so the program references this one
' instead. It holds only the members the program calls; a series' points hold real data.
Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum SeriesChartType
        Point = 0
    End Enum

    Public Enum MarkerStyle
        Circle = 2
    End Enum

    Public Class Series
        Public Property Name As String
        Public Property ChartType As SeriesChartType
        Public Property MarkerStyle As MarkerStyle
        Public Property IsVisibleInLegend As Boolean = True
        Public ReadOnly Property Points As New DataPointCollection()

        Public Sub New(ByVal name As String)
            Me.Name = name
        End Sub
    End Class

    ''' <summary>The points of a series: Count, Points(i), Clear, Add and DataBindXY.</summary>
    Public Class DataPointCollection
        Inherits Collections.ObjectModel.Collection(Of DataPoint)

        ''' <summary>
        ''' Replaces the points with one point per X value; point i gets the i-th element of each
        ''' Y source as its Y values.
        ''' </summary>
        Public Sub DataBindXY(ByVal xValue As IEnumerable, ByVal ParamArray yValues As IEnumerable())
            Dim xs As Object() = xValue.Cast(Of Object)().ToArray()
            Dim ys As Object()() = yValues.Select(Function(source) source.Cast(Of Object)().ToArray()).ToArray()
            Clear()
            For i As Integer = 0 To xs.Length - 1
                Dim index As Integer = i
                Add(New DataPoint(Convert.ToDouble(xs(i)), ys.Select(Function(y) Convert.ToDouble(y(index))).ToArray()))
            Next
        End Sub
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Public Property YValues As Double()
        ''' <summary>Color.Empty draws the marker in the series' colour.</summary>
        Public Property MarkerColor As Color

        Public Sub New(ByVal xValue As Double, ByVal yValues As Double())
            Me.XValue = xValue
            Me.YValues = yValues
        End Sub
    End Class

End Namespace
