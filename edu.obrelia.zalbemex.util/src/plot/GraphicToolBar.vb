' Builds a flow-laid-out row of 32×32 image buttons for a Draw2DPanel, and picks which ones to
' show from a bit mask of the shared flag constants. The constructor stores the panel and the
' mask, then calls buildToolBar. That method creates the buttons, binds their Click events to
' handlers on that panel, and adds only those whose flag isButtonActive reports as set. The mask
' is read during that one build, so later changes through buttonOptions or addButtonOptions change
' what isButtonActive answers but do not add or remove any buttons.
Imports System.Windows.Forms
Namespace plot
Public Class GraphicToolBar
    Inherits FlowLayoutPanel

    Private mButtonOptions As Integer
    Private mDraw2DPanel As Draw2DPanel

    ''' <summary>
    ''' Each flag is a distinct power of two, so options combine with Or; for example ZOOM_IN Or
    ''' ZOOM_ALL is 1 Or 4 = 5.
    ''' </summary>
    Public Shared ZOOM_IN As Integer = 1
    Public Shared ZOOM_OUT As Integer = 2

    Public Shared ZOOM_ALL As Integer = 4
    Public Shared PAN_UP As Integer = 8
    Public Shared PAN_DOWN As Integer = 16
    Public Shared PAN_LEFT As Integer = 32
    Public Shared PAN_RIGHT As Integer = 64
    Public Shared ROTATE_CW As Integer = 128
    Public Shared ROTATE_CCW As Integer = 256

    Public Shared FIT_X_AXIS As Integer = 512
    Public Shared FIT_Y_AXIS As Integer = 1024
    Public Shared REFRESH_CURVE As Integer = 2048
    ''' <summary>
    ''' Combines nine of the flags; ROTATE_CW, ROTATE_CCW and REFRESH_CURVE are not part of it and
    ''' must be Or'd in separately to appear.
    ''' </summary>
    Public Shared ALL_BUTTONS As Integer = ZOOM_IN Or ZOOM_OUT Or ZOOM_ALL Or PAN_UP Or PAN_DOWN Or PAN_LEFT Or PAN_RIGHT Or FIT_X_AXIS Or FIT_Y_AXIS

    Public Shared NO_BUTTONS As Integer = 0

    Public Shared BUTTON_WIDTH As Integer = 32
    Public Shared BUTTON_HEIGHT As Integer = 32

    ''' <summary>
    ''' buildToolBar runs here and binds each Click handler to methods of the draw2dPanel instance,
    ''' so the panel is needed before construction.
    ''' </summary>
    Public Sub New(ByVal draw2dPanel As Draw2DPanel, ByVal btnOptions As Integer)

        mDraw2DPanel = draw2dPanel
        mButtonOptions = btnOptions
        buildToolBar()

    End Sub

    Public Property buttonOptions() As Integer
        Get
            Return mButtonOptions
        End Get
        Set(ByVal value As Integer)
            mButtonOptions = value
        End Set
    End Property

    ''' <summary>
    ''' Merges flags into the existing mask with bitwise Or, so flags already set stay set; buttons
    ''' already built are unaffected.
    ''' </summary>
    Public Sub addButtonOptions(ByVal options As Integer)
        buttonOptions = buttonOptions Or options
    End Sub

    Private Sub buildToolBar()

        ' AutoSize lets the panel grow to fit the added buttons, while MinimumSize keeps it at
        ' least 200×40 even when few or no buttons are shown.
        MinimumSize = New Drawing.Size(200, 40)

        AutoSize = True

        Dim ww As Integer = Width
        Width = ww

        ' Every button is created whatever the mask says; only those added to Controls below
        ' become part of the toolbar.
        Dim btnZoomIn As New WrappedButton("", BUTTON_WIDTH, BUTTON_HEIGHT, "ToolTip is not set.")
        btnZoomIn.Image = My.Resources.ZoomIn
        btnZoomIn.setTooltip("Zoom In")

        AddHandler btnZoomIn.Click, AddressOf mDraw2DPanel.zoomInButton_actionPerformed

        Dim btnZoomOut As New WrappedButton("", BUTTON_WIDTH, BUTTON_HEIGHT, "ToolTip is not set.")
        btnZoomOut.Image = My.Resources.ZoomOut
        btnZoomOut.setTooltip("Zoom Out")
        AddHandler btnZoomOut.Click, AddressOf mDraw2DPanel.zoomOutButton_actionPerformed

        Dim btnPanRight As New WrappedButton("", BUTTON_WIDTH, BUTTON_HEIGHT, "ToolTip is not set.")
        btnPanRight.Image = My.Resources.Arrow2Right
        btnPanRight.setTooltip("Pan Right")
        AddHandler btnPanRight.Click, AddressOf mDraw2DPanel.panRightButton_actionPerformed

        Dim btnPanLeft As New WrappedButton("", BUTTON_WIDTH, BUTTON_HEIGHT, "ToolTip is not set.")
        btnPanLeft.Image = My.Resources.Arrow2Left
        btnPanLeft.setTooltip("Pan Left")
        AddHandler btnPanLeft.Click, AddressOf mDraw2DPanel.panLeftButton_actionPerformed

        Dim btnPanDown As New WrappedButton("", BUTTON_WIDTH, BUTTON_HEIGHT, "ToolTip is not set.")
        btnPanDown.Image = My.Resources.Arrow2Down
        btnPanDown.setTooltip("Pan Down")
        AddHandler btnPanDown.Click, AddressOf mDraw2DPanel.panDownButton_actionPerformed

        Dim btnPanUp As New WrappedButton("", BUTTON_WIDTH, BUTTON_HEIGHT, "ToolTip is not set.")
        btnPanUp.Image = My.Resources.Arrow2Up
        btnPanUp.setTooltip("Pan Up")
        AddHandler btnPanUp.Click, AddressOf mDraw2DPanel.panUpButton_actionPerformed

        Dim btnRotateClockwise As New WrappedButton("", BUTTON_WIDTH, BUTTON_HEIGHT, "ToolTip is not set.")
        btnRotateClockwise.Image = My.Resources.ArrowCW
        btnRotateClockwise.setTooltip("Rotate Clockwise")
        AddHandler btnRotateClockwise.Click, AddressOf mDraw2DPanel.rotateCWButton_actionPerformed

        Dim btnRotateCounterClockwise As New WrappedButton("", BUTTON_WIDTH, BUTTON_HEIGHT, "ToolTip is not set.")
        btnRotateCounterClockwise.Image = My.Resources.ArrowCCW
        btnRotateCounterClockwise.setTooltip("Rotate Counter-Clockwise")
        AddHandler btnRotateCounterClockwise.Click, AddressOf mDraw2DPanel.rotateCCWButton_actionPerformed

        Dim btnZoomAll As New WrappedButton("", BUTTON_WIDTH, BUTTON_HEIGHT, "Fit view.")
        btnZoomAll.Image = My.Resources.FullScreen
        btnZoomAll.setTooltip("Zoom All")
        AddHandler btnZoomAll.Click, AddressOf mDraw2DPanel.panAllButton_actionPerformed

        Dim btnScaleXAxis As New WrappedButton("", BUTTON_WIDTH, BUTTON_HEIGHT, "Fit axis X.")
        btnScaleXAxis.Image = My.Resources.FitHorizontal
        btnScaleXAxis.setTooltip("Horizontal Fit")
        AddHandler btnScaleXAxis.Click, AddressOf mDraw2DPanel.scaleXAxis

        Dim btnScaleYAxis As New WrappedButton("", BUTTON_WIDTH, BUTTON_HEIGHT, "Fit axis Y.")
        btnScaleYAxis.Image = My.Resources.FitVertical
        btnScaleYAxis.setTooltip("Vertical Fit")
        AddHandler btnScaleYAxis.Click, AddressOf mDraw2DPanel.scaleYAxis

        Dim btnRefreshCurve As New WrappedButton("", BUTTON_WIDTH, BUTTON_HEIGHT, "")
        btnRefreshCurve.Image = My.Resources.Refresh
        btnRefreshCurve.setTooltip("Refresh")

        ' The add order here, not the flag values, sets the left-to-right layout and the indices
        ' getButton sees: Zoom All first, then zoom, pan, rotate, axis fit and refresh.
        If isButtonActive(ZOOM_ALL) Then
            Controls.Add(btnZoomAll)
        End If

        If isButtonActive(ZOOM_IN) Then
            Controls.Add(btnZoomIn)
        End If

        If isButtonActive(ZOOM_OUT) Then
            Controls.Add(btnZoomOut)
        End If

        If isButtonActive(PAN_LEFT) Then
            Controls.Add(btnPanLeft)
        End If

        If isButtonActive(PAN_RIGHT) Then
            Controls.Add(btnPanRight)
        End If

        If isButtonActive(PAN_UP) Then
            Controls.Add(btnPanUp)
        End If

        If isButtonActive(PAN_DOWN) Then
            Controls.Add(btnPanDown)
        End If

        If isButtonActive(ROTATE_CCW) Then
            Controls.Add(btnRotateCounterClockwise)
        End If

        If isButtonActive(ROTATE_CW) Then
            Controls.Add(btnRotateClockwise)
        End If

        If isButtonActive(FIT_X_AXIS) Then
            Controls.Add(btnScaleXAxis)
        End If

        If isButtonActive(FIT_Y_AXIS) Then
            Controls.Add(btnScaleYAxis)
        End If

        If isButtonActive(REFRESH_CURVE) Then
            Controls.Add(btnRefreshCurve)
        End If

    End Sub

    ''' <summary>
    ''' True only when every bit of buttonOption is set in the mask, so a combined argument asks for
    ''' all of its buttons and 0 always yields True; with mask 5, isButtonActive(4) gives 5 And 4 =
    ''' 4, True, and isButtonActive(2) gives 0, False.
    ''' </summary>
    Public Function isButtonActive(ByVal buttonOption As Integer)
        Return (mButtonOptions And buttonOption) = buttonOption
    End Function

    ''' <summary>
    ''' Indices count only the buttons actually shown, in buildToolBar's add order, so with mask
    ''' ZOOM_IN Or ZOOM_ALL index 0 is Zoom All and index 1 is Zoom In; an index at or past
    ''' Controls.Count yields Nothing.
    ''' </summary>
    Public Function getButton(ByVal indx As Integer) As System.Windows.Forms.Button

        If indx >= Controls.Count Then
            Return Nothing
        End If

        Return Controls.Item(indx)
    End Function
End Class
End Namespace
