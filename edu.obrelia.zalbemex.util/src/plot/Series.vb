' Holds one named list of Point2D values with its drawing style and colors, and turns them into
' ShapeElement objects. Depending on the style, these are line segments between consecutive
' points, point markers, or both. ScatterPlot calls setPlotBoundingBox and may overwrite the
' colors before asking for getDrawList, which reads the colors at that moment. The point list is
' kept by reference, so the caller's list and this series see the same changes, including the
' removal of Nothing entries during drawing. Helper functions report extremes, value lists, CSV
' rows and trace output.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Drawing

Namespace plot
Public Class Series : Inherits ViewObject
    ''' <summary>
    ''' Items are expected to be Point2D; the casts below fail on anything else.
    ''' </summary>
    Private mPoints As ArrayList

    Private mLineColor As Color = Color.Blue
    Private mPointFrameColor As Color = Color.DarkGreen
    Private mPointFillColor As Color = Color.Blue

    ''' <summary>
    ''' Marker diameter given to each point shape.
    ''' </summary>
    Private mPointSize As Double = 10
    Private mTitle As String = "Unknown"
    Private mLineThickness As Double = 3

    ''' <summary>
    ''' Line_Only draws segments, Discrete_Points draws markers, Connected_Points draws both, and
    ''' Margin_Effect draws each segment twice: a wide translucent gray band under a line in the
    ''' line color.
    ''' </summary>
    Public Enum SeriesStyle
        Discrete_Points
        Connected_Points
        Line_Only
        Margin_Effect
    End Enum

    ''' <summary>
    ''' Defines the style of the points drawing in graph
    ''' </summary>
    ''' <remarks></remarks>
    Private mStyle As SeriesStyle = SeriesStyle.Line_Only

    Private mPlotBoundingBox As RectangleF

    Public Sub New(ByVal points As ArrayList, ByVal name As String)
        ' The list is stored as given, not copied.
        mPoints = points
        mDrawList = New List(Of ShapeElement)
        mName = name
    End Sub

    Public Sub New(ByVal points As ArrayList, ByVal name As String, ByVal style As SeriesStyle)
        Me.New(points, name)
        Me.mStyle = style
    End Sub

    Public ReadOnly Property points() As ArrayList
        Get
            Return mPoints
        End Get
    End Property


    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal value As String)
            mName = value
        End Set
    End Property


    Public Property LineColor() As Color
        Get
            Return mLineColor
        End Get
        Set(ByVal value As Color)
            mLineColor = value
        End Set
    End Property


    Public Property PointFillColor() As Color
        Get
            Return mPointFillColor
        End Get
        Set(ByVal value As Color)
            mPointFillColor = value
        End Set
    End Property

    Public Property PointFrameColor() As Color
        Get
            Return mPointFrameColor
        End Get
        Set(ByVal value As Color)
            mPointFrameColor = value
        End Set
    End Property

    Public Property LineThickness() As Double
        Get
            Return mLineThickness
        End Get
        Set(ByVal value As Double)
            mLineThickness = value
        End Set
    End Property

    ''' <summary>
    ''' Extract all X values in X-coordinate. 
    ''' </summary>
    ''' <returns>X values of all points</returns>
    Public Function getXValues() As ArrayList
        Dim XValues As New ArrayList()
        For i As Integer = 0 To mPoints.Count - 1
            XValues.Add(DirectCast(mPoints(i), Point2D).getX)
        Next

        Return XValues
    End Function

    ''' <summary>
    ''' Return Y values of all points
    ''' </summary>
    ''' <returns>the Y values of all of the series's points </returns>
    Public Function getYValues() As ArrayList
        Dim YValues As New ArrayList
        For i As Integer = 0 To mPoints.Count - 1
            YValues.Add(DirectCast(mPoints(i), Point2D).getY)
        Next

        Return YValues
    End Function

    ''' <summary>
    ''' Generates a CSV (Comma separated values) text containing each 
    ''' of the data points of this series.
    ''' </summary>
    ''' <returns>the CSV text</returns>
    Public Function generateCSVContent() As String
        Dim generatedContent As String = ""
        ' One row per point, in list order: X, then the current culture's list separator, then Y.
        ' With a comma separator, the point (1.5, 2) becomes 1.5,2.
        For Each p As Point2D In mPoints
            generatedContent += String.Format("{0}{1}{2}" & vbLf, p.getX, _
            System.Globalization.CultureInfo.CurrentCulture.TextInfo.ListSeparator, p.getY)
        Next
        Return generatedContent
    End Function

    Public Function getXMinimum() As Double
        ' A missing or empty list yields 0, which ScatterPlot then treats as a real extreme when
        ' it combines series.
        If mPoints Is Nothing Then Return 0
        If mPoints.Count = 0 Then Return 0

        ' Sorting a clone keeps the stored order intact; each call sorts all points again.
        Dim newArray As ArrayList = DirectCast(mPoints.Clone, ArrayList)
        newArray.Sort(New Point2DXComparator)
        Return DirectCast(newArray(0), Point2D).getX
    End Function

    Public Function getXMaximum() As Double
        If mPoints Is Nothing Then Return 0
        If mPoints.Count = 0 Then Return 0

        ' Same clone-and-sort approach as getXMinimum; after sorting by X, the last element holds
        ' the largest X.
        Dim newArray As ArrayList = DirectCast(mPoints.Clone, ArrayList)
        newArray.Sort(New Point2DXComparator)
        Return DirectCast(newArray(newArray.Count - 1), Point2D).getX
    End Function

    Public Function getYMinimum() As Double
        If mPoints Is Nothing Then Return 0
        If mPoints.Count = 0 Then Return 0
        ' Sorted by Y this time, so the first element holds the smallest Y and the last the
        ' largest.
        Dim newArray As ArrayList = DirectCast(mPoints.Clone, ArrayList)
        newArray.Sort(New Point2DYComparator)
        Return DirectCast(newArray(0), Point2D).getY
    End Function

    Public Function getYMaximum() As Double
        If mPoints Is Nothing Then Return 0
        If mPoints.Count = 0 Then Return 0
        Dim newArray As ArrayList = DirectCast(mPoints.Clone, ArrayList)
        newArray.Sort(New Point2DYComparator)
        Return DirectCast(newArray(newArray.Count - 1), Point2D).getY
    End Function

    Public Function getNofPoints() As Integer
        If mPoints IsNot Nothing Then
            Return mPoints.Count
        Else
            Return 0
        End If
    End Function

    Public Overrides Function getDrawList() As List(Of ShapeElement)
        ' The same list object is cleared and refilled on each call, so a list returned earlier
        ' changes with the next call.
        mDrawList.Clear()
        ' Nothing entries are removed from the stored list itself, so the caller's list loses them
        ' too.
        While (mPoints.IndexOf(Nothing) > -1)
            mPoints.Remove(Nothing)
        End While

        If mPoints.Count < 1 Then
            Return New List(Of ShapeElement)
        End If

        ' A lone point is drawn as one marker regardless of style, and it uses the line color for
        ' its fill, not PointFillColor.
        If mPoints.Count = 1 Then
            Dim p As Point2D = mPoints(0)
            Dim se As New ShapeElement(p)
            se.BorderColor = mPointFrameColor
            se.FillColor = mLineColor
            se.PointSize = mPointSize
            mDrawList.Add(se)

            Return mDrawList
        End If

        Dim current As Point2D
        Dim nextPoint As Point2D
        Dim shape As ShapeElement
        ' Each pass handles the segment from point i to point i + 1 and the marker for point i, so
        ' a series of n points yields n - 1 segments.
        For i As Integer = 0 To mPoints.Count - 2
            current = mPoints(i)
            nextPoint = mPoints(i + 1)
            If nextPoint Is Nothing Then
                Trace.WriteLine("null point found in graph")

            End If
            If (mStyle = SeriesStyle.Line_Only) Or (mStyle = SeriesStyle.Connected_Points) Then

                shape = New ShapeElement(current, nextPoint)
                shape.BorderColor = mLineColor
                shape.BorderWidth = mLineThickness

                mDrawList.Add(shape)
            ElseIf (mStyle = SeriesStyle.Margin_Effect) Then
                ' The gray band is added first so that the colored line added after it sits on top
                ' when the list is drawn in order. Its width is the line thickness plus 15, which
                ' gives 18 with the default of 3.
                shape = New ShapeElement(current, nextPoint)
                shape.BorderColor = System.Drawing.Color.FromArgb(50, Color.Gray)
                shape.BorderWidth = mLineThickness + 15
                mDrawList.Add(shape)
                shape = New ShapeElement(current, nextPoint)
                shape.BorderColor = System.Drawing.Color.FromArgb(255, mLineColor)
                shape.BorderWidth = mLineThickness
                mDrawList.Add(shape)
            End If

            If (mStyle = SeriesStyle.Discrete_Points) Or (mStyle = SeriesStyle.Connected_Points) Then
                shape = New ShapeElement(current)
                shape.BorderColor = mPointFrameColor
                shape.FillColor = mPointFillColor
                shape.PointSize = mPointSize
                mDrawList.Add(shape)

            End If
        Next
        ' The loop never draws a marker for the last point, so it is added here.
        current = mPoints(mPoints.Count - 1)

        If (mStyle = SeriesStyle.Discrete_Points) Or (mStyle = SeriesStyle.Connected_Points) Then
            shape = New ShapeElement(current)
            shape.BorderColor = mPointFrameColor
            shape.FillColor = mPointFillColor
            shape.PointSize = mPointSize
            mDrawList.Add(shape)

        End If

        Return mDrawList
    End Function

    Public Property Title() As String
        Get
            Return mTitle
        End Get
        Set(ByVal value As String)
            mTitle = value
        End Set
    End Property

    Public Function attachTitleToSeries() As ShapeElement

        ' Needs at least one point. The text is placed at the first point's coordinates, in the
        ' generic serif family, with regular style and an em size of 8.
        Dim gpath As New GraphicsPath()
        gpath.AddString(mTitle, FontFamily.GenericSerif, 0, 8, New PointF(CType(mPoints(0), Point2D).getX, CType(mPoints(0), Point2D).getY), StringFormat.GenericDefault)
        Return New ShapeElement(gpath)
    End Function




    Public Overrides Sub clear()
        ' Empties the shared point list itself, so a caller holding it sees it cleared too.
        mPoints.Clear()
    End Sub

    Public Sub traceSeries()
        Trace.WriteLine(Name)
        ' Each row starts with a comma, giving ",x,y" lines under the series name.
        For Each p As Point2D In mPoints
            Trace.WriteLine("," & p.getX & "," & p.getY)
        Next
    End Sub

    Public Sub setStyle(ByVal style As SeriesStyle)
        Me.mStyle = style
    End Sub

    Public Sub setPlotBoundingBox(ByVal pbx As RectangleF)
        Me.mPlotBoundingBox = pbx
    End Sub

    Public Sub setColor(ByVal shp As Integer, ByVal clr As Color, ByVal legend As String)

    End Sub

    Public Sub setPoints(ByVal ps As ArrayList)
        ' Replaces the list reference; the next draw uses the new points.
        mPoints = ps
    End Sub

End Class

End Namespace
