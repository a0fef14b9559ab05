' Wraps one drawable primitive together with its colors, widths and fill mode. The primitive is a
' rectangle, a single point, a line between two points, or a ready-made GraphicsPath.
' toGraphicPath converts the primitive into a GraphicsPath. The drawShape overloads store the
' Graphics and that path, optionally transform the path with a matrix, and then paint it.
' getNewLogScaleShapeElement maps coordinates to base-10 logarithms. The parameterless drawShape
' relies on the canvas and path fields set by the other overloads, so it only works after one of
' them has run.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Namespace plot
Public Class ShapeElement
    Private mGraphics As Graphics

    Public Enum ShapeType
        Rectangle
        Point
        Line
        GraphicPath
    End Enum

    Public Enum BackGroundType
        Solid
        Transparent
    End Enum

    Private mShapeType As ShapeType
    Private mGraphicsPath As GraphicsPath
    Private mPoint As Point2D
    Private mEndPoint As Point2D
    Private mRectangle As RectangleF

    Private mBorderColor As Color = Color.Blue
    Private mFillColor As Color = Color.Pink
    ''' <summary>
    ''' Marker diameter for point shapes, kept as Single; PointSize converts the value when it is
    ''' set.
    ''' </summary>
    Private mSize As Single = 1

    Private mBorderWidth As Double = 1

    ''' <summary>
    ''' Solid is the default, so paths and point markers are filled unless this is set to
    ''' Transparent.
    ''' </summary>
    Private mBackGround As BackGroundType = BackGroundType.Solid

    Public Sub New(ByVal rec As RectangleF)
        Me.mRectangle = rec
        Me.mShapeType = ShapeType.Rectangle
    End Sub

    Public Sub New(ByVal p As Point2D)
        Me.mPoint = p
        Me.mShapeType = ShapeType.Point
    End Sub

    Public Sub New(ByVal p1 As Point2D, ByVal p2 As Point2D)
        Me.mPoint = p1
        Me.mEndPoint = p2
        ' A missing end point turns the element into a point at p1 instead of a line.
        If (p2 Is Nothing) Then
            mShapeType = ShapeType.Point
        Else
            mShapeType = ShapeType.Line
        End If
    End Sub

    Public Sub New(ByVal gp As GraphicsPath)
        Me.mGraphicsPath = gp
        Me.mShapeType = ShapeType.GraphicPath
    End Sub

    Public Property BorderColor() As System.Drawing.Color
        Get
            Return mBorderColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            mBorderColor = value
        End Set
    End Property

    Public Property FillColor() As System.Drawing.Color
        Get
            Return mFillColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            mFillColor = value
        End Set
    End Property

    Public Property PointSize() As Double
        Get
            Return mSize
        End Get
        Set(ByVal value As Double)
            mSize = CSng(value)
        End Set
    End Property

    Public Property BorderWidth() As Double
        Get
            Return mBorderWidth
        End Get
        Set(ByVal value As Double)
            mBorderWidth = value
        End Set
    End Property


    Public Property Canvas() As Graphics
        Get
            Return mGraphics
        End Get
        Set(ByVal value As Graphics)
            mGraphics = value
        End Set
    End Property

    Public Property BackGround() As BackGroundType
        Get
            Return mBackGround
        End Get
        Set(ByVal value As BackGroundType)
            mBackGround = value
        End Set
    End Property

    Public Function toGraphicPath() As System.Drawing.Drawing2D.GraphicsPath
        Try

            Dim gp As New GraphicsPath()

            Select Case mShapeType
                Case ShapeType.GraphicPath
                    ' The stored path itself is returned, not a copy, so a transform applied by
                    ' a caller changes this element; drawShape transforms a copy. The other shapes
                    ' build a new path on each call.
                    gp.Dispose()
                    Return mGraphicsPath
                Case ShapeType.Line

                    If mEndPoint Is Nothing Then

                        Throw New Exception("null end point")
                    End If
                    gp.AddLine(mPoint.toPointF, mEndPoint.toPointF)
                    Return gp
                Case ShapeType.Point
                    Dim t() As PointF = {mPoint.toPointF}
                    Dim b(0) As Byte
                    b(0) = PathPointType.Start

                    ' A point becomes a zero-length line so that the path holds its location;
                    ' drawShape reads that location back from PathPoints(0) after any transform.
                    gp.AddLine(mPoint.toPointF, mPoint.toPointF)
                    Return gp
                Case ShapeType.Rectangle
                    gp.AddRectangle(mRectangle)
                    Return gp

            End Select

        Catch ex As Exception
            ' Any failure is traced and Nothing is returned; drawShape with a matrix turns that
            ' into an exception.
            Trace.WriteLine("Failed to add new point into curve.", TraceEventType.Error.ToString)
            Return Nothing

        End Try
    End Function

    Public Function getNewLogScaleShapeElement() As ShapeElement
        ' Point shapes are changed in place and Me is returned, so calling twice applies the
        ' logarithm twice. A point with a zero or negative coordinate stays unchanged. For
        ' example, (100, 10) becomes (2, 1).
        If mShapeType = ShapeType.Point Then
            If (mPoint.getX > 0) And (mPoint.getY > 0) Then
                mPoint = New Point2D(Math.Log10(mPoint.getX), Math.Log10(mPoint.getY))
            End If
            Return Me
        End If

        ' Everything else optimize is changing the points in 
        ' the graph path.

        Dim currentPath As GraphicsPath = toGraphicPath.Clone
        Dim outP(0) As PointF
        Dim inT() As Byte = currentPath.PathTypes
        Dim outT(0) As Byte
        Dim i As Integer = 0
        Dim c As Integer = 0
        ' Only points with both coordinates positive are kept, each with its original path type;
        ' the others are dropped. If none are kept, the arrays hold only their single initial
        ' entry, a point at the origin with type 0.
        For Each p As PointF In currentPath.PathPoints
            If (p.X > 0) And (p.Y > 0) Then
                p.X = CSng(Math.Log10(p.X))
                p.Y = CSng(Math.Log10(p.Y))
                ReDim Preserve outP(c)
                outP(c) = p
                ReDim Preserve outT(c)
                outT(c) = inT(i)
                c = c + 1
            End If
            i = i + 1
        Next
        Dim newPath As New GraphicsPath(outP, outT)
        ' Other shapes come back as a new GraphicPath element carrying copies of this element's
        ' style, and this element is left untouched.
        Dim nN As New ShapeElement(newPath)
        With nN
            .mSize = mSize
            .BorderColor = BorderColor
            .FillColor = FillColor
            .BackGround = BackGround

            .BorderWidth = BorderWidth
        End With
        Return nN
    End Function


    Public Sub drawShape(ByVal g As Graphics, ByVal M As Matrix)
        mGraphics = g
        ' For primitive shapes, the previously generated path is released before a new one is
        ' built. For a GraphicPath shape, the stored path is the source and must not be disposed.
        If mShapeType <> ShapeType.GraphicPath AndAlso mGraphicsPath IsNot Nothing Then mGraphicsPath.Dispose()
        mGraphicsPath = toGraphicPath()
        If mGraphicsPath Is Nothing Then
            Throw New Exception("Empty graphics path exception, from ShapeElement.vb")

        End If

        Dim stored As GraphicsPath = Nothing
        If mShapeType = ShapeType.GraphicPath Then
            stored = mGraphicsPath
            mGraphicsPath = CType(stored.Clone(), GraphicsPath)
        End If
        Try
            ' For primitive shapes, the transformed path stays in mGraphicsPath until the next
            ' draw, which rebuilds it from the stored points.
            mGraphicsPath.Transform(M)
            drawShape()
        Finally
            ' The original path is restored even if drawing throws, and the transformed copy is
            ' released.
            If stored IsNot Nothing Then
                mGraphicsPath.Dispose()
                mGraphicsPath = stored
            End If
        End Try

    End Sub

    Public Sub drawShape(ByVal g As Graphics)
        mGraphics = g
        If mShapeType <> ShapeType.GraphicPath AndAlso mGraphicsPath IsNot Nothing Then mGraphicsPath.Dispose()
        ' No matrix is applied, so the path is drawn in its own coordinates.
        mGraphicsPath = toGraphicPath()
        drawShape()
    End Sub

    Public Sub drawShape()
        ' The fill pen exists only to supply a solid brush in the fill color; both pens and the
        ' brush are released at the end.
        Dim p As New Pen(mBorderColor, mBorderWidth)
        Dim f As New Pen(mFillColor)
        Dim brush As Brush = f.Brush
        mGraphics.DrawPath(p, mGraphicsPath)
        If Me.mBackGround = BackGroundType.Solid Then
            mGraphics.FillPath(brush, mGraphicsPath)
        End If

        ' Points also get a circle of diameter mSize centred on the path's first point after any
        ' transform, so the marker size is not scaled by the matrix. For example, a point at (50,
        ' 40) with size 10 gives the square 45, 35, 10, 10.
        If mShapeType = ShapeType.Point Then
            mGraphics.DrawEllipse(p, mGraphicsPath.PathPoints(0).X - mSize / 2, mGraphicsPath.PathPoints(0).Y - mSize / 2, mSize, mSize)
            If Me.mBackGround = BackGroundType.Solid Then
                mGraphics.FillEllipse(brush, mGraphicsPath.PathPoints(0).X - mSize / 2, mGraphicsPath.PathPoints(0).Y - mSize / 2, mSize, mSize)
            End If
        End If
        brush.Dispose()
        f.Dispose()
        p.Dispose()




    End Sub



End Class
End Namespace
