' Orders PointF values by Euclidean distance from the point passed to the constructor, so an
' ascending sort puts the nearest point first; equal distances compare as 0.
Imports System.Drawing
Namespace plot
Public Class Point2DComparator
	Implements IComparer

	Private compatingPoint As System.Drawing.PointF

	Public Sub New(ByVal p As System.Drawing.PointF)
		compatingPoint = p
	End Sub

	Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
			Implements System.Collections.IComparer.Compare

		Dim p1, p2 As PointF

		p1 = CType(x, System.Drawing.PointF)
		p2 = CType(y, System.Drawing.PointF)

		Dim dx, dy As Double

		dx = Math.Sqrt(Math.Pow(compatingPoint.X - p1.X, 2) + Math.Pow(compatingPoint.Y - p1.Y, 2))
		dy = Math.Sqrt(Math.Pow(compatingPoint.X - p2.X, 2) + Math.Pow(compatingPoint.Y - p2.Y, 2))

		Return dx.CompareTo(dy)

	End Function

End Class
End Namespace
