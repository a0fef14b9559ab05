' Finds where the DB1 residual vanishes on the DB2 line, which is the point where DB1DB2Boundary
' switches from one piece to the other.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.util.plot
Public Class IntersectionDB1DB2
    Implements Solvable
    Protected mDB1DB2Boundary As DB1DB2Boundary

    Public Sub New()

    End Sub
    Public Sub New(ByVal db1db2 As DB1DB2Boundary)
        Me.New()
        mDB1DB2Boundary = db1db2

    End Sub

    ''' <summary>
    ''' In "VSG" mode x is VSL and VSG is read back from the DB2 line; otherwise x is VSG and VSL
    ''' comes from the line, so every trial point lies on DB2.
    ''' </summary>
    Public Function getFunctionValue(x As Double, p() As Double, inputName As String) As Double Implements Solvable.getFunctionValue
        Dim VSG, VSL As Double
        If inputName = "VSG" Then
            ' calculate VSL droit en arrière
            VSL = x
            VSG = mDB1DB2Boundary.getDB2Value(VSL, "VSL")
        Else
            VSG = x
            VSL = mDB1DB2Boundary.getDB2Value(VSG, "VSG")
        End If

        Return mDB1DB2Boundary.DB1Transition(VSG, VSL)
    End Function
    Public Function getIntersectionPoint() As Point2D
        Dim inputValue As Double
        Dim values(0) As Double
        values(0) = 0
        ' OK, Here this intersection is formed when DB2 starts being for lower Vsl
        Dim mobjBSolver As New Solver(Me)
        mobjBSolver.lowbound = FlowBoundary.mVSLLowBoundCalculation
        mobjBSolver.upbound = FlowBoundary.mVSLUpBoundCalculation
        ' Searches VSL within the calculation bounds; values(0) is passed in, but getFunctionValue
        ' does not read it.
        inputValue = mobjBSolver.getSingleSolution(values, "VSG")
        If mobjBSolver.isConverge Then
            ' Returns (VSG, VSL) with VSG taken from DB2, or Nothing when the solver does not
            ' converge, which leaves DB1DB2Boundary with no intersection.
            Return New Point2D(mDB1DB2Boundary.getDB2Value(inputValue, "VSL"), inputValue)
        Else
            Return Nothing
        End If
    End Function
End Class
