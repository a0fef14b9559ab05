' Solvable wrapper that lets the Solver find one of VSG, VSL or the Y selection for the I2
' momentum balance, with the other two fixed. The order of the two names in inputName says which
' value p(0) and p(1) hold, and x is the unknown.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.util.common

Public Class I2EuqationSolver : Implements edu.obrelia.zalbemex.modeling.basemodel.Solvable
  Protected mI2FlowBoundary As FlowBoundary
  Private gwf As GasLiquidFlow

  Public Sub New()

  End Sub

  Sub New(ByVal g As GasLiquidFlow)
    Me.New()
    Me.gwf = g
  End Sub


  Public Function getFunctionValue(ByVal x As Double, ByVal p() As Double, ByVal inputName As String) As Double Implements modeling.basemodel.Solvable.getFunctionValue
    Dim VSL As Double
    Dim VSG As Double
    Dim Yselection As Double
    ' A pair not among the six listed leaves all three values at 0 before the model is called.
    If inputName = "VSG&VSL" Then
      VSG = p(0)
      VSL = p(1)
      Yselection = x
    ElseIf inputName = "VSL&VSG" Then
      VSL = p(0)
      VSG = p(1)
      Yselection = x
    ElseIf inputName = "VSG&Y" Then
      VSG = p(0)
      Yselection = p(1)
      VSL = x
    ElseIf inputName = "Y&VSG" Then
      Yselection = p(0)
      VSG = p(1)
      VSL = x
    ElseIf inputName = "VSL&Y" Then
      VSL = p(0)
      Yselection = p(1)
      VSG = x
    ElseIf inputName = "Y&VSL" Then
      Yselection = p(0)
      VSL = p(1)
      VSG = x
    End If
    ' FlagY 1 is I2 boundary situation
    Return gwf.MomBalEqAnnularMist(VSG, VSL, Yselection, True, "I2")
  End Function

End Class
