' Builds the DT boundary curve for the superficial-velocity flow map as a series of (vsg, vsl)
' points. The property constructor stores the flow model and loads every curve input into a
' DepositionRateCalculation. getVsg hands that calculator to a Solver as the Solvable and returns
' the vsg root for one vsl, searched between the plot's gas-velocity bounds. getSeries steps vsl
' upward, solves for vsg at each step, and ends the curve at the T1 intersection once vsl passes
' it. The property constructor must run before getSeries, since the parameterless one leaves the
' curve inputs at zero.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.util.plot
<Serializable()> Public Class DTBoundary
    Inherits T3Boundary

    Public Shared Name = NameList.DT
    Public depRate As DepositionRateCalculation
    Public Sub New()
        ' Both constructors create the calculator here, so the property constructor can chain to
        ' this one and then fill it.
        depRate = New DepositionRateCalculation
    End Sub

    Public Sub New(ByVal glf As GasLiquidFlow, ByVal densityGR As Double, ByVal id As Double,
     ByVal densityL As Double, ByVal densityG As Double, ByVal viscosityL As Double, ByVal viscosityG As Double, ByVal surfaceTension As Double, ByVal MixedMW As Double, ByVal pTotal As Double, ByVal tempInKelvin As Double)
        Me.New()
        mGasLiquidModel = glf
        depRate.setValueForCurve(densityGR, id, densityL, densityG, viscosityL, viscosityG, surfaceTension, MixedMW, pTotal, tempInKelvin)
    End Sub
    Function getVsg(ByVal vsl As Double) As Double
        ' A new Solver is built on every call; the array {vsl} reaches getFunctionValue as p(0),
        ' so the root found is the vsg where atom_ModHighRey is zero for that vsl.
        Dim sol As New Solver(depRate)
        sol.lowbound = FlowBoundary.mVSGLowBoundPlot
        sol.upbound = FlowBoundary.mVSGUpBoundPlot
        Return sol.getSingleSolution(New Double() {vsl})
    End Function

    Public Overrides Function getSeries() As Util.plot.Series
        Dim points As New ArrayList
        Dim possPoint As Point2D = Nothing
        Dim possPoint1 As Point2D = Nothing
        ' The intersection with the T1 boundary may be Nothing, in which case the curve runs over
        ' the whole vsl range.
        Dim inter As New IntersectionT1DT(getBoundarybyTypeName(CType(T1Boundary.Name, String)), Me)

        Dim intersectPoint As Point2D = inter.getIntersectionPoint
        Dim vsg As Double

        Dim vsl = FlowBoundary.mVSLLowBoundPlot
        Dim inc = 1.0E-02
        Dim vsl2 As Double
        While vsl < FlowBoundary.mVSLUpBoundPlot
            vsg = getVsg(vsl)
            ' Points are added only while vsl is below 50, but the loop still steps and solves up
            ' to the plot's upper bound.
            If vsl < 50 Then
                If Not intersectPoint Is Nothing Then

                    ' Points are stored as (vsg, vsl), so getY is the liquid velocity; the first
                    ' vsl past it appends the intersection and ends the curve there.
                    If vsl > intersectPoint.getY Then
                        points.Add(intersectPoint)
                        Exit While
                    End If
                End If

                points.Add(New Point2D(vsg, vsl))
            End If
            ' The step grows with vsl: 0.0005 below 0.01, 0.005 up to 0.1, 0.05 up to 1, 0.25 up
            ' to 10, and 2.5 beyond.
            If vsl < 0.01 Then
                vsl2 = inc / 10 / 2

            ElseIf vsl >= 0.01 And vsl < 0.1 Then
                vsl2 = inc / 2
            ElseIf vsl >= 0.1 And vsl < 1 Then
                vsl2 = 10 * inc / 2
            ElseIf vsl >= 1 And vsl < 10 Then
                vsl2 = 100 * inc / 2 / 2
            Else
                vsl2 = 1000 * inc / 2 / 2
            End If
            vsl += vsl2
        End While
        Dim s1 = New Series(points, CType(Name, String))
        s1.LineColor = System.Drawing.Color.Brown
        Return s1
    End Function

End Class
