' Draws one boundary from two pieces. DB1 comes from root-solving the residual in DB1Transition,
' and DB2 is a straight line through the origin relating VSL and VSG. initialize must run first:
' it asks IntersectionDB1DB2 for the point where the two pieces meet. getValue reads that point's
' VSG to choose DB1 below it and DB2 at or above it. Until initialize runs, or when its solve
' fails, the stored point is Nothing and getValue throws. getSeries samples VSG upward through
' getValue and hands the points to a red Series.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.util.plot
Imports System.Math


<Serializable> Public Class DB1DB2Boundary
    Inherits FlowBoundary

    Public Shared Name As Object = NameList.DB1_DB2
    ''' <summary>
    ''' Meeting point of DB1 and DB2 as (VSG, VSL), set by initialize.
    ''' </summary>
    Private mIntersectionPointDB1DB2 As Point2D
    Public Sub New()
        mIntersectionPointDB1DB2 = Nothing
    End Sub
    Public Sub New(ByVal glf As GasLiquidFlow)
        Me.New()
        mGasLiquidModel = glf
    End Sub

    Public Overrides Function isExist() As Boolean
        Return True ' Always exist
    End Function

    ''' <summary>
    ''' With inputName "VSG", p(0) holds the known VSG and x is the unknown VSL; in every other case
    ''' p(0) holds VSL and x is the unknown VSG.
    ''' </summary>
    Public Overrides Function getFunctionValue(x As Double, p() As Double, inputName As String) As Double 'At this time, p contains Vsg, x held for VSl when inputNAme is Vsl and vice versa
        Dim VStransitiong, VStransitionL As Double 'VStransitionL is currently set to variable x whitch is unknown
        If inputName = "VSG" Then
            VStransitiong = p(0)
            VStransitionL = x
        Else
            ' p(0) paramter vsg
            VStransitiong = x
            VStransitionL = p(0)
        End If

        Return DB1Transition(VStransitiong, VStransitionL)
    End Function
    ''' <summary>
    ''' Residual whose zero marks DB1: a limiting length from gravity, surface tension and friction,
    ''' minus a length from surface tension and the term 2·f·Vm³/D; both terms have units of length.
    ''' </summary>
    Public Function DB1Transition(VSG As Double, VSL As Double) As Double
        ' DB1 transition boundary
        ' VSG superficial gas velocity
        ' VSL superficial lquid velocity
        Dim Vm, VratioL, VratioG, rho_mix, mu_mix, Re, VTransitionG, VTransitionL, f, rho_l, rho_g, mu_l, mu_g, mu_ol, mu_ou, D, theta, sigma As Object
        rho_l = mGasLiquidModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
        rho_g = mGasLiquidModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
        mu_l = mGasLiquidModel.getParameter(NameList.WATER_VISCOSITY).getDoubleValue
        mu_g = mGasLiquidModel.getParameter(NameList.GAS_VISCOSITY).getDoubleValue
        D = mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        theta = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * PI
        sigma = mGasLiquidModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue

        Vm = VSG + VSL ' mixture velocity
        ' Mixture properties assume no slip, so the liquid fraction is VSL/Vm and the gas fraction
        ' is the remainder.
        VratioL = VSL / Vm ' assuming no slip ratio
        VratioG = 1 - VratioL ' gas fraction
        rho_mix = VratioL * rho_l + (1 - VratioL) * rho_g ' rho_mix equals homogeneous density when Noslip is used
        mu_mix = VratioL * mu_l + (1 - VratioL) * mu_g  ' viscosity_mix equals homogeneous viscosity when Noslip is used
        Re = rho_mix * Vm * D / mu_mix ' reynoulds number
        f = mGasLiquidModel.calcFrictionFactor(Re) ' friction factor, non dimensional
        mu_ol = 3 / 8 * (rho_l / (rho_l - rho_g)) * (f * Vm ^ 2 / (GRAVACCELERATION * Cos(theta)))


        ' Folds the angle about 45°: 30° and 60° both give about 0.524 rad, so steep and shallow
        ' sections share a value.
        If Abs(theta) < PI / 4 Then
            mu_ou = theta
        Else
            mu_ou = PI / 2 - Abs(theta)
        End If

        VTransitionG = Sqrt(0.4 * sigma / ((rho_l - rho_g) * GRAVACCELERATION * Cos(mu_ou)))

        ' Keeps the smaller of the two lengths.
        If VTransitionG <= mu_ol Then
            VTransitionL = VTransitionG
        Else

            VTransitionL = mu_ol
        End If
        Dim VTransition As Object = (0.725 + 4.15 * Sqrt(VratioG)) * (sigma / rho_l) ^ 0.6 * (2 * f * Vm ^ 3 / D) ^ (-0.4)
        Return VTransitionL - VTransition

    End Function

    Public Overrides Function getSeries() As Series

        Dim startingVsg, Axis, stepValue As Double
        Dim previousPoint, point As Point2D
        Dim list As ArrayList = New ArrayList
        ' start by valuating startedvsg
        startingVsg = mVSGLowBoundPlot
        Axis = mVSLLowBoundPlot
        previousPoint = Nothing
        Dim axisIncrement As Double = 0.01
        ' Stops when VSG reaches its upper plot bound or the previous VSL did; the test reads VSL
        ' before it is updated, so the last point kept can lie above the VSL bound.
        Do While startingVsg < mVSGUpBoundPlot And Axis < mVSLUpBoundPlot 'Points are calculated until either upper bound is reached
            Axis = getValue(startingVsg, "VSG")
            point = New Point2D(startingVsg, Axis) ' Combines the point in a 2D point
            If previousPoint IsNot Nothing Then
                If isAcross(previousPoint, point) Then
                    Exit Do

                End If
            End If
            list.Add(point) ' Add it into the list for the plotter
            previousPoint = point

            ' Use efficient logarithm method to find the points that would draw the curve
            If startingVsg < 0.01 Then
                stepValue = (axisIncrement / 5) / 2
            ElseIf startingVsg >= 0.01 And startingVsg < 0.1 Then
                stepValue = axisIncrement / 2
            ElseIf startingVsg >= 0.1 And startingVsg < 1 Then
                stepValue = 10 * axisIncrement / 2
            ElseIf startingVsg >= 1 And startingVsg < 10 Then
                stepValue = 100 * axisIncrement / 2 / 2
            Else
                stepValue = 1000 * axisIncrement / 2 / 2
            End If

            startingVsg = startingVsg + stepValue ' Increment the value


        Loop

        getSeries = New Series(list, Name)
        getSeries.LineColor = System.Drawing.Color.Red
    End Function
    Public Overrides Function getValue(input As Double, inputName As String) As Double
        Dim DB2Value As Double

        DB2Value = getDB2Value(input, inputName)

        ' Both branches compare a VSG with the intersection's x: either the input itself or, for a
        ' VSL input, the VSG that DB2 gives for it.
        If inputName = "VSG" Then
            ' Select DB1 or DB2 based on the intersection point
            If input < mIntersectionPointDB1DB2.getX Then
                Return getDB1Value(input, inputName)
            Else
                Return DB2Value
            End If
        Else
            If DB2Value < mIntersectionPointDB1DB2.getX Then
                Return getDB1Value(input, inputName)
            Else
                Return DB2Value
            End If
        End If

    End Function

    ''' <summary>
    ''' Solves DB1Transition for the missing velocity, searching the VSL calculation bounds when
    ''' input is VSG and the VSG bounds otherwise; returns 0 when the solver does not converge.
    ''' </summary>
    Public Function getDB1Value(input As Double, inputName As String) As Double
        Dim DB2Value, values(0) As Double
        Dim mobjBSolver As Solver

        values(0) = input
        mobjBSolver = New Solver(Me)
        If inputName = "VSG" Then
            DB2Value = input
            mobjBSolver.lowbound = mVSLLowBoundCalculation
            mobjBSolver.upbound = mVSLUpBoundCalculation

            getDB1Value = mobjBSolver.getSingleSolution(values, inputName)
            If mobjBSolver.isConverge Then
                Return getDB1Value
            Else
                Return 0
            End If
        Else
            DB2Value = input
            mobjBSolver.lowbound = mVSGLowBoundCalculation
            mobjBSolver.upbound = mVSGUpBoundCalculation

            getDB1Value = mobjBSolver.getSingleSolution(values, inputName)
            If mobjBSolver.isConverge Then
                Return getDB1Value
            Else
                Return 0
            End If

        End If
    End Function

    ''' <summary>
    ''' Line through the origin: VSG = 1 gives VSL ≈ 0.923, and the VSL branch divides by the same
    ''' factor, so the two directions are inverses.
    ''' </summary>
    Public Function getDB2Value(input As Double, inputName As String) As Double
        If inputName = "VSG" Then
            Return 0.923076923076923 * input
        Else
            Return input / 0.923076923076923
        End If
    End Function

    ''' <summary>
    ''' The DB1 piece starts at the lower VSG plot bound and ends at the intersection point.
    ''' </summary>
    Public Function getStartingPointDB1() As Point2D
        Return New Point2D(mVSGLowBoundPlot, getValue(mVSGLowBoundPlot, "VSG"))
    End Function

    Public Function getEndingPointDB1() As Point2D
        Return mIntersectionPointDB1DB2
    End Function

    ''' <summary>
    ''' Runs the base setup first, then fixes the intersection that getValue depends on.
    ''' </summary>
    Public Overrides Sub initialize()
        MyBase.initialize()
        Dim mDB1DB2Intersectionboundary As New IntersectionDB1DB2(Me)
        mIntersectionPointDB1DB2 = mDB1DB2Intersectionboundary.getIntersectionPoint

    End Sub
    Public Overrides Function intersect(fb As FlowBoundary) As Point2D
        Return Nothing

    End Function

    ''' <summary>
    ''' Same against itself, and SuperiorTo against every other listed boundary type.
    ''' </summary>
    Public Overrides Function getBoundaryRelation(fb As FlowBoundary) As BoundaryRelation
        If TypeOf fb Is DB1DB2Boundary Then
            Return BoundaryRelation.Same
        ElseIf TypeOf fb Is BUBoundary Then
            Return BoundaryRelation.SuperiorTo
        ElseIf TypeOf fb Is T1Boundary Then
            Return BoundaryRelation.SuperiorTo
        ElseIf TypeOf fb Is T2Boundary Then
            Return BoundaryRelation.SuperiorTo
        ElseIf TypeOf fb Is T3Boundary Then
            Return BoundaryRelation.SuperiorTo
        ElseIf TypeOf fb Is I1Boundary Then
            Return BoundaryRelation.SuperiorTo
        ElseIf TypeOf fb Is I2Boundary Then
            Return BoundaryRelation.SuperiorTo
        End If
    End Function
    Public Overrides Function getSuggestedInputArgument() As String
        Return "VSG"
    End Function
    ''' <summary>
    ''' True when the point's VSL lies above the curve's VSL at the point's VSG.
    ''' </summary>
    Public Overrides Function isAbove(p As Point2D) As Boolean
        Return getValue(p.getX, "VSG") < p.getY
    End Function


End Class
