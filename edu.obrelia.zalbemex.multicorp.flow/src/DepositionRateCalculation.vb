' Evaluates a Solvable that returns atom_ModHighRey for a given gas velocity vsg and liquid
' velocity p(0), using stored fluid properties, so a root in vsg marks where that quantity changes
' sign. setValueForCurve fills every property field, while setValueForRate fills only molecular
' weight, reference density, pressure and temperature; one of them must run before any evaluation,
' because atom_ModHighRey reads those fields directly. Most routines share one path:
' liquidholdup_dichotomy bisects the momentum residual from iteration over the liquid height, then
' AL_F and DL_F turn that height into liquid area and hydraulic diameter, which give in-situ
' velocities. atom_ModHighRey, atom_LowRey and vsl_annular_interation each start with
' liquidholdup_dichotomy, so every evaluation runs a full bisection.
Imports System.Math
<Serializable()> Public Class DepositionRateCalculation
    Implements modeling.basemodel.Solvable
    Dim densityGR As Double 'kg/m^3
    Dim ID As Double ' internaldiameter, m
    ''' <summary>
    ''' Only setValueForCurve sets these, so after setValueForRate alone they and ID stay zero.
    ''' </summary>
    Dim densityL, densityG, viscosityL, viscosityG, surfaceTension As Double
    Dim meanMW As Double
    Dim totalPressure, bulkGasTemperature As Double ' bar for pressure and K for temperature
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Leaves ID and the liquid and gas properties unchanged, so it updates only the inputs that
    ''' atom_ModHighRey reads from fields.
    ''' </summary>
    Sub setValueForRate(ByVal MixedMW As Double, ByVal ReferenceDensity As Double, ByVal pTotal As Double, ByVal gasTemp As Double)
        meanMW = MixedMW
        densityGR = ReferenceDensity
        totalPressure = pTotal
        bulkGasTemperature = gasTemp
    End Sub

    Sub setValueForCurve(ByVal densityGR As Double, ByVal id As Double, ByVal densityL As Double, ByVal densityG As Double, ByVal viscosityL As Double,
                         ByVal viscosityG As Double, ByVal surfaceTension As Double, ByVal MixedMW As Double, ByVal pTotal As Double, ByVal gasTemp As Double)
        Me.densityGR = densityGR
        Me.ID = id
        Me.densityL = densityL
        Me.densityG = densityG
        Me.viscosityL = viscosityL
        Me.viscosityG = viscosityG
        Me.surfaceTension = surfaceTension
        meanMW = MixedMW
        totalPressure = pTotal
        bulkGasTemperature = gasTemp
    End Sub

    'p(0) is the superficial liquid velocity
    Public Function getFunctionValue(vsg As Double, p() As Double, inputName As String) As Double Implements modeling.basemodel.Solvable.getFunctionValue
        ' The inclination is passed as 0, so every Sin(inclination) term in atom_ModHighRey
        ' vanishes and the curve ignores gravity along the pipe.
        Return atom_ModHighRey(densityGR, vsg, p(0), ID, densityL, densityG, viscosityL, viscosityG, 0, surfaceTension)

    End Function

    ''' <summary>
    ''' Bisects vsg between 0.0001 and 1000 for the given vsl, looking for a sign change of
    ''' atom_ModHighRey. If both ends share a sign, neither branch moves the bracket, and the result
    ''' stays at the first midpoint, 500.00005.
    ''' </summary>
    Public Function Atom_transitionModerateHighRey(ByVal vsl As Double) As Double
        Dim incl As Double = 0.0
        Dim a As Double = 0.0001
        Dim b As Double = 1000
        Dim c As Double = (a + b) / 2
        Dim fa As Double
        Dim fb As Double
        Dim fc As Double
        Dim fafc As Double
        Dim fbfc As Double
        ' Each pass evaluates three points, and each evaluation runs its own holdup bisection, so
        ' one call can cost hundreds of holdup solves.
        For count = 1 To 100
            fa = atom_ModHighRey(densityGR, a, vsl, ID, densityL, densityG, viscosityL, viscosityG, incl, surfaceTension)
            fb = atom_ModHighRey(densityGR, b, vsl, ID, densityL, densityG, viscosityL, viscosityG, incl, surfaceTension)
            fc = atom_ModHighRey(densityGR, c, vsl, ID, densityL, densityG, viscosityL, viscosityG, incl, surfaceTension)

            fafc = fa * fc
            fbfc = fb * fc

            ' The width test runs before the sign test; halving from about 1000 reaches a width
            ' under 1e-5 after 27 passes (2^27 is about 1.3e8), well within the 100 allowed.
            If Abs(a - b) < 0.00001 Then
                Exit For
            Else
                If fafc < 0 Then
                    If fbfc > 0 Then
                        b = c
                        c = (a + b) / 2
                    End If
                ElseIf fafc > 0 Then
                    If fbfc < 0 Then
                        a = c
                        c = (a + b) / 2
                    End If
                Else
                    Exit For
                End If

            End If

        Next
        Return c
    End Function
    ''' <summary>
    ''' Computes the holdup and in-situ velocities, a film thickness b, a converged velocity c, an
    ''' entrained fraction h and a friction value m, and combines them into az. deltaP is
    ''' az/densityL scaled by 1e6, or 0 when atom_ModHighRey or atom_LowRey is negative. With Marker
    ''' = 1 the result is offset by 0.05, so a root finder can target deltaP = 0.05; Marker = 0
    ''' returns deltaP itself.
    ''' </summary>
    Public Function vsl_annular_interation(ByVal vsg As Double, ByVal vsl As Double, ByVal id As Double, ByVal densityL As Double, ByVal densityG As Double,
                                       ByVal viscosityL As Double, ByVal viscosityG As Double, ByVal inclination As Double, ByVal surfacetension As Double, ByVal Marker As Double) As Double
        Dim a, b, c, d, e, f, g, h, ua, k, l, m, ub, p, u, v, ud, uc, z, w, x, uh, ui, z1, z2, z3, z4, z5, az, y, ae, af, entrainCoef, ah, ai, aj, ak, va, deltaP As Double
        Dim xi, xm, xn, imn, mmn, uid As Double
        Dim ABeta_a As Double = 0.3480242
        Dim ABeta_b As Double = -0.0958798
        Dim ABeta_c As Double = 0.7478556
        Dim ABeta_d As Double = 0.47047
        Dim hLG, AL, AG, vslInSitu, vsgInSitu As Double
        hLG = liquidholdup_dichotomy(vsg, vsl, id, densityL, densityG, viscosityL, viscosityG, surfacetension)
        AL = AL_F(hLG, id)
        ' The gas area is the full bore area, with 3.14 for pi, minus the liquid segment area, so
        ' AG and AL always add up to the same bore area.
        AG = id ^ 2 * 3.14 / 4 - AL
        vslInSitu = vsl * id ^ 2 / 4 * 3.14 / AL
        vsgInSitu = vsg * id ^ 2 / 4 * 3.14 / AG
        'delta gas film thickness Taitel-Dukler equation 9
        b = (0.196 * id ^ 0.36 * surfacetension ^ 0.37 / ((vsg) ^ 2 * densityG) ^ 0.37) ^ (1 / 0.73)

        '[find the Uv] equation 16

        Dim dU = vsg / 2
        c = vsg
        ' This is a fixed-point loop. Each pass recomputes c from d = b*c*densityG/viscosityG,
        ' then sets dU to the mean of c and the previous dU, and stops when they agree within
        ' 1e-6. The test d < 1.92 picks between the 24/d and 18.5/d^0.6 forms.
        Do While (Abs(c - dU) > 0.000001)
            d = b * c * densityG / viscosityG
            If d < 1.92 Then
                c = (4 * b * GRAVACCELERATION * densityL / (72 / d * densityG)) ^ 0.5
                e = 24 / d
            Else
                c = (39.24 * b * densityL / (55.5 / d ^ 0.6 * densityG)) ^ 0.5
                e = 18.5 / d ^ 0.6
            End If
            dU = Abs(c + dU) / 2
        Loop

        'equation 20
        af = viscosityL / viscosityG * (densityG / densityL) ^ 0.5
        ' f is a cubic in log10(af); for example, af = 1 makes every log term zero, so f = 439.
        f = 7.3 * (Log(af) / Log(10)) ^ 3 + 44.2 * (Log(af) / Log(10)) ^ 2 - 263 * (Log(af) / Log(10)) + 439
        ah = f * viscosityL / (densityL * DL_F(hLG, id))


        '[find the real Vsl] equation 12 & 15
        g = 1 - ah / vslInSitu

        ' [find the real Vsg] equation 11
        entrainCoef = 0.00000009
        ai = entrainCoef * id * vsg ^ 3 * (densityL * densityG) ^ 0.5 / (surfacetension * c)
        ' h is g*ai/(1+ai), then clamped to the range 0 to g, so the entrained part never exceeds
        ' g.
        h = g * ai / (1 + ai)
        If h < 0 Then
            h = 0
        Else
            If h > g Then
                h = g
            End If
        End If


        'find K and Kl equation 7 & 10
        k = vsg * densityG * id / viscosityG
        l = vslInSitu * densityL * DL_F(hLG, id) / viscosityL

        'find c equation 8
        Dim uba As Double = 0.0003
        Dim ubb As Double = 0.00001
        Dim ubc As Double = 0.1
        Dim ubd As Double = (ubb + ubc) / 2
        ' Bisects m between 1e-5 and 0.1 on the residual in k. It stops when the relative bracket
        ' width |ubb-ubc|/ubc falls under 1e-4, or when the midpoint is an exact zero.
        For ube = 1 To 100
            xi = uba / (id / 2) - 10 ^ (0.87 - 0.25 * ubb ^ (-0.5)) + 9.35 / (k * ubb ^ (0.5))
            xm = uba / (id / 2) - 10 ^ (0.87 - 0.25 * ubc ^ (-0.5)) + 9.35 / (k * ubc ^ (0.5))
            xn = uba / (id / 2) - 10 ^ (0.87 - 0.25 * ubd ^ (-0.5)) + 9.35 / (k * ubd ^ (0.5))
            ' The caps at 1e50 keep the products imn and mmn finite when 9.35/(k*sqrt(u)) is very
            ' large at small u.
            If xi > 10 ^ 50 Then xi = 10 ^ 50
            If xm > 10 ^ 50 Then xm = 10 ^ 50
            If xn > 10 ^ 50 Then xn = 10 ^ 50
            imn = xi * xn
            mmn = xm * xn
            uid = Abs((ubb - ubc) / ubc)
            If uid < 0.0001 Then
                Exit For
            Else
                If imn < 0 Then
                    If mmn > 0 Then
                        ubc = ubd
                        ubd = (ubb + ubc) / 2
                    Else
                    End If
                ElseIf imn > 0 Then
                    If mmn < 0 Then
                        ubb = ubd
                        ubd = (ubb + ubc) / 2
                    Else
                    End If
                Else
                    Exit For
                End If

            End If
        Next
        m = ubd

        p = vsg * (m / 2) ^ 0.5
        'equation 12
        ak = b ^ 2 * p ^ 2 * densityG * densityL / (18 * viscosityG ^ 2)

        'equation 18
        aj = 20.7 * p * ak ^ (-0.5)

        'equation 21
        ak = 0.85 * h * densityL * vsl / vsg


        u = f * viscosityL / (DL_F(hLG, id) * densityL)
        v = vslInSitu / u
        z = 0.0134 + 0.532 * Log(v) / Log(10)
        ' x is capped at 100 so that Exp(x) stays finite; y is then sinh(x)/x.
        x = c / 0.09 / p
        If x > 100 Then x = 100
        y = (Exp(x) - Exp(-x)) / 2 / x
        w = z + (1 - z) / y * Exp(-(2 * c / 0.09 / p))
        az = aj * w * ak
        If h < 0 Then
            deltaP = 0
        End If

        ua = atom_ModHighRey(densityGR, vsg, vsl, id, densityL, densityG, viscosityL, viscosityG, 0, surfacetension)


        ' atom_LowRey is evaluated only when l is below f; otherwise ub is set to 1, so only the
        ' sign of ua can zero deltaP.
        If l < f Then
            ub = atom_LowRey(vsg, vsl, id, densityL, densityG, viscosityL, viscosityG, 0, surfacetension)
        Else
            ub = 1
        End If
        ' A negative result from either atom function forces deltaP to zero; otherwise az is
        ' divided by the liquid density and scaled by 1e6.
        If ua < 0 Then
            deltaP = 0
        ElseIf ub < 0 Then
            deltaP = 0
        Else
            deltaP = az / densityL * 1000000
        End If
        If Marker = 1 Then
            vsl_annular_interation = deltaP - 0.05
        ElseIf Marker = 0 Then
            vsl_annular_interation = deltaP
        End If

    End Function

    ''' <summary>
    ''' Bisects the liquid height between 1e-6*id and 0.999999*id for a sign change of the iteration
    ''' residual. The tolerance of 1e-4 is absolute, in the units of id; for id = 0.1 the bracket
    ''' falls under 1e-4 after 10 halvings. If the ends share a sign, the bracket never moves and
    ''' the result is 0.5*id.
    ''' </summary>
    Function liquidholdup_dichotomy(ByVal vsg As Double, ByVal vsl As Double, ByVal id As Double, ByVal densityL As Double, ByVal densityG As Double, ByVal viscosityL As Double, ByVal viscosityG As Double, ByVal surfacetension As Double) As Double
        Dim D, E, f, g, h As Double

        Dim uba As Double = 0.000001 * id
        Dim ubb As Double = 0.999999 * id
        Dim ubc As Double = 0.5 * id

        For ube = 1 To 100
            D = iteration(uba, vsg, vsl, id, densityL, densityG, viscosityL, viscosityG, surfacetension)
            E = iteration(ubb, vsg, vsl, id, densityL, densityG, viscosityL, viscosityG, surfacetension)
            f = iteration(ubc, vsg, vsl, id, densityL, densityG, viscosityL, viscosityG, surfacetension)

            g = D * f
            h = E * f

            If Abs(uba - ubb) < 0.0001 Then
                Exit For
            Else

                If g < 0 Then
                    If h > 0 Then
                        ubb = ubc
                        ubc = (uba + ubb) / 2
                    Else
                    End If
                ElseIf g > 0 Then
                    If h < 0 Then
                        uba = ubc
                        ubc = (uba + ubb) / 2
                    Else
                    End If
                Else
                    Exit For
                End If

            End If
        Next
        liquidholdup_dichotomy = ubc

    End Function

    'iteration to find the holdup
    Function iteration(ByVal GussedhL As Double, ByVal vsg As Double, ByVal vsl As Double, ByVal id As Double, ByVal densityL As Double, ByVal densityG As Double, ByVal viscosityL As Double, ByVal viscosityG As Double, ByVal surfacetension As Double) As Double
        Dim ua, a, b, c, d, E1, l, k, h, m, n, o, p, q, s, t, u, v, w, x, y, z, hf, hg, z1, z2, z3, z4, z5 As Double
        Dim PerL, PerG, AL, AG As Double 'wetted perimeter & area occupied
        'gas and fluid hydraulic radiuses
        Dim RL, Rg, DL, DG As Double
        Dim ul, ug As Double 'gasvelocity & fluidvelocity
        Dim NRel, NReg As Double 'gas and fluid Reynolds number
        Dim EDL, EDG As Double 'fluid and gas Euler's diameter
        Dim fL, fg As Double 'gasfriction and fluidfriction
        Dim Fwg, Rct As Double 'gas wall shear stress/ Holdup
        Dim liquide As Double
        Dim frictionWG As Double
        Dim vsgp As Double
        hf = id / 2

        ' hg is the distance from the pipe axis to the liquid surface; when the guess is exactly
        ' the radius, the half-full values below are used directly.
        hg = Abs(GussedhL - hf)
        If hg <> 0 Then
            m = 2 * ((hf ^ 2 - hg ^ 2) ^ 0.5) 'contact length(m)
            ' For example, with id = 0.1 and a guess of 0.025: hg = 0.025, m ≈ 0.0866, l ≈ 2.094
            ' rad, o ≈ 0.00108 and q ≈ 0.00262, so the liquid segment x ≈ 0.00154.
            l = 2 * Atan(m / 2 / hg) ' center angle
            o = m * hg / 2 'surface area (m2)
            q = l / 6.28 * 3.14 * hf ^ 2 'total surface area (m2)

            ' Below the axis the smaller segment and arc belong to the liquid; above it they
            ' belong to the gas, so the two branches swap which side gets q - o and l*hf.
            If hf > GussedhL Then
                x = q - o
                w = 3.14 * hf ^ 2 - x
                z1 = l * hf
                z2 = 6.28 * hf - z1
            Else
                w = q - o
                x = 3.14 * hf ^ 2 - w
                z2 = l * hf
                z1 = 6.28 * hf - z2
            End If
        Else
            w = 3.14 * hf ^ 2 / 2
            x = 3.14 * hf ^ 2 / 2
            m = 2 * hf
            z2 = 3.14 * hf
            z1 = 3.14 * hf
        End If
        ' Liquid hydraulic diameter uses only the wetted wall arc, while the gas perimeter also
        ' counts the interface chord m.
        RL = 4 * x / z1
        Rg = 4 * w / (z2 + m)
        ug = vsg * 3.14 * hf ^ 2 / w
        ul = vsl * 3.14 * hf ^ 2 / x
        NRel = densityL * RL * ul / viscosityL
        NReg = densityG * Rg * ug / viscosityG
        'Calculate the Friction Factor
        Dim ka = 0.0002
        ' The liquid factor is 16/Re up to Re 2000 and the explicit rough-pipe expression
        ' (roughness 0.0002) above 2500; between them it takes the larger of the two.
        If NRel <= 2000 Then
            fL = 16 / NRel
        ElseIf NRel > 2000 And NRel <= 2500 Then
            z3 = 16 / NRel
            z4 = 1 / (4 * (-2 * Log10(ka / (3.7 * id) - 4.518 / NRel * Log10((ka / (3.7 * id)) ^ 1.11 + 6.9 / NRel))) ^ 2)
            If z3 >= z4 Then
                fL = z3
            Else
                fL = z4
            End If
        ElseIf NRel > 2500 Then
            fL = 1 / (4 * (-2 * Log10(ka / (3.7 * id) - 4.518 / NRel * Log10((ka / (3.7 * id)) ^ 1.11 + 6.9 / NRel))) ^ 2)
        End If
        If NReg < 2000 Then
            fg = 16 / NReg
        ElseIf NReg > 2000 And NReg <= 2500 Then
            z3 = 16 / NReg
            z4 = 1 / (4 * (-2 * Log10(ka / (3.7 * id) - 4.518 / NReg * Log10((ka / (3.7 * id)) ^ 1.11 + 6.9 / NReg))) ^ 2)
            If z3 >= z4 Then
                fg = z3
            Else
                fg = z4
            End If
        ElseIf NReg > 2500 Then
            fg = 1 / (4 * (-2 * Log10(ka / (3.7 * id) - 4.518 / NReg * Log10((ka / (3.7 * id)) ^ 1.11 + 6.9 / NReg))) ^ 2)
        End If

        'Calculate alpha Equation 3.4-17
        t = (densityG / densityL) * (viscosityL * ul / surfacetension) ^ 2

        Dim alphal As Double

        ' Only pipes of at least 0.127 get an interfacial roughness alphal, clamped between ka and
        ' 0.25*sqrt(GussedhL) and fed into the same friction formula. When the log argument p is
        ' not positive, or the pipe is smaller, the factor is the constant 0.0142.
        If id >= 0.127 Then

            If t <= 0.005 Then
                alphal = 34 * surfacetension / (densityG * ul ^ 2)
            ElseIf t > 0.005 Then
                alphal = 170 * surfacetension * t ^ 0.3 / (densityG * ul ^ 2)
            End If


            If alphal < ka Then
                alphal = ka
            ElseIf alphal > 0.25 * GussedhL ^ 0.5 Then
                alphal = 0.25 * GussedhL ^ 0.5
            End If

            p = alphal / (3.7 * id) - 4.518 / NReg * Log10((alphal / (3.7 * id)) ^ 1.11 + 6.9 / NReg)
            If p <= 0 Then
                frictionWG = 0.0142
            Else
                frictionWG = 1 / (4 * (-2 * Log10(alphal / (3.7 * id) - 4.518 / NReg * Log10((alphal / (3.7 * id)) ^ 1.11 + 6.9 / NReg))) ^ 2)
            End If

        ElseIf id < 0.127 Then
            frictionWG = 0.0142
        End If
        E1 = fL * densityL * ul ^ 2 / 2
        ' hf is reused here for the gas wall shear, so it no longer holds the radius after this
        ' line.
        hf = fg * densityG * ug ^ 2 / 2
        Fwg = frictionWG * densityG * (ug - ul) * Abs(ug - ul) / 2
        ' The last term multiplies by Sin(0), so gravity adds nothing to the residual whatever the
        ' densities.
        iteration = hf * z2 / w - E1 * z1 / x + Fwg * m * (1 / w + 1 / x) + (densityL - densityG) * GRAVACCELERATION * Sin(0)
    End Function

    'liquid cross section area - traditional model
    Function AL_F(ByVal GussedhL As Double, ByVal id As Double) As Double
        Dim ua, a, b, c, d, E1, l, k, h, m, n, o, p, q, s, t, u, v, hg As Double

        Dim hf = id / 2

        hg = Abs(GussedhL - hf)
        If hg <> 0 Then
            m = 2 * ((hf ^ 2 - hg ^ 2) ^ 0.5) 'contact length(m)
            l = 2 * Atan(m / 2 / hg) ' center angle
            o = m * hg / 2 'surface area (m2)
            q = l / 2 * hf ^ 2

            If hf > GussedhL Then
                AL_F = q - o
            Else
                AL_F = 3.14 * hf ^ 2 - (q - o)
            End If
        Else
            AL_F = 3.14 * hf ^ 2 / 2
        End If
    End Function
    'Liquid Perimeter
    Function DL_F(ByVal GussedhL As Double, ByVal id As Double) As Double
        Dim ua, a, b, c, d, E1, l, k, h, m, n, o, p, q, s, t, u, v, w, x, y, z, pal, pag, p1, p2, hg, r, z1, z2 As Double

        Dim hf = id / 2

        hg = Abs(GussedhL - hf)
        If hg <> 0 Then
            m = 2 * ((hf ^ 2 - hg ^ 2) ^ 0.5) 'chord length(m)
            l = 2 * Atan(m / 2 / hg) 'center angle
            o = m * hg / 2 'channel area (m2)
            q = l / 2 * hf ^ 2

            If hf > GussedhL Then
                p = q - o
                r = 3.14 * hf ^ 2 - p
                z1 = l * hf
                z2 = 6.28 * hf - z1
            Else
                r = q - o
                p = 3.14 * hf ^ 2 - r
                z2 = l * hf
                z1 = 6.28 * hf - z2
            End If


        Else
            p = 3.14 * hf ^ 2 / 2
            z1 = 3.14 * hf
        End If
        DL_F = 4 * p / z1
    End Function

    'hold up and CGU calculate

    Function atom_ModHighRey(ByVal densityGR As Double, ByVal vsg As Double, ByVal vsl As Double, ByVal id As Double, ByVal densityL As Double, ByVal densityG As Double,
                             ByVal viscosityL As Double, ByVal viscosityG As Double, ByVal inclination As Double, ByVal surfacetension As Double) As Double
        Dim Ul, F, vd, g, hLG, Ul2, Al, AG As Double

        hLG = liquidholdup_dichotomy(vsg, vsl, id, densityL, densityG, viscosityL, viscosityG, surfacetension)
        Dim a, b2, D, diameterpipe, e, Pb1, uwg, CL, E1 As Double

        diameterpipe = 0.007 * id / 0.0508  ' define according to the pipe diameters

        ' Temperature in K and pressure converted from bar to Pa by 10^5 feed the diameterpipe
        ' correlation; the hLG/id term has a negative exponent, so a thinner layer gives a larger
        ' value.
        D = bulkGasTemperature
        e = totalPressure * 10 ^ 5
        b2 = meanMW

        'calculate uwg
        diameterpipe = 0.00140819609 * (D / 288.7056) ^
            -3.41122637 *
            (e / 1000 / 101325) ^
            0.40052095 *
            (b2 / 28.97) ^
            0.33121546 *
            (hLG / id) ^
            -0.23537017

        'calculate CL
        Ul = viscosityL / (densityL * surfacetension * (surfacetension / 9.8 / (densityL - densityG)) ^ 0.5) ^ 0.5
        ' Above this threshold CL is the constant 0.247; below it CL = 0.028297*Ul^-0.8, so for
        ' example Ul = 0.01 gives about 1.13.
        If Ul > 0.06666666666666667 Then
            CL = 0.247
        Else
            CL = 0.028297 * Ul ^ -0.8
        End If

        'calculate LHL film thickness with CLig correlation
        Al = AL_F(hLG, id)

        AG = id ^ 2 * 3.14 / 4 - Al
        Dim vslInSitu As Double
        vslInSitu = vsl * id ^ 2 / 4 * 3.14 / Al

        Dim vsgInSitu As Double
        vsgInSitu = vsg * id ^ 2 / 4 * 3.14 / AG

        Ul2 = vslInSitu * DL_F(hLG, id) * densityL / viscosityL

        Dim f_ As Double
        ' Below 5000, f_ = sqrt(1.962*Ul2^(1/3)); for example, Ul2 = 1000 gives sqrt(19.62), about
        ' 4.43.
        If Ul2 < 5000 Then
            f_ = Sqrt(1.962 / Ul2 ^ (-1 / 3))
        ElseIf Ul2 > 5000 Then
            f_ = Sqrt(33.54972807379679)
        End If

        Dim cd0 As Double

        'To replace the complex NDE model as end USER defined parameters
        cd0 = 1

        'change the bubble velocity

        If cd0 = 0 Then

            If Ul2 > 1635 Then
                Ul2 = 1635
            End If

            a = -0.3333333333333333

            'Calculation of Enan with NDE model
            vd = 5 * (densityGR / densityG) ^ 0.5

            Dim Enan As Double
            If vsg < vd Then
                Enan = diameterpipe
            Else
                Enan = diameterpipe * (1 + 15 * (hLG / id) ^ 0.5 * (vsg / vd - 1))
            End If

            Ul = viscosityL * (vsgInSitu - vslInSitu) ^ 2 / vsgInSitu / surfacetension * (densityG / densityL) ^ 0.5 - 1.51074 * (Enan) ^ 0.5 * Ul2 ^ (-0.3333333333333333) / CL

            Dim viscRatio, reCrit As Double

            viscRatio = viscosityL / viscosityG * (densityG / densityL) ^ 0.5
            reCrit = 7.3 * (Log(viscRatio) / Log(10)) ^ 3 + 44.2 * (Log(viscRatio) / Log(10)) ^
                2 - 263 * (Log(viscRatio) / Log(10)) +
                439

            If Ul2 < reCrit Then
                Ul = vsgInSitu ^ 2 - 22 * surfacetension / densityG / hLG
            End If
        End If
        Dim alpha, lambda, scale As Double


        alpha = 0.95
        lambda = 0.77

        'calculating CGU with A-D
        Dim wL As Double
        ' Dividing each area by the chord length id*sqrt(1-(1-2h/id)^2) gives a mean layer height;
        ' at h = id/2 the chord is id itself.
        wL = Al / (id * Sqrt(1 - (1 - 2 * hLG / id) ^ 2))
        Dim wG As Double = AG / (id * Sqrt(1 - (1 - 2 * hLG / id) ^ 2))
        ' If the gravity term exceeds the inertia term, the value under Sqrt turns negative and
        ' scale becomes NaN, which then passes into aa.
        scale = 3.14159 * Sqrt(surfacetension / (     'Eq.6-20
                                                      (vsgInSitu - vslInSitu) ^ 2 / (     'eq.6-3
                                                                                      wG / densityG +
                                                                                      wL / densityL) -
                (densityL - densityG) * GRAVACCELERATION * Sin(inclination)))
        f = 2 * CL * viscosityL / densityL * Sqrt(densityL / densityG) / Sqrt(diameterpipe * f_)
        Dim VS_Celerity2 As Double
        VS_Celerity2 = celerity(densityG, densityL, id, inclination, vsg, vsl)
        Dim CGU As Double
        Dim bb = lambda * surfacetension / (alpha * f * densityG)
        Dim aa = 3.14159 * scale * densityL * GRAVACCELERATION * Sin(inclination) / (4 * alpha * densityG)
        ' With zero inclination aa is 0, so CGU reduces to vsgInSitu - celerity - 2*bb for
        ' positive bb.
        CGU = vsgInSitu - VS_Celerity2 - bb - (bb ^ 2 + aa) ^ 0.5 'Eq.6-18
        atom_ModHighRey = CGU
    End Function

    ''' <summary>
    ''' gamma equals (vsl/vsg)*sqrt(densityL/densityG). The thresholds 5 and 30 pick the coefficient
    ''' set; every caller here passes 0, so the first branch is used. For example, vsl = 0.1, vsg =
    ''' 10, densityL = 1000 and densityG = 10 give gamma = 0.1 and a celerity of about 1.89.
    ''' </summary>
    Function celerity(ByVal densityG As Double, ByVal densityL As Double, ByVal id As Double, ByVal inclination As Double, ByVal vsg As Double, ByVal vsl As Double) As Double
        Dim gamma As Double
        gamma = Sqrt(densityL * vsl ^ 2 / (densityG * vsg ^ 2))


        If inclination < 5 Then
            celerity = vsl * 2.379 * gamma ^ -0.9
        ElseIf inclination >= 5 And inclination < 30 Then
            celerity = vsl * 2.323 * gamma ^ -0.94
        ElseIf inclination >= 30 Then
            celerity = vsl * 1.942 * gamma ^ -0.91
        End If
    End Function

    'hold up and CGU calculate

    Function atom_LowRey(ByVal vsg As Double, ByVal vsl As Double, ByVal id As Double, ByVal densityL As Double, ByVal densityG As Double, ByVal viscosityL As Double,
                         ByVal viscosityG As Double, ByVal inclination As Double, ByVal surfacetension As Double) As Double
        Dim g, Al, AG As Double
        Dim Ul2 As Double

        'Calculation of LiquidHoldup

        g = liquidholdup_dichotomy(vsg, vsl, id, densityL, densityG, viscosityL, viscosityG, surfacetension)

        Al = AL_F(g, id)

        AG = id ^ 2 * 3.14 / 4 - Al

        Dim vslInSitu As Double
        vslInSitu = vsl * id ^ 2 / 4 * 3.14 / Al

        Dim vsgInSitu As Double
        vsgInSitu = vsg * id ^ 2 / 4 * 3.14 / AG
        'calculating CGU with A-D
        Dim vs_celerity As Double

        ' Ul2 here includes a factor of 2 that the Reynolds number in atom_ModHighRey does not
        ' have.
        Ul2 = densityL * 2 * DL_F(g, id) * vslInSitu / viscosityL

        vs_celerity = celerity(densityG, densityL, id, inclination, vsg, vsl)

        atom_LowRey = vsgInSitu - vs_celerity - (1.5 * surfacetension / viscosityL * Sqrt(densityL / (densityG * Ul2)))
    End Function
End Class
