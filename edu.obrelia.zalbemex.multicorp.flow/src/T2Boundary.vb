Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.util.plot
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources

''' <summary>
''' Boundary for steeply downward pipes, solved from the stratified momentum balance; isExist
''' limits it to inclinations from -80 to -70 degrees.
''' </summary>
<System.Serializable()>
Public Class T2Boundary
Inherits FlowBoundary

Public Shared Name = NameList.T2
Sub New()

End Sub

Sub New(ByVal glf As GasLiquidFlow)
    Me.New()
    Me.mGasLiquidModel = glf
End Sub

''' <summary>
''' Residual handed to the Solver. "result" is the unknown being varied, p(0) the fixed input;
''' any other inputName leaves both VSG and X at zero.
''' </summary>
Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double

    Dim VSG As Double
    Dim VSL As Double
    Dim X As Double
    '--- getSolution(ByVal x0 As Double, ByVal inputName As String) to get the unknown solution (result).
    If inputName = "VSG" Then
        VSG = p(0)
        X = result
    ElseIf inputName = "X" Then
        X = p(0)
        VSG = result
    End If

    Dim Vg As Double
    Dim Vl As Double

    Dim D As Double = mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
    Dim AREA As Double = Math.PI * D ^ 2 / 4
    Dim AG As Double = mGasLiquidModel.getALStratified(X)
    Dim AL As Double = mGasLiquidModel.getAGStratified(X)

    ' VSG is scaled to an in-situ velocity by the pipe area over a stratified area; the liquid
    ' velocity below gets the same treatment.
    Vg = VSG * AREA / AL
    VSL = Me.getVsl(X)
    Vl = VSL * AREA / AG

    Return mGasLiquidModel.MomBalEqStratified(Vg, Vl, "T2", "Nothing", X)

End Function

''' <summary>
''' Returns the liquid superficial velocity on this boundary at level X. Two correlations are
''' built and the liquid Reynolds number of the first one picks which is returned.
''' </summary>
Private Function getVsl(ByVal X As Double) As Double

    Dim Xtt As Double
    Dim Relx As Double
    Dim Retp As Double
    Dim Vtl As Double
    Dim Vts As Double
    Dim VSLtt As Double
    Dim VSLtsp As Double

    Dim D As Double = mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
    Dim AREA As Double = Math.PI * D ^ 2 / 4
    Dim AL As Double = mGasLiquidModel.getALStratified(X)
    Dim theta As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
    Dim tempHL As Double = mGasLiquidModel.getDhlStratified(X)

    Dim nl As Double = mGasLiquidModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue / mGasLiquidModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
    Dim f As Double = 0.046
    Dim n As Double = 0.2

    Retp = 16 'fully turbulent

    Dim alpha As Double = 1
    ' With alpha = 1 the exponent 1/(2 - alpha) below is 1, so VSLtt scales linearly with Xtt.
    Xtt = (tempHL / nl) ^ alpha * (GRAVACCELERATION * D / Retp) * ((1 + X) / 2) * Math.Cos(theta)
    VSLtt = AL / AREA * (Xtt) ^ (1 / (2 - alpha))

    f = 0.046
    n = 0.2

    ' With n = 0.2 the exponent 1/(2 - n) is 1/1.8, about 0.556.
    Relx = (tempHL / nl) ^ n * (GRAVACCELERATION * D / f) * ((1 + X) / 2) * Math.Cos(theta)
    VSLtsp = AL / AREA * (Relx) ^ (1 / (2 - n))

    Vtl = VSLtt * D / nl
    Vts = VSLtsp * D / nl

    ' VSLtt * D / nl is a Reynolds number (nl is viscosity over density); below 2000 the first
    ' correlation is kept.
    If Vtl < 2000 Then
        Return VSLtt
    Else
        Return VSLtsp
    End If

End Function

''' <summary>
''' Marches VSG downward from the upper plot bound, or from the T1 intersection if that is
''' lower, and records (VSG, VSL) points.
''' </summary>
Public Overrides Function getSeries() As Series

    Dim vsgArrayList As New ArrayList
    Dim p2 As Point2D     'p2 is the current point.
    Dim plastCalculated As Point2D
    Dim X, vsl As Double
    Dim incrementGuess As Double = 0.01
    Dim t1t2t3t4Bound As Point2D = getBoundarybyTypeName(T1Boundary.Name).intersect(Me)
    Dim stopper As Double
    Dim stepsize As Double
    If t1t2t3t4Bound Is Nothing = False Then
        stopper = Math.Min(mVSGUpBoundPlot, t1t2t3t4Bound.getX)
    Else
        stopper = mVSGUpBoundPlot
    End If

    While (stopper > FlowBoundary.mVSGLowBoundPlot)
        X = Me.getValue(stopper, "VSG")
        vsl = Me.getVsl(X)
        ' Points outside the plot window are skipped, but the march continues.
        If mVSGLowBoundPlot <= stopper And stopper <= mVSGUpBoundPlot And mVSLLowBoundPlot <= vsl And vsl <= mVSLUpBoundPlot Then
            p2 = New Point2D(stopper, vsl)
            ' The line ends at the first step that isAcross reports between the last kept
            ' point and this one; that point is not added.
            If plastCalculated Is Nothing = False AndAlso Me.isAcross(plastCalculated, p2) = True Then
                Exit While
            End If
            vsgArrayList.Add(p2)
            plastCalculated = p2
        End If
        ' The step shrinks with VSG so low velocities get dense points: 0.0001 below 0.01,
        ' 0.0005 up to 0.1, 0.01 up to 1, 0.1 up to 10, then 1.
        If (stopper < 0.01) Then
            stepsize = incrementGuess / 100
        ElseIf (stopper >= 0.01 And stopper < 0.1) Then
            stepsize = incrementGuess / 20
        ElseIf (stopper >= 0.1 And stopper < 1) Then
            stepsize = incrementGuess
        ElseIf (stopper >= 1 And stopper < 10) Then
            stepsize = 10 * incrementGuess
        Else
            stepsize = 100 * incrementGuess
        End If
        stopper -= stepsize
    End While

    Dim t As New Series(vsgArrayList, Name)
    t.LineColor = System.Drawing.Color.Coral
    Return t

End Function

Public Overrides Function getValue(ByVal input As Double, ByVal inputName As String) As Double

    Dim theta As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
    Dim p(0) As Double
    p(0) = input
    Dim s As New Solver(Me) 'create a solver object s
    If inputName = "X" Then
        s.lowbound = 0.0009   'we can set the bound for the solver by:(Solver object).lowbound = low bound
        s.upbound = 100    '(Solver object).upbound = upbound
        Return s.getSingleSolution(p, inputName)
    ElseIf inputName = "VSG" Then
        'following is the commands set to find number of solutions you can skip them if you know you have only one solution
        If Math.Abs(theta) >= 0 And Math.Abs(theta) < FlowBoundary.cutoffInclination / 180 * Math.PI Then  'here we can skip the following commands if the angle of the channel is horizontal
            s.lowbound = 0.9995
            s.upbound = -0.9995
            Return s.getSingleSolution(p, inputName)
        Else    'this is if the angle of the channel is not horizontal, we should do following which we want to find number of solutions
            s.NofMaxSolutions = 1   'we specify the expected max number of solutions by: (Solver object).NofMaxSolutions = expected number of solutions
            s.RootFinderStepIncrement = -0.02 'we specify the root finder increment by (Solver object).RootFinderStepIncrement = increment of root finder
            s.lowbound = 0.9995
            s.upbound = -0.9995
            ' Only the first bracketing interval is used, matching NofMaxSolutions = 1.
            s.findNumberofSolutions(p, inputName, "Nothing")   'then we call the findNumberofSolutions function, code will generate an array of upper bounds and an array of lower bound, based on the up/low bound array, we reset up/low bound and then call get the Single Solution Function
            s.lowbound = s.LowIntervals(0)
            s.upbound = s.HighIntervals(0)
            Return s.getSingleSolution(p, inputName)
        End If
    End If
    Return 0.0
End Function

Public Overrides Sub initialize()
    MyBase.initialize()

End Sub

Public Overrides Function intersect(ByVal fb As FlowBoundary) As Point2D
    Return Nothing
End Function

Public Overrides Function getSuggestedInputArgument() As String
    Return "VSG"
End Function

Public Overrides Function isExist() As Boolean

    Dim theta As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue
    If theta <= -70 And theta >= -80 Then
        Return True
    End If
    Return False

End Function

Public Overrides Function isAbove(ByVal p As Point2D) As Boolean
    Return Me.getVsl(getValue(p.getX, "VSG")) < p.getY
End Function

''' <summary>
''' Any boundary type not listed falls through and yields the enum's default value.
''' </summary>
Public Overrides Function getBoundaryRelation(ByVal fb As FlowBoundary) As BoundaryRelation
    If TypeOf (fb) Is DB1DB2Boundary Then
        Return BoundaryRelation.InferiorTo
    ElseIf TypeOf (fb) Is BUBoundary Then
        Return BoundaryRelation.Exclusive
    ElseIf TypeOf (fb) Is T1Boundary Then
        Return BoundaryRelation.SuperiorTo
    ElseIf TypeOf (fb) Is T2Boundary Then
        Return BoundaryRelation.Same
    ElseIf TypeOf (fb) Is T3Boundary Then
        Return BoundaryRelation.Exclusive
    ElseIf TypeOf (fb) Is I1Boundary Then
        Return BoundaryRelation.Exclusive
    ElseIf TypeOf (fb) Is I2Boundary Then
        Return BoundaryRelation.Exclusive
    End If
End Function

End Class
