' Defines a boundary curve on a plot of superficial gas velocity (x) against superficial liquid
' velocity (y). Along the curve, the gas velocity follows from the interface position X through a
' closed form in getVsg. The liquid velocity is the root of the stratified momentum balance that
' getFunctionValue returns to the Solver. getSeries sweeps X downward, keeps points inside the
' plot window, caches the crossing with I1, and stops where it meets T2 or DB1DB2. intersect only
' returns those cached points, so it gives Nothing until getSeries has found a crossing.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.util.plot
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports System.Math


<Serializable()> Public Class T1Boundary
    Inherits FlowBoundary

    ''' <summary>
    ''' Both points are set only by getSeries, as midpoints of the segment on which a crossing was
    ''' detected.
    ''' </summary>
    Private intersectionPointwithT2orDB1DB2 As Point2D = Nothing
    Private intersectionPointwithI1 As Point2D = Nothing

    ''' <summary>
    ''' Shared type name used as the series title; I1Boundary.Name plays the same role when
    ''' getSeries looks up that boundary.
    ''' </summary>
    Public Shared Name As Object = NameList.T1

    Sub New()
        MyBase.new()
    End Sub

    Sub New(ByVal glf As GasLiquidFlow)
        Me.New()
        Me.mGasLiquidModel = glf
    End Sub

    Public Function getintersectionPointwithI1() As Point2D
        Return Me.intersectionPointwithI1
    End Function

    ''' <summary>
    ''' "VSL" fixes the liquid velocity in p(0) and treats result as X. "X" fixes X and treats
    ''' result as the liquid velocity. "VSG" returns getXfromVsgfunction instead. Any other name
    ''' leaves X and Vsl at 0.
    ''' </summary>
    Public Overrides Function getFunctionValue(ByVal result As Double, _
                           ByVal p() As Double, ByVal inputName As String) As Double
        Dim X, Vsl, Vsg As Double

        If inputName = "VSL" Then
            Vsl = p(0)
            X = result
        ElseIf inputName = "X" Then
            X = p(0)
            Vsl = result
        ElseIf inputName = "VSG" Then
            Vsg = p(0)
            X = result
            Return getXfromVsgfunction(X, Vsg)
        End If

        Dim diameter As Double = mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()

        Dim Sigma As Double = PI * diameter ^ 2 / 4

        Dim AL As Double = mGasLiquidModel.getALStratified(X)

        Dim AG As Double = mGasLiquidModel.getAGStratified(X)

        Dim Vl As Double = Vsl * Sigma / AL
        ' The gas side is always this curve's own getVsg(X) converted to in-situ velocity, so the
        ' residual tests only whether the liquid side balances on the curve.
        Dim Vg As Double = getVsg(X) * Sigma / AG
        Dim flowResistance As Double = mGasLiquidModel.MomBalEqStratified(Vg, Vl, "T1", "Nothing", X)


        Return flowResistance

    End Function


    Public Function getVsg(ByVal X As Double) As Double
        Dim Vsg As Double
        Dim rhoL As Double = mGasLiquidModel.getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim rhoG As Double = mGasLiquidModel.getParameter(NameList.GAS_DENSITY).getDoubleValue()
        Dim AG As Double
        AG = mGasLiquidModel.getAGStratified(X)
        Dim incli As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue() / 180 * PI
        ' Inclinations within the cutoff are treated as horizontal, so the cosine term becomes 1.
        If Math.Abs(incli) <= FlowBoundary.cutoffInclination * PI / 180 Then
            incli = 0
        End If

        Dim SI As Double
        SI = mGasLiquidModel.getSiStratified(X)

        Dim D As Double
        D = mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue() 'equvilant diameter
        Dim ATotal As Double
        ATotal = PI * D ^ 2 / 4

        ' (1 + X)/2 scales the root term: X = 1 keeps all of it, X = -1 gives 0 and X = 0.6 keeps
        ' 0.8. The in-situ result is multiplied by AG/ATotal to give a superficial velocity.
        Vsg = (1 + X) / 2 * Math.Sqrt((rhoL - rhoG) * GRAVACCELERATION * AG * Math.Cos(incli) / (rhoG * SI))
        Return AG / ATotal * Vsg
    End Function

    ''' <summary>
    ''' The residual is zero when the in-situ velocity implied by the given superficial Vsg
    ''' (ATotal/AG*Vsg) equals the critical expression used in getVsg. getValue uses it to find X
    ''' for a gas velocity.
    ''' </summary>
    Public Function getXfromVsgfunction(ByVal X As Double, ByVal Vsg As Double) As Double
        Dim Vsgx As Double
        Dim rhoL As Double = mGasLiquidModel.getParameter(NameList.WATER_DENSITY).getDoubleValue()
        Dim rhoG As Double = mGasLiquidModel.getParameter(NameList.GAS_DENSITY).getDoubleValue()
        Dim AG As Double
        AG = mGasLiquidModel.getAGStratified(X)
        Dim incli As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue() / 180 * PI
        If Math.Abs(incli) <= FlowBoundary.cutoffInclination * PI / 180 Then
            incli = 0
        End If

        Dim SI As Double
        SI = mGasLiquidModel.getSiStratified(X)

        Dim D As Double
        D = mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue() 'equvilant diameter
        Dim ATotal As Double
        ATotal = PI * D ^ 2 / 4

        Vsgx = (1 + X) / 2 * Math.Sqrt((rhoL - rhoG) * GRAVACCELERATION * AG * Math.Cos(incli) / (rhoG * SI))
        Return ATotal / AG * Vsg - Vsgx
    End Function


    Public Overrides Function getSeries() As Series

        Dim pointList As ArrayList = New ArrayList()
        Dim X As Double
        Dim VSL As Double
        Dim VSG As Double
        Dim preP As Point2D = Nothing
        Dim curP As Point2D = Nothing
        ' The sweep starts just below X = 1; sections inclined above the cutoff stop at -0.8
        ' instead of -0.9995. Here incli stays in degrees, matching cutoffInclination unconverted,
        ' and the signed value is tested.
        X = 0.99995
        Dim increment As Double
        Dim D As Double = mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue()
        Dim minBound As Double
        Dim incli As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue()
        If (incli > FlowBoundary.cutoffInclination) Then
            minBound = -0.8
        Else
            minBound = -0.9995
        End If

        While X >= minBound
            'Get VSG, VSL First

            VSL = getValue(X, "X")
            VSG = getVsg(X)

            ' Points outside the plot window are dropped and never become preP, so crossing tests
            ' compare only consecutive visible points.
            If (FlowBoundary.mVSGLowBoundPlot <= VSG And VSG <= FlowBoundary.mVSGUpBoundPlot And FlowBoundary.mVSLLowBoundPlot <= VSL And VSL <= FlowBoundary.mVSLUpBoundPlot) Then
                curP = New Point2D(VSG, VSL)


                If Not preP Is Nothing Then
                    'Add intermediate intersection points with I1
                    If (isAcross(preP, curP, getBoundarybyTypeName(I1Boundary.Name))) Then
                        intersectionPointwithI1 = New Point2D((preP.getX() + curP.getX()) / 2, (preP.getY() + curP.getY()) / 2)
                    End If

                    ' Reaching T2 or DB1DB2 ends the curve: the midpoint becomes its last point
                    ' and the loop exits.
                    If (isAcross(preP, curP)) Then
                        'Add intermediate intersection points with T2 and return.
                        intersectionPointwithT2orDB1DB2 = New Point2D((preP.getX() + curP.getX()) / 2, (preP.getY() + curP.getY()) / 2)
                        pointList.Add(intersectionPointwithT2orDB1DB2)
                        Exit While
                    End If

                End If
                pointList.Add(curP)
                preP = curP
            End If

            ' The step is 0.001 for X ≥ 0.985 and 0.005 down to 0.9, then 0.03. For diameters
            ' above 0.3032252 the step stays at 0.005 while X > 0.83.
            If (X >= 0.985) Then
                increment = 0.001
            ElseIf (X < 0.985 And X >= 0.9) Then
                increment = 0.005
            ElseIf (D > 0.3032252) Then
                If X > 0.83 Then
                    increment = 0.005
                Else
                    increment = 0.03
                End If
            Else
                increment = 0.03
            End If

            X = X - increment

        End While
        Dim returnSeries As Series
        ' For sections inclined above the cutoff, the curve is closed by dropping from the last
        ' point's gas velocity to the lower VSL plot bound.
        If incli > FlowBoundary.cutoffInclination And pointList.Count > 0 Then
            Dim tpoint As Point2D = CType(pointList(pointList.Count - 1), Point2D)
            Dim vg As Double = tpoint.getX
            Dim point As Point2D = New Point2D(vg, FlowBoundary.mVSLLowBoundPlot)
            pointList.Add(point)
        End If

        returnSeries = New Series(pointList, Name)
        returnSeries.LineColor = System.Drawing.Color.Purple

        Return returnSeries

    End Function

    ''' <summary>
    ''' For "VSL", returns up to five X roots between 0 and 0.99995 for the given liquid velocity;
    ''' any other name returns Nothing.
    ''' </summary>
    Public Function getValues(ByVal input As Double, ByVal inputName As String) As Double()
        Dim answer(0) As Double
        answer(0) = input

        Dim solutions() As Double
        Dim solv As Solver

        solv = New Solver(Me)
        If inputName = "VSL" Then

            solv.lowbound = 0.0
            solv.upbound = 0.99995
            solv.NofMaxSolutions = 5
            solutions = solv.getMultipleSolutions(answer, inputName)

            Return solutions
        End If
        Return Nothing
    End Function

    Public Overrides Function getValue(ByVal input As Double, ByVal inputName As String) As Double
        Dim incli As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue() / 180 * PI
        Dim answer(0) As Double
        answer(0) = input

        Dim solv As Solver
        solv = New Solver(Me)
        ' "X" solves for the liquid velocity between the VSL plot upper bound and 0.00001. "VSG"
        ' solves for X between 0.999995 and -0.99995 through getXfromVsgfunction. Other names
        ' return 0.
        If inputName = "X" Then
            solv.lowbound = FlowBoundary.mVSLUpBoundPlot
            solv.upbound = 0.00001
            Return solv.getSingleSolution(answer, inputName)
        ElseIf inputName = "VSG" Then
            solv.lowbound = 0.999995
            solv.upbound = -0.99995
            Return solv.getSingleSolution(answer, inputName)
        End If

        Return 0
    End Function

    Public Overrides Sub initialize()
        MyBase.initialize()
    End Sub

    ''' <summary>
    ''' Returns the points cached by the last getSeries; T2 and DB1DB2 share one point, and other
    ''' types give Nothing.
    ''' </summary>
    Public Overrides Function intersect(ByVal fb As FlowBoundary) As Point2D

        If TypeOf fb Is DB1DB2Boundary Then
            Return Me.intersectionPointwithT2orDB1DB2
        ElseIf TypeOf fb Is T2Boundary Then
            Return Me.intersectionPointwithT2orDB1DB2
        ElseIf TypeOf fb Is I1Boundary Then
            Return Me.intersectionPointwithI1
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Below 80 degrees of absolute inclination, the point's gas velocity is mapped to X and then
    ''' to the curve's liquid velocity at that X. The point is above only if its VSL is strictly
    ''' greater. Steeper sections count every point as above.
    ''' </summary>
    Public Overrides Function isAbove(ByVal p As Point2D) As Boolean
        Dim incli As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue()
        If Math.Abs(incli) < 80 Then
            Dim VSL As Double
            Dim VSG As Double = getValue(p.getX(), "VSG")
            VSL = getValue(VSG, "X")
            If (p.getY() > VSL) Then
                Return True
            End If
            Return False
        Else
            Return True
        End If
    End Function

    Public Overrides Function isExist() As Boolean
        Dim incli As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue()
        ' The curve exists only for inclinations from -80 to 80 degrees inclusive.
        Return incli <= 80 And incli >= -80
    End Function

    ''' <summary>
    ''' Boundary types not listed leave value unassigned, so the enum's default is returned.
    ''' </summary>
    Public Overrides Function getBoundaryRelation(ByVal fb As FlowBoundary) As BoundaryRelation
        'different type of boundary has its own way to conduct the difference
        Dim value As BoundaryRelation
        If (TypeOf fb Is DB1DB2Boundary) Then
            value = BoundaryRelation.InferiorTo
        ElseIf (TypeOf fb Is BUBoundary) Then
            value = BoundaryRelation.Exclusive
        ElseIf (TypeOf fb Is T1Boundary) Then
            value = BoundaryRelation.Same
        ElseIf (TypeOf fb Is T2Boundary) Then
            value = BoundaryRelation.InferiorTo
        ElseIf (TypeOf fb Is T3Boundary) Then
            value = BoundaryRelation.SuperiorTo
        ElseIf (TypeOf fb Is I1Boundary) Then
            value = BoundaryRelation.Exclusive
        ElseIf (TypeOf fb Is I2Boundary) Then
            value = BoundaryRelation.Exclusive
        End If

        Return value

    End Function

    ''' <summary>
    ''' "X" is the inputName under which getValue maps an interface position to a liquid velocity.
    ''' </summary>
    Public Overrides Function getSuggestedInputArgument() As String
        Return "X"
    End Function
End Class
