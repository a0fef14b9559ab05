Imports System.ComponentModel
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.globalization
Imports edu.obrelia.zalbemex.modeling.observer
Imports System.Resources
Imports System.Reflection
Imports System.Linq
Imports System.Xml.Linq


Namespace param


    ''' <summary>
    ''' This class is used to represent a general parameter, which contains information like lower bound, 
    ''' upper bound, value, unit etc. 
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Class Parameter
        Inherits AbstractParameter
        Implements ParameterValueChangeListener


        Private mParameterDisplayName As String
        ''' <summary>
        ''' The current value, held in the base unit; every setter converts into this unit before
        ''' storing, and getModelValue and getViewValue convert out of it.
        ''' </summary>
        Private mParamValue As Double
        ''' <summary>
        ''' The value before the most recent accepted change; setValue restores it when an
        ''' OutOfHardLimitsException is caught, and onParamValueChanged reads a sender's OldValue as
        ''' that parameter's previous state.
        ''' </summary>
        Private mOldValue As Double
        Private mParameterBaseUnit As Unit
        Private mParameterUnits() As Unit
        ''' <summary>
        ''' Soft limits (mLowerBound, mUpperBound) only raise warnings, while the hard limits reject
        ''' values; all four are in the base unit and default to the full Double range, so no check
        ''' fires until limits are set.
        ''' </summary>
        Private mUpperBound As Double = Double.MaxValue
        Private mLowerBound As Double = Double.MinValue
        Private mHardUpperBound As Double = Double.MaxValue
        Private mHardLowerBound As Double = Double.MinValue
        ''' <summary>
        ''' Significant digits kept as text from configuration; it is converted to Integer when
        ''' passed to getProperDisplayOfDouble.
        ''' </summary>
        Private mSigDigits As String = "4"
        ''' <summary>
        ''' Index into mParameterUnits selecting the display unit; getCurrentUnit fails when it lies
        ''' outside that array.
        ''' </summary>
        Private mCurrentUnitIndex As Integer = 0
        Private mToolTips As String = ""

        ''' <summary>
        ''' Names of other parameters of the same case whose soft limits are checked along with this
        ''' one; they are resolved to objects on each call of getSoftLimitCheckParams.
        ''' </summary>
        Private mSoftLimitCheckParams As New List(Of String)
        Protected isOutofSoftLimit As Boolean = False
        ''' <summary>
        ''' Set by getValidityAgainstSoftLimits after each check: True when the last check produced
        ''' any warning text.
        ''' </summary>
        Public Property OutofSoftLimit() As Boolean
            Get
                Return isOutofSoftLimit
            End Get
            Set(ByVal value As Boolean)
                isOutofSoftLimit = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the live list, so changes a caller makes to it change what the soft-limit check
        ''' looks at.
        ''' </summary>
        Public ReadOnly Property SoftLimitCheckParams As List(Of String)
            Get
                Return mSoftLimitCheckParams
            End Get
        End Property

        ''' <summary>
        ''' Every other constructor chains here, so each of them registers the new parameter with a
        ''' non-Nothing model through addParameter.
        ''' </summary>
        Sub New(ByRef user As AbstractModel, ByVal name As String)
            MyBase.New(user, name)
            If Not user Is Nothing Then
                mUser = user
                mUser.addParameter(Me)
            End If
        End Sub

        ''' <summary>
        ''' mParameterUnits stays Nothing here; members that index it, such as getCurrentUnit, rely
        ''' on it being set later through setParameterUnits or one of the read methods.
        ''' </summary>
        Sub New(ByRef model As AbstractModel, ByVal name As String, ByVal baseUnit As Unit)
            Me.New(model, name)

            mParameterBaseUnit = baseUnit

            mLowerBound = Double.MinValue
            mUpperBound = Double.MaxValue
        End Sub

        Sub New(ByRef model As AbstractModel, ByVal name As String, ByVal baseUnit As Unit, ByVal units As Unit())
            Me.New(model, name, baseUnit)
            mParameterUnits = units
        End Sub

        ''' <summary>
        ''' low and up are soft limits in the base unit; the hard limits stay at the full Double
        ''' range.
        ''' </summary>
        Sub New(ByRef model As AbstractModel, ByVal name As String, ByVal baseUnit As Unit, ByVal low As Double, ByVal up As Double)
            Me.New(model, name, baseUnit)
            mLowerBound = low
            mUpperBound = up
        End Sub

        ''' <summary>
        ''' The default value is stored directly in the base unit, with no limit check and no
        ''' listener notification.
        ''' </summary>
        Sub New(ByRef model As AbstractModel, ByVal name As String, ByVal baseUnit As Unit, ByVal low As Double, ByVal up As Double,
                ByVal defualt_value As Double)
            Me.New(model, name, baseUnit, low, up)
            Me.mParamValue = defualt_value
        End Sub

        ''' <summary>
        ''' fm becomes the significant-digit count that getViewValue uses when no explicit format is
        ''' passed.
        ''' </summary>
        Sub New(ByRef model As AbstractModel, ByVal name As String, ByVal baseUnit As Unit, ByVal low As Double, ByVal up As Double,
                 ByVal value As Double, ByVal units As Unit(), ByVal fm As String)
            Me.New(model, name, baseUnit, low, up, value)
            mParameterUnits = units
            mSigDigits = fm
        End Sub

        Sub New(ByRef model As AbstractModel, ByVal name As String, ByVal baseUnit As Unit, ByVal low As Double, ByVal up As Double,
                ByVal value As Double, ByVal units As Unit())
            Me.New(model, name, baseUnit, low, up, value)
            mParameterUnits = units
        End Sub

        ''' <summary>
        ''' Links this parameter to related_para by name and subscribes to it, so
        ''' onParamValueChanged runs whenever related_para notifies its listeners; related_para must
        ''' not be Nothing.
        ''' </summary>
        Sub New(ByRef model As AbstractModel, ByVal name As String, ByVal baseUnit As Unit, ByVal low As Double, ByVal up As Double,
                ByVal value As Double, ByVal units As Unit(), ByVal related_para As Parameter)
            Me.New(model, name, baseUnit, low, up, value, units)

            mDependingParamName = related_para.ParamName

            related_para.registerListener(Me)

        End Sub

        Protected mIsVarying As Boolean = False 'this is for Sensitivity Analysis
        ''' <summary>
        ''' No range check; an index past the unit array only fails later, when getCurrentUnit is
        ''' called.
        ''' </summary>
        Public Property CurrentUnitIndex As Integer
            Get
                Return mCurrentUnitIndex
            End Get
            Set(value As Integer)
                mCurrentUnitIndex = value
            End Set
        End Property

        Public Property ParamToolTips As String
            Get
                Return mToolTips
            End Get
            Set(value As String)
                mToolTips = value
            End Set
        End Property

        ''' <summary>
        ''' Changes only when setValue stores a different value for an input, and when it rolls
        ''' back.
        ''' </summary>
        Public ReadOnly Property OldValue As Double
            Get
                Return Me.mOldValue
            End Get
        End Property

        Public Property IsForVarying As Boolean
            Get
                Return mIsVarying
            End Get
            Set(value As Boolean)
                mIsVarying = value
            End Set
        End Property

        Protected mVaryingParam As VaryingParameter
        Public Property VaryingParameter As VaryingParameter
            Get
                Return mVaryingParam
            End Get
            Set(value As VaryingParameter)
                mVaryingParam = value
            End Set
        End Property

        ''' <summary>
        ''' Writes the stored base-unit value directly, bypassing the limit checks, recalculation
        ''' and notification that setValue performs.
        ''' </summary>
        Public Property value As Double
            Get
                Return mParamValue
            End Get
            Set(value As Double)
                mParamValue = value
            End Set
        End Property

        ''' <summary>
        ''' True when the base unit's name is non-empty; the toCommentsString overloads use it to
        ''' decide whether to append the unit.
        ''' </summary>
        Public ReadOnly Property hasUnit As Boolean
            Get
                Return Not Me.getParameterBaseUnit.getName.Equals("")
            End Get
        End Property

        Public Overrides Function getDoubleValue() As Double
            Return mParamValue
        End Function

        ''' <summary>
        ''' Math.Round uses banker's rounding by default, so 2.5 gives 2 and 3.5 gives 4.
        ''' </summary>
        Public Overrides Function getIntegerValue() As Integer
            Return Math.Round(mParamValue)
        End Function

        Public Function getHardUpperLimit() As Double
            Return mHardUpperBound
        End Function

        ''' <summary>
        ''' Takes a value already in the base unit. The hard-limit check runs first and, when
        ''' enabled, throws before any state changes; when suppressed it only traces a warning.
        ''' Output parameters take any value and are flagged as having a result, while inputs change
        ''' only when the value differs, and then recalculate, mark the model modified and notify
        ''' listeners.
        ''' </summary>
        Public Overrides Sub setValue(ByVal value As Object, Optional ByVal calculate As Boolean = True, Optional ByVal checkHardLimit As Boolean = True, Optional ByVal checkSoftLimit As Boolean = False)

            If Not checkHardLimit Then
                checkHardLimit = False
            End If
            ' A non-numeric object makes CDbl throw InvalidCastException here, before any state
            ' has changed.
            getValidityAgainstHardLimits(CDbl(value), mParameterBaseUnit, checkHardLimit)

            Dim doubleValue As Double = CDbl(value)

            ' Outputs skip the old-value bookkeeping and recalculation, and they notify listeners
            ' even when the value is unchanged.
            If IsOutput Then
                Me.mParamValue = doubleValue
                notifyListeners("")
                If (IsOutput) Then
                    HasResult = True
                End If

            Else
                ' Equal values are ignored, so setting the same input twice triggers only one
                ' recalculation.
                If doubleValue <> mParamValue Then
                    Try
                        ' The old value is saved before the new one is stored, so the Catch below
                        ' can roll back if recalculation or a listener throws
                        ' OutOfHardLimitsException.
                        mOldValue = mParamValue
                        mParamValue = doubleValue

                        If calculate Then
                            ' Recalculation runs after the new value is stored, so model code
                            ' reading this parameter sees the new value.
                            mUser.autoCalculate()
                        End If

                        User.setModified(True)
                        notifyListeners("")
                    Catch e As OutOfHardLimitsException
                        ' Logs to the trace listener named ArchiveListener, restores the previous
                        ' value and notifies again, so listeners see the rollback.
                        controller.DataController.TraceManager.getTraceListener("ArchiveListener").WriteLine("ERROR: Can not change value of " & mParamName & " to " & CStr(doubleValue) & " because: " & vbNewLine & e.Message, TraceEventType.Error.ToString)
                        mParamValue = mOldValue
                        notifyListeners("")
                    End Try
                End If
            End If

            ' The soft-limit check always runs, in the first listed unit, so OutofSoftLimit and
            ' the non-parameter listeners are updated even when checkSoftLimit is False; that flag
            ' only decides whether the warning is also traced.
            Dim result As String = getValidityAgainstSoftLimits(CDbl(value), mParameterUnits(0))
            If (checkSoftLimit AndAlso result.Length > 0) Then
                Trace.WriteLine(result, TraceEventType.Warning.ToString)
            End If
        End Sub

        ''' <summary>
        ''' value is in currentUnit as entered; it is converted to the base unit for the hard-limit
        ''' check and again for storing.
        ''' </summary>
        Overloads Sub setValue(ByVal value As Double, ByVal currentUnit As Unit, Optional ByVal calculate As Boolean = True, Optional ByVal checkLimit As Boolean = True)
            'GUI calls this method when wants to change the value of this parameter

            If Not CheckHardLimit Then
                checkLimit = False
            End If
            ' The check receives the converted base-unit value; currentUnit is used only to
            ' express the bounds in the message.
            getValidityAgainstHardLimits(convertToPramaValue(value, currentUnit), currentUnit, checkLimit)


            Dim doubleValue As Double

            ' Depending parameters pass their current value into the conversion; a MolPerLiter
            ' input needs the shared molecular weight set for this parameter's name before
            ' converting.
            If getDependingParam() Is Nothing Then
                If TypeOf currentUnit Is MolPerLiter Then
                    MolPerLiter.molecular_weight = WaterSpecs.get_molecular_weight(Me.ParamName)
                    doubleValue = CType(currentUnit, MolPerLiter).convertTo(value, mParameterBaseUnit)
                Else
                    doubleValue = mParameterBaseUnit.convertFrom(value, currentUnit)
                End If
            Else
                doubleValue = mParameterBaseUnit.convertFrom(value, currentUnit, getDependingParam().getDoubleValue)
            End If

            ' Unlike setValue(Object), outputs here are also updated only when the value differs.
            If doubleValue <> mParamValue Then
                Try
                    mOldValue = mParamValue
                    mParamValue = doubleValue

                    If calculate Then
                        mUser.autoCalculate()
                    End If
                    mUser.setModified(True)
                    notifyListeners("")
                Catch e As OutOfHardLimitsException
                    Trace.WriteLine(e.Message, TraceEventType.Error.ToString)
                    ' The previous value comes back and the message goes to the default trace.
                    mParamValue = mOldValue
                End Try
                ' Outputs are flagged as having a result; inputs mark the owning model modified.
                If IsOutput Then
                    HasResult = True
                Else
                    If Not mUser Is Nothing Then
                        mUser.setModified(True)
                    End If
                End If
            End If

        End Sub


        ''' <summary>
        ''' Converts a value entered in currentUnit to the base unit without storing it, using the
        ''' same three-way choice as setValue(Double, Unit).
        ''' </summary>
        Function convertToPramaValue(value As Double, currentUnit As Unit) As Double
            Dim doubleValue As Double
            If getDependingParam() Is Nothing Then
                If TypeOf currentUnit Is MolPerLiter Then
                    MolPerLiter.molecular_weight = WaterSpecs.get_molecular_weight(Me.ParamName)
                    doubleValue = CType(currentUnit, MolPerLiter).convertTo(value, mParameterBaseUnit)
                Else
                    doubleValue = mParameterBaseUnit.convertFrom(value, currentUnit)
                End If
            Else
                doubleValue = mParameterBaseUnit.convertFrom(value, currentUnit, getDependingParam().getDoubleValue)
            End If
            Return doubleValue
        End Function

        ''' <summary>
        ''' This method is to test whether this parameter has valid value compared to its hard limit. 
        ''' </summary>
        ''' <param name="value">value to test</param>
        ''' <param name="currentUnit">GUI unit for input</param>
        ''' <returns>An empty string if valid; the error message indicating problems otherwise</returns>
        ''' <remarks></remarks>
        Public Function getValidityAgainstHardLimitsOld(ByVal value As Double, ByVal currentUnit As Unit) As String


            Dim msg As String
            ' Bounds are compared in the base unit; conversion into currentUnit happens only to
            ' build the message, which is returned instead of thrown.
            If (value < mHardLowerBound) Or (value > mHardUpperBound) Then

                Dim hardlowBound As Double     'converted lower limit in input unit
                Dim hardupBound As Double      'converted upper limit in input unit
                Dim doubleValue As Double

                'lower and upper bound are in base unit

                If getDependingParam() Is Nothing Or currentUnit.getUnitType.Equals(mParameterBaseUnit.getUnitType) Then
                    ' Plain unit conversion applies when there is no depending parameter or both
                    ' units share a unit type; otherwise the unit type's four-argument conversion
                    ' uses the depending parameter's value.
                    hardlowBound = currentUnit.convertFrom(mHardLowerBound, mParameterBaseUnit)
                    hardupBound = currentUnit.convertFrom(mHardUpperBound, mParameterBaseUnit)
                    doubleValue = currentUnit.convertFrom(value, mParameterBaseUnit)

                Else
                    'only for mole and percentage conversion
                    hardlowBound = currentUnit.getUnitType.convertFrom(mHardLowerBound, mParameterBaseUnit, currentUnit, getDependingParam().getDoubleValue)
                    hardupBound = currentUnit.getUnitType.convertFrom(mHardUpperBound, mParameterBaseUnit, currentUnit, getDependingParam().getDoubleValue)
                    doubleValue = currentUnit.getUnitType.convertFrom(value, mParameterBaseUnit, currentUnit, getDependingParam().getDoubleValue)

                End If

                msg = String.Format(Messages.getTranslatedMsgDesc(Messages.ERR_OUT_OF_HARD_LIMITS), ParamName, doubleValue.ToString, hardlowBound.ToString, currentUnit.ToString, hardupBound.ToString, currentUnit.ToString)
            Else
                msg = ""
            End If

            Return msg
        End Function

        ''' <summary>
        ''' Always returns True. A violation is reported either by throwing OutOfHardLimitsException
        ''' when checkLimit is True, or by tracing a LIMIT_CHECK_SUPPRESSED warning otherwise. value
        ''' must be in the base unit; for example, with hard limits 0 and 100, a value of 150
        ''' throws, while with checkLimit False the warning is traced and the caller goes on to
        ''' store 150.
        ''' </summary>
        Public Function getValidityAgainstHardLimits(ByVal value As Double, ByVal currentUnit As Unit, Optional checkLimit As Boolean = True) As Boolean


            ' Strict comparisons, so a value equal to a bound passes.
            If (value < mHardLowerBound) Or (value > mHardUpperBound) Then

                Dim hardlowBound As Double     'converted lower limit in input unit
                Dim hardupBound As Double      'converted upper limit in input unit
                Dim doubleValue As Double

                'lower and upper bound are in base unit

                If getDependingParam() Is Nothing Or currentUnit.getUnitType.Equals(mParameterBaseUnit.getUnitType) Then

                    hardlowBound = currentUnit.convertFrom(mHardLowerBound, mParameterBaseUnit)
                    hardupBound = currentUnit.convertFrom(mHardUpperBound, mParameterBaseUnit)
                    doubleValue = currentUnit.convertFrom(value, mParameterBaseUnit)

                Else
                    'only for mole and percentage conversion
                    hardlowBound = currentUnit.getUnitType.convertFrom(mHardLowerBound, mParameterBaseUnit, currentUnit, getDependingParam().getDoubleValue)
                    hardupBound = currentUnit.getUnitType.convertFrom(mHardUpperBound, mParameterBaseUnit, currentUnit, getDependingParam().getDoubleValue)
                    doubleValue = currentUnit.getUnitType.convertFrom(value, mParameterBaseUnit, currentUnit, getDependingParam().getDoubleValue)

                End If

                ' Message arguments in order: name, value, lower bound, unit, upper bound, unit,
                ' all in currentUnit.
                If checkLimit Then
                    Throw New OutOfHardLimitsException(String.Format(Messages.getTranslatedMsgDesc(Messages.ERR_OUT_OF_HARD_LIMITS), ParamName, doubleValue.ToString, hardlowBound.ToString, currentUnit.ToString, hardupBound.ToString, currentUnit.ToString))
                Else
                    Trace.WriteLine(String.Format(Messages.getTranslatedMsgDesc(Messages.LIMIT_CHECK_SUPPRESSED), ParamName, doubleValue.ToString, hardlowBound.ToString, currentUnit.ToString, hardupBound.ToString, currentUnit.ToString), TraceEventType.Warning.ToString)
                End If

            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns the warning text, which is empty when everything is within limits. It also sets
        ''' OutofSoftLimit and, for inputs, forwards the text through markOutOfSoftLimits. value is
        ''' in the base unit, and currentUnit only shapes the message.
        ''' </summary>
        Public Function getValidityAgainstSoftLimits(ByVal value As Double, ByVal currentUnit As Unit) As String
            ' only do soft limit check 
            Dim warning As String = ""

            ' need also check the related parameters' soft limits.
            ' for other related parameters which can be dependent or independent on this parameter
            Try

                ' Any exception inside this Try, including one from resolving or checking related
                ' parameters, is discarded, and the warning built so far is used.
                Dim mRelatedParams As List(Of Parameter) = getSoftLimitCheckParams()

                ' Strict comparisons as for the hard limits; with soft limits 10 and 50, a value
                ' of 60 yields a warning while 50 does not.
                If ((value < getLowerBound) Or (value > getUpperBound)) Then


                    Dim warningLowBound As Double
                    Dim warningUpBound As Double
                    Dim doubleValue As Double

                    If getDependingParam() Is Nothing Or currentUnit.getUnitType.Equals(mParameterBaseUnit.getUnitType) Then
                        warningLowBound = currentUnit.convertFrom(getLowerBound, mParameterBaseUnit)
                        warningUpBound = currentUnit.convertFrom(getUpperBound, mParameterBaseUnit)
                        doubleValue = currentUnit.convertFrom(value, mParameterBaseUnit)
                    Else
                        'only for mole and percentage conversion
                        warningLowBound = currentUnit.getUnitType.convertFrom(getLowerBound, mParameterBaseUnit, currentUnit, getDependingParam.getDoubleValue)
                        warningUpBound = currentUnit.getUnitType.convertFrom(getUpperBound, mParameterBaseUnit, currentUnit, getDependingParam().getDoubleValue)
                        doubleValue = currentUnit.getUnitType.convertFrom(value, mParameterBaseUnit, currentUnit, getDependingParam.getDoubleValue)
                    End If


                    warning = String.Format(Messages.getTranslatedMsgDesc(Messages.WARNING_OUT_OF_SOFT_LIMITS), ParamName, _
                                            doubleValue.ToString, warningLowBound.ToString, currentUnit.ToString, _
                                            warningUpBound.ToString, currentUnit.ToString)

                End If

                ' With exactly one related parameter, that parameter is checked recursively in its
                ' own first unit; if it is out of range, a message naming both parameters is
                ' appended on a new line, with the bounds shown in that parameter's current unit.
                If mRelatedParams.Count = 1 Then
                    If mRelatedParams(0).getValidityAgainstSoftLimits(mRelatedParams(0).getDoubleValue, mRelatedParams(0).getParameterUnits(0)).Length > 0 Then
                        Dim relatedParamLowBound As Double = mRelatedParams(0).getCurrentUnit.convertFrom(mRelatedParams(0).getLowerBound, mRelatedParams(0).getParameterBaseUnit)
                        Dim relatedParamUpBound As Double = mRelatedParams(0).getCurrentUnit.convertFrom(mRelatedParams(0).getUpperBound, mRelatedParams(0).getParameterBaseUnit)
                        ' This value uses plain unit conversion even when this parameter has a
                        ' depending parameter.
                        Dim doubleValue As Double = currentUnit.convertFrom(value, mParameterBaseUnit)

                        If warning.Length > 0 Then
                            warning += vbNewLine
                        End If
                        warning += String.Format(Messages.getTranslatedMsgDesc(Messages.WARNING_OUT_OF_SOFT_LIMITS_RELATED_PARAMS), Me.ParamName, doubleValue.ToString, _
                                               mRelatedParams(0).ParamName, relatedParamLowBound.ToString, mRelatedParams(0).getCurrentUnit.ToString, relatedParamUpBound.ToString, _
                                               mRelatedParams(0).getCurrentUnit.ToString)

                    End If
                ElseIf mRelatedParams.Count > 1 Then
                    ' With several related parameters, each visible input updates its own flag and
                    ' listener marks, but their warnings are not added to this result.
                    For Each param As Parameter In mRelatedParams
                        If Not (param.IsOutput Or (Not param.IsVisible)) Then
                            param.getValidityAgainstSoftLimits(param.getDoubleValue, param.getParameterUnits(0))
                        End If
                    Next
                End If


            Catch ex As Exception

            End Try

            If warning.Length > 0 Then
                OutofSoftLimit = True
            Else
                OutofSoftLimit = False
            End If

            ' Outputs never forward soft-limit marks to listeners, though their flag is still set
            ' above.
            If Not IsOutput Then
                markOutOfSoftLimits(warning)
            End If


            Return warning
        End Function

        ''' <summary>
        ''' Converts the stored base-unit value into currentUnit; isIntervalValue is passed through
        ''' to the unit conversion.
        ''' </summary>
        Public Overrides Function getModelValue(ByRef currentUnit As Unit, Optional ByVal isIntervalValue As Boolean = False) As Double
            Dim doubleValue As Double = 0
            If getDependingParam() Is Nothing Then
                ' Two MolPerLiter cases: when converting into it, the target's convertFrom is
                ' used; when the base unit is MolPerLiter, its own convertTo is used. Both need
                ' the molecular weight set for this parameter's name just before.
                If TypeOf currentUnit Is MolPerLiter Then
                    MolPerLiter.molecular_weight = WaterSpecs.get_molecular_weight(Me.ParamName)
                    doubleValue = currentUnit.convertFrom(mParamValue, mParameterBaseUnit, isIntervalValue)
                ElseIf TypeOf mParameterBaseUnit Is MolPerLiter Then
                    MolPerLiter.molecular_weight = WaterSpecs.get_molecular_weight(Me.ParamName)
                    doubleValue = CType(mParameterBaseUnit, MolPerLiter).convertTo(mParamValue, currentUnit, isIntervalValue)
                Else
                    doubleValue = currentUnit.convertFrom(mParamValue, mParameterBaseUnit, isIntervalValue)
                End If

            Else
                ' A depending parameter's current value is passed into the conversion.
                doubleValue = currentUnit.convertFrom(mParamValue, mParameterBaseUnit, getDependingParam.getDoubleValue, isIntervalValue)
            End If
            Return doubleValue
        End Function

        ''' <summary>
        ''' This method is to get the value of the parameter with a direction
        ''' </summary>
        ''' <param name="u">Unit that value needs to be returned in</param>
        ''' <param name="displayFormat"></param>
        ''' <returns>Value in String</returns>
        ''' <remarks></remarks>
        Public Function getViewValue(ByVal u As Unit, Optional ByVal isIntervalValue As Boolean = False, Optional ByVal displayFormat As String = Nothing) As String
            'Return The parameter value in String with the specific unit in GUI
            Return getViewValue(mParamValue, u, mParameterBaseUnit, isIntervalValue, displayFormat)
        End Function

        ''' <summary>
        ''' This method is to get the value of the parameter with a direction
        ''' </summary>
        ''' <param name="value">Value of the GUI parameter</param>
        ''' <param name="u">Unit that value needs to be returned in</param>
        ''' <param name="displayFormat"></param>
        ''' <returns>Value in String</returns>
        ''' <remarks></remarks>
        Public Function getViewValue(ByVal value As Double, ByVal u As Unit, Optional ByVal isIntervalValue As Boolean = False, Optional ByVal displayFormat As String = Nothing) As String
            'Return The parameter value in String with the specific unit in GUI
            Return getViewValue(value, u, mParameterBaseUnit, isIntervalValue, displayFormat)
        End Function

        ''' <summary>
        ''' Converts value from oldUnit to currentUnit, then formats it. Without displayFormat the
        ''' significant-digit rules of getProperDisplayOfDouble apply; otherwise displayFormat is
        ''' used as a .NET numeric format string in the current culture.
        ''' </summary>
        Public Function getViewValue(ByVal value As Double, ByVal currentUnit As Unit, ByVal oldUnit As Unit, ByVal isIntervalValue As Boolean, ByVal displayFormat As String) As String

            'only for base unit is percentage

            Dim doubleValue As Double = 0
            If getDependingParam() Is Nothing Then

                If TypeOf currentUnit Is MolPerLiter Then
                    MolPerLiter.molecular_weight = WaterSpecs.get_molecular_weight(Me.ParamName)
                    doubleValue = currentUnit.convertFrom(value, oldUnit, isIntervalValue)
                Else
                    If TypeOf oldUnit Is MolPerLiter Then
                        MolPerLiter.molecular_weight = WaterSpecs.get_molecular_weight(Me.ParamName)
                        doubleValue = CType(oldUnit, MolPerLiter).convertTo(value, currentUnit, isIntervalValue)
                    Else
                        doubleValue = currentUnit.convertFrom(value, oldUnit, isIntervalValue)
                    End If
                End If
            Else
                doubleValue = currentUnit.convertFrom(value, oldUnit, getDependingParam.getDoubleValue, isIntervalValue)
            End If

            Dim displayValue As String
            If displayFormat Is Nothing Then
                ' mSigDigits is converted from text to Integer for this call.
                displayValue = getProperDisplayOfDouble(doubleValue, mSigDigits)
            Else
                displayValue = doubleValue.ToString(displayFormat)
            End If

            Return displayValue

        End Function


        ''' <summary>
        ''' Chooses plain or exponent notation from the count of integer digits (aintNum) and the
        ''' decimals carried by the Decimal conversion. With sigDigit 4 and a period as decimal
        ''' separator, the formats become 0.0000 and 0.0000e-0000: 12345 prints as 1.2345e0004,
        ''' 1.234567 as 1.2346, 0.05123456 as 5.1235e-0002, and 3.5 unchanged.
        ''' </summary>
        Public Function getProperDisplayOfDouble(ByVal d As Double, ByVal sigDigit As Integer) As String
            'if a double is between 0.0001 and 1000, it will be displayed in the forms like 0.001
            'otherwise, it will be displayed in the forms like 1.25E-3

            If Double.IsNaN(d) Or d = 0 Or d = Double.PositiveInfinity Or d = Double.NegativeInfinity Then
                Return d.ToString
            End If

            Dim number_of_digit As Integer = 4
            Dim format As String = "0."
            Dim format_with_round As String = "e-"
            Dim format_with_round_user As String = ""

            For i As Integer = 1 To sigDigit
                format &= "0"
                format_with_round &= "0"
                format_with_round_user &= "#"
            Next

            format_with_round_user &= ".##"

            ' Counts the digits before the decimal point when the absolute value is at least 1,
            ' and gives zero or less below 1; for example 0.05 gives -1.
            Dim aintNum As Integer = Math.Floor(Math.Log10(Math.Abs(d))) + 1
            ' Byte 2 of the Decimal flags word holds the scale, that is, how many decimal digits
            ' the converted value carries.
            Dim bytArr As Byte() = System.BitConverter.GetBytes(Decimal.GetBits(CDec(d))(3))
            Dim decimal_length As Integer = bytArr(2)
            ' Whole numbers use exponent form only beyond four integer digits, so 1234 prints as
            ' 1234 and 12345 as 1.2345e0004.
            If d = Math.Floor(d) Then
                If aintNum > number_of_digit Then
                    Return d.ToString(format & format_with_round, Translator.CurrentCulture)
                Else
                    Return d.ToString(Translator.CurrentCulture)
                End If
            Else
                If decimal_length > sigDigit Then
                    ' Negative values always take the exponent branch because of the d > 0.1 test;
                    ' -1.234567 prints as -1.2346e0000.
                    If aintNum <= number_of_digit And d > 0.1 Then
                        Return d.ToString(format, Translator.CurrentCulture)
                    Else
                        Return d.ToString(format & format_with_round, Translator.CurrentCulture)
                    End If
                Else
                    If aintNum > number_of_digit Then
                        Return d.ToString(format & format_with_round, Translator.CurrentCulture)
                    Else
                        Return d.ToString(Translator.CurrentCulture)
                    End If
                End If
            End If


        End Function

        Public Function getParameterBaseUnit() As Unit
            Return mParameterBaseUnit
        End Function

        Public Function getParameterUnits() As Unit()
            Return mParameterUnits
        End Function

        Public Function getBaseUnitName() As String
            Return mParameterBaseUnit.getName
        End Function

        Public Function getCurrentUnitName() As String
            Return getCurrentUnit.getName
        End Function

        Public Function getCurrentUnit() As Unit
            ' Throws when mParameterUnits is Nothing or the index is out of range.
            Return mParameterUnits(mCurrentUnitIndex)
        End Function

        ''' <summary>
        ''' Returns Nothing rather than an empty array when there are no units.
        ''' </summary>
        Public Function getUnitsName() As String()
            If mParameterUnits IsNot Nothing AndAlso mParameterUnits.Count > 0 Then
                Dim s(mParameterUnits.Count - 1) As String
                For i As Integer = 0 To mParameterUnits.Count - 1
                    s(i) = mParameterUnits(i).getName
                Next
                Return s
            Else
                Return Nothing
            End If

        End Function

        Public Sub setParameterUnits(ByVal parameterUnits() As Unit)
            mParameterUnits = parameterUnits
        End Sub

        Public Sub setBaseUnit(ByVal paramUnit As Unit)
            mParameterBaseUnit = paramUnit
        End Sub

        Public Function getLowerBound() As Double
            Return mLowerBound
        End Function

        Public Sub setLowerBound(ByVal lowerBound As Double)
            Me.mLowerBound = lowerBound
        End Sub

        Public Function getUpperBound() As Double
            Return mUpperBound
        End Function

        Public Sub setUpperBound(ByVal upperBound As Double)
            Me.mUpperBound = upperBound
        End Sub

        ''' <summary>
        ''' Both bounds are in the base unit; no check that lower is below upper.
        ''' </summary>
        Public Sub setSoftLimits(ByVal lowerBound As Double, ByVal upperBound As Double)
            Me.mLowerBound = lowerBound
            Me.mUpperBound = upperBound
        End Sub

        ''' <summary>
        ''' Base-unit hard bounds, set without an ordering check.
        ''' </summary>
        Public Sub setHardLimits(ByVal lowerBound As Double, ByVal upperBound As Double)
            Me.mHardLowerBound = lowerBound
            Me.mHardUpperBound = upperBound
        End Sub

        Public Function getHardUpperBound() As Double
            Return mHardUpperBound

        End Function

        Public Function getHardLowerBound() As Double
            Return mHardLowerBound
        End Function

        ''' <summary>
        ''' Restores the defaults so that neither limit check can fire.
        ''' </summary>
        Public Sub setNoLimits()
            mLowerBound = Double.MinValue
            mUpperBound = Double.MaxValue
            mHardLowerBound = Double.MinValue
            mHardUpperBound = Double.MaxValue
        End Sub

        ''' <summary>
        ''' This method is called by readXMLInputFile() method of the instance of XMLReader class in Boundary.java
        ''' class. It is telling how to read the information from the XML format input file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub createParameterAttributes()
            ' Base attributes are built first; the three added here are the ones
            ' readParamInputAttributes reads back.
            MyBase.createParameterAttributes()
            ' The value is written with the case culture, which readParamInputAttributes parses it with.
            paramAttributes.Add(New XAttribute("currentValue", mParamValue.ToString(controller.DataController.getCorrosionCase.getCultureInfo)))
            If (mParameterUnits IsNot Nothing) Then
                ' displayUnit is written only when units exist, while unitIndex is always written.
                paramAttributes.Add(New XAttribute("displayUnit", mParameterUnits(mCurrentUnitIndex).ToString))
            End If
            paramAttributes.Add(New XAttribute("unitIndex", mCurrentUnitIndex.ToString))
        End Sub

        ''' <summary>
        ''' Reads a saved case node. unitIndex and currentValue must be present, because their Value
        ''' is read without a Nothing test; the value is parsed with the case culture it was written
        ''' with.
        ''' </summary>
        Public Overrides Sub readParamInputAttributes()
            MyBase.readParamInputAttributes()
            Dim str As String = mParamInputNode.Attribute("unitIndex").Value
            mCurrentUnitIndex = Integer.Parse(str)
            mParamValue = Double.Parse(mParamInputNode.Attribute("currentValue").Value, controller.DataController.getCorrosionCase.getCultureInfo)

            If Not mParamInputNode.Attribute("unitType") Is Nothing Then
                Dim typeField As FieldInfo
                ' unitType names a public static field of the type found through
                ' UnitType.getAssemblyName, and its base unit replaces the current one; a name
                ' that matches no field leaves typeField Nothing, and the next line throws.
                typeField = Type.GetType(UnitType.getAssemblyName).GetField(mParamInputNode.Attribute("unitType").Value)
                mParameterBaseUnit = CType(typeField.GetValue(Nothing), UnitType).getBaseUnit()
            End If

            If Not mParamInputNode.Attribute("units") Is Nothing Then
                Dim unitField As FieldInfo
                ' units names a public static Unit array field found the same way; that array is
                ' shared, not copied.
                unitField = Type.GetType(Unit.getAssemblyName).GetField(mParamInputNode.Attribute("units").Value)
                mParameterUnits = CType(unitField.GetValue(Nothing), Unit())
            End If

            If Not mParamInputNode.Attribute("hasResult") Is Nothing Then
                HasResult = Boolean.Parse(mParamInputNode.Attribute("hasResult").Value)
            End If

            'need get unit first before any validation check.
            If mParameterUnits IsNot Nothing Then
                ' The hard check throws here, so a saved value outside the hard limits raises
                ' OutOfHardLimitsException out of loading after the value has already been stored.
                getValidityAgainstHardLimits(mParamValue, mParameterUnits(0), True)
                ' The flag is set from the returned text, matching what the check itself records.
                If getValidityAgainstSoftLimits(mParamValue, mParameterUnits(0)).Length > 0 Then
                    OutofSoftLimit = True
                Else
                    OutofSoftLimit = False
                End If
            End If

        End Sub

        ''' <summary>
        ''' Resets to a parameter with no limits, the null unit type's base unit, and the ph_units
        ''' list at index 0.
        ''' </summary>
        Public Overrides Sub populateAttributeManual()
            MyBase.populateAttributeManual()
            setNoLimits()
            mParameterBaseUnit = UnitType.NULLTYPE.getBaseUnit()
            mParameterUnits = Unit.ph_units
            mCurrentUnitIndex = 0
        End Sub

        ''' <summary>
        ''' Runs when the depending parameter notifies, and acts only for inputs that have a
        ''' depending parameter. The stored value is re-expressed as a mole percentage using the
        ''' sender's previous value, then converted to bar with the sender's new value and stored
        ''' through setValue(Object), which checks hard limits, recalculates and notifies this
        ''' parameter's listeners. sender must be a Parameter, or the cast throws
        ''' InvalidCastException.
        ''' </summary>
        Public Sub onParamValueChanged(ByRef sender As AbstractParameter) Implements ParameterValueChangeListener.onParamValueChanged
            Dim consistentSet As Boolean = True

            If (getDependingParam() IsNot Nothing AndAlso consistentSet And Not IsOutput) Then
                'for soluble gas pressure

                Dim gasConcen As Double = CType(sender, Parameter).OldValue
                Dim pressure As Double = UnitType.PERCENT.convertFrom(Me.mParamValue, mParameterBaseUnit, Unit.MOL_PERCENTAGE, gasConcen)
                Dim pressureInBar As Double = UnitType.PERCENT.convertTo(pressure, Unit.MOL_PERCENTAGE, Unit.BAR, sender.getDoubleValue)
                setValue(CObj(pressureInBar))

            End If


        End Sub


        ''' <summary>
        ''' Forwards the soft-limit text only to listeners that implement
        ''' ParameterValueChangeListener and are not parameters, so dependent parameters registered
        ''' as listeners are skipped.
        ''' </summary>
        Public Sub markOutOfSoftLimits(resultOfCheck As String) Implements ParameterValueChangeListener.markOutOfSoftLimits
            If mValueChangeListeners IsNot Nothing Then
                For Each listener As IListener In mValueChangeListeners
                    If TypeOf listener Is ParameterValueChangeListener And TypeOf listener Is Parameter = False Then
                        CType(listener, ParameterValueChangeListener).markOutOfSoftLimits(resultOfCheck)
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' This method is called by readXMLInputFile() method of the instance of XMLReader class in Boundary class.
        ''' It is telling how to read the information from the XML format input file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub readParamAttributes(ByVal isOverwriting As Boolean)
            ' Base attributes are read first; unit type and units are then set before
            ' applyConfiguration(Me) runs.
            MyBase.readParamAttributes(isOverwriting)

            If Not mXMLNode.Attribute("unitType") Is Nothing Then
                Dim typeField As FieldInfo
                typeField = Type.GetType(UnitType.getAssemblyName).GetField(mXMLNode.Attribute("unitType").Value)
                mParameterBaseUnit = CType(typeField.GetValue(Nothing), UnitType).getBaseUnit()

            End If

            If Not mXMLNode.Attribute("units") Is Nothing Then
                Dim unitField As FieldInfo
                unitField = Type.GetType(Unit.getAssemblyName).GetField(mXMLNode.Attribute("units").Value)
                mParameterUnits = CType(unitField.GetValue(Nothing), Unit())

            End If
            ' The unit index and defaultValue are taken only when isOverwriting, but currentValue,
            ' limits and the remaining attributes are read either way.
            If isOverwriting And Not mXMLNode.Attribute("unitIndex") Is Nothing Then
                Dim str As String = mXMLNode.Attribute("unitIndex").Value
                mCurrentUnitIndex = Integer.Parse(str)
            End If

            ' Runs between the unit settings above and the value and limit settings below.
            controller.DataController.applyConfiguration(Me)

            If isOverwriting And Not mXMLNode.Attribute("defaultValue") Is Nothing Then
                ' Parsed with the default culture, unlike readParamInputAttributes, which uses the
                ' case culture.
                mParamValue = Double.Parse(mXMLNode.Attribute("defaultValue").Value, controller.DataController.DEFAULT_CULTURE.NumberFormat)
            End If


            'if it is defined in the case use it
            If Not mXMLNode.Attribute("currentValue") Is Nothing Then
                ' currentValue, when present, wins over defaultValue because it is read second.
                mParamValue = Double.Parse(mXMLNode.Attribute("currentValue").Value, controller.DataController.DEFAULT_CULTURE.NumberFormat)
            End If

            If Not mXMLNode.Attribute("isParametric") Is Nothing Then
                IsParametric = Boolean.Parse(mXMLNode.Attribute("isParametric").Value)
            End If

            'read the hard limit from GUI setting file
            If Not mXMLNode.Attribute("hardLimit") Is Nothing Then
                ' The format is two space-separated numbers in the base unit, where the second may
                ' be max in any letter case; for example "0 max" gives the range 0 to
                ' Double.MaxValue. Anything other than exactly two parts is ignored and the
                ' existing hard limits stay.
                Dim lh() As String = mXMLNode.Attribute("hardLimit").Value.Split(" ")
                If lh.Length() = 2 Then
                    mHardLowerBound = Double.Parse(lh(0), controller.DataController.DEFAULT_CULTURE.NumberFormat)
                    If String.Compare(lh(1), "max", True) = 0 Then
                        mHardUpperBound = Double.MaxValue
                    Else
                        mHardUpperBound = Double.Parse(lh(1), controller.DataController.DEFAULT_CULTURE.NumberFormat)
                    End If
                End If
            End If

            'and the soft limits
            If Not mXMLNode.Attribute("softLimit") Is Nothing Then
                ' Same format as hardLimit but without the two-part test, so a single value makes
                ' lh(1) throw IndexOutOfRangeException.
                Dim lh() As String = mXMLNode.Attribute("softLimit").Value.Split(" ")
                mLowerBound = Double.Parse(lh(0), controller.DataController.DEFAULT_CULTURE.NumberFormat)
                If String.Compare(lh(1), "max", True) = 0 Then
                    mUpperBound = Double.MaxValue
                Else
                    mUpperBound = Double.Parse(lh(1), controller.DataController.DEFAULT_CULTURE.NumberFormat)
                End If
            End If

            If Not mXMLNode.Attribute("significantDigits") Is Nothing Then
                mSigDigits = mXMLNode.Attribute("significantDigits").Value
            End If

            If Not mXMLNode.Attribute("toolTips") Is Nothing Then
                ' The XML newline placeholder is turned into real line breaks.
                mToolTips = mXMLNode.Attribute("toolTips").Value.Replace(NameList.XML_NEW_LINE_CHAR, vbNewLine)

            End If


            If Not mXMLNode.Attribute("softLimitCheckParams") Is Nothing Then
                ' "A, B" becomes the names A and B; a new list object replaces the old one, so
                ' clones sharing the old list keep it.
                Dim param_list() As String = mXMLNode.Attribute("softLimitCheckParams").Value.Split(",")
                For i As Integer = 0 To param_list.Length - 1
                    param_list(i) = param_list(i).Trim
                Next
                mSoftLimitCheckParams = param_list.ToList
            End If

        End Sub

        ''' <summary>
        ''' Reads the same settings as readParamAttributes, but from a settings table row; each
        ''' column is optional and DBNull values are skipped. Here unitIndex and defaultValue are
        ''' read unconditionally, and currentValue again wins over defaultValue.
        ''' </summary>
        Public Overrides Sub readDefaultValue_Settings(row As DataRow)
            MyBase.readDefaultValue_Settings(row)


            Dim typeField As FieldInfo
            If row.Table.Columns.Contains("unitType") AndAlso row("unitType") IsNot DBNull.Value Then
                typeField = Type.GetType(UnitType.getAssemblyName).GetField(CStr(row("unitType")))
                mParameterBaseUnit = CType(typeField.GetValue(Nothing), UnitType).getBaseUnit()
            End If

            Dim unitField As FieldInfo
            If row.Table.Columns.Contains("units") AndAlso row("units") IsNot DBNull.Value Then
                unitField = Type.GetType(Unit.getAssemblyName).GetField(CStr(row("units")))
                mParameterUnits = CType(unitField.GetValue(Nothing), Unit())
            End If

            If row.Table.Columns.Contains("unitIndex") AndAlso row("unitIndex") IsNot DBNull.Value Then
                mCurrentUnitIndex = Integer.Parse(CStr(row("unitIndex")))
            End If

            If row.Table.Columns.Contains("defaultValue") AndAlso row("defaultValue") IsNot DBNull.Value Then
                mParamValue = Double.Parse(CStr(row("defaultValue")), controller.DataController.DEFAULT_CULTURE.NumberFormat)
            End If

            If row.Table.Columns.Contains("currentValue") AndAlso row("currentValue") IsNot DBNull.Value Then
                mParamValue = Double.Parse(CStr(row("currentValue")), controller.DataController.DEFAULT_CULTURE.NumberFormat)
            End If

            If row.Table.Columns.Contains("isParametric") AndAlso row("isParametric") IsNot DBNull.Value Then
                IsParametric = Boolean.Parse(CStr(row("isParametric")))
            End If

            'read the hard limit from GUI setting file
            If row.Table.Columns.Contains("hardLimit") AndAlso row("hardLimit") IsNot DBNull.Value Then
                ' Same "low high" format as the XML attribute, with max allowed for the upper
                ' bound.
                Dim lh() As String = row("hardLimit").Split(" ")
                If lh.Length() = 2 Then
                    mHardLowerBound = Double.Parse(lh(0), controller.DataController.DEFAULT_CULTURE.NumberFormat)
                    If String.Compare(lh(1), "max", True) = 0 Then
                        mHardUpperBound = Double.MaxValue
                    Else
                        mHardUpperBound = Double.Parse(lh(1), controller.DataController.DEFAULT_CULTURE.NumberFormat)
                    End If
                End If
            End If

            'and the soft limits
            If row.Table.Columns.Contains("softLimit") AndAlso row("softLimit") IsNot DBNull.Value Then
                ' No two-part test, so a single value throws on lh(1).
                Dim lh() As String = row("softLimit").Split(" ")
                mLowerBound = Double.Parse(lh(0), controller.DataController.DEFAULT_CULTURE.NumberFormat)
                If String.Compare(lh(1), "max", True) = 0 Then
                    mUpperBound = Double.MaxValue
                Else
                    mUpperBound = Double.Parse(lh(1), controller.DataController.DEFAULT_CULTURE.NumberFormat)
                End If
            End If

            If row.Table.Columns.Contains("significantDigits") AndAlso row("significantDigits") IsNot DBNull.Value Then
                mSigDigits = CStr(row("significantDigits"))
            End If

            If row.Table.Columns.Contains("toolTips") AndAlso row("toolTips") IsNot DBNull.Value Then
                ' Tool tips from the table are taken verbatim, without the newline-placeholder
                ' replacement done for XML.
                mToolTips = CStr(row("toolTips"))
            End If
        End Sub

        ''' <summary>
        ''' Updates the first settings row whose name equals mParamName with the current base-unit
        ''' value and unit index. Columns missing from the table are skipped, and no row is added
        ''' when none matches.
        ''' </summary>
        Public Overrides Sub writeValue_Setting() 'SettingSerializable
            Dim findRow = From p In controller.DataController.settingsManager.Data.Tables("Parameter")
                Where p.Field(Of String)("name") = mParamName

            If findRow IsNot Nothing Then
                'this parameter exists in the setting table
                Dim row As DataRow = findRow.FirstOrDefault

                If row IsNot Nothing Then
                    If row.Table.Columns.Contains("currentValue") Then
                        row("currentValue") = Me.mParamValue
                    End If
                    If row.Table.Columns.Contains("unitIndex") Then
                        row("unitIndex") = Me.mCurrentUnitIndex
                    End If

                End If
            End If

        End Sub


        ''' <summary>
        ''' Builds a new list on each call by looking each stored name up in the owning model's
        ''' case; Nothing and empty names are skipped.
        ''' </summary>
        Public Function getSoftLimitCheckParams() As List(Of Parameter)

            If mSoftLimitCheckParams.Count = 0 Then
                Return New List(Of Parameter)
            Else
                Dim r As New List(Of Parameter)
                For Each n As String In mSoftLimitCheckParams
                    If Not (n Is Nothing) And Not n.Equals("") Then
                        Dim p As Parameter = mUser.getCorrosionCase.getParameter(n)
                        r.Add(p)
                    End If
                Next
                Return r
            End If
        End Function

        ''' <summary>
        ''' Empty means no dependency; getDependingParam looks the name up in the case on each call
        ''' instead of caching the object.
        ''' </summary>
        Private mDependingParamName As String = ""
        Public Function getDependingParam() As Parameter

            If (Not mDependingParamName Is Nothing) And (Not mDependingParamName.Equals("")) Then
                Return mUser.getCorrosionCase.getParameter(mDependingParamName)
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Stores the name and subscribes to that parameter, which must already exist in the case,
        ''' because the lookup result is used directly.
        ''' </summary>
        Public Sub setDependingParam(name As String)

            setDependingParamName(name)
            getDependingParam.registerListener(Me)
        End Sub

        ''' <summary>
        ''' Stores only the name without subscribing, so conversions use the dependency but
        ''' onParamValueChanged is not called; cloneProperties relies on this.
        ''' </summary>
        Public Sub setDependingParamName(name As String)
            mDependingParamName = name
        End Sub

        Public Function getDependingParamName() As String
            Return mDependingParamName
        End Function

        Public Overrides Sub writeTxtCaseFile(fileWrite As System.IO.StreamWriter)
            MyBase.writeTxtCaseFile(fileWrite)
            ' Written with the current culture's default number format.
            fileWrite.WriteLine(mParamValue.ToString)
        End Sub

        'Override http://www.4guysfromrolla.com/webtech/090399-1.shtml
        Public Overrides Function toCaseFileString() As String
            ' Uses the shared case-file number format, independent of any culture setting.
            Return mParamValue.ToString(AbstractModel.caseFileNumberFormat)
        End Function

        Public Overrides Function getStringValue() As String
            Dim tmp As System.Globalization.CultureInfo = controller.DataController.getCultureInfo
            ' Formats with the current thread culture.
            Return mParamValue.ToString()
        End Function

        Public Function getXmlStringValue() As String
            Dim tmp As System.Globalization.CultureInfo = mUser.getCorrosionCase().getCultureInfo()
            ' Formats with the case culture, consistent with createParameterAttributes.
            Return mParamValue.ToString(tmp.NumberFormat)
        End Function

        Public Overrides Function getValue() As Object
            Return getDoubleValue()
        End Function

        Public Overrides Function toCommentsString() As String
            ' Appends the base unit in the form " / (unit)" only when the parameter has one.
            If hasUnit Then
                Return DisplayName & " / (" & mParameterBaseUnit.ToString & ")"
            Else
                Return DisplayName
            End If
        End Function


        'This will return the Display name. "/unit" is appended when mParamBaseUnit != "".
        ' E.x. toCommentsString("My functions ", ...) = "My functions Inlet flow / (meter3sec-1)."
        Public Overrides Function toCommentsString(ByVal text As String, ByVal location As TextLocation) As String
            ' A Nothing text falls back to the plain form.
            If text Is Nothing Then
                Return toCommentsString()
            End If

            ' For a location other than the three listed, the function ends without a Return and
            ' yields Nothing.
            Select Case location
                Case TextLocation.Prefix
                    If hasUnit Then
                        Return text & " " & DisplayName & " / (" & mParameterBaseUnit.ToString & ")"
                    Else
                        Return text & " " & DisplayName
                    End If
                ' For example, DisplayName Flow, text "in" and base unit m3 give "Flow in m3";
                ' with no unit, the text is joined without a space.
                Case TextLocation.Infix
                    If hasUnit Then
                        Return DisplayName & " " & text & " " & mParameterBaseUnit.ToString
                    Else
                        Return DisplayName & text
                    End If
                Case TextLocation.Suffix
                    If hasUnit Then
                        Return DisplayName & " / (" & mParameterBaseUnit.ToString & ") " & text
                    Else
                        Return DisplayName & " " & text
                    End If
            End Select

        End Function

        ''This will return prefix + DisplayName + Infix + mParamBaseUnit + suffix. "/unit" is appended when mParamBaseUnit != "".
        Public Overrides Function toCommentsString(ByVal prefix As String, ByVal infix As String, ByVal suffix As String) As String
            'Note: right now, this and previous methods are exactly the same. But I'm still retaining both, 
            'Just in case we have reason to change this later.

            If hasUnit Then
                ' Without a unit, prefix, infix and suffix are all dropped and only DisplayName is
                ' returned.
                Return prefix & DisplayName & infix & mParameterBaseUnit.ToString & suffix
            Else
                Return DisplayName
            End If
        End Function

        Public Overrides Function toCommentsString(ByRef u As Unit) As String
            ' Uses the internal ParamName rather than DisplayName, and always adds the given unit.
            Return ParamName & " / (" & u.ToString & ")"
        End Function

        ''' <summary>
        ''' Writes one row starting at column: the name, the value formatted in the current unit,
        ''' the unit's name, and a soft-limit note when OutofSoftLimit is set.
        ''' </summary>
        Public Overrides Sub writeInExcel(sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer)
            ' 1. read the param value
            sheet.Cells(row, column).value = mParamName
            sheet.Cells(row, column + 1).value = getViewValue(getCurrentUnit, , Nothing)
            sheet.Cells(row, column + 2).value = getCurrentUnitName()

            sheet.Cells(row, column + 3).value = If(OutofSoftLimit, "Input Parameter out of program soft-limit", "")
            ' 2. write to excel file based on the location

        End Sub

        ''' <summary>
        ''' Copies settings into p. The units array, the soft-limit name list and the input node are
        ''' shared by reference, so later in-place changes through one parameter are seen by the
        ''' other until setParameterUnits or reading softLimitCheckParams replaces them. The base
        ''' unit is not copied here; Clone passes it to the constructor.
        ''' </summary>
        Public Sub cloneProperties(p As Parameter)

            p.setParameterUnits(mParameterUnits)
            p.mUpperBound = mUpperBound
            p.mLowerBound = mLowerBound
            p.mHardUpperBound = mHardUpperBound
            p.mHardLowerBound = mHardLowerBound
            p.mParamValue = mParamValue
            p.mCurrentUnitIndex = mCurrentUnitIndex
            ' Copies the name only, so p does not subscribe to the depending parameter.
            p.setDependingParamName(getDependingParamName)
            p.mSoftLimitCheckParams = mSoftLimitCheckParams
            p.mSigDigits = mSigDigits
            p.mDisplayOrder = mDisplayOrder
            p.mParamInputNode = mParamInputNode
            p.SaveResult = SaveResult
            p.mToolTips = mToolTips
        End Sub


#Region "Clone"
        ''' <summary>
        ''' Creates a copy attached to user, and the constructor registers it with that model
        ''' through addParameter when user is not Nothing. Base-class flags are copied in the
        ''' initializer, mCloneSample points back at this parameter, and cloneProperties copies the
        ''' rest.
        ''' </summary>
        Public Overrides Function Clone(user As AbstractModel) As AbstractParameter
            Dim newP As New Parameter(user, mParamName, mParameterBaseUnit) With {.mDisplayName = mDisplayName,
                .mVisible = mVisible, .FlotoolsReport = FlotoolsReport, .mIsOutput = mIsOutput, .mHasResult = mHasResult,
                .mEnabled = mEnabled, .mIsParametric = mIsParametric, .sFlag = sFlag, .mHasUseInput = mHasUseInput, .mCloneSample = Me,
                .mShowInTable = mShowInTable
                                                   }
            cloneProperties(newP)
            Return newP

        End Function
#End Region

    End Class
End Namespace
