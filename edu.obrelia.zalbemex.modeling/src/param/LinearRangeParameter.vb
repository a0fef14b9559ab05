' Describes a numeric sweep over a base parameter (mParam) by a start value, an interval, a step
' count and an end value derived from them. Each setter stores its field and runs validation,
' which recomputes the end value and checks start and end against the base parameter's hard
' limits. It then optionally triggers model recalculation and marks the owning model modified.
' getValues expands the range into the sweep points the batch run uses. The range is saved to and
' restored from XML attributes, and written as a row of Excel cells.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.controller

Namespace param
<Serializable()> Public Class LinearRangeParameter
    Inherits VaryingParameter

    Private mStartValue As Double
    Private mInterval As Double
    Private mStepCount As Integer
    Private mEndValue As Double
    ''' <summary>
    ''' False after a failed validation and set back to True only when ValidateRange completes for
    ''' both start and end.
    ''' </summary>
    Private isValid As Boolean = True

    Public Property isValidParam() As Boolean
        Get
            Return isValid
        End Get
        Set(ByVal value As Boolean)
            isValid = value
        End Set
    End Property

#Region "Constructors"
    Public Sub New(ByRef user As AbstractModel, ByVal name As String)
        MyBase.New(user, name)
        ' A new range has one step, while the end value stays 0 until validation or XML reading
        ' derives it.
        mStepCount = 1
    End Sub

    Public Sub New(ByRef user As AbstractModel, ByVal para As Parameter)
        ' The base parameter's current value must convert to Double, and it becomes both start and
        ' end with a zero interval. This chain does not assign the step count, so it is 0.
        Me.New(user, para, CDbl(para.getValue), CDbl(para.getValue), 0)
    End Sub

    Public Sub New(ByRef user As AbstractModel, ByVal para As Parameter, _
        ByVal startV As Double, ByVal endV As Double, ByVal interval As Double)
        MyBase.New(user, para)
        mStartValue = startV
        mInterval = interval
        mEndValue = endV
    End Sub
#End Region

    Overrides Sub setValue(ByVal v As Object, Optional ByVal calculate As Boolean = True, Optional ByVal checkHardLimit As Boolean = True, Optional ByVal checkSoftLimit As Boolean = False)
        ' Only the current value changes here, and the range fields and validity flag are left as
        ' they are.
        mCurrentValue = CDbl(v)
        If calculate Then
            mUser.autoCalculate()
        End If
        mUser.setModified(True)
    End Sub

    Sub setStartValue(ByVal startV As Double, Optional ByVal calculate As Boolean = True)
        mStartValue = startV
        tryValidation()
        If calculate Then
            mUser.autoCalculate()
        End If
        mUser.setModified(True)
    End Sub

    Sub setEndValue(ByVal endV As Double, Optional ByVal calculate As Boolean = True)
        mEndValue = endV
        ' When a base parameter exists and the start passes its limits, validation recomputes the
        ' end from start, interval and step count, so the value just stored is replaced.
        tryValidation()
        If calculate Then
            mUser.autoCalculate()
        End If
        mUser.setModified(True)
    End Sub

    Sub setIncremental(ByVal interval As Double, Optional ByVal calculate As Boolean = True)
        mInterval = interval
        tryValidation()
        If calculate Then
            mUser.autoCalculate()
        End If
        mUser.setModified(True)
    End Sub

    Sub setStepCount(ByVal value As Integer, Optional ByVal calculate As Boolean = True)
        mStepCount = value
        tryValidation()
        If calculate Then
            mUser.autoCalculate()
        End If
        mUser.setModified(True)
    End Sub

    Public Function getStartValue() As Double
        Return mStartValue
    End Function

    Public Function getEndValue() As Double
        Return mEndValue
    End Function

    Public Function getInterval() As Double
        Return mInterval
    End Function

    Function getStepCount() As Integer
        Return mStepCount
    End Function

    Overrides Function getValues() As Double()
        Dim results As Double()
        Dim counter As Integer = getStepCount()
        ' With a zero interval the array still has two slots, both equal to the start value.
        If getInterval() = 0 Then
            counter = 0
        Else
            counter = getStepCount() - 1
        End If
        ' The array has stepCount + 1 points. For example, start 10, interval 5 and 3 steps gives
        ' counter 2 and the points 10, 15, 20, 25.
        ReDim results(0 To counter + 1)
        For i As Integer = 0 To counter + 1
            results(i) = getStartValue() + i * getInterval()
        Next
        Return results
    End Function

    ''' <summary>
    ''' Validation failures are only traced as warnings, so setters never throw for out-of-limit
    ''' values, and callers must read isValidParam instead.
    ''' </summary>
    Sub tryValidation()
        Try
            ValidateRange()
        Catch ex As Exception
            Trace.WriteLine(ex.Message, TraceEventType.Warning.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Start is checked before end, and a start violation throws before the end value is
    ''' recomputed. A missing base parameter always marks the range invalid.
    ''' </summary>
    Overrides Sub ValidateRange()
        Dim e As OutOfHardLimitsException
        If mParam IsNot Nothing Then
            Try
                ' The start is first converted into the base parameter's value in its current
                ' unit, and that value is then checked against the hard limits.
                mParam.getValidityAgainstHardLimits(mParam.convertToPramaValue(mStartValue, mParam.getCurrentUnit), mParam.getCurrentUnit, True)
            Catch ex As OutOfHardLimitsException
                e = ex
                isValidParam = False
                Trace.WriteLine("Error: While validating start value of " & mParamName & "=" & mStartValue & " found this:" & vbCrLf & e.Message, TraceEventType.Error.ToString)
                Throw New Exception("Violation in batch model: " & mParamName)
            End Try
            Try
                ' The end is always derived here, e.g. start 10, interval 5 and 3 steps gives 25,
                ' matching the last point of getValues.
                mEndValue = mStartValue + mInterval * mStepCount
                mParam.getValidityAgainstHardLimits(mParam.convertToPramaValue(mEndValue, mParam.getCurrentUnit), mParam.getCurrentUnit, True)
            Catch ex As OutOfHardLimitsException
                e = ex
                isValidParam = False
                Trace.WriteLine("Error: While validating end value of " & mParamName & "=" & mEndValue & " found this:" & vbCrLf & e.Message, TraceEventType.Error.ToString)
                Throw New Exception("Violation in batch model: " & mParamName)
            End Try
        Else
            isValidParam = False
            Throw New Exception("Violation in batch model >>>Batch model is currently only applied to numerical parameters")
        End If
        isValidParam = True
    End Sub

    Overrides Sub createParameterAttributes()
        MyBase.createParameterAttributes()

        paramAttributes.Add(New XAttribute(globalresources.XmlAttrName.xml_attr_startValue, mStartValue.ToString))
        paramAttributes.Add(New XAttribute(globalresources.XmlAttrName.xml_attr_endValue, mEndValue.ToString))
        paramAttributes.Add(New XAttribute(globalresources.XmlAttrName.xml_attr_intervalValue, mInterval.ToString))
        paramAttributes.Add(New XAttribute(globalresources.XmlAttrName.xml_attr_stepCounter, mStepCount.ToString))
        ' The step count is written so that readParamInputAttributes can restore it directly
        ' rather than derive it from the end value.
        paramAttributes.Add(New XAttribute("isVisible", IsVisible.ToString))
    End Sub

    Overrides Sub readParamAttributes(ByVal isOverwriting As Boolean)
        MyBase.readParamAttributes(isOverwriting)
        If mXMLNode IsNot Nothing Then
            'unitindex
            If mXMLNode.Attribute("unitIndex") IsNot Nothing Then
                mCurrentUnitIndex = Integer.Parse(mXMLNode.Attribute("unitIndex").Value)
            End If
            'startValue
            If mXMLNode.Attribute(globalresources.XmlAttrName.xml_attr_startValue) IsNot Nothing Then
                mStartValue = Double.Parse(mXMLNode.Attribute(globalresources.XmlAttrName.xml_attr_startValue).Value)
            End If

            If mXMLNode.Attribute(globalresources.XmlAttrName.xml_attr_intervalValue) IsNot Nothing Then
                mInterval = Double.Parse(mXMLNode.Attribute(globalresources.XmlAttrName.xml_attr_intervalValue).Value)
                ' Here the end lies one interval past the start (start 10, interval 5 gives 15),
                ' whatever step count is currently held.
                mEndValue = mStartValue + 1 * mInterval
            End If
            If mXMLNode.Attribute("baseParameter") IsNot Nothing Then
                ' The base parameter is resolved by name from the current case, and ValidateRange
                ' throws while it remains Nothing.
                mParam = controller.DataController.getCorrosionCase.getParameter(mXMLNode.Attribute("baseParameter").Value)
            End If
        End If
    End Sub

    Overrides Sub readParamInputAttributes()
        MyBase.readParamInputAttributes()
        If mParamInputNode IsNot Nothing Then
            If mParamInputNode.Attribute("unitIndex") IsNot Nothing Then
                mCurrentUnitIndex = Integer.Parse(mParamInputNode.Attribute("unitIndex").Value)
            End If
            If mParamInputNode.Attribute(globalresources.XmlAttrName.xml_attr_startValue) IsNot Nothing Then
                mStartValue = Double.Parse(mParamInputNode.Attribute(globalresources.XmlAttrName.xml_attr_startValue).Value)
            End If
            If mParamInputNode.Attribute(globalresources.XmlAttrName.xml_attr_endValue) IsNot Nothing Then
                mEndValue = Double.Parse(mParamInputNode.Attribute(globalresources.XmlAttrName.xml_attr_endValue).Value)
            End If
            If mParamInputNode.Attribute(globalresources.XmlAttrName.xml_attr_intervalValue) IsNot Nothing Then
                mInterval = Double.Parse(mParamInputNode.Attribute(globalresources.XmlAttrName.xml_attr_intervalValue).Value)
            End If
            If mParamInputNode.Attribute(globalresources.XmlAttrName.xml_attr_stepCounter) IsNot Nothing Then
                ' The parsed Double is converted into the Integer field, so a fractional stored
                ' count is rounded.
                mStepCount = Double.Parse(mParamInputNode.Attribute(globalresources.XmlAttrName.xml_attr_stepCounter).Value)
            Else
                If mInterval <> 0 Then
                    ' Without a stored count, the count is taken from the end value and the end is
                    ' snapped onto the grid. For example, start 0, end 10 and interval 3 gives
                    ' floor(3.33) = 3 steps and an end of 9.
                    mStepCount = Math.Floor((mEndValue - mStartValue) / mInterval)
                Else
                    ' A zero interval cannot divide the span, so the range collapses to one step,
                    ' with the end equal to the start.
                    mStepCount = 1
                End If
                mEndValue = mStartValue + mInterval * mStepCount
            End If
        End If
    End Sub

    Public Overrides Sub writeInExcel(ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer)
        ' Four adjacent cells receive the name, start, end and interval, and the step count is not
        ' written.
        sheet.Cells(row, column).value = ParamName
        sheet.Cells(row, column + 1).value = getStartValue().ToString
        sheet.Cells(row, column + 2).value = getEndValue().ToString
        sheet.Cells(row, column + 3).value = getInterval().ToString
    End Sub

    Public Overrides Function Clone(ByVal user As basemodel.AbstractModel) As AbstractParameter
        ' The name constructor sets the step count to 1, and the copies below then overwrite every
        ' range field. The base parameter is shared by reference, and mCloneSample points back to
        ' this instance.
        Dim ap As New LinearRangeParameter(user, mParamName)
        ap.mDisplayName = mDisplayName
        ap.mVisible = mVisible
        ap.mIsOutput = mIsOutput
        ap.mHasResult = mHasResult
        ap.mEnabled = mEnabled
        ap.mIsParametric = mIsParametric
        ap.sFlag = sFlag
        ap.mHasUseInput = mHasUseInput
        ap.mCloneSample = Me
        ap.mShowInTable = mShowInTable
        ap.mCurrentValue = mCurrentValue
        ap.mParam = mParam
        ap.mCurrentUnitIndex = mCurrentUnitIndex

        ap.mStartValue = mStartValue
        ap.mEndValue = mEndValue
        ap.mInterval = mInterval
        ap.mStepCount = mStepCount
        Return ap
    End Function
End Class
End Namespace
