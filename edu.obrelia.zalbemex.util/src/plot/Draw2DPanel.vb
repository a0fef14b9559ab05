' Hosts a 2D plot that can be zoomed, panned and rotated: a Draw2DCanvas for drawing, an optional
' GraphicToolBar and a debug info strip, stacked top-down in a flow panel. setTarget stores one or
' more Drawable2D plots and sizes a set of parallel per-plot arrays (bounding box, view matrix,
' scale, rotation count, signs, selectable table). It then fits each view to its data's bounding
' box and refreshes the canvas. The toolbar handlers edit each plot's view matrix in place and let
' the canvas recompute its coordinate range. Calls to setTarget and clear from other threads are
' passed to the UI thread with Invoke, and noOfScalePlots bounds every per-plot loop, so those
' loops do nothing before a target is set or after clear.
Imports edu.obrelia.zalbemex.util.math
Imports edu.obrelia.zalbemex.util.plot
Imports System.Drawing.Drawing2D


Namespace plot
''' <summary>
''' Implements Drawable2D by forwarding title, axis names, font, draw lists and selectables to the
''' first or the current target, so the panel can stand where a plot is expected.
''' </summary>
Public Class Draw2DPanel : Inherits FlowLayoutPanel : Implements Drawable2D



    ''' <summary>
    ''' alignmentGraph matches these as plain integers 0 and 1, so their numbers must stay in step
    ''' with its Select Case.
    ''' </summary>
    Public Enum AlignmentPoint
        Center = 0
        Origin = 1
    End Enum

    ''' <summary>
    ''' Identity matrix; init clones it before scaling, so this shared instance is not scaled there.
    ''' </summary>
    Public shared DEFAULT_TRANSFORM As New System.Drawing.Drawing2D.Matrix(1, 0, 0, 1, 0, 0)
    Public shared DEFAULT_SCALE As Double = 1

    ''' <summary>
    ''' Factor per zoom click: zoom in multiplies the view scale by 1.5 and zoom out divides by it,
    ''' so one click each way returns to the same scale.
    ''' </summary>
    Private shared ZOOM_SCALE As Single = 1.5
    ''' <summary>
    ''' Fraction of a plot's bounding box moved per pan click; a box 50 units wide pans by 10 units.
    ''' </summary>
    Private shared SHIFT_FACTOR As Double = 0.2
    Private shared TOOL_TIP_TEXT As String = "Press and drag left button to pan, Press and drag right button to zoom"


    ''' <summary>
    ''' Plot read by getDrawList, makeDrawSets and giveSelectables; getDrawList(inTarget) and
    ''' createTargetTable overwrite it, so after setTarget it holds the last list entry.
    ''' </summary>
    Protected Friend target As Drawable2D
    Protected Friend targetList As List(Of Drawable2D)
    Protected Friend mFlowPatternList As ArrayList

    Protected Friend mFlowPatternPlot As ScatterPlot
    ''' <summary>
    ''' Number of plots and the length of every per-plot array; it stays 0 until setTarget, so
    ''' per-plot loops run zero times before then.
    ''' </summary>
    Protected Friend noOfScalePlots As Short = 0

    Protected Friend m_isCanvasLogScale As Boolean = False
    Protected Friend m_isCanvasCoordination As Boolean = True
    Protected Friend m_isDebugMode As Boolean = False
    Protected Friend m_isStatic As Boolean = False
    Protected Friend m_isResizable As Boolean = True
    'Background Panel Attributes
    Dim drawSet() As List(Of ShapeElement)
    Friend RADIUS As Double = 10
    ''' <summary>
    ''' Start of the parallel per-plot arrays, all indexed by plot number and re-dimensioned
    ''' together in setTarget; boundingBox holds the data extents used by fitting, panning and
    ''' rotation.
    ''' </summary>
    Friend boundingBox() As RectangleF
    ''' <summary>
    ''' Per-plot view matrix that the zoom, pan, rotate, fit and alignment methods edit.
    ''' </summary>
    Friend viewTransform() As System.Drawing.Drawing2D.Matrix
    ''' <summary>
    ''' Tracked scale per plot, starting at (1,-1); zoom multiplies or divides both parts, and
    ''' scaleXAxis and scaleYAxis read the signs back to keep any mirroring.
    ''' </summary>
    Friend current_scale() As PointF
    ''' <summary>
    ''' Quarter turns per plot; VB Mod keeps the sign of the left operand, so the value runs from -3
    ''' to 3.
    ''' </summary>
    Friend rotationCounter() As Integer
    ''' <summary>
    ''' Signs used with the scale in scaleSelect; setTarget and panAll reset them to 1 and -1.
    ''' </summary>
    Friend signX() As Integer
    Friend signY() As Integer
    Friend box() As RectangleF
    ''' <summary>
    ''' Per-plot tables of selectable positions, filled by createTargetTable.
    ''' </summary>
    Friend targetTable() As Hashtable


    Friend mOriginTranslate_X As Integer
    Friend mOriginTranslate_Y As Integer
    'Toolbar Attributes
    Private buttons As New LinkedList(Of Button)
    Private btn_imgs As New ImageList()
    Private tracer As New RichTextBox()

    Friend matrixInfo As New Label()
    Friend selectPointsInfo As New Label()
    Friend transformedMouseInfo As New Label()
    Private mToolBarPanel As GraphicToolBar
    Private mInfoPanel As Panel


    Private mDrawCanvas As Draw2DCanvas
    Private mPanelContainer As Control
    Friend mToolTip As New ToolTip()
    ''' <summary>
    ''' Only stored and read back through setMouseMode and getMouseMode in this class.
    ''' </summary>
    Friend mouseMode As Boolean

    Protected m_ToolBarButtonOptions As Integer
    Private saveFileName As String = ""

    Private mGraphFont As FontFamily = FontFamily.GenericSansSerif


    Protected Friend m_AlignmentPoint As AlignmentPoint


    ''' <summary>
    ''' The flags are stored before init because init reads the static, debug, log-scale and button
    ''' settings while it builds the child controls; a null list leaves the panel empty until
    ''' setTarget is called.
    ''' </summary>
    Public Sub New(ByRef _targetList As List(Of Drawable2D), isCanvasLog As Boolean, isDebugMode As Boolean, isStatic As Boolean, isResizable As Boolean, btnOptions As Integer)
        m_isCanvasLogScale = isCanvasLog
        m_isDebugMode = isDebugMode
        m_isStatic = isStatic
        m_isResizable = isResizable
        m_ToolBarButtonOptions = btnOptions
        init()
        If _targetList IsNot Nothing Then
            Me.setTarget(_targetList)
        End If
    End Sub

    ''' <summary>
    ''' Reads and writes go to the first plot, so a target must be set first or the list access
    ''' fails.
    ''' </summary>
    Public Property title As String Implements Drawable2D.title
        Get
            Return targetList.Item(0).title
        End Get
        Set(value As String)
            targetList.Item(0).title = value
        End Set
    End Property
    Public Property XAxisName As String Implements Drawable2D.XAxisName
        Get
            Return targetList.Item(0).XAxisName
        End Get
        Set(value As String)
            targetList.Item(0).XAxisName = value
        End Set
    End Property
    Public Property YAxisName As String Implements Drawable2D.YAxisName
        Get
            Return targetList.Item(0).YAxisName
        End Get
        Set(value As String)
            targetList.Item(0).YAxisName = value
        End Set
    End Property
    Public Function getXAxisName() As String Implements Drawable2D.getXAxisName
        Return XAxisName
    End Function
    Public Function getYAxisName() As String Implements Drawable2D.getYAxisName
        Return YAxisName
    End Function

    Public Property GraphFileName() As String
        Get
            Return saveFileName
        End Get
        Set(ByVal _name As String)
            saveFileName = _name
        End Set
    End Property

    ''' <summary>
    ''' Builds the children in order: canvas, toolbar, then info panel, because buildInfoPanel
    ''' places itself using the toolbar's height. A static panel keeps a zero-size toolbar out of
    ''' its controls and a non-debug panel does the same with the info strip, so both objects still
    ''' exist for code that reads them.
    ''' </summary>
    Public Sub init()
        Me.BorderStyle = BorderStyle.FixedSingle
        Me.FlowDirection = FlowDirection.TopDown

        Dim i As Integer
        ' noOfScalePlots is 0 on first construction, so this loop resets views only when init is
        ' called again after a target is set.
        For i = 0 To noOfScalePlots - 1  'choose default scattorplot size
            viewTransform(i) = DEFAULT_TRANSFORM.Clone
            ' A negative Y scale flips the data so larger y values draw higher on a screen whose y
            ' axis grows downward.
            viewTransform(i).Scale(DEFAULT_SCALE, -DEFAULT_SCALE)
            boundingBox(i) = New RectangleF(0, 0, 0.1, 0.1)
        Next

        '=== Attatch Canvas
        mDrawCanvas = New Draw2DCanvas(Me, Me.Width, Me.Height, m_isCanvasCoordination, m_isCanvasLogScale)
        mDrawCanvas.GraphBorderGap = 0.05
        Me.Controls.Add(mDrawCanvas)

        '=== Add Toobar
        mToolBarPanel = New GraphicToolBar(Me, m_ToolBarButtonOptions)

        If m_isStatic Then
            mToolBarPanel.Height = 0
            mToolBarPanel.Width = 0
        Else
            Me.Controls.Add(mToolBarPanel)
        End If

        buildInfoPanel()
        If m_isDebugMode Then
            Me.Controls.Add(mInfoPanel)
        Else
            mInfoPanel.Height = 0
            mInfoPanel.Width = 0
        End If
    End Sub

    Public Function getGraph() As Draw2DCanvas
        Return mDrawCanvas
    End Function
    ''' <summary>
    ''' Lays the three labels left to right at a quarter, a half and a quarter of the panel width
    ''' and places the strip above the toolbar; an 800 pixel panel gives widths 200, 400 and 200
    ''' with lefts 0, 200 and 600.
    ''' </summary>
    Private Sub buildInfoPanel()
        mInfoPanel = New Panel()
        mInfoPanel.Width = Me.Width
        mInfoPanel.Height = 60
        mInfoPanel.Left = 0
        mInfoPanel.Top = Me.Height - mToolBarPanel.Height - mInfoPanel.Height

        matrixInfo = New Label()
        matrixInfo.Width = Me.Width / 4
        matrixInfo.Height = mInfoPanel.Height
        matrixInfo.BorderStyle = BorderStyle.FixedSingle

        selectPointsInfo.Height = mInfoPanel.Height
        selectPointsInfo.Width = Me.Width / 2
        selectPointsInfo.Left = matrixInfo.Width
        selectPointsInfo.Top = 0
        selectPointsInfo.BorderStyle = BorderStyle.FixedSingle

        transformedMouseInfo.Text = "Mouse Point in Matrix:"
        transformedMouseInfo.Height = mInfoPanel.Height
        transformedMouseInfo.Width = Me.Width / 4
        transformedMouseInfo.Left = selectPointsInfo.Right
        transformedMouseInfo.Top = 0
        transformedMouseInfo.BorderStyle = BorderStyle.FixedSingle

        mInfoPanel.Controls.Add(matrixInfo)
        mInfoPanel.Controls.Add(selectPointsInfo)
        mInfoPanel.Controls.Add(transformedMouseInfo)

        mInfoPanel.BorderStyle = BorderStyle.FixedSingle
    End Sub

    Public Sub setMouseMode(ByVal mode As Boolean)
        mouseMode = mode
    End Sub
    Public Function getMouseMode() As Boolean
        Return mouseMode
    End Function

    Public Function getAxisColor() As Color Implements Drawable2D.getAxisColor
        Dim CONTOUR_COLOR As Color = Color.Black
        Return CONTOUR_COLOR
    End Function

    ''' <summary>
    ''' Pushes the target's font, or the sans-serif fallback from getGraphFont, onto the canvas
    ''' coordinate labels.
    ''' </summary>
    Public Sub updateGraphFont()
        Me.getGraph().BuiltInCoordinate.setCoordinateLabelFont(getGraphFont())
    End Sub
    Public Sub setGraphFont(ByVal ff As FontFamily) Implements Drawable2D.setGraphFont
        ' Failures such as having no target are only written to the trace.
        Try
            Me.targetList.Item(0).setGraphFont(ff)
        Catch e As Exception
            Trace.WriteLine("Failed to set graph font to " + ff.Name)
        End Try
    End Sub
    Public Function getGraphFont() As FontFamily Implements Drawable2D.getGraphFont
        Dim outFF As FontFamily
        ' Falls back to the generic sans-serif family when there is no first target or it throws.
        Try
            outFF = Me.targetList.Item(0).getGraphFont()
        Catch e As Exception
            outFF = System.Drawing.FontFamily.GenericSansSerif
        End Try
        Return outFF
    End Function

    Public Function getDrawList(ByVal inTarget As Drawable2D) As List(Of ShapeElement)
        'add root scattorplot list plus subordinate lists
        Dim outList As List(Of ShapeElement)
        ' Side effect: makes inTarget the current target, which later getDrawList, makeDrawSets
        ' and giveSelectables calls use.
        target = inTarget
        outList = getDrawList()
        Return outList
    End Function

    Public Function getDrawList() As List(Of ShapeElement) Implements Drawable2D.getDrawList
        Dim outList As List(Of ShapeElement)
        If target IsNot Nothing Then
            ' In log mode a new list of log-scale copies from getNewLogScaleShapeElement is
            ' returned in place of the target's own list.
            If m_isCanvasLogScale Then
                Dim outLogList As List(Of ShapeElement) = New List(Of ShapeElement)
                Dim tempse As ShapeElement
                For Each se As ShapeElement In target.getDrawList
                    tempse = se.getNewLogScaleShapeElement()
                    outLogList.Add(tempse)
                Next

                outList = outLogList
            Else
                outList = target.getDrawList()
            End If
        Else
            ' With no target an empty list is returned, so callers can count it without a null
            ' check.
            outList = New List(Of ShapeElement)
        End If
        Return outList
    End Function

    Public Sub makeDrawSets() Implements Drawable2D.makeDrawSets

        If target IsNot Nothing Then
            target.makeDrawSets()
        End If
    End Sub

    ''' <summary>
    ''' Builds one Hashtable per plot keyed by position. Drawable2D selectables are keyed by
    ''' getPosition and stored as themselves, and PointF selectables are both key and value. Points
    ''' are checked with Contains so duplicates are skipped, but Hashtable.Add throws on a repeated
    ''' Drawable2D position. Other object types are ignored, and target is left on the last plot.
    ''' </summary>
    Public Sub createTargetTable()
        Dim i As Integer
        For i = 0 To noOfScalePlots - 1
            target = targetList.Item(i)
            ' A null entry leaves that plot's table as Nothing.
            If target IsNot Nothing Then
                targetTable(i) = New Hashtable
                Dim selectables As Collection = target.giveSelectables()
                'make sure that selectables indeed contains ShapeElments
                For Each obj In selectables
                    If TypeOf obj Is Drawable2D Then
                        Dim shape As Drawable2D = obj
                        targetTable(i).Add(shape.getPosition(), shape)
                    ElseIf TypeOf obj Is PointF Then
                        Dim pts As PointF = obj
                        If targetTable(i).Contains(pts) = False Then
                            targetTable(i).Add(pts, pts)
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    'mark selectable pints
    Public Sub markSelectablePoints(ByVal e As PaintEventArgs)

        ' Draws a red circle 2 pixels across centered on each key of every plot's table; a point
        ' at (10,20) gets the box from (9,19), sized 2 by 2. createTargetTable must have run first
        ' so the tables exist.
        For scaleID = 0 To noOfScalePlots - 1
            Dim currentTable As ArrayList = New ArrayList(targetTable(scaleID))
            Dim values(targetTable(scaleID).Keys.Count - 1) As PointF
            targetTable(scaleID).Keys.CopyTo(values, 0)
            Dim point As PointF
            For Each point In values
                e.Graphics.DrawEllipse(Pens.Red, point.X - 1, point.Y - 1, 2, 2)
            Next
        Next
    End Sub

    'set the graph to be drawn
    Public Sub setTarget(ByRef inTarget As Drawable2D)
        Dim inTargetList As New List(Of Drawable2D)
        inTargetList.Add(inTarget)
        Call setTarget(inTargetList)
    End Sub

    Delegate Sub setTargetSafely(ByRef inTargetList As List(Of Drawable2D))
    ''' <summary>
    ''' Re-invokes itself through Invoke when called off the UI thread. Re-dimensions every per-plot
    ''' array to the list size, resets scale, rotation and signs, caches each plot's draw list, then
    ''' computes bounding boxes, fits the views and refreshes the canvas; fitting needs the boxes,
    ''' so this order must hold.
    ''' </summary>
    Public Sub setTarget(ByRef inTargetList As List(Of Drawable2D))
        If Me.InvokeRequired Then
            Dim d As New setTargetSafely(AddressOf setTarget)
            Me.Invoke(d, New Object() {inTargetList})
        Else
            targetList = inTargetList
            noOfScalePlots = targetList.Count

            ' An empty list gives a count of 0, and ReDim to -1 makes empty arrays.
            ReDim boundingBox(noOfScalePlots - 1)
            ReDim viewTransform(noOfScalePlots - 1)
            ReDim current_scale(noOfScalePlots - 1)

            ReDim drawSet(noOfScalePlots - 1)

            ReDim rotationCounter(noOfScalePlots - 1)
            ReDim signX(noOfScalePlots - 1)
            ReDim signY(noOfScalePlots - 1)
            ReDim box(noOfScalePlots - 1)
            ReDim targetTable(noOfScalePlots - 1)

            For i = 0 To noOfScalePlots - 1
                boundingBox(i) = New RectangleF
                viewTransform(i) = New Drawing2D.Matrix()
                current_scale(i) = New PointF(DEFAULT_SCALE, -DEFAULT_SCALE)
                rotationCounter(i) = 0
                signX(i) = 1
                signY(i) = -1

                drawSet(i) = getDrawList(targetList.Item(i))
            Next

            If drawSet IsNot Nothing Then
                computeBoundingBox()
                scaleFitTarget()
                updateGraphFont()    'update graph font regardless of whether it exists

                updateCanvas()
            End If
        End If

    End Sub

    Private Delegate Sub updateCanvasSafely()
    ''' <summary>
    ''' Passes the call to the canvas's thread when needed, then has the canvas recompute its
    ''' coordinate range before repainting.
    ''' </summary>
    Private Sub updateCanvas()
        If mDrawCanvas.InvokeRequired Then
            Dim d As New updateCanvasSafely(AddressOf updateCanvas)
            mDrawCanvas.Invoke(d)
        Else
            mDrawCanvas.updateCoordinationValueRange()
            mDrawCanvas.Refresh()
        End If
    End Sub

    Public Sub setToolTipText(ByVal text As String)
        mToolTip.SetToolTip(mDrawCanvas, text)

    End Sub

    Public Sub resetToolTipText()
        mToolTip.SetToolTip(mDrawCanvas, TOOL_TIP_TEXT)

    End Sub

    Private Sub Draw2DPanel_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
    End Sub

    Private Sub Draw2DPanel_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
    End Sub


    Public Function getStringList() As LinkedList(Of String) Implements Drawable2D.getStringList
        Return New LinkedList(Of String)
    End Function

    'zoom in button
    Public Sub zoomInButton_actionPerformed(ByVal sender As Object, ByVal e As EventArgs)

        ' Matrix.Scale prepends by default, so the zoom acts in data units ahead of the existing
        ' transform; with ZOOM_SCALE 1.5 a tracked scale of 2 becomes 3. Plots with an empty box
        ' are skipped, and alignment runs after each plot's change.
        For i As Integer = 0 To noOfScalePlots - 1 Step 1
            If ((boundingBox(i).IsEmpty) = False) Then
                viewTransform(i).Scale(ZOOM_SCALE, ZOOM_SCALE)
                Call adjustGraphAndCoordinates()

                matrixInfo.Text = matrix_to_string(viewTransform(i))

                current_scale(i).X *= ZOOM_SCALE
                current_scale(i).Y *= ZOOM_SCALE
            End If
        Next
        Me.Refresh()
    End Sub

    'zoom out button
    Public Sub zoomOutButton_actionPerformed(ByVal sender As Object, ByVal e As EventArgs)

        ' Dividing undoes one zoom in, so a tracked scale of 3 goes back to 2.
        For i As Integer = 0 To noOfScalePlots - 1 Step 1

            If ((boundingBox(i).IsEmpty) = False) Then
                viewTransform(i).Scale(1 / ZOOM_SCALE, 1 / ZOOM_SCALE)
                Call adjustGraphAndCoordinates()
                current_scale(i).X /= ZOOM_SCALE
                current_scale(i).Y /= ZOOM_SCALE
                matrixInfo.Text = matrix_to_string(viewTransform(i))
            End If
        Next
        Me.Refresh()
    End Sub
    'Pan Left button
    Public Sub panLeftButton_actionPerformed(ByVal sender As Object, ByVal e As EventArgs)

        ' Translate also prepends, so the shift is in data units: 20% of the box width, or 10
        ' units for a width of 50. Unlike zoom, no re-alignment runs here; only the canvas range
        ' is updated.
        For i As Integer = 0 To noOfScalePlots - 1 Step 1
            If ((boundingBox(i).IsEmpty) = False) Then
                viewTransform(i).Translate(-boundingBox(i).Width * Draw2DPanel.SHIFT_FACTOR, 0)
                mDrawCanvas.updateCoordinationValueRange()
                matrixInfo.Text = matrix_to_string(viewTransform(i))
            End If
        Next
        Me.Refresh()
    End Sub
    'Pan Right Button
    Public Sub panRightButton_actionPerformed(ByVal sender As Object, ByVal e As EventArgs)

        For i As Integer = 0 To noOfScalePlots - 1 Step 1
            If ((boundingBox(i).IsEmpty = False)) Then
                viewTransform(i).Translate(boundingBox(i).Width * Draw2DPanel.SHIFT_FACTOR, 0)
                mDrawCanvas.updateCoordinationValueRange()
                matrixInfo.Text = matrix_to_string(viewTransform(i))
            End If
        Next
        Me.Refresh()
    End Sub
    'pan up button
    Public Sub panUpButton_actionPerformed(ByVal sender As Object, ByVal e As EventArgs)

        ' Up shifts by plus 20% of the box height in data y; pan down uses minus 20%.
        For i As Integer = 0 To noOfScalePlots - 1 Step 1
            If ((boundingBox(i).IsEmpty) = False) Then
                viewTransform(i).Translate(0, boundingBox(i).Height() * Draw2DPanel.SHIFT_FACTOR)
                mDrawCanvas.updateCoordinationValueRange()
                matrixInfo.Text = matrix_to_string(viewTransform(i))
            End If
        Next
        Me.Refresh()
    End Sub
    'pan down button
    Public Sub panDownButton_actionPerformed(ByVal sender As Object, ByVal e As EventArgs)

        For i As Integer = 0 To noOfScalePlots - 1 Step 1
            If ((boundingBox(i).IsEmpty) = False) Then
                viewTransform(i).Translate(0, -boundingBox(i).Height * Draw2DPanel.SHIFT_FACTOR)
                mDrawCanvas.updateCoordinationValueRange()
                matrixInfo.Text = matrix_to_string(viewTransform(i))
            End If
        Next
        Me.Refresh()
    End Sub
    'rotate CCW
    Public Sub rotateCCWButton_actionPerformed(ByVal sender As Object, ByVal e As EventArgs)

        For i As Integer = 0 To noOfScalePlots - 1 Step 1
            If (boundingBox(i).IsEmpty = False) Then
                Console.WriteLine("before" + viewTransform(i).ToString())
                ' Translate to the box center, rotate, translate back: with prepend order this
                ' turns the view about the bounding box center, not the data origin. The console
                ' lines trace the matrix after each step.
                viewTransform(i).Translate(boundingBox(i).X + (boundingBox(i)).Width / 2, boundingBox(i).Y + (boundingBox(i)).Height / 2)
                Console.WriteLine("trans" + viewTransform(i).ToString())
                viewTransform(i).Rotate(90)
                Console.WriteLine("rot" + viewTransform(i).ToString())
                viewTransform(i).Translate(-boundingBox(i).X - (boundingBox(i)).Width / 2, -boundingBox(i).Y - (boundingBox(i)).Height / 2)
                Console.WriteLine("trans back" + viewTransform(i).ToString())
                matrixInfo.Text = matrix_to_string(viewTransform(i))
            End If

            ' Counted even for plots with an empty box; Mod 4 keeps one full turn, so 3 plus 1
            ' gives 0.
            rotationCounter(i) += 1
            rotationCounter(i) = rotationCounter(i) Mod 4

        Next
        Me.Refresh()
    End Sub
    'rotate CW
    Public Sub rotateCWButton_actionPerformed(ByVal sender As Object, ByVal e As EventArgs)

        For i As Integer = 0 To noOfScalePlots - 1 Step 1
            If (boundingBox(i).IsEmpty = False) Then
                Console.WriteLine("before" + viewTransform(i).ToString())
                viewTransform(i).Translate(boundingBox(i).X + (boundingBox(i)).Width / 2, boundingBox(i).Y + (boundingBox(i)).Height / 2)
                Console.WriteLine("trans" + viewTransform(i).ToString())
                viewTransform(i).Rotate(-90)
                Console.WriteLine("rot" + viewTransform(i).ToString())
                viewTransform(i).Translate(-boundingBox(i).X - (boundingBox(i)).Width / 2, -boundingBox(i).Y - (boundingBox(i)).Height / 2)
                Console.WriteLine("trans back" + viewTransform(i).ToString())
                matrixInfo.Text = matrix_to_string(viewTransform(i))
            End If

            ' 0 minus 1 gives -1, since VB Mod keeps the sign, and -4 Mod 4 returns to 0.
            rotationCounter(i) -= 1
            rotationCounter(i) = rotationCounter(i) Mod 4

        Next
        Me.Refresh()
    End Sub
    'pan all button
    Public Sub panAllButton_actionPerformed()
        ' Refits every plot to its recomputed box, then moves each view's offset onto the
        ' coordinate origin point; any exception ends the pass silently.
        Try
            Dim i As Integer
            If targetList Is Nothing Then
                Return
            End If

            Call computeBoundingBox()
            Call scaleFitTarget()
            For i = 0 To noOfScalePlots - 1 Step 1
                ' donot use mdragsource here
                Dim transX As Single = (Canvas.BuiltInCoordinate.OriginPoint.Y) - viewTransform(i).OffsetX
                Dim transY As Single = Me.Height - Canvas.BuiltInCoordinate.OriginPoint.X - viewTransform(i).OffsetY
                viewTransform(i).Translate(transX, transY, MatrixOrder.Append)
                Call adjustGraphAndCoordinates()
                Me.Refresh()

                ' The refit built fresh matrices with no rotation, so the counters and signs go
                ' back to their start values.
                rotationCounter(i) = 0
                signX(i) = 1
                signY(i) = -1

            Next

        Catch e As Exception
        End Try
    End Sub
    'scaleXAxis: to fit X-Axis range
    Public Sub scaleXAxis()

        ' Stretches only X so the box width fills the draw area minus the origin margin and border
        ' gap; width 500, margin 40, gap 0.05 and box width 10 give 460 times 0.95 divided by 10,
        ' or 43.7. The matrix is rebuilt, which drops any rotation or pan. The Y magnitude is
        ' kept, and the sign checks mirror the axes to match the old scale signs.
        If (boundingBox IsNot Nothing) Then
            For i As Integer = 0 To noOfScalePlots - 1
                Dim tX As Double = current_scale(i).X
                Dim tY As Double = current_scale(i).Y
                Dim tXscale As Double = ((mDrawCanvas.drawRectangle.Width - mDrawCanvas.getOriginMargin().X) * (1.0 - (mDrawCanvas.GraphBorderGap))) / (boundingBox(i).Width)
                viewTransform(i) = New Drawing2D.Matrix()
                viewTransform(i).Scale(tXscale, -Math.Abs(current_scale(i).Y))
                If (tX < 0) Then
                    viewTransform(i).Scale(-1, 1)
                End If
                If (tY > 0) Then
                    viewTransform(i).Scale(1, -1)
                End If
                ' Stored as the positive fitted value even when the X axis was mirrored.
                current_scale(i).X = tXscale
            Next

            Me.adjustGraphAndCoordinates()
            Me.Refresh()
        End If
    End Sub

    'scaleYAxis to fit Y-axis range
    Public Sub scaleYAxis()
        If (boundingBox IsNot Nothing) Then
            For i As Integer = 0 To noOfScalePlots - 1
                Dim tX As Double = current_scale(i).X
                Dim tY As Double = current_scale(i).Y
                ' Height 400, margin 30, gap 0.05 and box height 37 give 370 times 0.95 divided by
                ' 37, or 9.5, which is stored as -9.5.
                Dim tYscale As Double = ((mDrawCanvas.drawRectangle.Height - mDrawCanvas.getOriginMargin().Y) * (1.0 - (mDrawCanvas.GraphBorderGap))) / (boundingBox(i).Height)
                viewTransform(i) = New Drawing2D.Matrix()
                viewTransform(i).Scale(Math.Abs(current_scale(i).X), -tYscale)
                If (tX < 0) Then
                    viewTransform(i).Scale(-1, 1)
                End If
                If (tY > 0) Then
                    viewTransform(i).Scale(1, -1)
                End If
                current_scale(i).Y = -tYscale
            Next

            adjustGraphAndCoordinates()
            Me.Refresh()
        End If
    End Sub
    'scaleTarget-fit to current Graph region
    Private Sub scaleFitTarget()

        ' Builds a fresh matrix for each non-empty plot, with scales that fit the box into the
        ' draw area. The origin margin is taken off getScaleAdjustment times (2 by default), so
        ' width 500, margin 40, gap 0.05 and box width 10 give 420 times 0.95 divided by 10, or
        ' 39.9. RectangleF.IsEmpty is true when width or height is not positive, so such plots
        ' keep their old matrix.
        For i As Integer = 0 To noOfScalePlots - 1 Step 1

            If ((boundingBox(i).IsEmpty) = False) Then
                Dim tX As Double = current_scale(i).X
                Dim tY As Double = current_scale(i).Y
                Dim m_adjustScaleRate As Double = getScaleAdjustment()
                Dim tXscale As Double = Math.Abs(((mDrawCanvas.drawRectangle.Width - (m_adjustScaleRate * mDrawCanvas.getOriginMargin().X)) * (1.0 - (mDrawCanvas.GraphBorderGap))) / (boundingBox(i).Width))
                Dim tYscale As Double = Math.Abs(((mDrawCanvas.drawRectangle.Height - (m_adjustScaleRate * mDrawCanvas.getOriginMargin().Y)) * (1.0 - (mDrawCanvas.GraphBorderGap))) / (boundingBox(i).Height))
                viewTransform(i) = New Drawing2D.Matrix()
                viewTransform(i).Scale(tXscale, tYscale * -1)
                current_scale(i).X = tXscale
                current_scale(i).Y = -tYscale
            End If

        Next

        ' Alignment runs once, after every plot has been scaled.
        If boundingBox IsNot Nothing Then
            adjustGraphAndCoordinates()
        End If
    End Sub

    ''' <summary>
    ''' Overridable count of origin margins that scaleFitTarget reserves; returning 1 reserves a
    ''' single margin, as scaleXAxis and scaleYAxis do.
    ''' </summary>
    Protected Overridable Function getScaleAdjustment() As Double
        Return 2
    End Function


    'scale select-region to current Graph Region
    Friend Sub scaleSelect()
        'now we scale select-region to current Graph region
        Try

            ' Per plot, the steps map the selection rectangle in box to canvas-centered points,
            ' carry them through an inverted copy of the view, rebuild boundingBox from them and
            ' rescale the view toward that region. An exception anywhere stops the loop with no
            ' message, and plots already handled stay changed.
            For i As Integer = 0 To noOfScalePlots - 1 Step 1

                Dim tInvertTransform As Matrix = New Matrix()
                tInvertTransform.Translate(-mDrawCanvas.Width / 2, -mDrawCanvas.Height / 2)
                Dim tPoints As PointF() = {New PointF(box(i).X, box(i).Y), New PointF(box(i).X + Me.Width, box(i).Y + Me.Height)}
                tInvertTransform.TransformPoints(tPoints)

                Dim tNewTransform As Matrix = viewTransform.Clone
                tNewTransform.Invert()

                viewTransform(i).Translate(boundingBox(i).X + (boundingBox(i)).Width / 2, boundingBox(i).Y + (boundingBox(i)).Height / 2)
                ''push to near the origin
                tNewTransform.TransformPoints(tPoints)

                ''compute boundingbox for selection area
                boundingBox(i) = New RectangleF(tPoints(0).X, tPoints(0).Y, tPoints(1).X, tPoints(1).Y)

                Dim tXscale As Double = Me.Width / boundingBox(i).Width
                Dim tYscale As Double = Me.Height / boundingBox(i).Height
                ' The smaller ratio gives one uniform scale that fits both sides: an 800 by 600
                ' panel and a 40 by 20 box give ratios 20 and 30, so 20 is used.
                Dim tScale As Double = Math.Min(tXscale, tYscale)

                Dim tnow_scale As Double = Math.Sqrt(Math.Abs(Draw2DPanel.determinant(tNewTransform)))
                ''scale to the current view
                viewTransform(i).Scale(signX(i) / tnow_scale, signY(i) / tnow_scale)
                '' point selection--> original
                viewTransform(i).Translate(-boundingBox(i).X - (boundingBox(i)).Width / 2, -boundingBox(i).Y - (boundingBox(i)).Height / 2)


                '' zoom it a little bit.
                viewTransform(i).Scale(signX(i) * tScale, signY(i) * tScale)

                ''point back to the original point (with new scale) + Center of current window
                viewTransform(i).Translate(-boundingBox(i).X - (boundingBox(i)).Width / 2, -boundingBox(i).Y - (boundingBox(i)).Height / 2)


            Next
        Catch e As Exception
        End Try
    End Sub

    'determinant of a matrix
    Public Shared Function determinant(ByVal mx As Matrix) As Double
        ' Matrix.Elements lists m11, m12, m21, m22, dx and dy, so this is m11*m22 - m12*m21; a
        ' Scale(2,-2) matrix gives -4, and the square root of its magnitude, 2, is the uniform
        ' scale scaleSelect uses.
        Dim tElements As Single() = mx.Elements
        Dim scale As Double = tElements(0) * tElements(3) - tElements(1) * tElements(2)
        Return scale
    End Function

    Public Sub adjustGraphAndCoordinates()
        ' Alignment runs first so that the canvas range update sees the aligned matrices.
        alignmentGraph(m_AlignmentPoint)
        mDrawCanvas.updateCoordinationValueRange()
    End Sub
    'alignment given the imageCenter, Scalechange-->rotateChange-->translateGraph
    Public Sub alignmentGraph(ByVal alignmentType As Integer)
        ' 0 and 1 match AlignmentPoint.Center and Origin; any other value leaves the matrices as
        ' they are.
        Select Case alignmentType
            Case 0 '"CENTER_ALIGN"
                centerAlignment()
            Case 1 '"ORIGIN_ALIGN"
                originAlignment()
        End Select
    End Sub

    'center alignment
    Public Sub centerAlignment()

        For i As Integer = 0 To noOfScalePlots - 1

            ' A copy of the view with a half-draw-area shift is inverted to map the draw area's
            ' center into data space, and the view is then shifted by that point minus the box
            ' center. A copy that cannot be inverted is used as it is.
            Dim tNewTransform As Matrix = viewTransform(i).Clone
            tNewTransform.Translate(mDrawCanvas.drawRectangle.Width / 2, (mDrawCanvas.drawRectangle.Height / 2))


            If (tNewTransform.IsInvertible) Then
                tNewTransform.Invert()
            End If
            ''transform to the center
            Dim tBu As PointF = New PointF((mDrawCanvas.drawRectangle.X + mDrawCanvas.drawRectangle.Width / 2), mDrawCanvas.drawRectangle.Y + mDrawCanvas.drawRectangle.Height / 2)
            Dim tPt As PointF() = {tBu}


            tNewTransform.TransformPoints(tPt)
            ' This prepended translate acts in data units, ahead of the existing scale and
            ' rotation.
            viewTransform(i).Translate(-boundingBox(i).X - (boundingBox(i)).Width / 2 + tPt(0).X, -boundingBox(i).Y - (boundingBox(i)).Height / 2 + tPt(0).Y)
        Next
    End Sub

    'origin alignment
    Public Sub originAlignment()

        For i As Integer = 0 To noOfScalePlots - 1

            ' Works like centerAlignment but uses the whole canvas size and maps the bottom-left
            ' point inside the origin margins into data space; margins (40,30) on a 400-pixel-high
            ' canvas give (40,370). The view is then shifted by the mapped point.
            Dim tNewTransform As Matrix = viewTransform(i).Clone
            Dim originX As Integer = mDrawCanvas.getOriginMargin().X
            Dim originY As Integer = mDrawCanvas.getOriginMargin().Y
            tNewTransform.Translate(mDrawCanvas.Width / 2, (mDrawCanvas.Height / 2))
            If (tNewTransform.IsInvertible) Then
                tNewTransform.Invert()
            End If
            ''transform to the bottom left
            Dim tBotLeft As PointF = New PointF(originX, mDrawCanvas.Height - originY)
            Dim tPt As PointF() = {tBotLeft}
            tNewTransform.TransformPoints(tPt)

            viewTransform(i).Translate(tPt(0).X - 0, tPt(0).Y - 0)
        Next
    End Sub

    'transform points into 1:1 ratio when invertY is called
    Public Sub toMatrixCoordination(ByVal points As PointF(), ByVal viewTransform As Matrix)
        ' Applies the inverse of the view plus a half-draw-area shift to points in place, turning
        ' screen points into data coordinates. A view that cannot be inverted makes Invert throw,
        ' the stack trace is printed and the points stay unchanged.
        Try
            Dim tInvertTransform As Matrix = viewTransform.Clone
            tInvertTransform.Translate(mDrawCanvas.drawRectangle.Width / 2, mDrawCanvas.drawRectangle.Height / 2)

            tInvertTransform.Invert()
            tInvertTransform.TransformPoints(points)

        Catch e As Exception

            Console.WriteLine(e.StackTrace)
        End Try


    End Sub


    Public Sub computeBoundingBox()
        ' Refetches each plot's draw list, so a changed log-scale flag or changed shapes take
        ' effect, then sets the box to the union of all shape paths; a shape whose path throws is
        ' skipped.
        For scaleID = 0 To noOfScalePlots - 1
            'get draw list from target Plot (multiple scattor files)
            drawSet(scaleID) = getDrawList(targetList.Item(scaleID))

            Dim tempPath As New Drawing2D.GraphicsPath()
            If drawSet(scaleID).Count <> 0 Then
                For i As Integer = 0 To drawSet(scaleID).Count() - 1
                    Try
                        tempPath.AddPath(drawSet(scaleID).Item(i).toGraphicPath(), False)
                    Catch e As Exception

                    End Try
                Next
                boundingBox(scaleID) = tempPath.GetBounds()
            Else
                ' An empty list gives a unit box, so fitting has a non-zero size to divide by.
                boundingBox(scaleID) = New RectangleF(0, 0, 1, 1)
            End If
            tempPath.Dispose()

            ' With origin alignment the box is stretched to start at 0,0; a box at X 5 with width
            ' 10 becomes X 0 with width 15.
            If (Me.Alignment = Draw2DPanel.AlignmentPoint.Origin) Then
                boundingBox(scaleID).Width += Math.Abs(boundingBox(scaleID).X)
                boundingBox(scaleID).Height += Math.Abs(boundingBox(scaleID).Y)
                boundingBox(scaleID).X = 0
                boundingBox(scaleID).Y = 0
            End If
            ' Each later plot's box is made taller by a factor of 1.1 per index: plot 0 is
            ' unchanged, plot 1 is times 1.1 and plot 2 is times 1.21, which lowers its fitted Y
            ' scale.
            boundingBox(scaleID).Height *= Math.Pow(1.1, scaleID)

        Next
    End Sub

    'convert matrix to a string
    Public Function matrix_to_string(ByVal matrix As Matrix) As String
        ' Lists the six elements, each followed by a comma and a space, including after the last
        ' one.
        Dim matrixdata As Single() = matrix.Elements
        Dim message As String = "Matrix : "
        Dim element As Single
        For Each element In matrixdata
            message = message + element.ToString() + ", "
        Next element
        Return message
    End Function

    'function to convert selected points to string
    Public Function points_to_string(ByVal points As PointF()) As String
        Dim message As String = "Selectable Points : "
        ' A null array gives the header alone.
        If points Is Nothing Then
            Return message
        End If
        Dim point As PointF
        For Each point In points
            message = message + "(" + point.X.ToString() + ", " + point.Y.ToString() + ") "
        Next point
        Return message
    End Function
    'distance between to two selected points
    Public Shared Function distance(ByVal p1 As PointF, ByVal p2 As PointF) As Double
        ' Computed in Double; (0,0) to (3,4) gives 5.
        Dim d As Double = Math.Sqrt((CDbl(p1.X - p2.X) ^ 2 + CDbl(p1.Y - p2.Y) ^ 2))
        Return d
    End Function

    'A point on this plot
    Public Function getPosition() As System.Drawing.PointF Implements Drawable2D.getPosition
        ' Returns the default PointF, (0,0).
        Dim out As PointF
        Return out
    End Function

    Public Sub setPosition(ByVal Point2D As System.Drawing.PointF) Implements Drawable2D.setPosition
    End Sub

    Public Function giveSelectables() As Collection Implements Drawable2D.giveSelectables
        ' Answers from the current target, which after setTarget is the last plot.
        Return target.giveSelectables()
    End Function

    Delegate Sub clearSafely()
    Public Sub clear() Implements Drawable2D.clear
        ' Passes the call to the UI thread if needed, clears the current target's data, drops the
        ' list and view matrices and sets the count to 0 so per-plot loops are skipped; the other
        ' per-plot arrays keep their contents until the next setTarget.
        If Me.InvokeRequired Then
            Dim d As New clearSafely(AddressOf clear)
            Me.Invoke(d)
        Else
            If target IsNot Nothing Then
                target.clear()
            End If
            targetList = Nothing
            viewTransform = Nothing
            noOfScalePlots = 0
            mDrawCanvas.BuiltInCoordinate.hasSecY = False

            mDrawCanvas.clear()
            mDrawCanvas.Refresh()
        End If
    End Sub

    Public Sub updateSize()
        ' Runs only when the panel is resizable and both canvas and container exist. The canvas
        ' gets the container size minus the toolbar height and 15 pixels, so 600 high with a
        ' 30-pixel toolbar gives 555. It is then re-initialized and every plot is refit through
        ' panAll.
        If m_isResizable AndAlso mDrawCanvas IsNot Nothing AndAlso mPanelContainer IsNot Nothing Then
            Me.Size = mPanelContainer.Size
            If m_ToolBarButtonOptions <> GraphicToolBar.NO_BUTTONS Then
                mDrawCanvas.setSize(mPanelContainer.Width, mPanelContainer.Height - mToolBarPanel.Height - 15)
            Else
                mDrawCanvas.setSize(mPanelContainer.Width, mPanelContainer.Height - 15)
            End If
            mDrawCanvas.init()
            panAllButton_actionPerformed()
        End If
    End Sub
    Public Property PanelContainer() As Control
        Get
            Return mPanelContainer
        End Get
        Set(ByVal value As Control)
            ' Unhooks the old container first so its resizes no longer drive this panel, then
            ' hooks the new one.
            If mPanelContainer IsNot Nothing Then
                RemoveHandler mPanelContainer.SizeChanged, AddressOf panelContainer_SizeChanged
            End If
            mPanelContainer = value
            AddHandler mPanelContainer.SizeChanged, AddressOf panelContainer_SizeChanged
        End Set
    End Property

    Private Sub panelContainer_SizeChanged(ByVal sender As Object, ByVal e As EventArgs)
        updateSize()
    End Sub

    Public Property Canvas() As Draw2DCanvas
        Get
            Return mDrawCanvas
        End Get
        Set(ByVal value As Draw2DCanvas)
            mDrawCanvas = value
        End Set
    End Property

    ''' <summary>
    ''' Shadows hides any base member with the same name; a changed flag only affects draw lists
    ''' fetched later, for example by computeBoundingBox.
    ''' </summary>
    Shadows Property IsCanvasLogScale() As Boolean
        Get
            Return m_isCanvasLogScale
        End Get
        Set(ByVal logflag As Boolean)
            m_isCanvasLogScale = logflag
        End Set
    End Property

    Shadows Property IsCanvasCoordination() As Boolean
        Get
            Return m_isCanvasCoordination
        End Get
        Set(ByVal logflag As Boolean)
            m_isCanvasCoordination = logflag
        End Set
    End Property

    Public ReadOnly Property ToolBar() As GraphicToolBar
        Get
            Return mToolBarPanel
        End Get
    End Property


    ''' <summary>
    ''' Read by computeBoundingBox and adjustGraphAndCoordinates, so a new value shows once a refit
    ''' such as panAll runs.
    ''' </summary>
    Public Property Alignment() As AlignmentPoint
        Get
            Return m_AlignmentPoint
        End Get
        Set(ByVal AlignPoint As AlignmentPoint)
            m_AlignmentPoint = AlignPoint
        End Set
    End Property

    ''' <summary>
    ''' Only stored and returned here.
    ''' </summary>
    Public Property FlowPatterns() As ArrayList
        Get
            Return mFlowPatternList
        End Get
        Set(ByVal arrows As ArrayList)
            mFlowPatternList = arrows
        End Set
    End Property


End Class


End Namespace
