' Finds where the I1 and I2 boundaries meet by solving for the VSL at which I1's VSG also
' satisfies the I2 annular-mist momentum balance.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.util.plot

Public Class IntersectionI1I2 : Implements edu.obrelia.zalbemex.modeling.basemodel.Solvable

  Protected mI2FlowBoundary As I2Boundary
  Protected mI1FlowBoundary As I1Boundary
  Private gwf As GasLiquidFlow

  Public Sub New()

  End Sub

  Sub New(ByVal i1 As I1Boundary, ByVal i2 As I2Boundary, ByVal g As GasLiquidFlow)
    mI2FlowBoundary = i2
    mI1FlowBoundary = i1
    gwf = g
  End Sub

  ''' <summary>
  ''' Each evaluation runs a nested I1 solve for VSG at VSL x and returns the I2 residual at that
  ''' point, so its zero is the shared point.
  ''' </summary>
  Public Function getFunctionValue(ByVal x As Double, ByVal p() As Double, ByVal inputName As String) As Double Implements modeling.basemodel.Solvable.getFunctionValue
    Dim VSL As Double
    Dim VSG As Double
    VSL = x
    VSG = mI1FlowBoundary.getValue(x, "VSL")
    getFunctionValue = gwf.MomBalEqAnnularMist(VSG, VSL, 0, False, "I2")
  End Function

  ''' <summary>
  ''' Solves over the inherited VSL calculation bounds and re-solves VSG from I1 at the found VSL.
  ''' It returns (VSG, VSL) only when the Solver converged, and Nothing otherwise.
  ''' </summary>
  Public Function getIntersectionPoint() As Point2D
    Dim solve As edu.obrelia.zalbemex.multicorp.basemodel.Solver = New edu.obrelia.zalbemex.multicorp.basemodel.Solver(Me)
    solve.lowbound = FlowBoundary.mVSLLowBoundCalculation
    solve.upbound = FlowBoundary.mVSLUpBoundCalculation
    Dim VSG As Double
    Dim VSL As Double
    VSL = solve.getSingleSolution
    VSG = mI1FlowBoundary.getValue(VSL, "VSL")
    If solve.isConverge = True Then
      Return New Point2D(VSG, VSL)
    Else
      Return Nothing
    End If
  End Function
End Class
