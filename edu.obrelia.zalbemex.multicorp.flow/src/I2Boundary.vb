Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.util.plot
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.util.chemistry
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.globalresources

<Serializable()>
Public Class I2Boundary
    Inherits FlowBoundary
    ''' <summary>
    ''' This caches the I1/I2 intersection for getSeries and intersect. isExist recomputes it and
    ''' does not store it.
    ''' </summary>
    Private intersectionPointwithI1 As Point2D = Nothing
    Public Shared Name = NameList.I2

    Sub New()

    End Sub

    Sub New(ByVal glf As GasLiquidFlow)
        Me.New()
        mGasLiquidModel = glf
    End Sub

    ''' <summary>
    ''' The solver passes its trial value as result, and inputName says whether p(0) holds VSL or
    ''' VSG, so result becomes the other velocity. Any other name leaves both at 0. Before the
    ''' residual is taken, an inner solve finds Y for this velocity pair. The residual is then
    ''' MomBalEqAnnularMist with that Y, the flag True and the tag "I1", where I1 uses Y = 0 and
    ''' False.
    ''' </summary>
    Public Overrides Function getFunctionValue(result As Double, p() As Double, inputName As String) As Double
        Dim Vsl As Double, VSG As Double
        If inputName = "VSL" Then
            Vsl = p(0)
            VSG = result
        ElseIf inputName = "VSG" Then
            VSG = p(0)
            Vsl = result
        End If

        Dim eqSolver As Solver
        Dim dateSeq(1) As Double
        Dim resultY As Double
        ' The inner solver works on an I2EuqationSolver over the same gas-liquid model, not on
        ' this boundary. It gets VSG in slot 0 and VSL in slot 1 under the name "VSG&VSL".
        eqSolver = New Solver(New I2EuqationSolver(mGasLiquidModel))
        ' The inner solve finds Y by Brent's method in [0.5, 0.9995]. Without convergence, Y is
        ' pinned to the upper bound 0.9995.
        eqSolver.lowbound = 0.5
        eqSolver.upbound = 0.9995
        eqSolver.setSolutionMethod(Solver.SolutionMethods.Brent)
        dateSeq(0) = VSG
        dateSeq(1) = Vsl

        resultY = eqSolver.getSingleSolution(dateSeq, "VSG&VSL")

        If eqSolver.isConverge = False Then
            resultY = 0.9995
        End If
        ' Only this call depends on the inner Y. The velocities are the same ones the outer solver
        ' is varying.
        Return mGasLiquidModel.MomBalEqAnnularMist(VSG, Vsl, resultY, True, "I1")
    End Function

    ''' <summary>
    ''' The trace starts at the I1/I2 intersection, which must exist, and steps VSL downward. Points
    ''' are added without a plot-window check.
    ''' </summary>
    Public Overrides Function getSeries() As Series
        Dim points As ArrayList = New ArrayList
        Dim input As Double
        Dim varyingValue As Double
        Dim stepSize As Double = 0.01
        Dim deltaStep As Double
        ' The cache is shared with intersect, so whichever of the two runs first computes the
        ' point, and later calls reuse it.
        If intersectionPointwithI1 Is Nothing Then

            Dim sol As IntersectionI1I2 = New IntersectionI1I2(Me.getBoundarybyTypeName(I1Boundary.Name), Me, mGasLiquidModel)
            intersectionPointwithI1 = sol.getIntersectionPoint
        End If
        input = intersectionPointwithI1.getY
        ' last starts at the intersection itself, so the first crossing test covers the step from
        ' that start to the first solved point.
        Dim last As Point2D = New Point2D(intersectionPointwithI1.getX, intersectionPointwithI1.getY)
        Dim current As Point2D = Nothing

        ' Each pass fixes VSL at input and solves for VSG through getValue, so the points are
        ' stored as (VSG, VSL) like I1's.
        While input > mVSLLowBoundPlot
            varyingValue = Me.getValue(input, "VSL")
            current = New Point2D(varyingValue, input)
            ' Without a T1 boundary the crossing check is skipped and the trace runs down to the
            ' VSL plot floor.
            If Not Me.getBoundarybyTypeName(T1Boundary.Name) Is Nothing Then
                ' When the step crosses T1, the point before the crossing closes the curve, so the
                ' curve never extends past T1.
                If isAcross(current, last, Me.getBoundarybyTypeName(T1Boundary.Name)) Then
                    Dim p2d As Point2D = last
                    points.Add(p2d)
                    Exit While
                End If
            End If

            ' last moves forward only after the crossing test, so each test spans exactly one
            ' step.
            last = current

            points.Add(New Point2D(varyingValue, input))
            ' Above 0.001 the step is 0.0005 up to 0.01, 0.005 up to 0.1, 0.05 up to 1, 0.5 up to
            ' 10 and 2.5 beyond.
            If (input >= mVSGLowBoundPlot) And (input < 0.001) Then
                ' From mVSGLowBoundPlot up to 0.001 the step is 0.01 / 20 / 2 = 0.00025.
                deltaStep = stepSize / 20 / 2
            ElseIf (input >= 0.001) And (input < 0.01) Then
                deltaStep = stepSize / 5 / 2
            ElseIf (input >= 0.01) And (input < 0.1) Then
                deltaStep = stepSize / 2
            ElseIf (input >= 0.1) And (input < 1) Then
                deltaStep = 10 * stepSize / 2
            ElseIf (input >= 1) And (input < 10) Then
                deltaStep = 100 * stepSize / 2
            Else
                deltaStep = 1000 * stepSize / 2 / 2
            End If
            ' For example, input 0.05 falls in the 0.01 to 0.1 band, so the step is 0.005 and the
            ' next VSL is 0.045.
            input -= deltaStep
        End While

        Dim ret As Series = New Series(points, Name)
        ret.LineColor = System.Drawing.Color.YellowGreen
        Return ret
    End Function

    ''' <summary>
    ''' A new Solver over this boundary is built on each call, and it searches within the
    ''' calculation bounds of the velocity being solved for. Any other inputName returns 0 without
    ''' solving.
    ''' </summary>
    Public Overrides Function getValue(input As Double, inputName As String) As Double
        Dim p(0) As Double
        p(0) = input
        Dim solve As edu.obrelia.zalbemex.multicorp.basemodel.Solver = New edu.obrelia.zalbemex.multicorp.basemodel.Solver(Me)
        If inputName = "VSL" Then ' given VSL, solve the VSG
            solve.lowbound = FlowBoundary.mVSGLowBoundCalculation
            solve.upbound = FlowBoundary.mVSGUpBoundCalculation
            Return solve.getSingleSolution(p, inputName)
        ElseIf inputName = "VSG" Then ' given VSG, solve the VLS
            solve.lowbound = FlowBoundary.mVSLLowBoundCalculation
            solve.upbound = FlowBoundary.mVSLUpBoundCalculation
            Return solve.getSingleSolution(p, inputName)
        Else
            Return 0
        End If
    End Function


    Public Overrides Sub initialize()
        MyBase.initialize()
    End Sub

    ''' <summary>
    ''' I1's intersect hands I2 back to this method, so the I1/I2 point always comes from here and
    ''' lands in the same cache. Every other boundary gives Nothing.
    ''' </summary>
    Public Overrides Function intersect(ByVal fb As FlowBoundary) As Point2D
        If TypeOf (fb) Is I1Boundary Then
            If intersectionPointwithI1 Is Nothing Then
                Dim sol As IntersectionI1I2 = New IntersectionI1I2(Me.getBoundarybyTypeName(I1Boundary.Name), Me, mGasLiquidModel)
                intersectionPointwithI1 = sol.getIntersectionPoint
            End If
            Return intersectionPointwithI1
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Unlike I1, there is no inclination split here. A point lies above when its VSG is less than
    ''' the VSG that I2 solves at its VSL.
    ''' </summary>
    Public Overrides Function isAbove(p As Point2D) As Boolean
        Return (p.getX < Me.getValue(p.getY, "VSL"))

    End Function

    ''' <summary>
    ''' I2 exists only above cutoffInclination. It then also needs the I1/I2 intersection and either
    ''' no T1 intersection with I1, or a T1 intersection lying below it. A missing I1/I2 intersection
    ''' while T1 has one gives False.
    ''' </summary>
    Public Overrides Function isExist() As Boolean
        Dim below_i2_i1_intersect As Boolean
        Dim inclination As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue
        ' The test is strict, so at exactly cutoffInclination I2 does not exist.
        If inclination > cutoffInclination Then
            Dim intersectionT1 As Point2D = Nothing
            For Each b As FlowBoundary In mGasLiquidModel.getFlowBoundaryList
                If TypeOf b Is T1Boundary Then
                    ' T1's series is built before its I1 intersection is read.
                    b.getSeries()
                    intersectionT1 = CType(b, T1Boundary).getintersectionPointwithI1
                End If
            Next
            Dim i1i2 As IntersectionI1I2 = New IntersectionI1I2(Me.getBoundarybyTypeName(I1Boundary.Name), Me, mGasLiquidModel)
            Dim intersection As Point2D = i1i2.getIntersectionPoint
            If intersectionT1 Is Nothing Then
                below_i2_i1_intersect = Not intersection Is Nothing
            Else
                If Not intersection Is Nothing Then
                    ' For example, a T1 intersection at VSL 0.02 and an I1/I2 intersection at VSL
                    ' 0.05 give True. Equal VSL values give False.
                    If intersectionT1.getY < intersection.getY Then
                        below_i2_i1_intersect = True
                    Else
                        below_i2_i1_intersect = False
                        Return below_i2_i1_intersect
                    End If
                Else
                    below_i2_i1_intersect = False
                    Return below_i2_i1_intersect
                End If
            End If
            Return below_i2_i1_intersect
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' I2 ranks itself InferiorTo only T1 and reports Same for its own type. Every other listed
    ''' type is Exclusive. An unlisted type falls through and returns the enum's default value.
    ''' </summary>
    Public Overrides Function getBoundaryRelation(fb As FlowBoundary) As FlowBoundary.BoundaryRelation
        If TypeOf fb Is DB1DB2Boundary Then
            Return BoundaryRelation.Exclusive
        ElseIf TypeOf fb Is BUBoundary Then
            Return BoundaryRelation.Exclusive
        ElseIf TypeOf fb Is T1Boundary Then
            Return BoundaryRelation.InferiorTo
        ElseIf TypeOf fb Is T2Boundary Then
            Return BoundaryRelation.Exclusive
        ElseIf TypeOf fb Is T3Boundary Then
            Return BoundaryRelation.Exclusive
        ElseIf TypeOf fb Is I1Boundary Then
            Return BoundaryRelation.Exclusive
        ElseIf TypeOf fb Is I2Boundary Then
            Return BoundaryRelation.Same
        End If
    End Function

    ''' <summary>
    ''' VSL is the input that getSeries steps, with VSG solved at each step.
    ''' </summary>
    Public Overrides Function getSuggestedInputArgument() As String
        Return "VSL"
    End Function
End Class
