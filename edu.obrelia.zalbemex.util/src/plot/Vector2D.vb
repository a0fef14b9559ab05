' Wraps a System.Windows.Vector so a 2D vector can be a ViewObject, built from two coordinates or
' from a Point2D's getX and getY. length, angle and dot all read the wrapped struct, and dot
' rebuilds the product from both lengths and the angle between them.
Namespace plot
Public Class Vector2D
    Inherits ViewObject
    Private mVector As System.Windows.Vector

    Public Sub New(x As Double, y As Double)
        mVector = New System.Windows.Vector(x, y)
    End Sub

    Public Sub New(p As Point2D)
        mVector = New System.Windows.Vector(p.getX(), p.getY())
    End Sub

    Public ReadOnly Property vector()
        Get
            Return mVector
        End Get
    End Property

    Public ReadOnly Property length()
        Get
            Return mVector.Length
        End Get
    End Property

    Public ReadOnly Property lengthSquared()
        Get
            Return mVector.LengthSquared
        End Get
    End Property

    Public Function angle(v1 As Vector2D)
        Return Me.vector.AngleBetween(mVector, v1.vector)
    End Function

    Public Function dot(v1 As Vector2D) As Double
        Dim mLength As Double = mVector.Length
        Dim vLength As Double = v1.length
        Dim theta As Double = angle(v1)

        ' AngleBetween gives signed degrees, so theta is turned into radians here; for (1,0) and
        ' (0,1) theta is 90 and the product is cos(pi/2), about 0.
        Return mLength * vLength * Math.Cos(theta * Math.PI / 180)
    End Function

    Public Overrides Function getDrawList() As System.Collections.Generic.List(Of ShapeElement)
        Return MyBase.getDrawList()
    End Function

    Public Sub normalize()
        mVector.Normalize()
    End Sub

    Public Function scale() As Vector2D
        Return Nothing
    End Function

    Public Function convertToPoint2D() As Point2D
        Return Nothing
    End Function

End Class
End Namespace
