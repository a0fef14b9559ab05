' Draws the scatter plots held by a parent Draw2DPanel onto an off-screen bitmap, then copies that
' bitmap to the screen on each paint. Mouse moves map the pointer into each plot's coordinates by
' inverting that plot's view transform. They then find the nearest plotted point, show it in a
' tooltip and switch the parent's mouse mode between MODIFY_VIEW and MODIFY_TARGET. In
' MODIFY_VIEW, a left drag pans every plot's view transform, and a right drag records a selection
' box for the parent's scaleSelect, which runs on release. In the other mode, a left drag moves
' the selected object. Most state lives in parentPanel and is read and written through it: view
' transforms, bounding boxes, scales, targetList, targetTable and mouse mode. Each paint rebuilds
' the parent's draw sets and target table before MouseMove reads them.
Imports System.Drawing.Drawing2D

Namespace plot
Public Class Draw2DCanvas
    Inherits Panel
    Friend Draw2dPanel As Object
    ''' <summary>
    ''' Owning panel, set once in the constructor; almost every method reads plot data, transforms
    ''' or the mouse mode through it.
    ''' </summary>
    Private parentPanel As Draw2DPanel
    ''' <summary>
    ''' Last mouse position in pixels, recorded on MouseDown; a left pan step moves it forward after
    ''' each step, while a right drag keeps it as the fixed corner of the selection box.
    ''' </summary>
    Protected oldX As Integer
    Protected oldY As Integer
    ''' <summary>
    ''' Scratch matrix rebuilt for each plot on every handled mouse move; it holds the inverse of
    ''' the plot's view-plus-centering transform.
    ''' </summary>
    Private xForm As Matrix
    ''' <summary>
    ''' Per-plot transforms rebuilt on every DrawToBuffer call: a clone of the plot's view transform
    ''' followed by a shift of half the canvas size.
    ''' </summary>
    Private finalTransform() As System.Drawing.Drawing2D.Matrix
    Private box As RectangleF
    ''' <summary>
    ''' Object moved by a left drag outside MODIFY_VIEW; after a point drag it holds the newPoint
    ''' value that replaced the old point.
    ''' </summary>
    Private selectedObject As Object
    Private leftBtnDrag As Boolean = False
    Private rightBtnDrag As Boolean = False

#Region "New Instance Members"
    ''' <summary>
    ''' Allocated by setBufferedGraphics with a size taken from drawRectangle; painting itself draws
    ''' through mBackBuffer.
    ''' </summary>
    Private context As BufferedGraphicsContext
    Private grafx As BufferedGraphics
#End Region
    ''' <summary>
    ''' Created lazily by Paint at the current client size and disposed on SizeChanged, so the next
    ''' paint recreates it at the new size; saveAsBMP writes this bitmap as last painted.
    ''' </summary>
    Private mBackBuffer As Bitmap

    ''' <summary>
    ''' Mouse position in plot (matrix) coordinates from the last handled MouseMove; used by point
    ''' dragging and markNewPointInMatrix.
    ''' </summary>
    Private newPoint As New PointF(0, 0)
    ''' <summary>
    ''' Mouse position in panel pixels from the last handled MouseMove.
    ''' </summary>
    Private currentMouseP As PointF = New PointF()

    ''' <summary>
    ''' Top-left and bottom-right pixel corners of the canvas; each plot's transform maps a clone of
    ''' them into data values to get the visible range.
    ''' </summary>
    Protected Friend viewRange() As PointF
    ''' <summary>
    ''' Axis object whose draw list DrawToBuffer draws first, underneath the plots; its value ranges
    ''' are reset after every pan or alignment.
    ''' </summary>
    Friend mCoordinate As Coordinate
    Private mGraphTitle As String
    Private mIsCoordination As Boolean = False
    Private mIsLogScale As Boolean
    Friend mSecondCoord As Coordinate
    Private mIsSecondCoord As Boolean = False
    Protected Friend drawRectangle As RectangleF
    ''' <summary>
    ''' The margins are untyped but hold integers: top and left are 6, horizontal is 2 * 6 = 12 and
    ''' vertical is 6.
    ''' </summary>
    Private top_margin As Object = 6
    Private left_margin As Object = top_margin
    Private horizontal_margin As Object = 2 * left_margin
    Private vertical_margin As Object = top_margin

    Private mGraphBorderGap As Double = 0.05  'graph takes up 90% of canvas size

#Region "Graph Legend"
    ''' <summary>
    ''' Created on the first draw that shows the legend, then reused.
    ''' </summary>
    Private mLegendArea As LegendBar
    Private showLegend As Boolean = True
#End Region

#Region "Color Legend"

    ''' <summary>
    ''' Maps a flow pattern name to a random color; entries are only ever added, so a pattern keeps
    ''' its color across every rebuild of the flow pattern plot.
    ''' </summary>
    Private flowPatternColorMap As New Hashtable

#End Region

    ''' <summary>
    ''' The control is shrunk by the margins, so a 500 x 300 request gives a 488 x 294 canvas. init
    ''' must run before setBufferedGraphics, because the buffer size is read from the drawRectangle
    ''' that init sets.
    ''' </summary>
    Public Sub New(ByRef parentPanel As Draw2DPanel, ByVal width As Double, ByVal height As Double, Optional ByVal isCoordination As Boolean = False, Optional ByVal isLogScale As Boolean = False)
        MyBase.New()
        Me.parentPanel = parentPanel
        Me.Margin = New Padding(top_margin, left_margin, 0, 0)
        Me.Width = width - horizontal_margin
        Me.Height = height - vertical_margin
        Me.BorderStyle = BorderStyle.None
        mIsCoordination = isCoordination
        mIsLogScale = isLogScale
        Me.init()
        setBufferedGraphics()
    End Sub

    Public Property BuiltInCoordinate As Coordinate
        Get
            Return mCoordinate
        End Get
        Set(ByVal value As Coordinate)
            mCoordinate = value
        End Set
    End Property

    Public Property GraphBorderGap As Double
        Get
            Return mGraphBorderGap
        End Get
        Set(ByVal value As Double)
            mGraphBorderGap = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the axis object when coordination is on, resets the pixel drawing area and view range
    ''' to the current size, and attaches the context menu.
    ''' </summary>
    Protected Friend Sub init()
        Dim alignmentMenu, originAlignmentItem, centerAlignmentItem As MenuItem
        Dim styleMenu As MenuItem

        If mIsCoordination Then
            If mIsLogScale Then
                ' Log scale uses 0.0001 to 1000 for both value ranges; the linear case uses 0 to
                ' 2000 and 0 to 20.
                mCoordinate = New Coordinate(Me.Width, Me.Height, 0.0001, 1000, 0.0001, 1000, mIsLogScale)
            Else
                ' Keeps the previous axis object so a repeated init carries its secondary Y axis
                ' visibility and title over to the new one; on the first call mCoordinate is
                ' Nothing and nothing is copied.
                Dim coord2 As Coordinate = mCoordinate
                mCoordinate = New Coordinate(Me.Width, Me.Height, 0, 2000, 0, 20, mIsLogScale)
                If Not coord2 Is Nothing Then
                    mCoordinate.setSecYAxisVisibility(coord2.hasSecY)
                    mCoordinate.setSecYAxisTitle(coord2.getSecYAxixTitle)
                End If
                coord2 = Nothing
            End If
        End If
        ' Both the drawing area and the view range are taken from Width and Height at the time
        ' init runs.
        drawRectangle = New RectangleF(0, 0, Me.Width, Me.Height)
        viewRange = New PointF() {New PointF(0, 0), New PointF(Me.Width, Me.Height)}

        alignmentMenu = New MenuItem("Alignment")
        originAlignmentItem = New MenuItem("Origin", AddressOf setAllignmentToOrigin)
        centerAlignmentItem = New MenuItem("Center", AddressOf setAllignmentToCenter)
        alignmentMenu.MenuItems.Add(originAlignmentItem)
        alignmentMenu.MenuItems.Add(centerAlignmentItem)

        styleMenu = New MenuItem("Style")
        ' The lambdas drop the menu event arguments because the style methods are public and take
        ' none.
        styleMenu.MenuItems.Add(New MenuItem("Discrete points", Sub(ByVal sender As MenuItem, ByVal e As EventArgs) setStyleToDiscretePoints()))
        styleMenu.MenuItems.Add(New MenuItem("Connected points", Sub(ByVal sender As MenuItem, ByVal e As EventArgs) setStyleToConnectedPoints()))
        styleMenu.MenuItems.Add(New MenuItem("Line Only", Sub(ByVal sender As MenuItem, ByVal e As EventArgs) setStyleToLineOnly()))
        styleMenu.MenuItems.Add(New MenuItem("Margin Effect", Sub(ByVal sender As MenuItem, ByVal e As EventArgs) setStyleToMarginEffect()))

        ' The legend item starts as "Hide Legend" to match showLegend = True; showHideLegend swaps
        ' the caption on each click.
        ContextMenu = New ContextMenu(New MenuItem() {alignmentMenu, styleMenu, _
                       New MenuItem("Hide Legend", AddressOf showHideLegend), _
                       New MenuItem("Export to CSV", AddressOf exportToCSV), _
                       New MenuItem("Save As Bitmap", AddressOf saveAsBMP)})
    End Sub

    ''' <summary>
    ''' Replaces mCoordinate with a new axis object using the same ranges as init, but only when
    ''' mIsSecondCoord is set; unlike init, it does not copy secondary Y axis settings.
    ''' </summary>
    Public Sub buildSecondCoordSys()
        If mIsSecondCoord Then
            If mIsLogScale Then
                mCoordinate = New Coordinate(Me.Width, Me.Height, 0.0001, 1000, 0.0001, 1000, mIsLogScale)
            Else
                mCoordinate = New Coordinate(Me.Width, Me.Height, 0, 2000, 0, 20, mIsLogScale)
            End If

        End If
    End Sub

    Private Sub setBufferedGraphics()
        context = BufferedGraphicsManager.Current
        ' The maximum buffer is one pixel larger than the drawing area in each direction, so the
        ' full drawRectangle allocation fits.
        context.MaximumBuffer = New System.Drawing.Size(drawRectangle.Width + 1, drawRectangle.Height + 1)
        grafx = context.Allocate(Me.CreateGraphics(), _
                 New Rectangle(0, 0, drawRectangle.Width, drawRectangle.Height))
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

    Protected Sub setAllignmentToCenter(ByVal sender As MenuItem, ByVal e As EventArgs)
        ' Returns early when the alignment is already Center, which avoids re-running setTarget
        ' and repainting.
        If parentPanel.Alignment = Draw2DPanel.AlignmentPoint.Center Then Return

        Try
            parentPanel.Alignment = Draw2DPanel.AlignmentPoint.Center
            ' Passes the current target list back to the parent so it is laid out again under the
            ' new alignment; any exception is only written to the trace as an empty graph.
            parentPanel.setTarget(parentPanel.targetList)
            Me.Refresh()
        Catch ex As Exception
            Trace.WriteLine("Error: Graph is empty")
        End Try
    End Sub

    Protected Sub setAllignmentToOrigin(ByVal sender As MenuItem, ByVal e As EventArgs)
        ' Same as the Center handler, but for Origin alignment.
        If parentPanel.Alignment = Draw2DPanel.AlignmentPoint.Origin Then Return

        Try
            parentPanel.Alignment = Draw2DPanel.AlignmentPoint.Origin
            parentPanel.setTarget(parentPanel.targetList)
            Me.Refresh()
        Catch ex As Exception
            Trace.WriteLine("Error: Graph is empty")
        End Try
    End Sub
   
    Public Sub setStyleToConnectedPoints()
        Try
            ' Every target is cast to ScatterPlot; an entry of another type throws, which ends the
            ' loop partway, leaves earlier plots restyled and skips the Refresh.
            For Each s As ScatterPlot In parentPanel.targetList
                s.setStyleToConnectedPoints()
            Next
            Me.Refresh()
        Catch ex As Exception
            Trace.WriteLine("Error: Graph is empty")
        End Try
    End Sub

    Public Sub setStyleToDiscretePoints()
        Try
            For Each s As ScatterPlot In parentPanel.targetList
                s.setStyleToDiscretePoints()
            Next
            Me.Refresh()
        Catch ex As Exception
            Trace.WriteLine("Error: Graph is empty")
        End Try
    End Sub

    Public Sub setStyleToLineOnly()
        Try
            For Each s As ScatterPlot In parentPanel.targetList
                s.setStyleToLineOnly()
            Next
            Me.Refresh()
        Catch ex As Exception
            Trace.WriteLine("Error: Graph is empty")
        End Try
    End Sub

    Public Sub setStyleToMarginEffect()
        Try
            For Each s As ScatterPlot In parentPanel.targetList
                s.setStyleToMarginEffect()
            Next
            Me.Refresh()
        Catch ex As Exception
            Trace.WriteLine("Error: Graph is empty")
        End Try
    End Sub

    Protected Sub showHideLegend(ByVal sender As MenuItem, ByVal e As EventArgs)
        ' sender is the clicked menu item itself, so its caption always names the action the next
        ' click will perform.
        If showLegend Then
            showLegend = False
            sender.Text = "Show Legend"
        Else
            showLegend = True
            sender.Text = "Hide Legend"
        End If

        Me.Refresh()
    End Sub

    Protected Sub saveAsBMP(ByVal sender As MenuItem, ByVal e As EventArgs)
        Try
            Dim selectedOutput As New SaveFileDialog()
            selectedOutput.Title = "Save as BMP"
            selectedOutput.Filter = "BMP Image (*.bmp)|*.bmp"
            selectedOutput.CheckPathExists = True
            selectedOutput.AddExtension = True

            ' Builds the default file name from the graph name, the first plot's X name and each
            ' plot's Y name, each cut at the first "/". With "Run1", X "Time / s" and Y names
            ' "Rate / m3" and "Temp: C", the name is "Run1_Time_Rate_TempC" once colons and spaces
            ' are removed. String concatenation creates new strings, so GraphFileName itself is
            ' not changed.
            Dim uniqueTitle As String = parentPanel.GraphFileName.Clone
            Dim isFirst As Short = 0
            For Each plot As ScatterPlot In parentPanel.targetList
                ' isFirst is 0 only on the first pass, so the X axis name is added once and every
                ' plot adds its Y name.
                If isFirst = 0 Then
                    uniqueTitle &= "_"
                    uniqueTitle &= String.Format("{0}", plot.getXAxisName.Split("/")(0))
                End If

                uniqueTitle &= "_"
                uniqueTitle &= String.Format("{0}", plot.getYAxisName.Split("/")(0))

                isFirst = 1
            Next
            uniqueTitle = uniqueTitle.Replace(":", "").Replace(" ", "")
            selectedOutput.FileName = uniqueTitle
            If selectedOutput.ShowDialog() = Windows.Forms.DialogResult.OK Then
                mBackBuffer.Save(selectedOutput.FileName)
            End If

        Catch ex As Exception
            Trace.WriteLine("Failed to save image")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the CSV text of each plot in targetList order. When the parent has flow patterns, a
    ''' block pairing them with the first plot's X values follows; the file name is built the same
    ''' way as in saveAsBMP.
    ''' </summary>
    Protected Sub exportToCSV(ByVal sender As MenuItem, ByVal e As EventArgs)
        Try
            Dim selectedOutput As New SaveFileDialog()
            selectedOutput.Title = "Save as CSV"
            selectedOutput.Filter = "CSV File (*.csv)|*.csv"
            selectedOutput.CheckPathExists = True
            selectedOutput.AddExtension = True

            Dim uniqueTitle As String = parentPanel.GraphFileName.Clone
            Dim output As String = ""
            Dim flowPatternOut As String = ""
            Dim isFirst As Short = 0
            For Each plot As ScatterPlot In parentPanel.targetList
                If isFirst = 0 Then
                    uniqueTitle &= "_"
                    uniqueTitle &= String.Format("{0}", plot.getXAxisName.Split("/")(0))

                    'add flow pattern to output
                    If Not parentPanel.FlowPatterns Is Nothing Then
                        ' Entry i of FlowPatterns is paired with X value i of the first plot. The
                        ' block is a "Flow Pattern Data" line, a header "<x axis name>,Flow
                        ' Pattern", then one "x,pattern" row per entry, each ended by a line feed
                        ' only.
                        Dim xValues As ArrayList = plot.getXValues
                        flowPatternOut &= "Flow Pattern Data" + vbLf
                        flowPatternOut &= String.Format("{0},{1}" + vbLf, plot.getXAxisName, "Flow Pattern")
                        Dim i As Integer
                        For i = 0 To parentPanel.FlowPatterns.Count - 1
                            flowPatternOut &= String.Format("{0},{1}" + vbLf, xValues(i), parentPanel.FlowPatterns(i))
                        Next
                    End If

                End If

                uniqueTitle &= "_"
                uniqueTitle &= String.Format("{0}", plot.getYAxisName.Split("/")(0))

                output &= String.Format(plot.generateCSVContent)

                isFirst = 1
            Next
            ' The flow pattern block is appended after all plots' content, not interleaved with
            ' it.
            output &= flowPatternOut
            uniqueTitle = uniqueTitle.Replace(":", "").Replace(" ", "")
            selectedOutput.FileName = uniqueTitle
            If selectedOutput.ShowDialog() = Windows.Forms.DialogResult.OK Then
                System.IO.File.WriteAllText(selectedOutput.FileName, output)
            End If

        Catch ex As Exception
            Trace.WriteLine("Failed to export")
        End Try
    End Sub

    Protected Sub onOptionSelected(ByVal sender As MenuItem, ByVal e As EventArgs)
    End Sub

    Private Sub Draw2DCanvas_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop

        Console.WriteLine(e.X.ToString)
    End Sub

    ''' <summary>
    ''' In MODIFY_VIEW, the left button starts a pan and any other button starts a selection-box
    ''' drag. In other modes, only the left button starts a drag, which moves the selected object.
    ''' The mode comes from the parent, and MouseMove sets it from the pointer's distance to the
    ''' nearest point.
    ''' </summary>
    Private Sub Draw2DCanvas_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        oldX = e.X
        oldY = e.Y
        If parentPanel.mouseMode = MouseModes.MODIFY_VIEW Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                leftBtnDrag = True
            Else
                Me.Cursor = Cursors.Arrow
                rightBtnDrag = True
            End If
        Else
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Me.Cursor = Cursors.Hand
                leftBtnDrag = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Time of the last handled move. Moves arriving within 50 ms of it are ignored entirely,
    ''' including drag steps, because mouse_dragged is only called from inside the throttled block.
    ''' </summary>
    Dim mLastTooltipRefresh As Date
    Dim tooltipRefreshInterval As TimeSpan = TimeSpan.FromMilliseconds(50)

    ''' <summary>
    ''' For each plot, maps the pointer into plot coordinates, takes the first key of that plot's
    ''' target table after sorting with a comparator built on the pointer, and keeps the closest
    ''' result over all plots for the tooltip and the mouse mode.
    ''' </summary>
    Private Sub Draw2DCanvas_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If Now - mLastTooltipRefresh > tooltipRefreshInterval Then
            mLastTooltipRefresh = Now
            Dim info As String = ""
            Dim shortestDist As Double = [Double].MaxValue
            Dim shortestTrendHour As PointF = New PointF()
            Dim mFirstAxisTitle As String = ""
            Dim mSecondAxisTitle As String = ""
            For plotIndex As Integer = 0 To parentPanel.noOfScalePlots - 1 'For multiple plots and plot series on canvas.
                Dim pointAtPanel As New PointF(e.X, e.Y)

                With parentPanel
                    Dim nearestP As PointF = New PointF() 'to be returned point to mouse point
                    Try
                        ' Translate and Invert change the matrix in place, so working on a clone
                        ' leaves the parent's view transform untouched.
                        xForm = .viewTransform(plotIndex).Clone() 'must clone and let view remaining unchanged
                        xForm.Translate(drawRectangle.Width / 2, drawRectangle.Height / 2) 'move origin to center, the canonical point 

                        If xForm.IsInvertible Then xForm.Invert()

                        ' The pixel point is kept even when it lies outside the drawing area, so
                        ' dragging past the edge still yields plot coordinates.
                        newPoint = pointAtPanel  'the mouse point might occurs outside of the drawing area (dragging out)
                        currentMouseP = pointAtPanel
                        Dim p() As PointF = {newPoint}
                        xForm.TransformPoints(p)
                        newPoint.X = p(0).X
                        newPoint.Y = p(0).Y
                        'search all the point in mouse_down matrix index
                        'if there are any point in matrix index find out the nearest one
                        'otherwise skip this step

                        If .targetTable(plotIndex) Is Nothing Then Exit Try
                        Dim targetValues As ArrayList = New ArrayList(.targetTable(plotIndex))
                        Dim tableSize As Integer = .targetTable(plotIndex).Keys.Count
                        If tableSize = 0 Then
                            Exit Try
                        End If
                        Dim valueArr(tableSize - 1) As PointF
                        .targetTable(plotIndex).Keys.CopyTo(valueArr, 0)
                        Array.Sort(valueArr, New Point2DComparator(newPoint))
                        nearestP = valueArr(0)
                        ' The parent's point info label receives the whole sorted key array, with
                        ' the nearest key first.
                        .selectPointsInfo.Text = .points_to_string(valueArr)

                    Catch ex As Exception
                        Console.WriteLine(ex.StackTrace)
                    End Try

                    'Mouse modes transitioning
                    Try
                        Dim radius As Double = .RADIUS
                        ' Both points are scaled by the absolute X and Y scale elements
                        ' (Elements(0) and Elements(3)) of the view transform, which turns the gap
                        ' back into a pixel-like distance. For example, nearest (10, 5), pointer
                        ' (10.5, 5) and an X scale of 20 give a distance of 10, compared against
                        ' RADIUS.
                        Dim dist As Double = Point2D.distance(New PointF(nearestP.X * Math.Abs(.viewTransform(plotIndex).Elements(0)), _
                                      nearestP.Y * Math.Abs(.viewTransform(plotIndex).Elements(3))), _
                                 New PointF(newPoint.X * Math.Abs(.viewTransform(plotIndex).Elements(0)), _
                                      newPoint.Y * Math.Abs(.viewTransform(plotIndex).Elements(3))))
                        ' shortestDist carries over between plots, so after plot k the mode
                        ' reflects the closest point among plots 0 to k; after the last plot it
                        ' covers them all.
                        If dist < shortestDist Then
                            shortestDist = dist
                            shortestTrendHour = nearestP
                            mFirstAxisTitle = .targetList(plotIndex).getXAxisName.Split("/")(0).Trim
                            mSecondAxisTitle = .targetList(plotIndex).getYAxisName.Split("/")(0).Trim
                        End If

                        If shortestDist < radius Then
                            Me.Cursor = Cursors.Cross
                            .setMouseMode(MouseModes.MODIFY_TARGET)
                        Else
                            Me.Cursor = Cursors.Default
                            .setMouseMode(MouseModes.MODIFY_VIEW)
                        End If

                        ' This runs inside the per-plot loop, so with n plots each handled move
                        ' calls mouse_dragged n times, and each call processes every plot.
                        If leftBtnDrag Or rightBtnDrag Then
                            mouse_dragged(sender, e)
                        End If
                    Catch ex As Exception

                    End Try
                End With
            Next
            ' On a log canvas the stored coordinates are base-10 exponents, so 10 ^ value recovers
            ' the data value; a Y of 2.5 shows as 316.23.
            If parentPanel.IsCanvasLogScale Then
                info = mSecondAxisTitle + " : " + Math.Round(10 ^ shortestTrendHour.Y, 2).ToString + vbLf + _
                       mFirstAxisTitle + " : " + Math.Round(10 ^ shortestTrendHour.X, 2).ToString
            Else
                info = mSecondAxisTitle + " : " + shortestTrendHour.Y.ToString + vbLf + _
                       mFirstAxisTitle + " : " + shortestTrendHour.X.ToString
            End If
            parentPanel.mToolTip.SetToolTip(Me, info)
        End If
    End Sub

    ''' <summary>
    ''' Releasing the right button ends the selection-box drag and hands the box to the parent's
    ''' scaleSelect; releasing the left button only ends a pan or move.
    ''' </summary>
    Private Sub Draw2DCanvas_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        With parentPanel
            If e.Button = Windows.Forms.MouseButtons.Right Then
                rightBtnDrag = False
                .scaleSelect()
            ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                leftBtnDrag = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Applies one drag step: a pan or a selection box in MODIFY_VIEW, otherwise a move of the
    ''' selected object. oldX and oldY give the starting pixel.
    ''' </summary>
    Private Sub mouse_dragged(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim infoLabel As Label = parentPanel.matrixInfo
        With parentPanel
            If .mouseMode = MouseModes.MODIFY_VIEW Then
                If .boundingBox Is Nothing Then Return
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    For pcounter As Integer = 0 To parentPanel.noOfScalePlots - 1
                        ' The pan is wrapped between a shift to the bounding box centre and a
                        ' shift back, and between a rotation by -rotationCounter * (PI / 2) and
                        ' the same rotation reversed. This applies the pixel delta in the
                        ' unrotated frame about the box centre.
                        .viewTransform(pcounter).Translate(parentPanel.boundingBox(pcounter).X + _
                            .boundingBox(pcounter).Width / 2, _
                            .boundingBox(pcounter).Y + _
                            .boundingBox(pcounter).Height / 2)

                        Dim tx As Double = .current_scale(pcounter).X
                        .viewTransform(pcounter).Rotate(-.rotationCounter(pcounter) * (Math.PI / 2))

                        ' The pixel delta is turned into plot units by dividing by scale and sign,
                        ' with Y negated because screen Y grows downward. A 30 px move right at X
                        ' scale 15 with signX 1 translates by 2 units.
                        .viewTransform(pcounter).Translate((e.X - oldX) / (.current_scale(pcounter).X * .signX(pcounter)), (e.Y - _
                                                        oldY) / (-.current_scale(pcounter).Y * .signY(pcounter)))

                        .viewTransform(pcounter).Rotate(.rotationCounter(pcounter) * (Math.PI / 2))

                        .viewTransform(pcounter).Translate(-.boundingBox(pcounter).X - _
                            .boundingBox(pcounter).Width / 2, -.boundingBox(pcounter).Y - _
                            .boundingBox(pcounter).Height / 2)

                        infoLabel.Text = .viewTransform.ToString
                        updateCoordinationValueRange()
                    Next
                    Refresh()
                    ' The press point moves forward after each step, so the next step applies only
                    ' the new delta rather than the total drag.
                    oldX = e.X
                    oldY = e.Y
                Else
                    ' The cursor shows the drag direction: equal Y gives PanEast for either
                    ' horizontal direction, equal X gives PanSouth, and the diagonals give PanNW
                    ' or PanNE.
                    If oldY = e.Y Then
                        Me.Cursor = Cursors.PanEast
                    ElseIf oldX = e.X Then
                        Me.Cursor = Cursors.PanSouth
                    ElseIf (oldX > e.X And oldY > e.Y) Or (oldX < e.X And oldY < e.Y) Then
                        Me.Cursor = Cursors.PanNW
                    ElseIf (oldX > e.X And oldY < e.Y) Or (oldX < e.X And oldY > e.Y) Then
                        Me.Cursor = Cursors.PanNE
                    End If

                    For pcounter As Integer = 0 To parentPanel.noOfScalePlots - 1
                        ' Min and Abs normalize the box for any drag direction; pressing at
                        ' (100,80) and moving to (60,120) gives Rectangle(60, 80, 40, 40).
                        .box(pcounter) = New Drawing.Rectangle(Math.Min(oldX, e.X), Math.Min(oldY, e.Y), Math.Abs(oldX - e.X), Math.Abs(oldY - e.Y))
                    Next
                    Refresh()
                End If
            Else
                Console.WriteLine("selected>" + selectedObject.ToString)
                Dim mousePoint As PointF = e.Location
                Try
                    For pcounter As Integer = 0 To parentPanel.noOfScalePlots - 1
                        If TypeOf selectedObject Is Drawable2D Then
                            ' Drawable objects are placed at the raw pixel location, while a
                            ' plotted point is replaced by newPoint, which is in plot coordinates.
                            selectedObject.setPosition(mousePoint)
                        ElseIf TypeOf selectedObject Is PointF Then

                            Dim transform As Matrix = .viewTransform(pcounter).Clone
                            transform.Translate(drawRectangle.Width / 2, drawRectangle.Height / 2)

                            Dim targetView As ViewObject = .target
                            ' The point is removed and re-added as a new value because a PointF is
                            ' a value type and cannot be moved in place; the bounding box is then
                            ' recomputed around the new position.
                            targetView.removeSelectable(selectedObject)
                            selectedObject = newPoint
                            targetView.addSelectable(selectedObject)

                            .computeBoundingBox()

                            Trace.WriteLine("Updated target: " + .target.ToString)
                            If Not .target.Equals(targetView) Then
                                MessageBox.Show("It Is Not Ref")
                            End If
                        End If
                    Next

                    Refresh()
                Catch ioe As Exception
                    Console.Write("non-invertable xform should never happen")
                End Try
            End If
        End With
    End Sub

    Public Function RandomRGBColor() As Color
        ' Rnd returns values from 0 up to but not including 1, so each channel falls in 0 to 254.
        Return Color.FromArgb(Int(Rnd() * 255), Int(Rnd() * 255), Int(Rnd() * 255))
    End Function

    ''' <summary>
    ''' Builds a plot with one discrete-point series per distinct flow pattern, placing each
    ''' pattern's marker at the first plot's matching X value.
    ''' </summary>
    Public Sub createFlowPatternPlot()
        With Me.parentPanel
            Try
                ' Without a flow pattern list, any earlier flow pattern plot is cleared, so
                ' DrawToBuffer stops drawing it.
                If .mFlowPatternList Is Nothing Then
                    parentPanel.mFlowPatternPlot = Nothing
                Else
                    Dim xValues As ArrayList = CType(.targetList(0), ScatterPlot).getXValues
                    ' viewRange(0) is pixel (0,0), so mapping it through plot 0's transform gives
                    ' the data Y at the top edge; every marker uses that Y and the markers form a
                    ' row along the top, which moves with each pan.
                    Dim newVRange() As PointF = viewRange.Clone
                    .toMatrixCoordination(newVRange, parentPanel.viewTransform(0))

                    Dim yValueWithDummyY As Double = newVRange(0).Y

                    .mFlowPatternPlot = New ScatterPlot(Nothing, "", "", New RectangleF(0, 0, 10, 4.5))
                    .mFlowPatternPlot.isRandomColor = False

                    'group point into series by flow pattern
                    Dim seriesGroup As New Hashtable
                    ' Entry i of the pattern list is paired with X value i of the first plot;
                    ' points are grouped by pattern value in a Hashtable, whose enumeration order
                    ' sets the series order.
                    For i As Integer = 0 To .mFlowPatternList.Count - 1
                        If Not seriesGroup.ContainsKey(.mFlowPatternList(i)) Then
                            Dim pointList As New ArrayList()
                            pointList.Add(New Point2D(CDbl(xValues(i)), yValueWithDummyY))
                            seriesGroup.Add(.mFlowPatternList(i), pointList)
                        Else
                            CType(seriesGroup(.mFlowPatternList(i)), ArrayList).Add(New Point2D(CDbl(xValues(i)), yValueWithDummyY))
                        End If

                    Next
                    'create series and add into plot
                    Dim seriesGroupEnumerator As IDictionaryEnumerator = seriesGroup.GetEnumerator
                    While seriesGroupEnumerator.MoveNext
                        Dim currentPattern As DictionaryEntry = seriesGroupEnumerator.Current
                        Dim patternSeries As New Series(CType(currentPattern.Value, ArrayList), CStr(currentPattern.Key))
                        patternSeries.setStyle(Series.SeriesStyle.Discrete_Points)
                        ' Colors come from the shared color map, so a pattern keeps its color when
                        ' this plot is rebuilt after each pan.
                        If Not flowPatternColorMap.ContainsKey(patternSeries.Name) Then
                            flowPatternColorMap.Add(patternSeries.Name, RandomRGBColor())
                        End If
                        patternSeries.LineColor = flowPatternColorMap(patternSeries.Name)
                        patternSeries.PointFillColor = patternSeries.LineColor
                        .mFlowPatternPlot.addSeriesGroup(patternSeries)
                    End While
                End If
            Catch ex As Exception
                ' On any failure, both the pattern list and the plot are cleared, so flow patterns
                ' stay hidden until the parent supplies a new list.
                parentPanel.mFlowPatternList = Nothing
                parentPanel.mFlowPatternPlot = Nothing
                Trace.WriteLine("Failed to display flow pattern", TraceEventType.Error.ToString)
                Trace.WriteLine("ERROR: " + ex.Message + " " + ex.StackTrace)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' For each plot, pans the view so the plot's data origin lands on the axis object's origin
    ''' point. The pan is wrapped in the same rotate and bounding-box steps as dragging. The value
    ''' ranges are refreshed afterwards.
    ''' </summary>
    Public Sub alignCoordinatesToOrigin()
        For pcounter As Integer = 0 To parentPanel.noOfScalePlots - 1
            Dim p() As PointF = {New PointF(0, 0)}
            With parentPanel
                Dim transform As Matrix = .viewTransform(pcounter).Clone
                transform.Translate(drawRectangle.Width / 2, drawRectangle.Height / 2)
                ' p becomes the pixel where data (0,0) is currently drawn, using the same
                ' view-plus-centering transform as painting.
                transform.TransformPoints(p)

                .viewTransform(pcounter).Translate(parentPanel.boundingBox(pcounter).X + _
                     parentPanel.boundingBox(pcounter).Width / 2, _
                     parentPanel.boundingBox(pcounter).Y + _
                     parentPanel.boundingBox(pcounter).Height / 2)

                .viewTransform(pcounter).Rotate(-parentPanel.rotationCounter(pcounter) * (Math.PI / 2))

                ' OriginPoint.Y is taken as a distance from the bottom edge. With the origin drawn
                ' at (200,150), OriginPoint (40,30) and Height 294, the pixel shift is (-160, 114)
                ' before it is divided by scale and sign.
                .viewTransform(pcounter).Translate((mCoordinate.OriginPoint.X - p(0).X) / (parentPanel.current_scale(pcounter).X * parentPanel.signX(pcounter)), _
                (Me.Height - mCoordinate.OriginPoint.Y - p(0).Y) / (-parentPanel.current_scale(pcounter).Y * parentPanel.signY(pcounter)))

                .viewTransform(pcounter).Rotate(.rotationCounter(pcounter) * (Math.PI / 2))

                .viewTransform(pcounter).Translate(-parentPanel.boundingBox(pcounter).X - _
                     parentPanel.boundingBox(pcounter).Width / 2, -parentPanel.boundingBox(pcounter).Y - _
                     parentPanel.boundingBox(pcounter).Height / 2)

                parentPanel.matrixInfo.Text = parentPanel.viewTransform.ToString

            End With
        Next
        updateCoordinationValueRange()
    End Sub

    ''' <summary>
    ''' Maps the two canvas corners through each plot's transform to set the axis ranges. Plot 0
    ''' gives the axis names and the X and Y ranges; every later plot sets the secondary Y range on
    ''' linear canvases, so the last such plot wins. The flow pattern row is then rebuilt.
    ''' </summary>
    Public Sub updateCoordinationValueRange()
        For index As Integer = 0 To parentPanel.noOfScalePlots - 1
            ' Cloning the array leaves the pixel corners in viewRange untouched when
            ' toMatrixCoordination rewrites the copy.
            Dim newVRange() As PointF = viewRange.Clone
            parentPanel.toMatrixCoordination(newVRange, Me.parentPanel.viewTransform(index))
            If index = 0 Then
                If TypeOf parentPanel.targetList(index) Is ScatterPlot Then
                    mCoordinate.xAxisName = CType(parentPanel.targetList(index), ScatterPlot).getXAxisName
                    mCoordinate.yAxisName = CType(parentPanel.targetList(index), ScatterPlot).getYAxisName
                End If
                ' viewRange(1) is the bottom-right pixel, which maps to the lower Y value. The Y
                ' range is therefore passed bottom first.
                If parentPanel.IsCanvasLogScale Then
                    ' On a log canvas the corners are exponents; corner X values of -1 and 3 give
                    ' an X range of 0.1 to 1000.
                    mCoordinate.setXValueRange(10 ^ newVRange(0).X, 10 ^ newVRange(1).X)
                    mCoordinate.setYValueRange(10 ^ newVRange(1).Y, 10 ^ newVRange(0).Y)
                Else
                    mCoordinate.setXValueRange(newVRange(0).X, newVRange(1).X)
                    mCoordinate.setYValueRange(newVRange(1).Y, newVRange(0).Y)
                End If


            Else
                If Not parentPanel.IsCanvasLogScale Then mCoordinate.setSecYValueRange(newVRange(1).Y, newVRange(0).Y)
            End If
        Next

        createFlowPatternPlot()
    End Sub

    ''' <summary>
    ''' Draws the axes first, then each plot's shapes with its own final transform, then the flow
    ''' pattern plot using plot 0's transform, and finally the legend on top.
    ''' </summary>
    Private Sub DrawToBuffer(ByVal g As Graphics)
        If parentPanel.noOfScalePlots > 1 Then
            ' With two or more plots, the colors of the first two plots are passed alongside the
            ' panel's own axis color; otherwise the panel's color fills all three.
            mCoordinate.setAxisColors(parentPanel.getAxisColor, _
                                      parentPanel.targetList(0).getAxisColor, _
                                      parentPanel.targetList(1).getAxisColor)
        Else
            mCoordinate.setAxisColors(parentPanel.getAxisColor, _
                                      parentPanel.getAxisColor, _
                                      parentPanel.getAxisColor)
        End If

        For drawableCounter As Integer = 0 To mCoordinate.getDrawList.Count - 1
            mCoordinate.getDrawList.Item(drawableCounter).drawShape(g)
        Next
        With parentPanel
            ' The draw sets and the target table are rebuilt on every paint, so MouseMove's
            ' nearest-point search always uses the table from the most recent paint.
            .makeDrawSets() 'multiple line plots, only one coordination
            .createTargetTable() 'used for coordination display
            ReDim finalTransform(.noOfScalePlots - 1)
            For pcounter As Integer = 0 To .noOfScalePlots - 1
                finalTransform(pcounter) = .viewTransform(pcounter).Clone
                finalTransform(pcounter).Translate(drawRectangle.Width / 2, drawRectangle.Height / 2)

                Dim shapeList As List(Of ShapeElement) = .getDrawList(.targetList(pcounter))
                ' Continue For also skips the flow pattern drawing when plot 0 has no shapes.
                If shapeList.Count = 0 Then
                    Continue For
                End If

                For i As Integer = 0 To shapeList.Count - 1
                    shapeList(i).drawShape(g, finalTransform(pcounter))
                Next

                Dim p() As PointF = {New PointF(0, 0), currentMouseP}  'used for zoom
                finalTransform(pcounter).TransformPoints(p)

                'first target must be a flowpattern container
                If pcounter = 0 And Not .mFlowPatternPlot Is Nothing Then
                    shapeList = .getDrawList(.mFlowPatternPlot)
                    For i As Integer = 0 To shapeList.Count - 1
                        shapeList(i).drawShape(g, finalTransform(pcounter))
                    Next
                End If
            Next


        End With
        If showLegend Then
            If mLegendArea Is Nothing Then
                mLegendArea = New LegendBar(parentPanel)
            End If
            mLegendArea.drawLegend(g)
        End If
    End Sub

    Public Sub clear()
        If Not mBackBuffer Is Nothing Then
            ' Paint clears the bitmap again before drawing, so this only affects the bitmap
            ' between paints, such as for a save.
            Graphics.FromImage(mBackBuffer).Clear(Color.White)
        End If
    End Sub

    ''' <summary>
    ''' Every paint redraws the whole scene into the back buffer and copies it at (0,0) unscaled; on
    ''' an exception the message goes to the console and the screen is not updated.
    ''' </summary>
    Private Sub Draw2DCanvasNew_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            If mBackBuffer Is Nothing Then
                ' The bitmap matches the client size at creation; SizeChanged discards it so the
                ' next paint recreates it at the new size.
                mBackBuffer = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height)
            End If

            Dim bufferGraphics As Graphics = Nothing

            bufferGraphics = Graphics.FromImage(mBackBuffer)
            bufferGraphics.Clear(Color.White)
            bufferGraphics.SmoothingMode = SmoothingMode.AntiAlias

            DrawToBuffer(bufferGraphics)
            bufferGraphics.Dispose()

            'Copy the back buffer to the screen.
            e.Graphics.DrawImageUnscaled(mBackBuffer, 0, 0)
        Catch ex As Exception
            Console.WriteLine("Failed to repaint panel." + vbCrLf + "Reason: " + (ex.Message) + vbCrLf + "Source: " + ex.Source, TraceEventType.Error.ToString)
        End Try
    End Sub
 
    ''' <summary>
    ''' Shows newPoint and currentMouseP, the values stored by the last handled MouseMove, not the
    ''' live pointer.
    ''' </summary>
    Public Sub markNewPointInMatrix()
        'Shows the mouse point in matrix and panel coordinates
        'for debugging purposes
        parentPanel.transformedMouseInfo.Text = "Mouse Point in Matrix : " + vbCrLf + "( " + _
                newPoint.X.ToString & ", " + newPoint.Y.ToString + ") "

        parentPanel.transformedMouseInfo.Text &= vbCrLf & "Mouse Point in Panel : " + vbCrLf + "( " + _
                 currentMouseP.X.ToString & ", " + currentMouseP.Y.ToString + ") "
    End Sub

    Private Sub Draw2DCanvas_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If Not mBackBuffer Is Nothing Then
            mBackBuffer.Dispose()
            mBackBuffer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Background erasing is skipped because Paint covers the client area with the back buffer,
    ''' which is already cleared to white.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        'do nothing here.
    End Sub

    Public Function getOriginMargin() As Point
        Return mCoordinate.OriginPoint
    End Function

    ''' <summary>
    ''' Applies the same margin subtraction as the constructor; changing the size raises
    ''' SizeChanged, which drops the back buffer.
    ''' </summary>
    Public Sub setSize(ByVal w As Integer, ByVal h As Integer)
        Me.Width = w - horizontal_margin
        Me.Height = h - vertical_margin
    End Sub

End Class
End Namespace
