Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.util.plot
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources

''' <summary>
''' Boundary for pipes within cutoffInclination of horizontal. Points are built by marching the
''' stratified level X and solving for VSL.
''' </summary>
<System.Serializable()>
Public Class T3Boundary
Inherits FlowBoundary

Public Shared Name = NameList.T3

Sub New()

End Sub

Sub New(ByVal glf As GasLiquidFlow)
    Me.New()
    Me.mGasLiquidModel = glf
End Sub

''' <summary>
''' Momentum-balance residual for the Solver. For "VSL" the level X is the unknown, and for "X"
''' the VSL is the unknown.
''' </summary>
Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double
    'create the variables used in this function
    Dim Vg As Double
    Dim Vl As Double
    Dim VSL As Double
    Dim X As Double
    '--- getSolution(ByVal x0 As Double, ByVal inputName As String) to get the unknown solution (result).
    If inputName = "VSL" Then
        VSL = p(0)
        X = result
    ElseIf inputName = "X" Then
        X = p(0)
        VSL = result
    End If

    Dim D As Double = mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
    Dim AREA As Double = Math.PI * D ^ 2 / 4 '--> here area is defined
    Dim AL As Double = mGasLiquidModel.getALStratified(X)
    Vl = VSL * AREA / AL
    ' getVsg returns a superficial velocity, so dividing by the gas area fraction (1 -
    ' AL/AREA) gives the in-situ gas velocity.
    Vg = Me.getVsg(VSL, X) / (1 - AL / AREA)

    Return mGasLiquidModel.MomBalEqStratified(Vg, Vl, "T3", "Nothing", X)

End Function

''' <summary>
''' Gives the superficial gas velocity from VSL and level X. Here nl is the viscosity as read,
''' not divided by density.
''' </summary>
Private Function getVsg(ByVal vsl As Double, ByVal X As Double)

    Dim la As Double
    Dim term As Double

    Dim nl As Double = mGasLiquidModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
    Dim rhol As Double = mGasLiquidModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
    Dim rhog As Double = mGasLiquidModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
    Dim theta As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
    Dim f As Double


    ' The friction factor is stepped on viscosity: 0.01 at or below 0.01 and 0.06 above.
    If nl <= 0.01 Then
        f = 0.01 '--> here friction factor is defined
    Else
        f = 0.06 '--> here friction factor is defined
    End If

    ' Near-horizontal pipes are treated as exactly horizontal, so cos(theta) is 1.
    If Math.Abs(theta) <= FlowBoundary.cutoffInclination * Math.PI / 180 Then
        theta = 0
    End If

    Dim D As Double = mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
    Dim AREA As Double = Math.PI * D ^ 2 / 4
    Dim AL As Double = mGasLiquidModel.getALStratified(X)

    ' The last divisor (AREA/AL)*vsl is the in-situ liquid velocity. The square root of the
    ' whole term is the in-situ gas velocity, and multiplying by the gas area fraction turns
    ' it back into a superficial one.
    term = ((4 * nl * (rhol - rhog) * GRAVACCELERATION * Math.Cos(theta)) / (rhol * f * rhog)) / ((AREA / AL) * vsl)

    la = term ^ 0.5

    Return la * (1 - AL / AREA)

End Function

Public Overrides Function getSeries() As Series

    Dim vslArrayList As New ArrayList

    Dim X As Double
    Dim vsg As Double   'make vsg as X-axial data, vsl as Y-axial data.
    Dim stopper As Double
    Dim increment As Double
    Dim t1t3 As Point2D

    Dim t1 As T1Boundary = getBoundarybyTypeName(T1Boundary.Name)
    Dim intersect As New IntersectionT1T3(t1, Me)
    ' Nothing here means the T1/T3 solver did not converge. The line is then drawn with no
    ' cutoff.
    t1t3 = intersect.getIntersectionPoint

    stopper = 0.995
    Dim D As Double = mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
    ' Marches X downward from 0.995 to -0.995. At each level it solves for VSL and then
    ' computes VSG, giving points plotted as (VSG, VSL).
    While (stopper >= -0.995)
        X = Me.getValue(stopper, "X")
        vsg = Me.getVsg(X, stopper)
        If (mVSGLowBoundPlot <= vsg And vsg <= mVSGUpBoundPlot And mVSLLowBoundPlot <= X And X <= mVSLUpBoundPlot) Then
            ' Points with VSL of 50 or more are dropped even inside the plot window.
            If (X < 50) Then
                If t1t3 Is Nothing = False Then
                    ' Once VSL passes the intersection with T1, the intersection point closes
                    ' the line and the march stops.
                    If X > t1t3.getY Then
                        vslArrayList.Add(t1t3)
                        Exit While
                    End If
                End If
                vslArrayList.Add(New Point2D(vsg, X))
            End If

        End If

        ' Steps are fine near the top of the range: 0.005 from 0.985, 0.008 down to 0.9, and
        ' 0.04 below that. For D above 0.3032252 the 0.008 step holds down to 0.83.
        If stopper >= 0.985 Then       'change the stepsize gradually
            increment = 0.005
        ElseIf stopper < 0.985 And stopper >= 0.9 Then
            increment = 0.008
        Else
            If D > 0.3032252 Then
                If stopper > 0.83 Then
                    increment = 0.008
                Else
                    increment = 0.04
                End If
            Else
                increment = 0.04
            End If
        End If
        stopper -= increment
    End While

    Dim t As New Series(vslArrayList, Name)
    t.LineColor = System.Drawing.Color.Gold
    Return t

End Function

Public Overrides Function getValue(ByVal input As Double, ByVal inputName As String) As Double

    Dim theta As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
    Dim p(0) As Double
    p(0) = input
    Dim s As New Solver(Me) 'create a solver object s
    If inputName = "X" Then
        s.lowbound = 0.00001   'we can set the bound for the solver by:(Solver object).lowbound = low bound
        s.upbound = 100    '(Solver object).upbound = upbound
        Return s.getSingleSolution(p, inputName)
    ElseIf inputName = "VSL" Then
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
    Return "X"
End Function

Public Overrides Function isExist() As Boolean
    Dim theta As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue
    ' theta is still in degrees here, so cutoffInclination is compared in degrees, unlike the
    ' radian checks elsewhere.
    If Math.Abs(theta) <= FlowBoundary.cutoffInclination Then
        theta = 0
    End If
    If theta = 0 Then
        Return True
    End If
    Return False
End Function

Public Overrides Function getBoundaryRelation(ByVal fb As FlowBoundary) As BoundaryRelation
    If TypeOf (fb) Is DB1DB2Boundary Then
        Return BoundaryRelation.Exclusive
    ElseIf TypeOf (fb) Is BUBoundary Then
        Return BoundaryRelation.Exclusive
    ElseIf TypeOf (fb) Is T1Boundary Then
        Return BoundaryRelation.Exclusive
    ElseIf TypeOf (fb) Is T2Boundary Then
        Return BoundaryRelation.Exclusive
    ElseIf TypeOf (fb) Is T3Boundary Then
        Return BoundaryRelation.Same
    ElseIf TypeOf (fb) Is I1Boundary Then
        Return BoundaryRelation.Exclusive
    ElseIf TypeOf (fb) Is I2Boundary Then
        Return BoundaryRelation.Exclusive
    End If
End Function

Public Overrides Function isAbove(ByVal p As Point2D) As Boolean
    ' A point is above when its VSG exceeds the boundary's VSG at the same VSL.
    If (getVsg(p.getY, getValue(p.getY, "VSL")) < p.getX) Then
        Return True
    End If
    Return False
End Function

End Class

''' <summary>
''' Root problem for where T1 and T3 give the same getValue(x, "X") at the same level x.
''' </summary>
Public Class IntersectionT1T3
Implements Solvable

Dim mT1 As T1Boundary
Dim mT3 As T3Boundary

Sub New()

End Sub

Sub New(ByVal T1 As T1Boundary, ByVal T3 As T3Boundary)
    Me.New()
    mT1 = T1
    mT3 = T3
End Sub

''' <summary>
''' A zero residual means both boundaries return the same VSL for level x.
''' </summary>
Function getFunctionValue(ByVal x As Double, ByVal p() As Double, ByVal inputName As String) As Double Implements Solvable.getFunctionValue
    Dim T1VSG As Double
    Dim T3VSG As Double

    T1VSG = mT1.getValue(x, "X")
    T3VSG = mT3.getValue(x, "X")
    Return T1VSG - T3VSG
End Function

Function getIntersectionPoint() As Point2D
    Dim s As New Solver(Me)
    ' The search covers almost all of the level range while keeping just inside -1 and 1.
    s.lowbound = -0.99995
    s.upbound = 0.99995
    Dim x As Double = s.getSingleSolution()
    ' Nothing is returned unless the solver converges; callers must handle that case.
    If s.isConverge = True Then
        Return New Point2D(mT1.getVsg(x), mT1.getValue(x, "X"))
    Else
        Return Nothing
    End If
End Function
End Class
