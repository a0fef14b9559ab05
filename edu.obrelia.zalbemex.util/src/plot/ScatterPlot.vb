' Groups several Series into one plot and turns them into a flat list of ShapeElement objects for
' drawing. getDrawList is the main path. It makes sure a bounding box exists, computing it from
' the series' extremes when none is stored or falling back to the hard box when that fails. It
' then hands the box to each series, optionally recolors the series from a fixed palette, and
' concatenates a frame rectangle with each series' own draw list. The series list is shared with
' callers through SeriesGroups, so additions made there also appear in the plot. Other members
' export the data as value lists, CSV text, names and colors, or restyle every series at once.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D


Namespace plot
Public Class ScatterPlot : Inherits ViewObject
    ''' <summary>
    ''' Series in list order; in getDrawList a later series' shapes follow an earlier one's, so they
    ''' are painted over them when the list is drawn in order.
    ''' </summary>
    Private mSeriesGroup As List(Of Series)

    ''' <summary>
    ''' Box used for drawing. It stays at the default empty RectangleF until it is set or computed,
    ''' and createBoundingBox treats that empty value as not yet computed.
    ''' </summary>
    Private mBoundingBox As RectangleF

    ''' <summary>
    ''' Fallback box, used only when computing the box from the data throws; an empty value here
    ''' means there is no fallback.
    ''' </summary>
    Private mHardBoundingBox As New RectangleF

    Public Sub New(Optional ByVal seriesGroup() As Series = Nothing)
        mDrawList = New List(Of ShapeElement)
        mSeriesGroup = New List(Of Series)

        If seriesGroup IsNot Nothing Then
            mSeriesGroup.AddRange(seriesGroup)
        End If

        ' Any failure while creating the font, for example when the family is not installed, is
        ' ignored so that the plot can still be built.
        Try
            Dim MyFont As FontFamily

            MyFont = New FontFamily("Calibri Light")
            setGraphFont(MyFont)

        Catch ex As Exception

        End Try
    End Sub

    Public Sub New(ByVal seriesGroup() As Series, ByVal xAxisName As String, ByVal yAxisName As String)
        Me.New(seriesGroup)
        Me.XAxisName = xAxisName
        Me.YAxisName = yAxisName
    End Sub

    Public Sub New(ByVal seriesGroup() As Series, ByVal xAxisName As String, ByVal yAxisName As String, ByVal hardBounding As RectangleF)
        Me.New(seriesGroup, xAxisName, yAxisName)
        mHardBoundingBox = hardBounding
    End Sub

    ''' <summary>
    ''' Defaults to true, so getDrawList recolors every series from the palette unless this is
    ''' turned off.
    ''' </summary>
    Private mIsRandomColor As Boolean = True

    ''' <summary>
    ''' Indicate whether to override the existing LineColor and point color.
    ''' </summary>
    ''' <value><c>true</c> if is random color; otherwise, <c>false</c>.</value>
    Public Property isRandomColor() As Boolean
        Get
            Return mIsRandomColor
        End Get
        Set(ByVal value As Boolean)
            mIsRandomColor = value
        End Set
    End Property

    Public Overrides Function giveSelectables() As Collection
        ' The collection is rebuilt on each call, so it includes points added since the previous
        ' call.
        populateSelectables()
        Return selectables
    End Function


    ''' <summary>
    ''' Flattens the points of all series, in series order, into one collection of PointF values.
    ''' </summary>
    Public Sub populateSelectables()
        selectables = New Collection
        For Each s As Series In mSeriesGroup
            For Each p As Point2D In s.points
                selectables.Add(p.toPointF)
            Next
        Next

    End Sub

    ''' <summary>
    ''' The series on curve, which was wrapped in.
    ''' </summary>
    ''' <value>The series groups.</value>
    Public ReadOnly Property SeriesGroups() As List(Of Series)
        Get
            ' The live list is returned, not a copy, so changes made through it affect the plot
            ' directly.
            Return mSeriesGroup
        End Get

    End Property

    ''' <summary>
    ''' Extra all X value from Seire in X coordinate. 
    ''' </summary>
    ''' <returns>X value of all points.</returns>
    Public Function getXValues() As ArrayList
        Dim xValues As New ArrayList()
        Dim i As Integer
        ' Concatenates the per-series values in series order, giving one entry per point with
        ' duplicates kept; getYValues below works the same way for Y.
        For i = 0 To mSeriesGroup.Count - 1
            xValues.AddRange(mSeriesGroup(i).getXValues)
        Next
        Return xValues
    End Function

    ''' <summary>
    ''' Extract all Y value from seire in Y coordinate
    ''' </summary>
    ''' <returns>Y value coordinate of all points.</returns>
    Public Function getYValues() As ArrayList
        Dim yValues As New ArrayList()
        Dim i As Integer
        For i = 0 To mSeriesGroup.Count - 1
            yValues.AddRange(mSeriesGroup(i).getYValues)
        Next
        Return yValues
    End Function

    ''' <summary>
    ''' Generates a CSV (Comma separated values) text containing each 
    ''' of the data points of this plot.
    ''' </summary>
    ''' <returns>the CSV text</returns>
    Public Function generateCSVContent() As String
        ' Each series yields a block: its name, a header with the axis names separated by a comma,
        ' its rows (which use the current culture's list separator), and an extra line feed. Two
        ' series give two such blocks, one after the other.
        Dim generatedContent As String = ""

        For Each s As Series In mSeriesGroup

            generatedContent = generatedContent & s.getName & vbLf
            generatedContent += String.Format("{0},{1}" & vbLf, XAxisName, YAxisName)
            generatedContent = generatedContent & s.generateCSVContent & vbLf

        Next

        Return generatedContent

    End Function

    Public Sub addSeriesGroup(ByVal s As Series)
        ' A Nothing argument is ignored rather than added.
        If s IsNot Nothing Then
            mSeriesGroup.Add(s)
        End If

    End Sub



    Public Sub setHardBoundingBox(ByVal r As RectangleF)
        mHardBoundingBox = r
    End Sub

    Public Sub setBoundingBox(ByVal r As RectangleF)
        mBoundingBox = r
    End Sub

    Public Sub changeHardBoundingSize(ByVal w As Double, ByVal h As Double)
        ' Each dimension changes only when its new value is positive, so passing 0 or a negative
        ' number keeps that side as it is; the position is never touched.
        If w > 0 Then
            mHardBoundingBox.Width = w
        End If

        If h > 0 Then
            mHardBoundingBox.Height = h
        End If
    End Sub

    Public Sub changeBoundingSize(ByVal w As Double, ByVal h As Double)
        ' Same rule as changeHardBoundingSize, applied to the drawing box.
        If w > 0 Then
            mBoundingBox.Width = w
        End If

        If h > 0 Then
            mBoundingBox.Height = h
        End If
    End Sub

    Public Property HardBoundingBox() As RectangleF
        Get
            Return mHardBoundingBox
        End Get
        Set(ByVal value As RectangleF)
            mHardBoundingBox = value
        End Set
    End Property

    Public Property BoundingBox() As RectangleF
        Get
            Return mBoundingBox
        End Get
        Set(ByVal value As RectangleF)
            mBoundingBox = value
        End Set
    End Property

    ''' <summary>
    ''' Takes the smallest and largest X and Y across all series. Starting from Double.MaxValue and
    ''' Double.MinValue means the first series always replaces them.
    ''' </summary>
    Private Sub computeBoundingBox()
        Try
            Dim minX As Double = Double.MaxValue
            Dim maxX As Double = Double.MinValue
            Dim minY As Double = Double.MaxValue
            Dim maxY As Double = Double.MinValue
            For Each s As Series In mSeriesGroup
                maxX = Math.Max(s.getXMaximum, maxX)
                maxY = Math.Max(s.getYMaximum, maxY)
                minX = Math.Min(s.getXMinimum, minX)
                minY = Math.Min(s.getYMinimum, minY)
            Next
            ' The box spans every series' extremes. A series with no points reports 0 for each
            ' extreme, so it pulls the box toward the origin. With no series at all, no box is
            ' computed here and the handling below applies.
            If mSeriesGroup.Count = 0 Then Throw New InvalidOperationException("No series to bound.")
            mBoundingBox = New RectangleF(minX, minY, maxX - minX, maxY - minY)
            ' A side thinner than 0.01 is widened to 0.01 around its centre, so the box never has
            ' zero size. For example, if every X equals 5, width 0 gives X = 5 - 0.005 + 0 = 4.995
            ' and width 0.01.
            Dim eps As Double = 1 / 100

            If mBoundingBox.Width < eps Then

                mBoundingBox.X = mBoundingBox.X - eps / 2 + mBoundingBox.Width / 2
                mBoundingBox.Width = CSng(eps)
            End If
            If mBoundingBox.Height < eps Then

                mBoundingBox.Y = mBoundingBox.Y - eps / 2 + mBoundingBox.Height / 2
                mBoundingBox.Height = CSng(eps)
            End If
        Catch ex As Exception
            Trace.WriteLine("ERROR: Failed to calculated bounding box." & vbNewLine &
                            "Details: " & ex.Message & vbNewLine &
                            "StackTrace: " & ex.StackTrace)
            ' The fallback applies only when a hard box was given; otherwise mBoundingBox keeps
            ' whatever value it had before, which may be the empty default.
            If mHardBoundingBox <> Nothing Then
                mBoundingBox = mHardBoundingBox
                Trace.WriteLine("Setting bounding box equal to hard value.")
                Exit Sub
            End If

        End Try
    End Sub

    Private Sub createBoundingBox()
        ' The box is computed only while it is still the empty default. Once a box is stored, it
        ' is reused on every later call, even after the series change. Setting BoundingBox to an
        ' empty RectangleF makes the next draw recompute it.
        If mBoundingBox = Nothing Then
            computeBoundingBox()
        End If
        ' Every series receives the same box, whether it was computed, set, or taken from the
        ' fallback.
        For Each s As Series In mSeriesGroup
            s.setPlotBoundingBox(mBoundingBox)
        Next
    End Sub

    ''' <summary>
    ''' Line and point fill get the same palette color, chosen by the series' position in the list.
    ''' </summary>
    Public Sub createSeriesColors()
        Dim i As Integer = 0
        For Each s As Series In mSeriesGroup
            s.LineColor = getColor(i)
            s.PointFillColor = getColor(i)
            i = i + 1
        Next
    End Sub

    Private myColors() As Color = New Color() {
        Color.Red,
        Color.Lime,
        Color.Purple,
        Color.Coral,
        Color.Gold,
        Color.Salmon,
        Color.SkyBlue,
        Color.HotPink,
        Color.Cyan,
        Color.ForestGreen
    }

    ''' <summary>
    ''' Wraps around the ten-color palette: index 12 becomes 12 Mod 10 = 2, which is Purple.
    ''' </summary>
    Private Function getColor(ByVal index As Integer) As Color
        If index > myColors.Length - 1 Then
            index = index Mod (myColors.Length)
        End If

        Return myColors(index)
    End Function

    ''' <summary>
    ''' This color will be used by the curve drawing method to use. 
    ''' This allows to have the wrap mode that you changed before. 
    ''' If any one change that, the curve will plot line and dot with 
    ''' the color that you give. Otherwise, the curve will plot lots 
    ''' of different color in order to distinguish the each series. But
    ''' the series will increase with the increasing of the color.
    ''' </summary>
    ''' <returns>The Color of axis.</returns>
    Public Overrides Function getAxisColor() As Color
        Try

            ' With exactly one series the axis takes that series' line color. With none or
            ' several, and on any error, it is black.
            If mSeriesGroup.Count = 1 Then
                Return mSeriesGroup(0).LineColor
            End If

            Return Color.Black
        Catch ex As Exception
            Return Color.Black


        End Try


    End Function

    Public Overrides Function getStringList() As LinkedList(Of String)
        Dim sl As New LinkedList(Of String)
        For Each s As Series In mSeriesGroup
            ' One entry per series in list order, including series that have no points.
            sl.AddLast(s.Name)
        Next
        Return sl
    End Function

    Public Overrides Function getDrawList() As List(Of ShapeElement)
        ' The steps run in this order so that the box is set on every series and the colors are
        ' assigned before each series builds its shapes, because the series read their colors
        ' while building. Clearing mDrawList also empties the list returned by the previous call.
        mDrawList.Clear()
        createBoundingBox()

        If mIsRandomColor Then
            createSeriesColors()
        End If

        Dim singleList As New List(Of ShapeElement)
        ' The frame rectangle comes first in the list. Its border has alpha 0 and its background
        ' is transparent, so it paints nothing visible.
        Dim ae As New ShapeElement(mBoundingBox)
        ae.BackGround = ShapeElement.BackGroundType.Transparent
        ae.BorderColor = Color.FromArgb(0, Color.LightGray)

        singleList.Add(ae)
        For Each s As Series In mSeriesGroup
            singleList.AddRange(s.getDrawList())
        Next
        mDrawList = singleList
        Return mDrawList
    End Function

    Public Function getTitleOfSeries() As List(Of String)
        Dim t As New List(Of String)
        For i As Integer = 0 To mSeriesGroup.Count - 1
            t.Add(mSeriesGroup(i).getName)
        Next
        Return t

    End Function

    Public Function getColorOfSeries() As List(Of Color)
        Dim t As New List(Of Color)
        ' Colors are read as they are now, so call this after getDrawList or createSeriesColors to
        ' get the palette colors.
        For i As Integer = 0 To mSeriesGroup.Count - 1
            t.Add(mSeriesGroup(i).LineColor)
        Next
        Return t

    End Function

    Public Sub setStyleToConnectedPoints()
        ' Point fill is matched to the line color before the style changes, so markers and
        ' connecting lines share one color.
        For Each s As Series In mSeriesGroup
            s.PointFillColor = s.LineColor
            s.setStyle(Series.SeriesStyle.Connected_Points)
        Next
    End Sub

    Public Sub setStyleToDiscretePoints()
        For Each s As Series In mSeriesGroup
            s.PointFillColor = s.LineColor
            s.setStyle(Series.SeriesStyle.Discrete_Points)
        Next
    End Sub

    Public Sub setStyleToLineOnly()
        ' Line-only and margin styles leave the point fill color as it is, since these styles draw
        ' no markers.
        For Each s As Series In mSeriesGroup
            s.setStyle(Series.SeriesStyle.Line_Only)
        Next
    End Sub

    Public Sub setStyleToMarginEffect()
        For Each s As Series In mSeriesGroup
            s.setStyle(Series.SeriesStyle.Margin_Effect)
        Next
    End Sub

    Public Overrides Sub clear()
        If (mSeriesGroup Is Nothing) Or (mSeriesGroup.Count = 0) Then
            Return
        End If
        ' Series that are Nothing are skipped. Each remaining series empties its points but stays
        ' in the group, keeping its name and colors.
        For Each s As Series In mSeriesGroup
            If s Is Nothing Then
                Continue For
            End If
            s.clear()
        Next
    End Sub

End Class

End Namespace
