Imports System.Math
''' <summary>
''' FlowBoundary define the boundary lines between two or more different flow patterns
'''  all of different flow pattern boundaries should inherit from this abstract class.
''' </summary>
''' <remarks></remarks>
''' 
<Serializable()>
Public MustInherit Class FlowBoundary
  Implements modeling.basemodel.Solvable

  ''' <summary>
  ''' isAcross only takes boundaries that this one reports as InferiorTo into account.
  ''' </summary>
  Public Enum BoundaryRelation
    SuperiorTo
    InferiorTo
    Exclusive
    Same
  End Enum

  Protected mGasLiquidModel As GasLiquidFlow
  Protected mName As String

  'minimum superficial gas velocity limit for the plotting
  Public Shared mVSGLowBoundPlot As Double = 0.1
  'maximum superficial gas velocity limit for the plotting
  Public Shared mVSGUpBoundPlot As Double = 100

  'minimum superficial liquid velocity limit for the plotting
  Public Shared mVSLLowBoundPlot As Double = 0.01

  'maximum superficial liquid velocity limit for the plotting
  Public Shared mVSLUpBoundPlot As Double = 100


  'minimum superficial gas velocity limit for the calculation
  Public Shared mVSGLowBoundCalculation As Double = 0.001
  'maximum superficial gas velocity limit for the calculation
  Public Shared mVSGUpBoundCalculation As Double = 200

  'minimum superficial liquid velocity limit for the calculation
  Public Shared mVSLLowBoundCalculation As Double = 0.001

  'maximum superficial liquid velocity limit for the calculation
  Public Shared mVSLUpBoundCalculation As Double = 100

  'maximum Inclination for the TB and TUD boundaries
  Public Shared cutoffInclination As Double = 0.5


  ''' <summary>
  ''' This leaves mGasLiquidModel unset. isAcross, getBoundarybyTypeName and initialize all need it.
  ''' </summary>
  Public Sub New()

  End Sub
  Public Sub New(ByVal glf As GasLiquidFlow)
    mGasLiquidModel = glf
  End Sub
  Public Property bName As String
    Get
      Return mName
    End Get
    Set(value As String)
      mName = value
    End Set
  End Property

  'the flow pattern point2 is across the boundary from point1
  Public Function isAcross(ByVal point1 As util.plot.Point2D, point2 As util.plot.Point2D) As Boolean
    ' Every boundary in the model's list is checked, and the first separating InferiorTo boundary
    ' returns True. Points on the same side of all of them give False.
    For Each s As FlowBoundary In mGasLiquidModel.getFlowBoundaryList
      If getBoundaryRelation(s) = BoundaryRelation.InferiorTo Then
        ' the point1(first point) is clicked,so compare with the point1
        If s.isAbove(point1) <> s.isAbove(point2) Then
          Return True
        End If
      End If
    Next

    ' if not found,then return false
    Return False
  End Function

  'flow pattern point2 is across the boundary from point1
  Public Function isAcross(ByVal point1 As util.plot.Point2D, ByVal point2 As util.plot.Point2D, ByVal fb As FlowBoundary) As Boolean
    ' only compare the two points and the interception boundary
    If (fb.isAbove(point1) <> fb.isAbove(point2)) Then
      Return True
    Else
      Return False
    End If
  End Function

  Protected Function getBoundarybyTypeName(ByVal name As String) As FlowBoundary
    ' The lookup matches on type, not on bName. The first boundary of that type in the list is
    ' returned. An unknown name or no match gives Nothing.
    For Each fB As FlowBoundary In mGasLiquidModel.getFlowBoundaryList
      Select Case name
        Case DB1DB2Boundary.Name
          If TypeOf fB Is DB1DB2Boundary Then
            Return fB
          End If
        Case BUBoundary.Name
          If TypeOf fB Is BUBoundary Then
            Return fB
          End If
        Case T1Boundary.Name
          If TypeOf fB Is T1Boundary Then
            Return fB
          End If
        Case T2Boundary.Name
          If TypeOf fB Is T2Boundary Then
            Return fB
          End If
        Case T3Boundary.Name
          If TypeOf fB Is T3Boundary Then
            Return fB
          End If
        Case I1Boundary.Name
          If TypeOf fB Is I1Boundary Then
            Return fB
          End If
        Case I2Boundary.Name
          If TypeOf fB Is I2Boundary Then
            Return fB
          End If
        Case Else

      End Select
    Next

    Return Nothing

  End Function

  'initialize parameters if superficial liquid velocity is at low end
  Public Overridable Sub initialize()
    Dim paramValue As Double = mGasLiquidModel.getParameter(modeling.globalresources.NameList.SUPERFICIAL_WATER_VELOCITY).getDoubleValue

    ' 0.01 is the default lower plot limit, so a slower water velocity would fall below the
    ' plotted range. The limit is shared by all boundaries, and nothing here sets it back to 0.01.
    If paramValue < 0.01 Then
      mVSLLowBoundPlot = 0.001
    End If
  End Sub

  'it is false as default setting
  Public Overridable Function isAbove(ByVal p As util.plot.Point2D) As Boolean

  End Function

  'it is zero as default setting
  Public Overridable Function getFunctionValue(ByVal x As Double, ByVal p() As Double, ByVal inputName As String) As Double Implements modeling.basemodel.Solvable.getFunctionValue

  End Function

  'This function is to provide the data into series inside a flow pattern boundary.
  Public MustOverride Function getSeries() As util.plot.Series

  Public MustOverride Function isExist() As Boolean

  Public MustOverride Function getBoundaryRelation(ByVal fb As FlowBoundary) As BoundaryRelation

  Public MustOverride Function getSuggestedInputArgument() As String

  Public MustOverride Function intersect(ByVal fb As FlowBoundary) As util.plot.Point2D

  Public MustOverride Function getValue(ByVal input As Double, ByVal inputName As String) As Double

End Class
