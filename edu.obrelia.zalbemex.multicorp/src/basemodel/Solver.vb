Namespace basemodel

    ''' <summary>
    ''' Root finder for a Solvable: finds x in [lowbound, upbound] with getFunctionValue(x, p,
    ''' inputName) = 0. lowbound may lie above upbound; the search then runs downward.
    ''' getSingleSolution refines one root by Brent's method to within tolerance (in x).
    ''' findNumberofSolutions scans the range in RootFinderStepIncrement steps and keeps up to
    ''' NofMaxSolutions sign-change brackets in LowIntervals / HighIntervals.
    ''' The parameters p and the input name given to a call are kept, and a later call that omits
    ''' them uses the kept ones (the same array, so later changes to its elements are seen).
    ''' </summary>
    Public Class Solver

        Public Enum SolutionMethods
            Brent
        End Enum

        Public lowbound As Double
        Public upbound As Double
        ''' <summary>Largest number of brackets findNumberofSolutions keeps.</summary>
        Public NofMaxSolutions As Integer = 1
        ''' <summary>Scan step; with "Log Increment" the factor between points. 0 means 1/1000 of the range.</summary>
        Public RootFinderStepIncrement As Double = 0
        ''' <summary>Absolute tolerance on the root.</summary>
        Public tolerance As Double = 0.0000000001

        Private Const MaxIterations As Integer = 200
        Private Const MaxScanSteps As Integer = 1000000

        Private mFunction As Global.edu.obrelia.zalbemex.modeling.basemodel.Solvable
        Private mMethod As SolutionMethods = SolutionMethods.Brent
        Private mParams() As Double
        Private mInputName As String = ""
        Private mConverged As Boolean
        Private mNofSolutions As Integer
        Private mLowIntervals() As Double = {0}
        Private mHighIntervals() As Double = {0}

        Public Sub New(ByVal func As Global.edu.obrelia.zalbemex.modeling.basemodel.Solvable)
            mFunction = func
        End Sub

        ''' <summary>True when the last solve met the tolerance inside a bracket.</summary>
        Public ReadOnly Property isConverge As Boolean
            Get
                Return mConverged
            End Get
        End Property

        ''' <summary>Number of brackets the last findNumberofSolutions found.</summary>
        Public ReadOnly Property NofSolutions As Integer
            Get
                Return mNofSolutions
            End Get
        End Property

        ''' <summary>Bracket starts (scan side). Element 0 holds lowbound when no bracket was found.</summary>
        Public ReadOnly Property LowIntervals As Double()
            Get
                Return mLowIntervals
            End Get
        End Property

        ''' <summary>Bracket ends. Element 0 holds upbound when no bracket was found.</summary>
        Public ReadOnly Property HighIntervals As Double()
            Get
                Return mHighIntervals
            End Get
        End Property

        Public Sub setSolutionMethod(ByVal method As SolutionMethods)
            mMethod = method
        End Sub

        Public Function getSingleSolution(ByVal inputName As String) As Double
            Return getSingleSolution(Nothing, inputName)
        End Function

        ''' <summary>
        ''' One root in [lowbound, upbound]. When the function has the same sign at both bounds,
        ''' isConverge is False and the bound with the smaller |f| is returned.
        ''' </summary>
        Public Function getSingleSolution(Optional ByVal p() As Double = Nothing, Optional ByVal inputName As String = Nothing) As Double
            keepInputs(p, inputName)
            Return brent(lowbound, upbound)
        End Function

        ''' <summary>
        ''' Scans the range for up to NofMaxSolutions brackets and refines each. The roots are
        ''' returned from index 1 on, so UBound of the result is the number of roots.
        ''' </summary>
        Public Function getMultipleSolutions(Optional ByVal p() As Double = Nothing, Optional ByVal inputName As String = Nothing) As Double()
            findNumberofSolutions(p, inputName, "Nothing")
            Dim roots(mNofSolutions) As Double
            Dim allConverged As Boolean = mNofSolutions > 0
            For i As Integer = 0 To mNofSolutions - 1
                roots(i + 1) = brent(mLowIntervals(i), mHighIntervals(i))
                allConverged = allConverged And mConverged
            Next
            mConverged = allConverged
            Return roots
        End Function

        ''' <summary>
        ''' Steps from lowbound to upbound and records each sign change, up to NofMaxSolutions.
        ''' stepType "Log Increment" multiplies (toward upbound) by |RootFinderStepIncrement|
        ''' instead of adding it; it needs both bounds positive.
        ''' </summary>
        Public Sub findNumberofSolutions(ByVal p() As Double, ByVal inputName As String, ByVal stepType As String)
            keepInputs(p, inputName)
            Dim maxSol As Integer = Math.Max(NofMaxSolutions, 1)
            Dim lows(maxSol - 1) As Double
            Dim highs(maxSol - 1) As Double
            Dim found As Integer = 0
            Dim direction As Double = Math.Sign(upbound - lowbound)
            Dim useLog As Boolean = stepType = "Log Increment" AndAlso lowbound > 0 AndAlso upbound > 0
            Dim stepSize As Double = Math.Abs(RootFinderStepIncrement)
            Dim factor As Double = stepSize
            If useLog Then
                If factor > 0 AndAlso factor < 1 Then factor = 1 / factor
                If factor <= 1 Then factor = 10
                If direction < 0 Then factor = 1 / factor
            ElseIf stepSize = 0 Then
                stepSize = Math.Abs(upbound - lowbound) / 1000
            End If

            Dim x0 As Double = lowbound
            Dim f0 As Double = evaluate(x0)
            Dim steps As Integer = 0
            Do While direction <> 0 AndAlso found < maxSol AndAlso steps < MaxScanSteps
                Dim x1 As Double
                If useLog Then x1 = x0 * factor Else x1 = x0 + direction * stepSize
                If (x1 - upbound) * direction > 0 Then x1 = upbound
                Dim f1 As Double = evaluate(x1)
                If f0 * f1 < 0 OrElse (f1 = 0 AndAlso f0 <> 0) Then
                    lows(found) = x0
                    highs(found) = x1
                    found += 1
                End If
                If x1 = upbound Then Exit Do
                x0 = x1
                f0 = f1
                steps += 1
            Loop

            If found = 0 Then
                lows(0) = lowbound
                highs(0) = upbound
            End If
            mNofSolutions = found
            mLowIntervals = lows
            mHighIntervals = highs
        End Sub

        Private Sub keepInputs(ByVal p() As Double, ByVal inputName As String)
            If p IsNot Nothing Then mParams = p
            If inputName IsNot Nothing Then mInputName = inputName
        End Sub

        Private Function evaluate(ByVal x As Double) As Double
            Return mFunction.getFunctionValue(x, mParams, mInputName)
        End Function

        ''' <summary>Brent's method (Brent 1973), the only SolutionMethods member: inverse quadratic interpolation and secant steps, bisection as fallback.</summary>
        Private Function brent(ByVal a As Double, ByVal b As Double) As Double
            mConverged = False
            Dim fa As Double = evaluate(a)
            Dim fb As Double = evaluate(b)
            If fa = 0 Then
                mConverged = True
                Return a
            End If
            If fb = 0 Then
                mConverged = True
                Return b
            End If
            If Not (fa * fb < 0) Then
                If Math.Abs(fa) <= Math.Abs(fb) OrElse Double.IsNaN(fb) Then Return a
                Return b
            End If

            Dim c As Double = b, fc As Double = fb
            Dim d As Double = b - a, e As Double = d
            For iter As Integer = 1 To MaxIterations
                If (fb > 0 AndAlso fc > 0) OrElse (fb < 0 AndAlso fc < 0) Then
                    c = a : fc = fa
                    d = b - a : e = d
                End If
                If Math.Abs(fc) < Math.Abs(fb) Then
                    a = b : b = c : c = a
                    fa = fb : fb = fc : fc = fa
                End If
                Dim tol1 As Double = 2 * 2.2204460492503131E-16 * Math.Abs(b) + 0.5 * tolerance
                Dim xm As Double = 0.5 * (c - b)
                If Math.Abs(xm) <= tol1 OrElse fb = 0 Then
                    mConverged = True
                    Return b
                End If
                If Math.Abs(e) >= tol1 AndAlso Math.Abs(fa) > Math.Abs(fb) Then
                    Dim s As Double = fb / fa
                    Dim pp, q As Double
                    If a = c Then
                        pp = 2 * xm * s
                        q = 1 - s
                    Else
                        q = fa / fc
                        Dim r As Double = fb / fc
                        pp = s * (2 * xm * q * (q - r) - (b - a) * (r - 1))
                        q = (q - 1) * (r - 1) * (s - 1)
                    End If
                    If pp > 0 Then q = -q
                    pp = Math.Abs(pp)
                    If 2 * pp < Math.Min(3 * xm * q - Math.Abs(tol1 * q), Math.Abs(e * q)) Then
                        e = d
                        d = pp / q
                    Else
                        d = xm
                        e = d
                    End If
                Else
                    d = xm
                    e = d
                End If
                a = b
                fa = fb
                If Math.Abs(d) > tol1 Then
                    b += d
                Else
                    b += If(xm >= 0, tol1, -tol1)
                End If
                fb = evaluate(b)
            Next
            Return b
        End Function

    End Class
End Namespace
