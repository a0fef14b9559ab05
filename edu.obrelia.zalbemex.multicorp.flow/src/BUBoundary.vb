' Marks a region edge that needs both a critical pipe diameter and a critical inclination, drawn
' as a straight line in the VSG–VSL plane. isExist reads fluid and pipe properties, solves
' CriticalAngleforBU for the critical angle on [0, π/2] and stores it in mAngleCritBU. getValue
' uses that angle for every point, so isExist must run before getValue, getSeries or isAbove, or
' the angle term stays 0. getSeries walks VSL upward and turns each value into a VSG through
' getValue.
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.util.plot
Imports System.Math

<Serializable> Public Class BUBoundary
    Inherits FlowBoundary

    Public Shared Name As Object = NameList.BU

    Public Const RgCritBU As Double = 0.25
    ''' <summary>
    ''' Critical angle in radians, written only by isExist; it is 0 from the constructor until then.
    ''' </summary>
    Private mAngleCritBU As Double
    Public Sub New()
        mAngleCritBU = 0
    End Sub
    Public Sub New(ByVal glf As GasLiquidFlow)
        Me.New()
        mGasLiquidModel = glf
    End Sub
    Public Overrides Function isExist() As Boolean
        Dim RgBU, RhoL, RhoG, sigma, Di, usl, vsg, theta As Double
        Dim mobjBSolver As Solver
        RhoL = mGasLiquidModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
        RhoG = mGasLiquidModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
        sigma = mGasLiquidModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue
        Di = mGasLiquidModel.getParameter(NameList.SECTION_DIAMETER).getDoubleValue
        theta = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue / 180 * Math.PI
        ' updated unit, changed D to Di
        RgBU = 19 * (Sqrt((RhoL - RhoG) * sigma / ((RhoL ^ 2) * GRAVACCELERATION)))
        Dim mobjCriticalAngleforBU As New CriticalAngleforBU(mGasLiquidModel)
        mobjBSolver = New Solver(mobjCriticalAngleforBU)
        mobjBSolver.lowbound = 0
        ' The CriticalAngleforBU residual is 1 at 0 and negative at π/2 when the liquid is denser
        ' than the gas, so this bracket holds a root.
        mobjBSolver.upbound = PI / 2
        mAngleCritBU = mobjBSolver.getSingleSolution
        ' Both conditions must hold, so a wide pipe inclined at or below the critical angle
        ' reports no boundary.
        Return Di > RgBU And theta > mAngleCritBU
    End Function

    Public Overrides Function getFunctionValue(x As Double, p() As Double, inputName As String) As Double
        ' x represents inputValue
    End Function

    Public Overrides Function getSeries() As Series
        Dim mPointList As New ArrayList
        Dim mPoint, mPreviousPoint As Point2D
        Dim increment, inputValue, stepValue As Double

        mPreviousPoint = Nothing
        inputValue = FlowBoundary.mVSLLowBoundPlot
        increment = 0.01
        ' Each point stores VSG as x and VSL as y; a crossing against the previous point ends the
        ' curve before that point is added.
        Do Until inputValue >= FlowBoundary.mVSLUpBoundPlot
            mPoint = New Point2D(getValue(inputValue, "VSL"), inputValue)

            If mPreviousPoint IsNot Nothing Then
                If isAcross(mPreviousPoint, mPoint) Then
                    Exit Do

                End If
            End If
            mPointList.Add(mPoint)
            mPreviousPoint = mPoint


            ' Efficient way for increasing step
            If inputValue < 0.01 Then
                stepValue = (increment / 10) / 2
            ElseIf inputValue >= 0.01 And inputValue < 0.1 Then
                stepValue = increment / 2 ' We cannot get below a difference of 0.005
            ElseIf inputValue >= 0.1 And inputValue < 1 Then
                stepValue = 10 * increment / 2
            ElseIf inputValue >= 1 And inputValue < 10 Then
                stepValue = 100 * increment / 2 / 2
            Else
                stepValue = 1000 * increment / 2 / 2
            End If
            inputValue = inputValue + stepValue ' Increment the value

        Loop

        getSeries = New Series(mPointList, Name)
        getSeries.LineColor = System.Drawing.Color.Blue
    End Function
    Public Overrides Function getValue(input As Double, inputName As String) As Double

        Dim rho_l, rho_g, VRing, theta, sigma As Double
        rho_l = mGasLiquidModel.getParameter(NameList.WATER_DENSITY).getDoubleValue
        rho_g = mGasLiquidModel.getParameter(NameList.GAS_DENSITY).getDoubleValue
        sigma = mGasLiquidModel.getParameter(NameList.GAS_LIQUID_SURFACE_TENSION).getDoubleValue

        ' VRing depends only on densities and surface tension; with the stored angle it gives the
        ' offset c = 0.75·VRing·sin(angle) that both branches share.
        VRing = 1.53 * (((rho_l - rho_g) * GRAVACCELERATION * sigma / rho_l ^ 2) ^ 0.25)
        ' The branches are inverses, VSG = (VSL + c) / 3 and VSL = 3·VSG − c; with c = 0.3, VSL =
        ' 0.6 gives VSG = 0.3, and VSG = 0.3 maps back to 0.6.
        If inputName = "VSL" Then
            Return 1 / 3 * (input + 0.75 * VRing * Sin(mAngleCritBU))
        Else
            Return input * 0.75 / RgCritBU - 0.75 * VRing * Sin(mAngleCritBU)


        End If
    End Function
    Public Overrides Sub initialize()
        MyBase.initialize()
    End Sub
    Public Overrides Function intersect(fb As FlowBoundary) As Point2D
        ' Just in case these boundaries starts to intersect
        Return Nothing
    End Function

    ''' <summary>
    ''' The DB1-DB2 boundary ranks above this one, and the T1–T3 and I1–I2 boundaries are exclusive
    ''' with it.
    ''' </summary>
    Public Overrides Function getBoundaryRelation(fb As FlowBoundary) As BoundaryRelation
        If TypeOf fb Is DB1DB2Boundary Then
            Return BoundaryRelation.InferiorTo
        ElseIf TypeOf fb Is BUBoundary Then
            Return BoundaryRelation.Same
        ElseIf TypeOf fb Is T1Boundary Then
            Return BoundaryRelation.Exclusive
        ElseIf TypeOf fb Is T2Boundary Then
            Return BoundaryRelation.Exclusive
        ElseIf TypeOf fb Is T3Boundary Then
            Return BoundaryRelation.Exclusive
        ElseIf TypeOf fb Is I1Boundary Then
            Return BoundaryRelation.Exclusive
        ElseIf TypeOf fb Is I2Boundary Then
            Return BoundaryRelation.Exclusive
        End If
    End Function

    Public Overrides Function getSuggestedInputArgument() As String
        Return "VSL"
    End Function
    ''' <summary>
    ''' Evaluates the curve's VSG at the point's VSL (its y) and is true when that VSG exceeds the
    ''' point's x.
    ''' </summary>
    Public Overrides Function isAbove(p As Point2D) As Boolean
        Return getValue(p.getY, "VSL") > p.getX
    End Function


End Class
