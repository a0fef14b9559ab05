' Computes a gas mixture density with the Peng-Robinson cubic equation of state from temperature,
' pressure and mole fractions. Fixed tables for 13 components give per-component terms. These are
' mixed by mole fraction into two dimensionless coefficients, and the attraction sum also uses a
' symmetric pair table. A cubic root from flashCalculation.cubicV gives the compressibility
' factor. The density is then pressure times the mole-weighted molar mass, divided by that factor,
' by 0.08314472 and by T. The class keeps no state between calls.
Namespace condensation
    <Serializable()>
    Public Class GasDensityEoS

        Public Sub New()
        End Sub

        'calculate gas density by using Peng-Robinson EoS
        Public Function CalcGasDensity(ByVal T As Double, ByVal P As Double, ByVal Molefraction() As Double)
            'P in bar, T in K
            Dim Individual_density As Double
            ' An upper bound of 12 gives 13 slots, indexed 0 to 12, one per component.
            ' Molefraction needs at least 13 elements, or the write to its index 12 below throws
            ' IndexOutOfRangeException.
            Dim Tc(12) As Double
            Dim Pc(12) As Double
            Dim W(12) As Double
            Dim Mw(12) As Double
            Dim A(12) As Double
            Dim X(12) As Double
            Dim AI(12) As Double
            Dim PsaiTerm(12) As Double
            Dim Alpha(12) As Double
            Dim Om As Double
            Dim Psai As Double
            Dim NGAM As Double
            Dim W1 As Double
            Dim BX As Double
            Dim JK As Double
            Dim i As Integer
            Dim j As Integer

            ' One index selects the same component in Tc, Pc, W and Mw and in BIJ's row and
            ' column, so these tables must change together.
            Tc(0) = 304.21
            Tc(1) = 126.2
            Tc(2) = 373.53
            Tc(3) = 647.13
            Tc(4) = 190.56
            Tc(5) = 305.32
            Tc(6) = 369.83
            Tc(7) = 425.12
            Tc(8) = 469.7
            Tc(9) = 507.6
            Tc(10) = 540.2
            Tc(11) = 568.7
            Tc(12) = 720

            Pc(0) = 73.9
            Pc(1) = 33.9
            Pc(2) = 89.629
            Pc(3) = 219.4
            Pc(4) = 45.9
            Pc(5) = 48.5
            Pc(6) = 42.1
            Pc(7) = 37.7
            Pc(8) = 33.6
            Pc(9) = 30.4
            Pc(10) = 27.2
            Pc(11) = 24.7
            Pc(12) = 82

            W(0) = 0.224
            W(1) = 0.037
            W(2) = 0.0941677
            W(3) = 0.343
            W(4) = 0.011
            W(5) = 0.098
            W(6) = 0.149
            W(7) = 0.197
            W(8) = 0.251
            W(9) = 0.304
            W(10) = 0.346
            W(11) = 0.396
            W(12) = 0.507

            Mw(0) = 44.01
            Mw(1) = 28.014
            Mw(2) = 34.081
            Mw(3) = 18.015
            Mw(4) = 16.043
            Mw(5) = 30.07
            Mw(6) = 44.097
            Mw(7) = 58.124
            Mw(8) = 72.151
            Mw(9) = 86.178
            Mw(10) = 100.204
            Mw(11) = 114.231
            Mw(12) = 62.08

            ' Arrays are references, so this zeroes element 12 in the caller's own array. That
            ' component then adds nothing to any sum below, whatever the caller passed.
            Molefraction(12) = 0

            For j = 0 To 12
                A(j) = 0.00316092045066376 * Tc(j) ^ 2 / Pc(j)
                AI(j) = 0.006468659216 * Tc(j) / Pc(j)
                X(j) = 0.379642 + 1.48503 * W(j) - 0.1644 * W(j) ^ 2 + 0.016667 * W(j) ^ 3
                ' Alpha is 1 at T = Tc. For positive X it exceeds 1 below Tc and falls under 1
                ' above it.
                Alpha(j) = (1 + X(j) * (1 - (T / Tc(j)) ^ 0.5)) ^ 2
            Next j

            For j = 0 To 12
                ' Starts at VB's default 0 and ends as the mole-weighted sum of Mw, which is a
                ' molar mass rather than a density. For example, Molefraction(4) = 1 with all
                ' others 0 gives 16.043.
                Individual_density = Individual_density + Mw(j) * Molefraction(j)
            Next j

            Psai = 0
            For i = 0 To 12
                PsaiTerm(i) = Molefraction(i) * AI(i)
                Psai = Psai + PsaiTerm(i) 'calculate PSAI(TM)
            Next i

            ' As filled, BIJ is symmetric with a zero diagonal, and rows 0, 2, 10, 11 and 12 are
            ' all zero, so those components pair with no correction.
            Dim BIJ(12, 12) As Double
            BIJ(0, 0) = 0
            BIJ(0, 1) = 0
            BIJ(0, 2) = 0
            BIJ(0, 3) = 0
            BIJ(0, 4) = 0
            BIJ(0, 5) = 0
            BIJ(0, 6) = 0
            BIJ(0, 7) = 0
            BIJ(0, 8) = 0
            BIJ(0, 9) = 0
            BIJ(0, 10) = 0
            BIJ(0, 11) = 0
            BIJ(0, 12) = 0

            BIJ(1, 0) = 0
            BIJ(1, 1) = 0
            BIJ(1, 2) = 0
            BIJ(1, 3) = 0.48
            BIJ(1, 4) = 0.0311
            BIJ(1, 5) = 0.0515
            BIJ(1, 6) = 0.0852
            BIJ(1, 7) = 0.08
            BIJ(1, 8) = 0.1
            BIJ(1, 9) = 0.1496
            BIJ(1, 10) = 0
            BIJ(1, 11) = 0
            BIJ(1, 12) = 0

            BIJ(2, 0) = 0
            BIJ(2, 1) = 0
            BIJ(2, 2) = 0
            BIJ(2, 3) = 0
            BIJ(2, 4) = 0
            BIJ(2, 5) = 0
            BIJ(2, 6) = 0
            BIJ(2, 7) = 0
            BIJ(2, 8) = 0
            BIJ(2, 9) = 0
            BIJ(2, 10) = 0
            BIJ(2, 11) = 0
            BIJ(2, 12) = 0

            BIJ(3, 0) = 0
            BIJ(3, 1) = 0.48
            BIJ(3, 2) = 0
            BIJ(3, 3) = 0
            BIJ(3, 4) = 0.651
            BIJ(3, 5) = 0.635
            BIJ(3, 6) = 0.53
            BIJ(3, 7) = 0.69
            BIJ(3, 8) = 0.5
            BIJ(3, 9) = 0.5
            BIJ(3, 10) = 0
            BIJ(3, 11) = 0
            BIJ(3, 12) = 0

            BIJ(4, 0) = 0
            BIJ(4, 1) = 0.0311
            BIJ(4, 2) = 0
            BIJ(4, 3) = 0.651
            BIJ(4, 4) = 0
            BIJ(4, 5) = -0.0026
            BIJ(4, 6) = 0.014
            BIJ(4, 7) = 0.0133
            BIJ(4, 8) = 0.023
            BIJ(4, 9) = 0.0422
            BIJ(4, 10) = 0
            BIJ(4, 11) = 0
            BIJ(4, 12) = 0

            BIJ(5, 0) = 0
            BIJ(5, 1) = 0.0515
            BIJ(5, 2) = 0
            BIJ(5, 3) = 0.635
            BIJ(5, 4) = -0.0026
            BIJ(5, 5) = 0
            BIJ(5, 6) = 0.0011
            BIJ(5, 7) = 0.0096
            BIJ(5, 8) = 0.0078
            BIJ(5, 9) = -0.01
            BIJ(5, 10) = 0
            BIJ(5, 11) = 0
            BIJ(5, 12) = 0

            BIJ(6, 0) = 0
            BIJ(6, 1) = 0.0852
            BIJ(6, 2) = 0
            BIJ(6, 3) = 0.53
            BIJ(6, 4) = 0.014
            BIJ(6, 5) = 0.0011
            BIJ(6, 6) = 0
            BIJ(6, 7) = 0.0033
            BIJ(6, 8) = 0.0267
            BIJ(6, 9) = 0.0007
            BIJ(6, 10) = 0
            BIJ(6, 11) = 0
            BIJ(6, 12) = 0

            BIJ(7, 0) = 0
            BIJ(7, 1) = 0.08
            BIJ(7, 2) = 0
            BIJ(7, 3) = 0.69
            BIJ(7, 4) = 0.0133
            BIJ(7, 5) = 0.0096
            BIJ(7, 6) = 0.0033
            BIJ(7, 7) = 0
            BIJ(7, 8) = 0.0174
            BIJ(7, 9) = -0.0056
            BIJ(7, 10) = 0
            BIJ(7, 11) = 0
            BIJ(7, 12) = 0

            BIJ(8, 0) = 0
            BIJ(8, 1) = 0.1
            BIJ(8, 2) = 0
            BIJ(8, 3) = 0.5
            BIJ(8, 4) = 0.023
            BIJ(8, 5) = 0.0078
            BIJ(8, 6) = 0.0267
            BIJ(8, 7) = 0.0174
            BIJ(8, 8) = 0
            BIJ(8, 9) = 0
            BIJ(8, 10) = 0
            BIJ(8, 11) = 0
            BIJ(8, 12) = 0

            BIJ(9, 0) = 0
            BIJ(9, 1) = 0.1496
            BIJ(9, 2) = 0
            BIJ(9, 3) = 0.5
            BIJ(9, 4) = 0.0422
            BIJ(9, 5) = -0.01
            BIJ(9, 6) = 0.0007
            BIJ(9, 7) = -0.0056
            BIJ(9, 8) = 0
            BIJ(9, 9) = 0
            BIJ(9, 10) = 0
            BIJ(9, 11) = 0
            BIJ(9, 12) = 0

            BIJ(10, 0) = 0
            BIJ(10, 1) = 0
            BIJ(10, 2) = 0
            BIJ(10, 3) = 0
            BIJ(10, 4) = 0
            BIJ(10, 5) = 0
            BIJ(10, 6) = 0
            BIJ(10, 7) = 0
            BIJ(10, 8) = 0
            BIJ(10, 9) = 0
            BIJ(10, 10) = 0
            BIJ(10, 11) = 0
            BIJ(10, 12) = 0

            BIJ(11, 0) = 0
            BIJ(11, 1) = 0
            BIJ(11, 2) = 0
            BIJ(11, 3) = 0
            BIJ(11, 4) = 0
            BIJ(11, 5) = 0
            BIJ(11, 6) = 0
            BIJ(11, 7) = 0
            BIJ(11, 8) = 0
            BIJ(11, 9) = 0
            BIJ(11, 10) = 0
            BIJ(11, 11) = 0
            BIJ(11, 12) = 0

            BIJ(12, 0) = 0
            BIJ(12, 1) = 0
            BIJ(12, 2) = 0
            BIJ(12, 3) = 0
            BIJ(12, 4) = 0
            BIJ(12, 5) = 0
            BIJ(12, 6) = 0
            BIJ(12, 7) = 0
            BIJ(12, 8) = 0
            BIJ(12, 9) = 0
            BIJ(12, 10) = 0
            BIJ(12, 11) = 0
            BIJ(12, 12) = 0

            Om = 0
            For i = 0 To 12
                For j = 0 To 12
                    ' Both orders of each pair are summed, so every unlike pair counts twice. A
                    ' diagonal term reduces to x_i squared times A_i times Alpha_i because BIJ(i,
                    ' i) is 0. A negative BIJ entry raises its pair's share.
                    NGAM = Molefraction(i) * Molefraction(j) * ((A(i) * A(j) * Alpha(i) * Alpha(j)) ^ 0.5) * (1 - BIJ(i, j))
                    Om = Om + NGAM
                Next j
            Next i

            ' Precedence makes this Om times P over (0.08314472 T) squared. W1 and BX both scale
            ' linearly with P and are 0 at P = 0.
            W1 = (Om * P) / (0.08314472 * T) ^ 2
            BX = (Psai * P) / 0.08314472 / T
            ' The arguments are the Z^2, Z and constant coefficients of Z^3 + (B - 1)Z^2 + (A - 2B
            ' - 3B^2)Z - (AB - B^2 - B^3) = 0, with A = W1 and B = BX. JK is the root cubicV
            ' returns. At A = B = 0 the equation becomes Z^3 - Z^2 = 0, whose nonzero root is 1.
            JK = flashCalculation.cubicV(-1 + BX, W1 - 2 * BX - 3 * BX ^ 2, -W1 * BX + BX ^ 2 + BX ^ 3)

            ' With P = 1, T = 300, molar mass 16.043 and JK = 1 the result is 16.043 / 24.943 ≈
            ' 0.643. The function declares no return type, so it returns this Double as an Object.
            Return P * Individual_density / JK / 0.08314472 / T

        End Function

    End Class
End Namespace
