Namespace condensation
    ''' <summary>
    ''' Isothermal two-phase (vapour-liquid) flash of the 13 components CO2, N2, H2S, H2O, C1, C2,
    ''' C3, C4, C5, C6, C7, C8, MEG, with the Peng-Robinson (1978) EoS and the component constants
    ''' of GasDensityEoS. Wilson K-values start the successive substitution; each step solves the
    ''' Rachford-Rice equation for the vapour fraction. T in K, P in bar, feed as mole fractions.
    ''' </summary>
    <Serializable()>
    Public Class flashCalculation

        ''' <summary>Y: equilibrium vapour mole fractions, 13 components in the feed order.</summary>
        <Serializable()>
        Public Class results
            Public Y() As Double
        End Class

        Private Const NC As Integer = 13
        Private Const IH2O As Integer = 3
        Private Const IMEG As Integer = 12
        Private Shared ReadOnly Tc() As Double = {304.21, 126.2, 373.53, 647.13, 190.56, 305.32, 369.83, 425.12, 469.7, 507.6, 540.2, 568.7, 720}
        Private Shared ReadOnly Pc() As Double = {73.9, 33.9, 89.629, 219.4, 45.9, 48.5, 42.1, 37.7, 33.6, 30.4, 27.2, 24.7, 82}
        Private Shared ReadOnly W() As Double = {0.224, 0.037, 0.0941677, 0.343, 0.011, 0.098, 0.149, 0.197, 0.251, 0.304, 0.346, 0.396, 0.507}

        ''' <summary>Binary interaction coefficients of GasDensityEoS, made symmetric (C4-C5 0.0174).</summary>
        Private Shared Function kij(ByVal i As Integer, ByVal j As Integer) As Double
            If i > j Then Return kij(j, i)
            Select Case i * 100 + j
                Case 103 : Return 0.48
                Case 104 : Return 0.0311
                Case 105 : Return 0.0515
                Case 106 : Return 0.0852
                Case 107 : Return 0.08
                Case 108 : Return 0.1
                Case 109 : Return 0.1496
                Case 304 : Return 0.651
                Case 305 : Return 0.635
                Case 306 : Return 0.53
                Case 307 : Return 0.69
                Case 308, 309 : Return 0.5
                Case 405 : Return -0.0026
                Case 406 : Return 0.014
                Case 407 : Return 0.0133
                Case 408 : Return 0.023
                Case 409 : Return 0.0422
                Case 506 : Return 0.0011
                Case 507 : Return 0.0096
                Case 508 : Return 0.0078
                Case 509 : Return -0.01
                Case 607 : Return 0.0033
                Case 608 : Return 0.0267
                Case 609 : Return 0.0007
                Case 708 : Return 0.0174
                Case 709 : Return -0.0056
            End Select
            Return 0
        End Function

        ''' <summary>Flash with Peng-Robinson fugacities in both phases.</summary>
        Public Function flash(ByVal T As Double, ByVal P As Double, ByVal y() As Double) As results
            Return doFlash(T, P, y, False)
        End Function

        ''' <summary>
        ''' Flash of a water / MEG / gas feed: water and MEG in the liquid follow Raoult's law with
        ''' their saturation pressures (Peng-Robinson with these constants puts the MEG vapour
        ''' pressure several times too high at pipeline temperatures); the rest is Peng-Robinson.
        ''' </summary>
        Public Function flashMEG(ByVal T As Double, ByVal P As Double, ByVal y() As Double) As results
            Return doFlash(T, P, y, True)
        End Function

        Private Function doFlash(ByVal T As Double, ByVal P As Double, ByVal feed() As Double, ByVal raoultGlycol As Boolean) As results
            Dim z(NC - 1) As Double
            Dim total As Double = 0
            For i As Integer = 0 To NC - 1
                total += feed(i)
            Next
            For i As Integer = 0 To NC - 1
                z(i) = feed(i) / total
            Next

            Dim K(NC - 1) As Double
            For i As Integer = 0 To NC - 1
                ' Wilson (1968) K-value estimate.
                K(i) = Pc(i) / P * Math.Exp(5.373 * (1 + W(i)) * (1 - Tc(i) / T))
            Next

            Dim x(NC - 1) As Double, yv(NC - 1) As Double
            Dim V As Double
            For iter As Integer = 1 To 500
                V = rachfordRice(z, K)
                phaseCompositions(z, K, V, x, yv)
                Dim lnPhiL() As Double = lnPhi(T, P, x, False)
                Dim lnPhiV() As Double = lnPhi(T, P, yv, True)
                Dim change As Double = 0
                For i As Integer = 0 To NC - 1
                    Dim lnK As Double = lnPhiL(i) - lnPhiV(i)
                    If raoultGlycol AndAlso (i = IH2O OrElse i = IMEG) Then
                        lnK = Math.Log(saturationPressure(i, T) / P) - lnPhiV(i)
                    End If
                    If z(i) > 0 Then change += (lnK - Math.Log(K(i))) ^ 2
                    K(i) = Math.Exp(lnK)
                Next
                If change < 1.0E-20 Then Exit For
            Next
            V = rachfordRice(z, K)
            phaseCompositions(z, K, V, x, yv)

            Dim r As New results
            ReDim r.Y(NC - 1)
            If V >= 1 Then
                ' Vapour only: the vapour is the feed.
                Array.Copy(z, r.Y, NC)
            ElseIf V <= 0 Then
                ' Liquid only: the vapour in equilibrium with it (bubble point).
                Dim s As Double = 0
                For i As Integer = 0 To NC - 1
                    s += K(i) * z(i)
                Next
                For i As Integer = 0 To NC - 1
                    r.Y(i) = K(i) * z(i) / s
                Next
            Else
                Array.Copy(yv, r.Y, NC)
            End If
            Return r
        End Function

        ''' <summary>Saturation pressure in bar: water by Wagner-Pruss, MEG by Antoine (mmHg, °C: 8.0908, 2088.9, 203.5).</summary>
        Private Shared Function saturationPressure(ByVal i As Integer, ByVal T As Double) As Double
            If i = IH2O Then Return Global.edu.obrelia.zalbemex.util.chemistry.ChemCalc.H2Opressure(T)
            Return 10 ^ (8.0908 - 2088.9 / (T - 273.15 + 203.5)) * 0.00133322
        End Function

        ''' <summary>
        ''' Vapour fraction from Rachford-Rice, sum z(K-1)/(1+V(K-1)) = 0, by safeguarded Newton
        ''' steps. V may fall outside 0-1 (negative flash); it is 1 or 0 when all K lie on one side
        ''' of 1.
        ''' </summary>
        Private Shared Function rachfordRice(ByVal z() As Double, ByVal K() As Double) As Double
            Dim kMax As Double = 0, kMin As Double = Double.MaxValue
            For i As Integer = 0 To NC - 1
                If z(i) > 0 Then
                    kMax = Math.Max(kMax, K(i))
                    kMin = Math.Min(kMin, K(i))
                End If
            Next
            If kMin >= 1 Then Return 1
            If kMax <= 1 Then Return 0
            Dim lo As Double = 1 / (1 - kMax), hi As Double = 1 / (1 - kMin)
            Dim V As Double = Math.Min(Math.Max(0.5, lo), hi)
            If V <= lo OrElse V >= hi Then V = 0.5 * (lo + hi)
            For iter As Integer = 1 To 200
                Dim f As Double = 0, df As Double = 0
                For i As Integer = 0 To NC - 1
                    If z(i) > 0 Then
                        Dim d As Double = 1 + V * (K(i) - 1)
                        f += z(i) * (K(i) - 1) / d
                        df -= z(i) * (K(i) - 1) ^ 2 / d ^ 2
                    End If
                Next
                If f > 0 Then lo = V Else hi = V
                Dim Vnew As Double = V - f / df
                If Not (Vnew > lo AndAlso Vnew < hi) Then Vnew = 0.5 * (lo + hi)
                If Math.Abs(Vnew - V) < 1.0E-15 Then Return Vnew
                V = Vnew
            Next
            Return V
        End Function

        Private Shared Sub phaseCompositions(ByVal z() As Double, ByVal K() As Double, ByVal V As Double, ByVal x() As Double, ByVal y() As Double)
            Dim sx As Double = 0, sy As Double = 0
            Dim Vc As Double = Math.Min(Math.Max(V, 0), 1)
            For i As Integer = 0 To NC - 1
                x(i) = z(i) / (1 + Vc * (K(i) - 1))
                y(i) = K(i) * x(i)
                sx += x(i)
                sy += y(i)
            Next
            For i As Integer = 0 To NC - 1
                x(i) /= sx
                y(i) /= sy
            Next
        End Sub

        ''' <summary>Peng-Robinson ln(fugacity coefficient) of each component in a phase of composition x.</summary>
        Private Shared Function lnPhi(ByVal T As Double, ByVal P As Double, ByVal x() As Double, ByVal vapour As Boolean) As Double()
            Dim Ai(NC - 1) As Double, Bi(NC - 1) As Double
            For i As Integer = 0 To NC - 1
                Dim m As Double = 0.379642 + 1.48503 * W(i) - 0.164423 * W(i) ^ 2 + 0.016666 * W(i) ^ 3
                Dim alpha As Double = (1 + m * (1 - Math.Sqrt(T / Tc(i)))) ^ 2
                Ai(i) = 0.45724 * alpha * (P / Pc(i)) / (T / Tc(i)) ^ 2
                Bi(i) = 0.0778 * (P / Pc(i)) / (T / Tc(i))
            Next
            Dim A As Double = 0, B As Double = 0
            Dim sumA(NC - 1) As Double
            For i As Integer = 0 To NC - 1
                For j As Integer = 0 To NC - 1
                    sumA(i) += x(j) * Math.Sqrt(Ai(i) * Ai(j)) * (1 - kij(i, j))
                Next
                A += x(i) * sumA(i)
                B += x(i) * Bi(i)
            Next
            Dim roots() As Double = cubicRoots(B - 1, A - 2 * B - 3 * B ^ 2, B ^ 3 + B ^ 2 - A * B)
            Dim Z As Double = roots(roots.Length - 1)
            If Not vapour Then
                For Each root As Double In roots
                    If root > B Then
                        Z = root
                        Exit For
                    End If
                Next
            End If
            Dim s2 As Double = Math.Sqrt(2)
            Dim logTerm As Double = Math.Log((Z + (1 + s2) * B) / (Z + (1 - s2) * B))
            Dim result(NC - 1) As Double
            For i As Integer = 0 To NC - 1
                result(i) = Bi(i) / B * (Z - 1) - Math.Log(Z - B) - A / (2 * s2 * B) * (2 * sumA(i) / A - Bi(i) / B) * logTerm
            Next
            Return result
        End Function

        ''' <summary>
        ''' Largest real root of Z^3 + a2 Z^2 + a1 Z + a0 = 0 (the vapour root of a cubic equation of
        ''' state).
        ''' </summary>
        Public Shared Function cubicV(ByVal a2 As Double, ByVal a1 As Double, ByVal a0 As Double) As Double
            Dim roots() As Double = cubicRoots(a2, a1, a0)
            Return roots(roots.Length - 1)
        End Function

        ''' <summary>Real roots in ascending order, by Cardano / the trigonometric form, each polished by Newton steps.</summary>
        Private Shared Function cubicRoots(ByVal a2 As Double, ByVal a1 As Double, ByVal a0 As Double) As Double()
            Dim q As Double = (3 * a1 - a2 ^ 2) / 9
            Dim r As Double = (9 * a2 * a1 - 27 * a0 - 2 * a2 ^ 3) / 54
            Dim disc As Double = q ^ 3 + r ^ 2
            Dim roots() As Double
            If disc > 0 Then
                Dim sq As Double = Math.Sqrt(disc)
                roots = {cbrt(r + sq) + cbrt(r - sq) - a2 / 3}
            ElseIf q = 0 Then
                roots = {-a2 / 3}
            Else
                Dim theta As Double = Math.Acos(Math.Max(-1, Math.Min(1, r / Math.Sqrt(-q ^ 3))))
                Dim m As Double = 2 * Math.Sqrt(-q)
                roots = {m * Math.Cos(theta / 3) - a2 / 3,
                         m * Math.Cos((theta + 2 * Math.PI) / 3) - a2 / 3,
                         m * Math.Cos((theta + 4 * Math.PI) / 3) - a2 / 3}
            End If
            For k As Integer = 0 To roots.Length - 1
                For n As Integer = 1 To 3
                    Dim zr As Double = roots(k)
                    Dim f As Double = ((zr + a2) * zr + a1) * zr + a0
                    Dim d As Double = (3 * zr + 2 * a2) * zr + a1
                    If f = 0 OrElse d = 0 Then Exit For
                    Dim zn As Double = zr - f / d
                    If Math.Abs(((zn + a2) * zn + a1) * zn + a0) >= Math.Abs(f) Then Exit For
                    roots(k) = zn
                Next
            Next
            Array.Sort(roots)
            Return roots
        End Function

        Private Shared Function cbrt(ByVal v As Double) As Double
            Return Math.Sign(v) * Math.Abs(v) ^ (1 / 3)
        End Function

    End Class
End Namespace
