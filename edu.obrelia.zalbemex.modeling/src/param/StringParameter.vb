' Holds a free-text parameter value and moves it between the model, the parameter XML, the
' settings table, case files and Excel. Values come in through setValue, the XML readers or
' readDefaultValue_Settings. They go out through modifyContent, writeValue_Setting,
' createParameterAttributes and the case-file and Excel writers. setValue notifies listeners and,
' for inputs, marks the owning model modified, while the readers fill mParamValue directly without
' notifying. Clone builds a copy bound to another model and hands the value-related fields to
' cloneProperties.
Namespace param
<Serializable()> Public Class StringParameter
    Inherits AbstractParameter

    Protected mParamValue As String

    Private mToolTips As String
    Public Property StringParamToolTips As String
        Get
            Return mToolTips
        End Get
        Set(value As String)
            mToolTips = value
        End Set
    End Property


    Public Sub New(ByVal user As edu.obrelia.zalbemex.modeling.basemodel.AbstractModel, ByVal name As String)
        MyBase.New(user, name)
        mParamValue = ""
        mToolTips = ""
    End Sub

    Public Overrides Function getStringValue() As String
        Return Me.mParamValue
    End Function

    ''' <summary>
    ''' Output parameters always take the value, notify, and mark a result as present. Inputs change
    ''' only when the text differs, so setting "abc" twice notifies and marks the model modified
    ''' once.
    ''' </summary>
    Public Overrides Sub setValue(ByVal v As Object, Optional ByVal calculate As Boolean = True,
                                  Optional ByVal checkHardLimit As Boolean = True, Optional ByVal checkSoftLimit As Boolean = False)
        If IsOutput = True Then
            mParamValue = CType(v, String)
            notifyListeners("")
            If IsOutput = True Then HasResult = True
        Else
            If Not v.ToString() = mParamValue Then
                mParamValue = CType(v, String)
                If Not mUser Is Nothing Then
                    Me.mUser.setModified(True)
                End If
                notifyListeners("")
            End If

        End If
    End Sub

    Public Overrides Function getValue() As Object
        Return getStringValue()
    End Function

    Public Overrides Sub readParamInputAttributes()
        MyBase.readParamInputAttributes()
        ' The input node must carry a currentValue attribute, because its Value is read without a
        ' check.
        Me.mParamValue = Me.mParamInputNode.Attribute("currentValue").Value
    End Sub

    Public Overrides Sub readParamAttributes(ByVal isOverwriting As Boolean)
        MyBase.readParamAttributes(isOverwriting)
        ' The default replaces the held value only when overwriting, so a reload without
        ' overwriting keeps the value already held.
        If isOverwriting Then
            Me.mParamValue = Me.mXMLNode.Attribute("defaultValue").Value
        End If
        If Me.mXMLNode.Attribute("toolTips") IsNot Nothing Then
            ' Stored tooltips encode line breaks with a placeholder, which is turned back into
            ' vbNewLine here.
            mToolTips = Me.mXMLNode.Attribute("toolTips").Value.Replace(globalresources.NameList.XML_NEW_LINE_CHAR, vbNewLine)
        End If
    End Sub
    Public Overrides Sub readDefaultValue_Settings(row As DataRow)
        MyBase.readDefaultValue_Settings(row)
        ' Each column is optional and DBNull cells are skipped. Because currentValue is applied
        ' after defaultValue, a row with defaultValue "a" and currentValue "b" leaves "b".
        If (row.Table.Columns.Contains("defaultValue") AndAlso (row("defaultValue") IsNot DBNull.Value)) Then
            mParamValue = CType(row("defaultValue"), String)
        End If
        If (row.Table.Columns.Contains("currentValue") AndAlso (row("currentValue") IsNot DBNull.Value)) Then
            mParamValue = CType(row("currentValue"), String)
        End If
        If (row.Table.Columns.Contains("toolTips") AndAlso (row("toolTips") IsNot DBNull.Value)) Then
            mToolTips = CType(row("toolTips"), String)
        End If
    End Sub
    Public Overrides Sub writeValue_Setting()
        ' Finds the settings rows whose name matches this parameter. Only the first match is
        ' updated, and nothing is written when there is no row or no currentValue column.
        Dim queryPara = From p In controller.DataController.settingsManager.Data.Tables("Parameter") Where p.Field(Of String)("name") = Me.mParamName
        If queryPara IsNot Nothing Then
            Dim paraRow As DataRow = queryPara.FirstOrDefault
            If paraRow IsNot Nothing AndAlso paraRow.Table.Columns.Contains("currentValue") Then
                paraRow("currentValue") = Me.mParamValue
            End If
        End If
    End Sub
    Public Overrides Sub createParameterAttributes()
        MyBase.createParameterAttributes()
        Me.paramAttributes.Add(New XAttribute("currentValue", Me.mParamValue))
    End Sub

    Public Overrides Sub modifyContent(ByVal xDoc As System.Xml.Linq.XDocument, ByVal xDocType As Integer, ByVal xDocPath As String)
        If xDoc Is Nothing Then
            Trace.WriteLine("XML doc is empty! Exiting modifyContent() in " & Me.GetType.FullName)
            Return
        End If
        ' Locks on the document so that writers locking the same XDocument do not interleave.
        ' Failures are traced rather than thrown, so one bad attribute does not stop the caller.
        SyncLock xDoc
            Try
                If Me.mXMLNode Is Nothing Then
                    Return
                End If
            Catch ex As Exception
                Trace.WriteLine("Error occurs when retrieving parameter '" & Me.ParamName & "'." _
                           & vbNewLine & "Details: " & ex.Message & vbNewLine & "StackTrace: " & ex.StackTrace)
            End Try
            If Me.mXMLNode IsNot Nothing Then
                Try
                    ' The element must already have a currentValue attribute; without one the call
                    ' fails and the failure is only logged.
                    Me.mXMLNode.Attribute("currentValue").SetValue(Me.mParamValue)
                Catch ex As Exception
                    Trace.WriteLine("Error occurs when modifying parameter '" & Me.ParamName & "'." _
                            & vbNewLine & "Details: " & ex.Message & vbNewLine & "StackTrace: " & ex.StackTrace)
                End Try
            End If
        End SyncLock
    End Sub

    Public Overrides Sub writeTxtCaseFile(ByVal fileWrite As System.IO.StreamWriter)
        MyBase.writeTxtCaseFile(fileWrite)
        ' The value line follows whatever the base class writes first.
        fileWrite.WriteLine(Me.mParamValue.ToString)
    End Sub

    Public Overrides Function toCaseFileString() As String
        Return Me.mParamValue
    End Function

    Public Overrides Sub writeInExcel(ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer)
        ' Writes the name in the given column and the value in the column to its right.
        sheet.Cells(row, column).value = Me.ParamName
        sheet.Cells(row, column + 1).value = Me.getStringValue
    End Sub

    ''' <summary>
    ''' Copies the value, display order, input node and tooltips onto another instance; Clone relies
    ''' on this for the fields it does not set itself.
    ''' </summary>
    Public Sub cloneProperties(p As StringParameter)
        p.mParamValue = Me.mParamValue
        p.mDisplayOrder = Me.mDisplayOrder
        p.mParamInputNode = Me.mParamInputNode
        p.mToolTips = Me.mToolTips

    End Sub

    Public Overrides Function Clone(user As basemodel.AbstractModel) As AbstractParameter
        Dim p As New StringParameter(user, Me.mParamName)
        p.mDisplayName = Me.mDisplayName
        p.mVisible = Me.mVisible
        p.FlotoolsReport = Me.FlotoolsReport
        p.mIsOutput = Me.mIsOutput
        p.mHasResult = Me.mHasResult
        p.mEnabled = Me.mEnabled
        p.mIsParametric = Me.mIsParametric
        p.sFlag = Me.sFlag
        p.mHasUseInput = Me.mHasUseInput
        ' Records the source instance the copy was made from.
        p.mCloneSample = Me
        p.mShowInTable = Me.mShowInTable
        Me.cloneProperties(p)
        Return p
    End Function


End Class
End Namespace
