' Finds a root of a one-variable function by bisection. The caller passes a bracket [xa, xb] whose
' function values differ in sign. The interval is halved, keeping the sign change, until the
' midpoint's value is within tolerance. Any exception, including one from the function, is traced
' and turned into a NaN result.
Imports System.Math

<Serializable()> Public Class rootFinder
    Public Delegate Function funcDelegate(ByVal x As Double) As Double
    Public testDelegate As funcDelegate
    Sub New()
    End Sub

    Public Function bisection(ByVal xa As Double, ByVal xb As Double, ByVal func As funcDelegate, ByVal tolerance As Double) As Double

        Dim xtmp As Double
        Dim ftmp As Double
        Try
            Dim fa As Double = func.Invoke(xa)
            Dim fb As Double = func.Invoke(xb)
            ' An exact zero at either end is returned before the bracket check.
            If fa = 0 Then Return xa
            If fb = 0 Then Return xb
            If Sign(fa) = Sign(fb) Then
                Throw New Exception("Root not in bracket")
            End If

            Do
                ' An interval whose midpoint cannot differ from its endpoints cannot be halved
                ' further, so this ends the search instead of looping.
                If (xa = xb Or (xa + xb) / 2 = xa Or (xa + xb) / 2 = xb) Then
                    Throw New Exception("Failed to calculate root.")
                End If
                xtmp = (xa + xb) / 2
                ftmp = func.Invoke(xtmp)
                ' Keep the half that still changes sign: for x²-4 on [0,3], fa=-4 and fb=5, and
                ' the midpoint 1.5 gives -1.75, so xa moves to 1.5.
                If (fa * ftmp > 0 And fb * ftmp < 0) Then
                    xa = xtmp
                    fa = ftmp
                ElseIf (fa * ftmp < 0 And fb * ftmp > 0) Then
                    xb = xtmp
                    fb = ftmp
                End If

            Loop While Abs(ftmp) > tolerance
        Catch ex As Exception
            Trace.WriteLine(ex.Message)
            Return Double.NaN
        End Try
        Trace.WriteLine("Interfacial temperature calculation finished", TraceEventType.Information.ToString)
        Return xtmp
    End Function

End Class
