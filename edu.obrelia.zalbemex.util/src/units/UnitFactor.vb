' Holds a chain of steps as parallel operators and factors arrays; getNewvalueFrom applies them
' first to last, and getNewvalueTo undoes them last to first. The default constructor makes the
' identity chain "*" 1. Interval values skip the "+" and "-" steps, so a difference picks up no
' offset.
Namespace units
Public Class UnitFactor
    Dim operators As String()
    Dim factors As Double()
    Public Sub New()
        ReDim operators(0)
        ReDim factors(0)
        operators(0) = "*"
        factors(0) = 1
    End Sub

    Public Sub New(ByVal factors As Double(), ByVal operators As String())
        Me.operators = operators
        Me.factors = factors
    End Sub

    Public Function getNewvalueFrom(ByVal old As Double, Optional ByVal isIntervalValue As Boolean = False) As Double
        Dim value As Double = old
        Dim i As Integer
        ' The loop runs over factors.Length, so operators must be at least that long; with "*" 1.8
        ' then "+" 32, 100 becomes 212, or 180 as an interval value.
        For i = 0 To factors.Length - 1
            If isIntervalValue And (operators(i).Equals("+") Or operators(i).Equals("-")) Then
                'if it is a interval value, no need to add or sub offset
            Else
                value = getResult(value, operators(i), factors(i))
            End If
        Next
        Return value
    End Function

    Public Function getNewvalueTo(ByVal old As Double, Optional ByVal isIntervalValue As Boolean = False) As Double
        Dim value As Double = old
        Dim i As Integer
        ' Reverse order with inverse steps turns 212 into 180 and then 100; "/" and "-" undo
        ' themselves, since factor / (factor / v) and factor - (factor - v) give v back.
        For i = factors.Length - 1 To 0 Step -1
            If isIntervalValue And (operators(i).Equals("+") Or operators(i).Equals("-")) Then

            Else
                value = getResultReverse(value, operators(i), factors(i))
            End If
        Next

        Return value
    End Function

    Private Function getResult(ByVal value As Double, ByVal operatorName As String, ByVal factor As Double) As Double
        Select Case operatorName
            Case "*"
                Return value * factor
            Case "+"
                Return value + factor
            Case "/"
                Return factor / value
            Case "-"
                Return factor - value
            Case Else
                Return value
        End Select
    End Function
    Private Function getResultReverse(ByVal value As Double, ByVal operatorName As String, ByVal factor As Double) As Double
        Select Case operatorName
            Case "*"
                Return value / factor
            Case "+"
                Return value - factor
            Case "/"
                Return factor / value
            Case "-"
                Return factor - value
            Case Else
                Return value
        End Select
    End Function

    Public Sub setFactor(ByVal i As Integer, ByVal newValue As Double)
        ' An index past the end or a zero value is ignored, so the chain never stores a zero
        ' factor that a reverse "*" step would divide by.
        If i > factors.Length - 1 Or newValue = 0 Then
        Else
            factors(i) = newValue
        End If
    End Sub
End Class
End Namespace
