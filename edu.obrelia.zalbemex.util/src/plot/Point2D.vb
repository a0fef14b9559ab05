' A mutable 2D point with double coordinates that also acts as a ViewObject, drawn as a single
' ShapeElement. It provides Euclidean distance, conversion to a single-precision PointF, and
' base-10 log conversions rounded to two decimals.
Imports System.Drawing
Namespace plot
Public Class Point2D
    Inherits ViewObject

    Private x As Double
    Private y As Double

    Public Sub New()
        x = 0
        y = 0
    End Sub

    Public Sub New(ByVal p As Point2D)

        x = p.getX()
        y = p.getY()
    End Sub

    Public Sub New(ByVal x As Double, ByVal y As Double)
        Me.x = x
        Me.y = y
        mDrawList = New List(Of ShapeElement)()
    End Sub

    Public Function getX() As Double
        Return x

    End Function
    Public Sub setX(ByVal x As Double)
        Me.x = x
    End Sub

    Public Function getY() As Double
        Return y

    End Function
    Public Sub setY(ByVal y As Double)
        Me.y = y
    End Sub


    ''' <summary>
    ''' Euclidean distance; for example, (0,0) to (3,4) gives 5.
    ''' </summary>
    Public Function distanceTo(ByVal p1 As Point2D) As Double
        Return Math.Sqrt(Math.Pow(p1.x - Me.x, 2) + Math.Pow(p1.y - Me.y, 2))
    End Function

    Public Function toPointF() As System.Drawing.PointF
        Return New System.Drawing.PointF(CSng(x), CSng(y))
    End Function

    ''' <summary>
    ''' Builds a fresh one-element list on each call, wrapping this point.
    ''' </summary>
    Public Overrides Function getDrawList() As System.Collections.Generic.List(Of ShapeElement)
        Return New List(Of ShapeElement)(New ShapeElement() {New ShapeElement(Me)})
    End Function

    ''' <summary>
    ''' FormatNumber rounds each log to two decimals as a string, which is converted back to Double,
    ''' so (100, 5) becomes (2, 0.7).
    ''' </summary>
    Public Function toPoint2DinLogScale() As Point2D
        Return New Point2D(FormatNumber(Math.Log10(x), 2), FormatNumber(Math.Log10(y), 2))
    End Function

    Public Function toPointFinLogScale() As System.Drawing.PointF
        Return New PointF(FormatNumber(Math.Log10(x), 2), FormatNumber(Math.Log10(y), 2))
    End Function

    Public Shared Function distance(ByVal p1 As PointF, ByVal p2 As PointF) As Double
        Return Math.Sqrt(Math.Pow(p1.X - p2.X, 2) + Math.Pow(p1.Y - p2.Y, 2))
    End Function

    Public Overrides Function toString() As String
        Return "[ " + x.ToString() + ", " + y.ToString() + " ]"
    End Function
End Class
End Namespace
