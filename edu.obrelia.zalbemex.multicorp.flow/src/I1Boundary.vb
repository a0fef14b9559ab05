' Flow-regime boundary I1 in the plane of superficial gas velocity (VSG, X) against liquid
' velocity (VSL, Y), defined as the zero of the gas-liquid model's annular-mist momentum balance
' in I1 mode. getValue fixes one velocity and has a Solver find the other by calling back into
' getFunctionValue. getSeries traces the curve by repeating this across the plot range and ends it
' at crossings with the T1 and I2 boundaries, which those boundaries compute themselves. The
' section inclination, compared with the inherited cutoffInclination, decides whether VSL or VSG
' is swept and how boundaries relate.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.util.plot
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.util.chemistry
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.globalresources

<Serializable()>
Public Class I1Boundary
  Inherits FlowBoundary

  ''' <summary>
  ''' Shared name given to the plotted series.
  ''' </summary>
  Public Shared Name = NameList.I1

  Sub New()
  End Sub

  Sub New(ByVal glf As GasLiquidFlow)
    Me.New()
    ' Stores the model in the inherited field. Every residual, inclination lookup and
    ' boundary-list read goes through it.
    mGasLiquidModel = glf
  End Sub


  ''' <summary>
  ''' Residual for the Solver: p(0) holds the fixed velocity named by inputName, and result is the
  ''' trial value of the other. Any other name leaves both at 0. A zero return means (VSG, VSL) lies
  ''' on I1.
  ''' </summary>
  Public Overrides Function getFunctionValue(ByVal result As Double, ByVal p() As Double, ByVal inputName As String) As Double
    Dim VSL As Double
    Dim VSG As Double
    If inputName = "VSL" Then
      VSL = p(0)
      VSG = result
    ElseIf inputName = "VSG" Then
      VSG = p(0)
      VSL = result
    End If
    getFunctionValue = mGasLiquidModel.MomBalEqAnnularMist(VSG, VSL, 0, False, "I1")
  End Function

  Public Overrides Function getSeries() As Series
    Dim Points As New ArrayList
    Dim input As Double
    Dim varyingValue As Double
    Dim stepSize As Double = 0.01
    Dim deltaStep As Double
    Dim PointTopBottomRight As Point2D = Nothing
    Dim PointTopBottomLeft As Point2D = Nothing
    Dim Last As Point2D = Nothing
    Dim intersectionPoint As Point2D = Nothing
    Dim current As Point2D = Nothing
    Dim candidate As Point2D = Nothing

        Dim inclination As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue

        ' At or above the cutoff, the curve is swept upward in VSL, solving for VSG at each step.
        If inclination >= cutoffInclination Then
            'when section inclination is above -1
            'the I1 boundary calculation is based on VSL
            If inclination > cutoffInclination Then
                Dim intersectI2 As Point2D = Nothing
                Dim intersectT1 As Point2D = Nothing
                'get the intersection point with I2, if it is null, it means the I2 boundary does not exist
                'there should only have 2 flow boundary involved in this case
                For Each fb As FlowBoundary In mGasLiquidModel.getFlowBoundaryList
                    If TypeOf (fb) Is I2Boundary Then
                        intersectI2 = Me.intersect(fb)
                    End If
                Next
                'get the intersection point with T1, if it does not exist, we use the default one
                intersectT1 = Me.intersect(Me.getBoundarybyTypeName(T1Boundary.Name))
                ' With no T1 crossing, the fallback point (0.001, 0.001) is used, so a VSL of
                ' 0.001 competes with the I2 crossing.
                If intersectT1 Is Nothing Then
                    intersectT1 = New Point2D(0.001, 0.001)
                End If
                'the I1 boundary start should be the higher one of the intersectI2 and  intersectT1
                If Not intersectI2 Is Nothing Then
                    ' Starts from whichever crossing has the larger VSL, so the curve begins above
                    ' both. A tie picks I2.
                    If intersectI2.getY < intersectT1.getY Then
                        intersectionPoint = intersectT1
                    Else : intersectionPoint = intersectI2
                    End If
                Else : intersectionPoint = intersectT1
                End If

            ElseIf inclination = cutoffInclination Then
                intersectionPoint = Me.intersect(Me.getBoundarybyTypeName(T1Boundary.Name))
            End If
            ' Without any crossing, the sweep starts at the plot's lower VSL bound.
            If Not intersectionPoint Is Nothing Then
                input = intersectionPoint.getY
            Else
                input = mVSLLowBoundPlot
            End If

            While input < mVSLUpBoundPlot
                varyingValue = Me.getValue(input, "VSL")
                ' Points are stored as (VSG, VSL) and kept only inside both plot ranges. Solutions
                ' outside are dropped, but the sweep continues.
                If (mVSGLowBoundPlot <= varyingValue And varyingValue <= mVSGUpBoundPlot) _
                        And (mVSLLowBoundPlot <= input And input <= mVSLUpBoundPlot) Then
                    Points.Add(New Point2D(varyingValue, input))
                End If
                ' The step grows with VSL: 0.00025 below 0.001, 0.0025 up to 0.01, 0.01 up to 0.1,
                ' 0.05 up to 1, 0.5 up to 10 and 2.5 beyond. For example, from VSL 0.05 the next
                ' value is 0.06.
                If input < 0.001 Then
                    deltaStep = stepSize / 20 / 2
                ElseIf (input >= 0.001) And (input < 0.01) Then
                    deltaStep = stepSize / 2 / 2
                ElseIf (input >= 0.01) And (input < 0.1) Then
                    deltaStep = stepSize
                ElseIf (input >= 0.1) And (input < 1) Then
                    deltaStep = 10 * stepSize / 2

                ElseIf (input >= 1) And (input < 10) Then
                    deltaStep = 100 * stepSize / 2
                Else
                    deltaStep = 1000 * stepSize / 2 / 2
                End If
                input += deltaStep
            End While
        Else

            'when section inclination is below -1
            'the I1 boundary calculation is based on VSG
            'during the process, there are two altertivies for the start point 
            '1. the upper bound for VSG
            '2. the intersection point with T1 boundary
            'the lower one is less than intersection point with T1
            'The I1 boundary starts from the lower one
            PointTopBottomLeft = Me.intersect(Me.getBoundarybyTypeName(T1Boundary.Name))
            ' Below the cutoff, VSG is swept downward from the upper plot bound and VSL is solved
            ' at each step.
            varyingValue = mVSGUpBoundPlot
            While varyingValue > mVSGLowBoundPlot
                input = Me.getValue(varyingValue, "VSG")
                candidate = New Point2D(varyingValue, input)
                If Not Last Is Nothing Then
                    ' isAcross between consecutive candidates marks a crossing. Its midpoint
                    ' becomes the right-hand end candidate and stays set for the rest of the
                    ' sweep.
                    If isAcross(Last, candidate) Then
                        PointTopBottomRight = New Point2D((Last.getX + candidate.getX) / 2, (Last.getY + candidate.getY) / 2)
                    End If
                End If
                ' The end point is whichever of the T1 crossing and the sweep crossing has the
                ' smaller VSG, or the only one that exists.
                If Not PointTopBottomLeft Is Nothing And Not PointTopBottomRight Is Nothing Then
                    If PointTopBottomLeft.getX <= PointTopBottomRight.getX Then
                        current = PointTopBottomLeft
                    Else : current = PointTopBottomRight
                    End If
                ElseIf PointTopBottomLeft Is Nothing Then
                    current = PointTopBottomRight
                ElseIf PointTopBottomRight Is Nothing Then
                    current = PointTopBottomLeft
                End If
                If Not current Is Nothing Then
                    ' Once the swept VSG drops below the end point, the end point itself is
                    ' appended and the sweep stops, so the curve ends exactly there.
                    If candidate.getX < current.getX Then
                        Points.Add(current)
                        Exit While
                    End If
                End If
                If mVSGLowBoundPlot <= varyingValue And varyingValue <= mVSGUpBoundPlot _
                    And mVSLLowBoundPlot <= input And input <= mVSLUpBoundPlot Then
                    Points.Add(candidate)
                End If
                Last = candidate
                ' The step grows with VSG: about 0.00033 below 0.001, 0.002 up to 0.01, 0.01 up to
                ' 0.1, 0.02 up to 1, 0.1 up to 6, 0.5 up to 10, 1 up to 20, 2 up to 30 and 2.5
                ' beyond. For example, from VSG 25 the next value is 23.
                If (varyingValue >= mVSGLowBoundPlot) And (varyingValue < 0.001) Then
                    deltaStep = stepSize / 30
                ElseIf (varyingValue >= 0.001) And (varyingValue < 0.01) Then
                    deltaStep = stepSize / 5
                ElseIf (varyingValue >= 0.01) And (varyingValue < 0.1) Then
                    deltaStep = stepSize
                ElseIf (varyingValue >= 0.1) And (varyingValue < 1) Then
                    deltaStep = 2 * stepSize
                ElseIf (varyingValue >= 1) And (varyingValue < 6) Then
                    deltaStep = 10 * stepSize
                ElseIf (varyingValue >= 6) And (varyingValue < 10) Then
                    deltaStep = 50 * stepSize
                ElseIf (varyingValue >= 10) And (varyingValue < 20) Then
                    deltaStep = 100 * stepSize
                ElseIf (varyingValue >= 20) And (varyingValue < 30) Then
                    deltaStep = 200 * stepSize
                Else
                    deltaStep = 500 * stepSize / 2
                End If
                varyingValue -= deltaStep
            End While
        End If
        Dim ret As Series = New Series(Points, Name)
        ret.LineColor = System.Drawing.Color.YellowGreen
        Return ret

  End Function

  ''' <summary>
  ''' Wraps the input in a one-element array and lets a Solver find the unknown velocity within the
  ''' inherited calculation bounds, using this object's getFunctionValue. Unrecognised input names
  ''' return 0 without solving.
  ''' </summary>
  Public Overrides Function getValue(ByVal input As Double, ByVal inputName As String) As Double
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
  ''' The I2 or T1 boundary computes the crossing itself. Anything else returns Nothing, including
  ''' Nothing from a failed lookup, since TypeOf on Nothing is False.
  ''' </summary>
  Public Overrides Function intersect(ByVal fb As FlowBoundary) As Point2D
    If TypeOf (fb) Is I2Boundary Then
      Return fb.intersect(Me)
    ElseIf TypeOf (fb) Is T1Boundary Then
      Return fb.intersect(Me)
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' At inclination 0 or above, a point is above the curve when its VSG is smaller than the curve's
  ''' VSG at the point's VSL. Below 0, it is above when its VSL is larger than the curve's VSL at
  ''' the point's VSG. Each call runs one solve.
  ''' </summary>
  Public Overrides Function isAbove(ByVal p As Point2D) As Boolean
    Dim inclination As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue
    If inclination >= 0 Then
        Return p.getX < getValue(p.getY, "VSL")
    Else
        Return p.getY > Me.getValue(p.getX, "VSG")
    End If


  End Function

  Public Overrides Function isExist() As Boolean
    Return True
  End Function

  Public Overrides Function getBoundaryRelation(ByVal fb As FlowBoundary) As FlowBoundary.BoundaryRelation
    Dim inclination As Double = mGasLiquidModel.getParameter(NameList.SECTION_INCLINATION).getDoubleValue()
    ' DB1DB2 is inferior only for inclinations in [-90, -88), and T1 only below the cutoff. Types
    ' not listed here fall through to the enum's default value.
    If TypeOf fb Is DB1DB2Boundary Then
      If inclination < -88 And inclination >= -90 Then
        Return BoundaryRelation.InferiorTo
      Else
        Return BoundaryRelation.Exclusive
      End If
    ElseIf TypeOf fb Is BUBoundary Then
      Return BoundaryRelation.Exclusive
    ElseIf TypeOf fb Is T1Boundary Then
      If inclination < cutoffInclination Then
        Return BoundaryRelation.InferiorTo
      Else
        Return BoundaryRelation.Exclusive
      End If
    ElseIf TypeOf fb Is T2Boundary Then
      Return BoundaryRelation.InferiorTo
    ElseIf TypeOf fb Is T3Boundary Then
      Return BoundaryRelation.Exclusive
    ElseIf TypeOf fb Is I1Boundary Then
      Return BoundaryRelation.Same
    ElseIf TypeOf fb Is I2Boundary Then
      Return BoundaryRelation.InferiorTo
    End If
  End Function

  Public Overrides Function getSuggestedInputArgument() As String
    ' Suggests VSL as the known velocity, matching the upward VSL sweep used at or above the
    ' cutoff.
    Return "VSL"
  End Function
End Class
