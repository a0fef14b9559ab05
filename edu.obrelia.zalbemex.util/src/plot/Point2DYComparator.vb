' Orders Point2D objects by ascending Y coordinate for IComparer-based sorts.
Namespace plot
Public Class Point2DYComparator
    Implements IComparer

	Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
			Implements System.Collections.IComparer.Compare

		Dim p1, p2 As Point2D

		p1 = CType(x, Point2D)
		p2 = CType(y, Point2D)

		Return (p1.getY()).CompareTo(p2.getY())

	End Function

End Class
End Namespace
