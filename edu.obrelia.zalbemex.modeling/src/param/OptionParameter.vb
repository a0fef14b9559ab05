Option Strict Off
Option Explicit On

Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.observer
Imports Microsoft.Office.Interop
Imports System.Reflection
Imports System.IO
Imports System.Windows.Forms

Namespace param
    ''' <summary>
    ''' Class to represent a parameter which has a set of options instead of a range of values
    ''' For examples - the choice of direct or indirect method for heat exchangers, gasoline or oil heating
    ''' options would be specified in a string array when the parameter is created and various functions are available to determine the chosen option
    ''' Note that option parameters are stored in 0-based (keeps easily plugged into arrays for computation) and converted to 1-based for UI display only
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class OptionParameter
        Inherits AbstractParameter
        Implements ParameterValueChangeListener
        'options available for selection by user
        Private mOptions() As String
        ''' <summary>
        ''' Two index spaces are in use. mCurrentIndex points into mOptions, which holds every
        ''' option. Callers, the combo box and the input file's currentSelection count only the
        ''' enabled options. For example, with options {"a","b","c"} and "b" disabled, enabled
        ''' position 1 means "c", which is mCurrentIndex 2.
        ''' </summary>
        Private mOptionEnabled() As Boolean 'flags indicating which options are enabled as selectable choices
        'index of currently chosen option in the options array
        Private mCurrentIndex As Integer
        Private mToolTips As String = ""

        ''' <summary>
        ''' optIndx is the position in the full option array, not the position among enabled
        ''' options.
        ''' </summary>
        Public Event optionChanged(ByVal optIndx As Integer, ByVal optTxt As String) '0-based settings

        ''' <summary>Sets the user of the parameter and all remaining values must be set after creating the instance</summary>
        ''' <param name="user">model object which uses this parameter</param>
        ''' <param name="name">name for the parameter</param>
        ''' <remarks></remarks>
        Public Sub New(ByRef user As AbstractModel, ByVal name As String)
            ' mOptions and mOptionEnabled stay Nothing until setOptions or readParamAttributes
            ' runs, so most members throw before then.
            MyBase.New(user, name)

        End Sub

        ''' <summary>Sets the user of the parameter and an array of options and sets the first option as default </summary>
        ''' <param name="user">model object which uses this parameter</param>
        ''' <param name="name">name for the parameter</param>
        ''' <param name="options">array of strings for options that should be available for selection by user</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal user As AbstractModel, ByVal name As String, ByVal options() As String)
            Me.New(user, name)
            'sets the options and the default current option to index of 0 in options by default
            setOptions(options)
        End Sub

        ''' <summary>Set the parameter name to default "Options" and sets the user of the parameter and an array of options</summary>
        ''' <param name="user">model object which uses this parameter</param>
        ''' <param name="options">array of strings for options that should be available for selection by user</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal user As AbstractModel, ByVal options() As String)
            Me.New(user, "Options", options)
        End Sub

        ''' <summary>Gets the index of current option with respect to the array which has all the options specified by user</summary>
        ''' <returns>selected option index</returns>
        ''' <remarks>intended for internal use only, index should be accessed via property currentOption</remarks>
        Public Function getOptionIndex() As Integer
            Dim arr() As String
            arr = getOptions()
            Dim ind As Integer
            ' Returns -1 if the current option is disabled, because it is then absent from the
            ' enabled list.
            ind = Array.IndexOf(arr, mOptions(mCurrentIndex))
            Return ind
        End Function

        ''' <summary>Gets the enabled options as an array of strings</summary>
        ''' <returns>array of strings. The index in this array after converting to 0-based is also the option number</returns>
        ''' <remarks></remarks>
        Public Function getOptions() As String()
            ' Array.IndexOf finds the first match, so duplicate option texts all use the first
            ' one's enabled flag.
            Return (From o As String In mOptions
                Where mOptionEnabled(Array.IndexOf(mOptions, o))).ToArray
        End Function

        ''' <summary>Gets all the options(enabled and disabled) as an array of strings</summary>
        ''' <returns>array of strings</returns>
        ''' <remarks></remarks>
        Public Function getAllOptions() As String()
            Return Me.mOptions
        End Function

        ''' <summary>Sets the specified index as the selected option</summary>
        ''' <param name="opt"> selected option index</param>
        ''' <remarks></remarks>
        ''' <example>To set the second option as the option selected by the user
        ''' Dim param1 As OptionParameter
        ''' param1.setOption(1)
        ''' <example/>
        Public Overloads Sub setOption(ByVal opt As Integer)
            ' opt counts enabled options only; a value outside that range throws
            ' IndexOutOfRangeException.
            mCurrentIndex = Array.IndexOf(mOptions, getOptions()(opt))
        End Sub

        ''' <summary>This function enables the user to change the individual options. usually for looping over all the options</summary>
        ''' <param name="opts"> selected option index</param>
        ''' <remarks></remarks>
        ''' <example>To set a new array of options for the third option parameter handled by the solution component
        ''' dim stringArray() as string = {"r, "b", "c"}
        ''' Dim param3 As OptionParameter
        ''' param3.setOptions(stringArray)
        ''' first option: "r", second option "b", third option: "c"
        ''' <example/>
        Public Sub setOptions(ByVal opts() As String)
            mOptions = opts
            ' Replacing the options re-enables every choice and resets the selection to the first,
            ' so any earlier setOptionEnabled calls are lost.
            mOptionEnabled = New Boolean(opts.Length - 1) {}
            For i As Integer = 0 To mOptionEnabled.Length - 1
                mOptionEnabled(i) = True
            Next
            mCurrentIndex = 0 'current index 0 by default
            notifyOptionsResetListeners()
        End Sub

        Public Sub setOptionEnabled(ByVal optionIndex As Integer, Optional ByVal enable As Boolean = True)
            mOptionEnabled(optionIndex) = enable
        End Sub

        Public Sub setOptionEnabled(ByVal optiontext As String, Optional ByVal enable As Boolean = True)
            ' Text not found gives index -1, which throws IndexOutOfRangeException.
            mOptionEnabled(Array.IndexOf(mOptions, optiontext)) = enable
        End Sub


        ''' <summary>sets the current array to the user specified option index</summary>
        ''' <value>current option index
        ''' 1
        ''' </value>
        ''' <returns>current option index
        ''' 1
        ''' </returns>
        ''' <remarks></remarks>
        ''' <example> To set the second option as the one selected by the user
        ''' Dim param As OptionParameter
        ''' param.currentOption = 1
        ''' <example/>
        Public Property CurrentOption() As Integer
            Get
                Return (mCurrentIndex)
            End Get
            Set(ByVal value As Integer)
                ' The value is stored as a full-array index without range checks, recalculation or
                ' listener notification.
                mCurrentIndex = value
            End Set
        End Property

        Public Property OptionParamToolTips() As String
            Get
                Return Me.mToolTips
            End Get
            Set(ByVal value As String)
                Me.mToolTips = value
            End Set
        End Property

        ''' <summary>Get the name of the primary comments as a string</summary>
        ''' <returns>string value in the comments that indicates the primary comment</returns>
        ''' <remarks></remarks>
        Public Overrides Function toCommentsString() As String
            Return (Me.ParamName)
        End Function

        ''' <summary>Sets the option chosen from the options available for this option parameter in the combobox in the GUI </summary>
        ''' <param name="sender">combobox that called this method</param>
        ''' <param name="e">event arguments that made this method get called</param>
        ''' <remarks></remarks>
        Public Function onOptionChanged(ByVal sender As Object, ByVal e As System.EventArgs) As Boolean
            'combobox indexes - 0 based
            Dim aIndex As Integer
            ' SelectedIndex counts only the enabled options shown in the combo box, so it is
            ' mapped back to the full array.
            aIndex = Array.IndexOf(mOptions, getOptions()(TryCast(sender, ComboBox).SelectedIndex))

            Dim prevIndex As Integer
            prevIndex = Me.mCurrentIndex
            If mCurrentIndex <> aIndex Then 'prevents infinite recursion because above could call autoCalculate below
                Me.mCurrentIndex = aIndex
                ' mCurrentIndex already holds the new choice while the user's check runs; on
                ' rejection it is put back so the parameter keeps its previous option.
                If Not mUser.areOptionsConsistent Then
                    Trace.WriteLine("WARNING: Chosen option " & mOptions(Me.mCurrentIndex) & " is only available in MULTICORP™ and is currently disabled. To unlock this option, please contact licensing@vendor.example", TraceEventType.Warning.ToString)
                    Me.mCurrentIndex = prevIndex
                    Return False
                End If
                Try
                    ' If calculation throws, the previous option is restored, and no event or
                    ' notification is sent.
                    mUser.autoCalculate()
                Catch ex As Exception
                    Trace.WriteLine("Failed to change option to """ & mOptions(Me.mCurrentIndex) & """ reverting back to """ & mOptions(prevIndex) & """ because " & ex.Message, TraceEventType.Error.ToString)
                    Me.mCurrentIndex = prevIndex
                    Return False
                End Try
                ' The modified flag and notifications come only after the new option is accepted
                ' and calculated.
                mUser.setModified(True)
                RaiseEvent optionChanged(aIndex, TryCast(sender, ComboBox).SelectedItem.ToString)
                notifyListeners("")
                Return True
            End If
            Return False
        End Function

        Public Overrides Sub readParamInputAttributes()
            MyBase.readParamInputAttributes()
            Dim prevIndex As Integer
            prevIndex = Me.mCurrentIndex
            ' currentSelection is stored as a position among enabled options (see
            ' createParameterAttributes), so it is mapped back to a full-array index.
            Dim sel As Integer = Integer.Parse(mParamInputNode.Attribute("currentSelection").Value)
            If sel >= 0 AndAlso sel < getOptions().Length Then
                mCurrentIndex = Array.IndexOf(getAllOptions, getOptions()(sel))
            Else
                mCurrentIndex = prevIndex
            End If
        End Sub

        Public Overrides Sub readParamAttributes(ByVal isOverwriting As Boolean)
            MyBase.readParamAttributes(isOverwriting)
            'set default selection from xml only if overwrite input is true
            If isOverwriting And mXMLNode.Attribute("defaultSelection") IsNot Nothing Then
                ' defaultSelection is read as a full-array index and is applied only when
                ' overwriting.
                mCurrentIndex = Integer.Parse(mXMLNode.Attribute("defaultSelection").Value)
            End If
            Dim strProperty As FieldInfo
            ' The options attribute names a public shared String() field on the type from
            ' NameList.getAssemblyName; an unknown name leaves strProperty as Nothing and the next
            ' line throws.
            strProperty = Type.GetType(edu.obrelia.zalbemex.modeling.globalresources.NameList.getAssemblyName).GetField(mXMLNode.Attribute("options").Value)
            mOptions = DirectCast(strProperty.GetValue(Nothing), String())
            mOptionEnabled = New Boolean(mOptions.Length - 1) {}
            For i As Integer = 0 To mOptionEnabled.Length - 1
                mOptionEnabled(i) = True
            Next
            If mXMLNode.Attribute("toolTips") IsNot Nothing Then
                ' The newline marker is turned into CRLF so a tooltip can span several lines.
                mToolTips = mXMLNode.Attribute("toolTips").Value.Replace(NameList.XML_NEW_LINE_CHAR, vbCrLf)
            End If
        End Sub

        Public Overrides Sub readDefaultValue_Settings(ByVal row As DataRow)
            MyBase.readDefaultValue_Settings(row)
            ' A DBNull cell is skipped so the existing selection is kept instead of failing to
            ' parse.
            If row.Table.Columns.Contains("defaultSelection") AndAlso row.Item("defaultSelection") IsNot System.DBNull.Value Then
                mCurrentIndex = Integer.Parse(CStr(row.Item("defaultSelection")))
            End If
            If row.Table.Columns.Contains("options") AndAlso row.Item("options") IsNot System.DBNull.Value Then
                Dim strProperty As FieldInfo
                ' The options cell names a shared String() field, the same way as the XML options
                ' attribute.
                strProperty = Type.GetType(edu.obrelia.zalbemex.modeling.globalresources.NameList.getAssemblyName).GetField(CStr(row.Item("options")))
                mOptions = DirectCast(strProperty.GetValue(Nothing), String())
            End If
            mOptionEnabled = New Boolean(mOptions.Length) {}
            For i As Integer = 0 To mOptionEnabled.Length - 1
                mOptionEnabled(i) = True
            Next
            If row.Table.Columns.Contains("toolTips") AndAlso row.Item("toolTips") IsNot System.DBNull.Value Then
                mToolTips = CStr(row.Item("toolTips"))
            End If
        End Sub

        Public Overrides Sub writeValue_Setting()
            ' Only the first row whose name matches is updated; if the currentSelection column is
            ' absent, nothing is written.
            Dim rows = From p As DataRow In DataController.settingsManager.Data.Tables("Parameter") Where p.Field(Of String)("name") = Me.mParamName
            If rows IsNot Nothing Then
                Dim row As DataRow
                row = rows.FirstOrDefault
                If row IsNot Nothing Then
                    If row.Table.Columns.Contains("currentSelection") Then
                        ' The settings table receives the full-array index, unlike the input
                        ' file's currentSelection.
                        row.Item("currentSelection") = mCurrentIndex
                    End If
                End If
            End If
        End Sub

        Public Overrides Sub createParameterAttributes()
            MyBase.createParameterAttributes()
            ' The position among enabled options is written here; it is -1 if the current option
            ' is disabled.
            paramAttributes.Add(New XAttribute("currentSelection", Array.IndexOf(getOptions(), getAllOptions()(mCurrentIndex))))
        End Sub

        ''' <summary>Notifies all the listeners present in listener list of the change in the 1) optionParameter 2) optionParameter if it is in ValueChangeListener</summary>
        ''' <remarks></remarks>
        Public Overrides Sub notifyListeners(ByVal msg As String)
            ' The base class is notified first; a listener implementing both interfaces receives
            ' both callbacks.
            MyBase.notifyListeners("")
            If mValueChangeListeners IsNot Nothing Then
                For Each Obj As IListener In mValueChangeListeners
                    If TypeOf (Obj) Is OptionChangeListener Then
                        DirectCast(Obj, OptionChangeListener).onOptionChange(Me.ParamName, Me.mCurrentIndex)
                    End If
                    If TypeOf (Obj) Is ParameterValueChangeListener Then
                        DirectCast(Obj, ParameterValueChangeListener).onParamValueChanged(Me)
                    End If
                Next
            End If
        End Sub

        Public Sub notifyOptionsResetListeners()
            If mValueChangeListeners IsNot Nothing Then
                For Each Obj As IListener In mValueChangeListeners
                    If TypeOf (Obj) Is OptionsResetListener Then
                        DirectCast(Obj, OptionsResetListener).onOptionsReset()
                    End If
                Next
            End If
        End Sub
        ''' <summary>sets the current option index to the specified index and sets the parameter as a non-parametric induced parameter</summary>
        ''' <param name="v"> index to be set</param>
        ''' <param name="calculate"></param>
        ''' <remarks>notifies all listeners about the change in the option parameter</remarks>
        Public Overrides Sub setValue(ByVal v As Object, Optional ByVal calculate As Boolean = True, Optional ByVal checkHardLimit As Boolean = True, Optional ByVal checkSoftLimit As Boolean = False)
            ' v arrives as a position among enabled options and is converted to a full-array
            ' index.
            v = Array.IndexOf(mOptions, getOptions()(CInt(v)))
            ' Setting the same option again does nothing, with no recalculation or notification.
            If mCurrentIndex <> CInt(v) Then
                If mOptionEnabled(CInt(v)) Then
                    mCurrentIndex = CInt(v)
                    mUser.setModified(True)
                    ' With calculate False, listeners are still notified and the parameter is
                    ' still marked modified.
                    If calculate Then
                        mUser.autoCalculate()
                    End If
                    notifyListeners("")
                Else
                    Throw New MulticorpException(getStringValue & " is not a valid option, so cannot be set")
                End If
            End If
        End Sub

        ''' <summary></summary>
        ''' <returns>An object containing the value of a parameter</returns>
        ''' <remarks>And object is returned so that it can be used in cases where the value can be boolean/string/integer or double</remarks>
        Public Overrides Function getValue() As Object
            ' The value is the full-array index, not the position among enabled options.
            Return getIntegerValue()
        End Function

        Public Overrides Function getIntegerValue() As Integer
            Return Me.mCurrentIndex
        End Function

        Public Overrides Function getStringValue() As String
            Return Me.mOptions(Me.mCurrentIndex)
        End Function
        ''' <summary>Write the specified option into case file</summary>
        ''' <param name="fileWrite"></param>
        ''' <remarks></remarks>
        Public Overrides Sub writeTxtCaseFile(ByVal fileWrite As StreamWriter)
            MyBase.writeTxtCaseFile(fileWrite)
            ' Case files store the full-array index.
            fileWrite.WriteLine(mCurrentIndex.ToString)
        End Sub

        Public Overrides Function toCaseFileString() As String
            Return Me.mCurrentIndex.ToString
        End Function

        ''' <summary>Writes the specified option in excel spreadsheet</summary>
        ''' <param name="sheet">specified excel sheet where value would be written</param>
        ''' <param name="row">specified row in the spreadsheet</param>
        ''' <param name="column">specified column in the spread sheet</param>
        ''' <remarks></remarks>
        Public Overrides Sub writeInExcel(ByVal sheet As Excel.Worksheet, ByVal row As Integer, ByVal column As Integer)
            sheet.Cells(row, column).value = mParamName
            ' Excel receives the option text, not its index.
            sheet.Cells(row, column + 1).value = getStringValue()
        End Sub

        'clone all the properties of the OptionParameter class
        Public Sub cloneProperties(ByVal p As OptionParameter)
            ' The option names are shared; the clone gets its own copy of the enabled flags, so
            ' enabling or disabling an option on one does not change the other.
            p.mCurrentIndex = Me.mCurrentIndex
            p.mOptions = Me.mOptions
            p.mOptionEnabled = CType(Me.mOptionEnabled.Clone(), Boolean())
            p.DisplayOrder = Me.DisplayOrder
            p.mParamInputNode = Me.mParamInputNode
            p.mToolTips = Me.mToolTips
        End Sub

        Public Overrides Function Clone(ByVal user As AbstractModel) As AbstractParameter
            Dim p As OptionParameter
            ' The constructor resets the enabled flags and the selection, so cloneProperties must
            ' run afterwards to copy them over.
            p = New OptionParameter(user, Me.mParamName, Me.mOptions)
            p.mDisplayName = Me.mDisplayName
            p.mVisible = Me.mVisible
            p.mIsOutput = Me.mIsOutput
            p.mHasResult = Me.mHasResult
            p.mEnabled = Me.mEnabled
            p.mIsParametric = Me.mIsParametric
            p.sFlag = Me.sFlag
            p.mHasUseInput = Me.mHasUseInput
            p.mCloneSample = Me
            p.mShowInTable = Me.mShowInTable
            cloneProperties(p)
            Return p
        End Function

        Public Sub markOutOfSoftLimits(ByVal resultOfCheck As String) Implements ParameterValueChangeListener.markOutOfSoftLimits
        End Sub

        ''' <summary>
        ''' Value changes from other parameters are ignored by this parameter.
        ''' </summary>
        Public Sub onParamValueChanged(ByRef sender As AbstractParameter) Implements ParameterValueChangeListener.onParamValueChanged
            'do nothing
        End Sub
    End Class
End Namespace
