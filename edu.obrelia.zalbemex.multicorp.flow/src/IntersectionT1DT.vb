' Finds where the T1 and DT boundary curves cross by solving over T1's parameter x.
Imports System.Math
Public Class IntersectionT1DT
  Implements modeling.basemodel.Solvable

  Private mT1 As T1Boundary
  Private mDT As DTBoundary
  Public Sub New()
    MyBase.New()
  End Sub

  Public Sub New(ByVal T1 As T1Boundary, DT As DTBoundary)
    MyBase.New()

    mT1 = T1
    mDT = DT

  End Sub

  ''' <summary>
  ''' The residual is the DT vsg at T1's vsl minus T1's own vsg, so it is zero where the curves
  ''' meet.
  ''' </summary>
  Public Function getFunctionValue(ByVal x As Double, ByVal p() As Double, ByVal inputName As String) As Double Implements modeling.basemodel.Solvable.getFunctionValue

    Dim vsl As Double = mT1.getValue(x, "X")
    Dim nvsg2 As Double = mDT.getVsg(vsl)

    Dim nvsg1 As Double = mT1.getVsg(x)

    getFunctionValue = nvsg2 - nvsg1

  End Function

  Public Function getIntersectionPoint() As util.plot.Point2D

    Dim solver As New basemodel.Solver(Me)
    ' The search is kept inside (−1, 1), stopping just short of both ends.
    solver.lowbound = -0.99995
    solver.upbound = 0.99995

    Dim intx As Double = solver.getSingleSolution

    ' When the solver fails the result is Nothing; otherwise the point is T1's vsg and vsl at the
    ' root.
    If solver.isConverge Then
      Return New util.plot.Point2D(mT1.getVsg(intx), mT1.getValue(intx, "X"))
    Else
      Return Nothing
    End If

  End Function

End Class
