' Draws a boxed legend near the top-right of a Draw2DPanel, with one row per data series showing a
' short colored sample line and the series title. drawLegend gathers titles and colors from every
' ScatterPlot in the panel's targetList, then from its flow-pattern plot. draw then lays out the
' frame and rows using the public size fields.
Imports System.Drawing

Namespace plot
Public Class LegendBar
	Private parentPanel As Draw2DPanel
	''' <summary>
	''' The layout fields are public and read on each draw, so changing them alters the geometry of
	''' the next legend drawn.
	''' </summary>
	Public FONT_SIZE As Integer = 12
    Public TOP As Integer = 15
    Public LABEL_SHIFT As Integer = 20
    Public FRAME_LEFT_PADDING As Integer = 15
    Public FRAME_SHIFT As Integer = 20
    Public DIST_TO_RIGTH As Integer = 100
    Public SAMPLE_LINE_LENGTH As Integer = 10
    Public SAMPLE_LINE_SHIFT As Integer = 5

    Public LINE_STRING_GAP = 5

    Private frame As New Rectangle
    Private mLegendBarFont As FontFamily

    Public Sub New(ByVal p As Draw2DPanel)
        parentPanel = p
    End Sub

    Private Sub draw(ByVal titles As String(), ByVal clr As Color(), ByVal g As Graphics)
        Dim gp As Drawing2D.GraphicsPath
        Dim mtop, mleft, pos As Double

        If titles Is Nothing Then
            Return
        End If

        If titles.Length = 0 Then
            Return
        End If

        Try
            ' Any exception while reading the first target's font, such as an empty targetList,
            ' falls back to the generic sans-serif family.
            mLegendBarFont = parentPanel.targetList(0).getGraphFont()
        Catch e As Exception
            mLegendBarFont = FontFamily.GenericSansSerif
        End Try

        ' Size is estimated at FONT_SIZE - 5 pixels per character of the longest title: with 3
        ' titles and the longest 9 characters, height is 3*20 = 60, width is (9+1)*7+15+10+5 =
        ' 100, and on a 500-wide panel X is 500-100-20 = 380.
        frame.Height = titles.Length * Me.LABEL_SHIFT
        frame.Width = (longestString(titles).Length + 1) * (Me.FONT_SIZE - 5) + Me.FRAME_LEFT_PADDING + Me.SAMPLE_LINE_LENGTH + Me.LINE_STRING_GAP

        frame.X = parentPanel.Width - frame.Width - Me.FRAME_SHIFT
        frame.Y = Me.TOP

        gp = New Drawing2D.GraphicsPath
        gp.AddRectangle(frame)

        g.FillRectangle(Brushes.White, frame)
        g.DrawRectangle(Pens.Black, frame)

        pos = frame.Y + 3

        ' Rows start 3 pixels below the frame top and sit 20 apart (18, 38, 58 with TOP 15); the
        ' sample line is 5 below each row top and the text begins 15 to its right. clr needs an
        ' entry for every title, matched by index.
        For x As Integer = 0 To titles.Length - 1
            gp = New Drawing2D.GraphicsPath
            mtop = pos + Me.LABEL_SHIFT * x
            mleft = frame.X + Me.FRAME_LEFT_PADDING

            gp.AddLine(New PointF(mleft, mtop + SAMPLE_LINE_SHIFT), New PointF(mleft + SAMPLE_LINE_LENGTH, mtop + Me.SAMPLE_LINE_SHIFT))

            mleft += Me.SAMPLE_LINE_LENGTH + Me.LINE_STRING_GAP
            gp.AddString(titles(x), Me.mLegendBarFont, FontStyle.Regular, Me.FONT_SIZE, New PointF(mleft, mtop), StringFormat.GenericDefault)
            g.DrawPath(New Pen(clr(x)), gp)
        Next
    End Sub

    ''' <summary>
    ''' Strict &gt; keeps the first of equally long strings; an empty array returns the empty
    ''' string.
    ''' </summary>
    Public Shared Function longestString(ByVal strs As String()) As String
        Dim str As String = ""
        For x As Integer = 0 To strs.Length - 1
            If strs(x).Length() > str.Length() Then
                str = strs(x)
            End If
        Next
        Return str
    End Function

    Public Sub drawLegend(ByVal g As Graphics)
        Dim titles As String()
        Dim clr As Color()

        Dim titleList As List(Of String)
        Dim clrList As List(Of Color)

        If parentPanel.targetList Is Nothing Then
            Exit Sub
        End If

        titleList = New List(Of String)
        clrList = New List(Of Color)

        ' Titles and colors are appended in matching order, so index x of each array describes the
        ' same series.
        For Each dr As Drawable2D In parentPanel.targetList
            If TypeOf dr Is ScatterPlot Then
                ' scatter plot series
                Dim splot As ScatterPlot = dr
                titleList.AddRange(splot.getTitleOfSeries())
                clrList.AddRange(splot.getColorOfSeries())
            End If
        Next

        If parentPanel.mFlowPatternPlot IsNot Nothing Then
            titleList.AddRange(parentPanel.mFlowPatternPlot.getTitleOfSeries())
            clrList.AddRange(parentPanel.mFlowPatternPlot.getColorOfSeries())
        End If

        titles = titleList.ToArray()
        clr = clrList.ToArray()

        draw(titles, clr, g)
    End Sub
End Class
End Namespace
