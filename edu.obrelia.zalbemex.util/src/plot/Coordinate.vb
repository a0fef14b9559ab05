' Builds GDI+ vector paths for a plot's coordinate frame: an X axis, a Y axis and an optional
' secondary Y axis, each with a title. Tick holds one tick mark as a short line at a distance from
' the origin plus its text label, and rebuilds one reused GraphicsPath on each getDrawList call.
' Coordinate owns the Axis objects and forwards range, length, font and tick-count settings to
' them. On getDrawList it measures each title, positions it against the canvas size, rotates the Y
' titles, and merges title and axis paths into three colored ShapeElements.
Imports System.Drawing.Drawing2D
Imports System.Drawing

Namespace plot
''' <summary>
''' A tick is a line of length height centered on base across the axis direction, placed at
''' dist_2_origin along the other coordinate, with str as its label.
''' </summary>
Class Tick
    Dim dist_2_origin As Double
    Dim base As Double = 0
    Dim height As Double
    ''' <summary>
    ''' Label text. setTickValue stores the number's string form and getTickValue parses it back, so
    ''' getTickValue relies on an earlier setTickValue.
    ''' </summary>
    Dim str As String = ""
    Dim isVertical As Boolean = False
    ''' <summary>
    ''' Reused path returned by getDrawList. Each call resets it, so a caller still holding an
    ''' earlier result sees it replaced.
    ''' </summary>
    Dim g As GraphicsPath
    Dim tickLine() As PointF
    Dim isSecondary As Boolean
    Dim mTickLabelFont As FontFamily

    Sub New()
        mTickLabelFont = FontFamily.GenericSansSerif
        g = New GraphicsPath()
        tickLine = {New PointF(0, 0), New PointF(0, 0)}
        isSecondary = False
    End Sub
    Sub New(ByVal base As Double, ByVal height As Double, ByVal isVertical As Boolean)
        ' Runs the parameterless constructor first so the path, endpoint array and font exist
        ' before these fields are set.
        Me.New()
        Me.base = base
        Me.height = height
        Me.isVertical = isVertical
    End Sub

    Sub setHeight(ByVal height As Double)
        Me.height = height
    End Sub

    Sub setTickValue(ByVal str As Double)
        Me.str = str
    End Sub

    Sub setSecondary(ByVal isSecondary As Boolean)
        Me.isSecondary = isSecondary
    End Sub

    Sub setTickFont(ByVal ff As FontFamily)
        mTickLabelFont = ff
    End Sub

    Function getTickValue() As Double
        Return Double.Parse(str)
    End Function

    Sub setTickDist(ByVal dist As Double)
        Me.dist_2_origin = dist
    End Sub

    Function getTickDist() As Double
        Return dist_2_origin
    End Function

    ''' <summary>
    ''' Recomputes both endpoints from the current fields. Example with dist 100, base 330, height
    ''' 10: vertical gives (100,335) and (100,325), otherwise (335,100) and (325,100).
    ''' </summary>
    Private Sub updateTick()
        If isVertical Then
            tickLine(0).X = dist_2_origin
            tickLine(0).Y = base + height / 2
            tickLine(1).X = dist_2_origin
            tickLine(1).Y = base - height / 2
        Else
            tickLine(0).X = base + height / 2
            tickLine(0).Y = dist_2_origin
            tickLine(1).X = base - height / 2
            tickLine(1).Y = dist_2_origin
        End If
    End Sub

    Function getDrawList() As GraphicsPath
        ' The old geometry is cleared and the endpoints recomputed here, because the setters only
        ' store fields.
        g.Reset()
        updateTick()
        g.AddLine(tickLine(0), tickLine(1))
        If isVertical = True Then
            ' The label starts 4 units past the second endpoint in Y, at size 12.
            g.AddString(str, mTickLabelFont, CInt(FontStyle.Regular), 12, New PointF(tickLine(1).X, tickLine(1).Y + 4), StringFormat.GenericDefault)
        Else
            If isSecondary = False Then
                ' Lays the label out at the origin in a scratch path only to measure its width.
                ' This lets the real label end 4 units left of the second endpoint's X and sit 13
                ' units above its Y.
                Dim tmp As GraphicsPath = New GraphicsPath()
                tmp.AddString(str, mTickLabelFont, CInt(FontStyle.Regular), 12, New PointF(0, 0), StringFormat.GenericDefault)
                g.AddString(str, mTickLabelFont, CInt(FontStyle.Regular), 12, New PointF(tickLine(1).X - tmp.GetBounds().Width - 4, tickLine(1).Y - 13), StringFormat.GenericDefault)
                tmp.Dispose()
            Else
                ' Secondary ticks put the label 4 units right of the second endpoint instead, so
                ' no measuring is needed.
                g.AddString(str, mTickLabelFont, CInt(FontStyle.Regular), 12, New PointF(tickLine(1).X + 4, tickLine(1).Y - 13), StringFormat.GenericDefault)
            End If
        End If
        Return g
    End Function

    Public Overrides Function ToString() As String
        Return "Tick: " & str & ", tickLine: p1[" & tickLine(0).X & "," & tickLine(0).Y &
                "], p2[" & tickLine(1).X & "," & tickLine(1).Y & "]"
    End Function

End Class

''' <summary>
''' Owns the axes and the title strings. Axis geometry comes from Axis; this class adds titles and
''' per-axis colors around it.
''' </summary>
Public Class Coordinate
    Inherits ViewObject

    Private x_Axis As Axis
    Private y_Axis As Axis
    Private mCanvasWidth, mCanvasHeight As Double
    Private x_AxisLabel As String = "X-Axis"
    Private y_AxisLabel As String = "Y-Axis"
    Private mIsYAxisLeft As Boolean = True
    ''' <summary>
    ''' Gap from the canvas edges to the axes. It is read in the constructor and in createSecY, so
    ''' setting OriginPoint later does not move axes already built.
    ''' </summary>
    Private mOriginMargin As Point = New Point(70, 70)
    ''' <summary>
    ''' Title anchors are recomputed during getDrawList from each title's measured size.
    ''' </summary>
    Dim x_LabelStartPoint As PointF = New PointF(0, 0)
    Dim y_LabelStartPoint As PointF = New Point(0, 0)
    ''' <summary>
    ''' -90 turns the Y title to read bottom to top; the secondary title uses +90 to read top to
    ''' bottom.
    ''' </summary>
    Dim y_LabelRotationAngle As Double = -90

    Private secY_Axis As Axis
    Dim secY_LabelStartPoint As PointF = New Point(0, 0)
    Dim secY_LabelRotationAngle As Double = 90

    Property xAxisName() As String
        Get
            Return x_AxisLabel
        End Get
        Set(name As String)
            x_AxisLabel = name
        End Set
    End Property

    Property yAxisName() As String
        Get
            Return y_AxisLabel
        End Get
        Set(name As String)
            y_AxisLabel = name
        End Set
    End Property

    Property OriginPoint() As Point
        Get
            Return mOriginMargin
        End Get
        Set(origin As Point)
            mOriginMargin = origin
        End Set
    End Property

    ReadOnly Property AxisX As Axis
        Get
            Return x_Axis
        End Get
    End Property

    ReadOnly Property AxisY As Axis
        Get
            Return y_Axis
        End Get
    End Property

    Property IsYAxisLeft As Boolean
        Get
            Return mIsYAxisLeft
        End Get
        Set(b As Boolean)
            mIsYAxisLeft = b
        End Set
    End Property

    Sub New(ByVal canvasW As Double, ByVal canvasH As Double,
            ByVal xMIN As Double, ByVal xMAX As Double, ByVal yMIN As Double, ByVal yMAX As Double, Optional ByVal isLogScale As Boolean = False)
        ' Field initializers have already run, so the default 70,70 margin applies: the X axis is
        ' built at canvasH - 70 and the Y axis at X = 70. Example: a 600x400 canvas puts the X
        ' axis at 330.
        mCanvasWidth = canvasW
        mCanvasHeight = canvasH
        'Coordinate always start at left bottome
        x_Axis = New Axis(canvasH - mOriginMargin.Y, 0, canvasW, xMIN, xMAX, False, isLogScale)
        y_Axis = New Axis(mOriginMargin.X, 0, canvasH, yMIN, yMAX, True, isLogScale)
    End Sub

    Dim xAxisColor As Color = Color.Black
    Dim yAxisColor As Color = Color.Black
    Dim secYAxisColor As Color = Color.Black

    Sub setAxisColors(ByVal xColor As Color, ByVal yColor As Color, ByVal secYColor As Color)
        xAxisColor = xColor
        yAxisColor = yColor
        secYAxisColor = secYColor
    End Sub

    Public Overrides Function getDrawList() As List(Of ShapeElement)
        Dim drawList As List(Of ShapeElement) = New List(Of ShapeElement)
        Dim dX As GraphicsPath = New GraphicsPath()
        Dim dY As GraphicsPath = New GraphicsPath()
        Dim dY2 As GraphicsPath = New GraphicsPath()
        dX.Reset()
        ' The first pass only measures the X title's width at the old anchor. The anchor is then
        ' centered and the title rebuilt there.
        If x_AxisLabel IsNot Nothing Then
            dX.AddString(x_AxisLabel, mCoordinateLabelFont, CInt(FontStyle.Regular), AXIS_LABEL_FONT_SIZE, x_LabelStartPoint, StringFormat.GenericDefault)
        End If
        callXAxisLabelPosition(dX.GetBounds().Width)
        dX.Reset()
        If x_AxisLabel IsNot Nothing Then
            dX.AddString(x_AxisLabel, mCoordinateLabelFont, CInt(FontStyle.Regular), AXIS_LABEL_FONT_SIZE, x_LabelStartPoint, StringFormat.GenericDefault)
        End If

        dX.AddPath(x_Axis.getDrawList(), True)

        dY.Reset()

        ' Identity matrix used by both Y titles. RotateAt turns each title about its own start
        ' point.
        Dim mx As Matrix = New Matrix(1, 0, 0, 1, 0, 0)
        If y_AxisLabel IsNot Nothing Then
            Dim yLabel As GraphicsPath = New GraphicsPath()
            yLabel.AddString(y_AxisLabel, mCoordinateLabelFont, CInt(FontStyle.Regular), AXIS_LABEL_FONT_SIZE, y_LabelStartPoint, StringFormat.GenericDefault)
            mx.RotateAt(y_LabelRotationAngle, y_LabelStartPoint)

            yLabel.Transform(mx)
            dY.AddPath(yLabel, False)
            yLabel.Dispose()
        End If

        ' The Y title was just built at the anchor left by the previous call. The height measured
        ' here is the title's length after the -90 turn, and it sets the anchor used on the next
        ' call.
        callYAxisLabelPosition(dY.GetBounds().Height)
        dY.AddPath(y_Axis.getDrawList(), True)

        dY2.Reset()
        If hasSecY = True Then
            ' This clears any rotation left from the Y title, so the secondary title gets
            ' only its own +90 degrees.
            mx.Reset()
            If secY_AxisLabel IsNot Nothing Then
                Dim ySecLabel As GraphicsPath = New GraphicsPath()
                ySecLabel.AddString(secY_AxisLabel, mCoordinateLabelFont, CInt(FontStyle.Regular), AXIS_LABEL_FONT_SIZE, secY_LabelStartPoint, StringFormat.GenericDefault)
                mx.RotateAt(secY_LabelRotationAngle, secY_LabelStartPoint)
                ySecLabel.Transform(mx)
                dY2.AddPath(ySecLabel, False)
                ySecLabel.Dispose()
            End If
            callSecYAxisLabelPosition(dY2.GetBounds().Height)
            dY2.AddPath(secY_Axis.getDrawList(), True)
        End If

        ' The list always holds three shapes, in order X, Y, secondary Y. The third has an empty
        ' path when hasSecY is False. Fill and border share one color per axis.
        Dim xAxisShape As ShapeElement = New ShapeElement(dX)
        xAxisShape.FillColor = xAxisColor
        xAxisShape.BorderColor = xAxisColor
        drawList.Add(xAxisShape)

        Dim yAxisShape As ShapeElement = New ShapeElement(dY)
        yAxisShape.FillColor = yAxisColor
        yAxisShape.BorderColor = yAxisColor
        drawList.Add(yAxisShape)

        Dim secYAxisShape As ShapeElement = New ShapeElement(dY2)
        secYAxisShape.FillColor = secYAxisColor
        secYAxisShape.BorderColor = secYAxisColor
        drawList.Add(secYAxisShape)

        Return drawList
    End Function

    ''' <summary>
    ''' Centers the title horizontally and puts it 20 units below the X axis line. Example: canvas
    ''' 600x400 and width 100 give anchor (250, 350).
    ''' </summary>
    Sub callXAxisLabelPosition(ByVal width As Double)
        x_LabelStartPoint.X = (mCanvasWidth - width) / 2
        x_LabelStartPoint.Y = mCanvasHeight - mOriginMargin.Y + 20
    End Sub

    ''' <summary>
    ''' The rotated title runs upward from its anchor, so starting at (H + length) / 2 centers it.
    ''' Example: H 400 and length 60 give Y = 230, with the text spanning 170 to 230.
    ''' </summary>
    Sub callYAxisLabelPosition(ByVal height As Double)
        y_LabelStartPoint.X = 0
        y_LabelStartPoint.Y = (mCanvasHeight + height) / 2
    End Sub

    ''' <summary>
    ''' Anchored at the right canvas edge. The +90 title runs downward, so its top is (H - length) /
    ''' 2. Example: H 400 and length 60 give Y = 170.
    ''' </summary>
    Sub callSecYAxisLabelPosition(ByVal height As Double)
        secY_LabelStartPoint.X = mCanvasWidth
        secY_LabelStartPoint.Y = (mCanvasHeight - height) / 2
    End Sub

    Dim mCoordinateLabelFont As FontFamily = FontFamily.GenericSansSerif
    Private Const AXIS_LABEL_FONT_SIZE As Integer = 15

    ''' <summary>
    ''' Titles pick up the font on the next getDrawList. The axes, including an existing secondary
    ''' axis, are updated now.
    ''' </summary>
    Sub setCoordinateLabelFont(ByVal ff As FontFamily)
        mCoordinateLabelFont = ff
        x_Axis.setAxisFont(ff)
        y_Axis.setAxisFont(ff)
        If secY_Axis IsNot Nothing Then
            secY_Axis.setAxisFont(ff)
        End If

    End Sub

    ''' <summary>
    ''' The secondary axis keeps its own tick count.
    ''' </summary>
    Sub setNumberOfTicks(ByVal numOfTicksOnX As Integer, ByVal numOfTicksOnY As Integer)
        x_Axis.NumberOfTicks = numOfTicksOnX
        y_Axis.NumberOfTicks = numOfTicksOnY
    End Sub

    ''' <summary>
    ''' Set the value range on the X-Axis
    ''' </summary>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <remarks></remarks>
    Sub setXValueRange(ByVal min As Double, ByVal max As Double)
        x_Axis.setValueRange(min, max)
    End Sub

    ''' <summary>
    ''' Set the value range on the Y-Axis
    ''' </summary>
    ''' <param name="min"></param>
    ''' <param name="max"></param>
    ''' <remarks></remarks>
    Sub setYValueRange(ByVal min As Double, ByVal max As Double)
        y_Axis.setValueRange(min, max)
    End Sub

    ''' <summary>
    ''' Only the stored width and the X axis length change here; the X title recenters on the next
    ''' draw.
    ''' </summary>
    Sub setCanvasWidth(ByVal w As Double)
        mCanvasWidth = w
        x_Axis.setLength(w)
    End Sub

    Sub setCanvasHeight(ByVal h As Double)
        mCanvasHeight = h
        y_Axis.setLength(h)

        ' secY_Axis exists only while the secondary axis is enabled, so this check keeps a Nothing
        ' axis from being used.
        If hasSecY = True Then
            secY_Axis.setLength(h)
        End If
    End Sub

    ''' <summary>
    ''' A title set to Nothing is skipped when drawing, while an empty string is still laid out.
    ''' </summary>
    Sub setAxisTitles(ByVal x_label As String, ByVal y_label As String)
        x_AxisLabel = x_label
        y_AxisLabel = y_label
    End Sub

    Sub setAxisTitles(ByVal x_label As String, ByVal y_label As String, ByVal y2_label As String)
        setAxisTitles(x_label, y_label)
        secY_AxisLabel = y2_label
    End Sub

    Sub clearTitle()
        xAxisName = ""
        yAxisName = ""
        secY_AxisLabel = ""
    End Sub

    Dim secY_AxisLabel As String = "Sec Y-Axis"

    Sub setSecYAxisTitle(ByVal y2_label As String)
        secY_AxisLabel = y2_label
    End Sub

    Function getSecYAxixTitle() As String
        Return secY_AxisLabel
    End Function

    Public hasSecY As Boolean = False
    ''' <summary>
    ''' Each True call builds a fresh secondary axis, discarding the range and settings of the
    ''' previous one. False drops it.
    ''' </summary>
    Sub setSecYAxisVisibility(ByVal b As Boolean)
        hasSecY = b
        If hasSecY Then
            createSecY()
        End If

        If hasSecY = False Then
            secY_Axis = Nothing
        End If
    End Sub

    Private Sub createSecY()
        ' Placed at canvas width minus the X margin and spanning the canvas height, with range 0
        ' to 1 and linear scale until setSecYValueRange is called.
        secY_Axis = New Axis(mCanvasWidth - mOriginMargin.X, 0, mCanvasHeight, 0, 1, True, False)
        secY_Axis.setSecondary(True)
        secY_Axis.setAxisFont(mCoordinateLabelFont)
    End Sub

    Sub setSecYValueRange(ByVal min As Double, ByVal max As Double)
        ' Ignored while the secondary axis is hidden. A range set now is lost on a later True call
        ' to setSecYAxisVisibility.
        If hasSecY Then
            secY_Axis.setValueRange(min, max)
        End If

    End Sub
End Class
End Namespace
