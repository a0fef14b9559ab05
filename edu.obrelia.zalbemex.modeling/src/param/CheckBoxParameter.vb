' Provides a parameter whose value is a Windows Forms CheckState. The state is read from the
' isChecked attribute of the defaults and input nodes and written back as "true" or "false". It
' changes through setValue, which marks the owning model modified, may trigger recalculation, and
' notifies listeners. Tooltip text comes from the defaults node and is carried over by Clone.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.globalization
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports System.Xml.Linq


Namespace param
    <Serializable()>
    Public Class CheckBoxParameter
        Inherits AbstractParameter

#Region "Constructors"
        Public Sub New(ByRef user As basemodel.AbstractModel, ByVal name As String)
            MyBase.New(user, name)

        End Sub

        ''' <summary>
        ''' Sets the initial state; the two-argument constructor leaves CheckState's default,
        ''' Unchecked.
        ''' </summary>
        Public Sub New(ByVal user As basemodel.AbstractModel, ByVal name As String, ByVal check As System.Windows.Forms.CheckState)
            Me.New(user, name)
            Me.CheckStates = check
        End Sub
#End Region

#Region "Members"
        Private mCheckState As System.Windows.Forms.CheckState


        Private mToolTips As String = ""
#End Region

#Region "Properties"

        Public Property CheckStates As System.Windows.Forms.CheckState
            Get
                Return Me.mCheckState
            End Get
            Set(ByVal value As System.Windows.Forms.CheckState)
                mCheckState = value
            End Set
        End Property

        Public Property CheckBoxToolTips As String
            Get
                Return mToolTips
            End Get
            Set(ByVal value As String)
                mToolTips = value
            End Set
        End Property

#End Region

#Region "Reading Defaults"
        Public Overrides Sub readParamInputAttributes()
            MyBase.readParamInputAttributes()
            ' isChecked must be present on the input node. Only the exact text "true" gives
            ' Checked; "True" or anything else gives Unchecked, so Indeterminate never comes from
            ' input.
            If mParamInputNode.Attribute("isChecked").Value = "true" Then
                CheckStates = Windows.Forms.CheckState.Checked
            Else
                CheckStates = Windows.Forms.CheckState.Unchecked
            End If
        End Sub
        Public Overrides Sub readParamAttributes(ByVal isOverwriting As Boolean)
            MyBase.readParamAttributes(isOverwriting)

            ' The state from the defaults node is applied only when overwriting, while tooltips
            ' are always read.
            If isOverwriting And mXMLNode.Attribute("isChecked") IsNot Nothing Then
                If mXMLNode.Attribute("isChecked").Value = "true" Then
                    CheckStates = Windows.Forms.CheckState.Checked
                Else
                    CheckStates = Windows.Forms.CheckState.Unchecked
                End If
            End If

            If mXMLNode.Attribute("toolTips") IsNot Nothing Then
                ' Stored newline markers are turned back into CRLF line breaks.
                mToolTips = mXMLNode.Attribute("toolTips").Value.Replace(NameList.XML_NEW_LINE_CHAR, vbCrLf)
            End If

        End Sub

        Public Overrides Sub createParameterAttributes()
            MyBase.createParameterAttributes()
            ' Any state other than Checked, including Indeterminate, is written as "false".
            Me.paramAttributes.Add(New XAttribute("isChecked", If(Me.CheckStates = Windows.Forms.CheckState.Checked, "true", "false")))

        End Sub

#End Region

#Region "Listener handling"

        Public Overrides Sub notifyListeners(ByVal msg As String)
            ' The base ignores the message. After the value listeners, option listeners get the
            ' state name, such as "Checked", and the state itself.
            MyBase.notifyListeners(CheckStates.ToString)
            If mValueChangeListeners IsNot Nothing Then
                For Each vl As IListener In mValueChangeListeners
                    If TypeOf vl Is OptionChangeListener Then
                        CType(vl, OptionChangeListener).onOptionChange(CheckStates.ToString, CheckStates)
                    End If
                Next
            End If
        End Sub

#End Region

#Region "Value manipulation"
        Public Overrides Sub setValue(ByVal v As Object, Optional ByVal calculate As Boolean = True, Optional ByVal checkHardLimit As Boolean = True, Optional ByVal checkSoftLimit As Boolean = False)
            ' v may be a CheckState or an integer, since both are compared as Integer; for
            ' example, 1 against Unchecked (0) counts as a change. The limit flags are ignored.
            ' Only a change stores the value, marks the model modified, recalculates when
            ' calculate is True, and notifies listeners.
            If Me.CheckStates <> CInt(v) Then
                Me.CheckStates = v
                If mUser IsNot Nothing Then
                    mUser.setModified(True)
                End If
                If calculate AndAlso mUser IsNot Nothing Then mUser.autoCalculate()
                Me.notifyListeners("")
            End If
            ' The event fires on every call, whether or not the state changed.
            RaiseEvent optionChanged(Me)
        End Sub
        Public Overrides Function getValue() As Object
            Return Me.CheckStates
        End Function
#End Region

#Region "String outputting"

#End Region

#Region "Misc"
        Public Overrides Sub writeInExcel(ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer)
            sheet.Cells(row, column).value = Me.mParamName
            ' The name goes in the given cell and the state name in the cell to its right.
            sheet.Cells(row, column + 1).value = Me.CheckStates.ToString
        End Sub

        Public Sub cloneProperties(ByVal p As CheckBoxParameter)
            p.DisplayOrder = Me.DisplayOrder
            p.mToolTips = Me.mToolTips
        End Sub

        Public Overrides Function Clone(ByVal user As AbstractModel) As AbstractParameter
            ' Fields not assigned here, such as the check state, keep the values the constructor
            ' gives.
            Dim p As New CheckBoxParameter(user, mParamName)

            p.mDisplayName = mDisplayName
            p.mVisible = mVisible
            p.mIsOutput = mIsOutput
            p.mHasResult = mHasResult

            p.mEnabled = mEnabled
            p.mIsParametric = mIsParametric
            p.sFlag = sFlag
            p.mHasUseInput = mHasUseInput

            ' The copy records this instance as its source.
            p.mCloneSample = Me
            p.mShowInTable = mShowInTable

            Me.cloneProperties(p)

            Return p
        End Function

        Public Event optionChanged(ByVal sender As CheckBoxParameter)
#End Region
    End Class
End Namespace
