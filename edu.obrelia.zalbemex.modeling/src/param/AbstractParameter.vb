' Holds the state and behaviour that every model parameter shares: display flags, the owning
' model, the XML nodes it was loaded from, and one list of listeners. Defaults come from one of
' two sources. From an XML defaults document, readDefaultValue finds the parameter's node and
' hands it to readParamAttributes. From a spreadsheet row, readDefaultValue_Settings reads them
' directly. User input comes through readInputValue and readParamInputAttributes, and writing runs
' the other way, with createXElement building a node from what createParameterAttributes collects.
' Value accessors return type defaults here, and subclasses extend the attribute methods by
' calling the base version first and then adding their own.
Imports System.Xml.Serialization
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports System.Xml
Imports System.Xml.Linq
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.globalization
Imports edu.obrelia.zalbemex.modeling.globalresources

Namespace param
    ''' <summary>
    ''' Each instance belongs to one model (mUser), whose ModelName scopes the XML lookups and whose
    ''' XPath is the base of getXPathForNode.
    ''' </summary>
    <Serializable()>
    Public MustInherit Class AbstractParameter
        Implements Globalresources.IInputFileWritable, Globalresources.IInputFileReadable, INotifier, IComparable
#Region "Constructors"
        ''' <summary>
        ''' Only the reference passed in user is stored. The name goes through the overridable
        ''' ParamName setter, so a subclass override of it already runs during base construction.
        ''' </summary>
        Public Sub New(ByRef user As basemodel.AbstractModel, ByVal name As String)
            mUser = user
            ParamName = name
        End Sub
#End Region

#Region "Members"
        ''' <summary>
        ''' Order used when the defaults give no displayOrder.
        ''' </summary>
        Protected mDisplayOrder As Integer = 1000
        Protected mUser As AbstractModel
        Protected mParamName As String
        Protected mDisplayName As String
        Protected mVisible As Boolean = True
        Protected mFlotoolsReport As Boolean = False
        Protected mIsOutput As Boolean = False
        Protected mHasResult As Boolean = False
        Protected mEnabled As Boolean = True
        Protected mNotInInputFile As Boolean = False
        Protected mIsParametric As Boolean = False

        ''' <summary>
        ''' Raw store behind SyncFlag; nothing in this class interprets the number.
        ''' </summary>
        Protected sFlag As Integer = 0
        Protected mHasUseInput As Boolean = False

        'for DOE and parametric study 
        Protected mSaveResult As Boolean = False

        'For validation 
        Protected checkLimit As Boolean = True

        ''' <summary>
        ''' Backs checkLimit. Parameter.setValue(Double, Unit) honours it, but setValue(Object) does
        ''' not.
        ''' </summary>
        Public Property CheckHardLimit As Boolean
            Get
                Return checkLimit
            End Get
            Set(value As Boolean)
                checkLimit = value
            End Set
        End Property

        ''' <summary>
        ''' False when the model does not use this parameter (default attribute isUsed); such a
        ''' parameter can be hidden.
        ''' </summary>
        Public Property IsUsed As Boolean = True

        Public Enum TextLocation
            Prefix
            Infix
            Suffix
        End Enum
        Public Enum DefaultInputSyncFlag
            NOT_IN_INPUT
            NOT_IN_DEFAULT
        End Enum

        'Listeners who will receive notice when the status of this parameter changes.
        Protected mValueChangeListeners As List(Of Observer.IListener)

        ''' <summary>
        ''' Set by Clone implementations to the parameter the copy was made from.
        ''' </summary>
        Protected mCloneSample As AbstractParameter

        Protected mShowInTable As AbstractModel.ShowInTableOptions = AbstractModel.ShowInTableOptions.NOT_GIVEN
        ''' <summary>
        ''' Node from the defaults document found by readDefaultValue; readParamAttributes and
        ''' subclass overrides read from it.
        ''' </summary>
        Protected mXMLNode As XElement
        ''' <summary>
        ''' Scratch list filled by createParameterAttributes and emptied by createXElement after
        ''' each use.
        ''' </summary>
        Protected paramAttributes As List(Of XAttribute)
        ''' <summary>
        ''' Node from the input document, found once by readInputValue and then reused.
        ''' </summary>
        Protected mParamInputNode As XElement

        Dim mShowinReport As Boolean = True
        Public Property ShowInReport As Boolean
            Get
                Return mShowinReport
            End Get
            Set(ByVal value As Boolean)
                mShowinReport = value
            End Set
        End Property

        Dim isImported As Boolean = False

#End Region

#Region "Properties"



        Public Property User() As AbstractModel
            Get
                Return mUser
            End Get
            Set(ByVal value As AbstractModel)
                mUser = value
            End Set
        End Property

        ''' <summary>
        ''' This name will be used to find these Parameters in the Flowsheet and in Txt-based input files.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks>
        ''' No special characters are allowed in a parameter name. Special characters are: 
        ''' -,.=;()
        ''' </remarks>
        Public Overridable Property ParamName() As String
            Get
                Return mParamName
            End Get
            Set(ByVal value As String)
                mParamName = value
            End Set
        End Property


        Public Property DisplayName() As String
            Get
                ' When no display name is set, the parameter name itself is looked up in the
                ' translation dictionary, so both paths return translated text.
                If mDisplayName Is Nothing Then
                    Return Translator.lookupDict(Me.ParamName)

                Else
                    Return Translator.lookupDict(mDisplayName)
                End If

            End Get
            Set(ByVal value As String)
                mDisplayName = value
            End Set
        End Property

        Public Property IsOutput As Boolean
            Get
                Return mIsOutput
            End Get
            Set(ByVal value As Boolean)
                mIsOutput = value
            End Set
        End Property

        Public Property IsParametric As Boolean
            Get
                Return mIsParametric
            End Get
            Set(ByVal value As Boolean)
                mIsParametric = value
            End Set
        End Property
        Public Property HasResult As Boolean
            Get
                Return mHasResult
            End Get
            Set(ByVal value As Boolean)
                mHasResult = value
            End Set
        End Property
        Public Property DisplayOrder() As Integer
            Get
                Return mDisplayOrder
            End Get
            Set(ByVal value As Integer)
                mDisplayOrder = value
            End Set
        End Property
        Public Property IsVisible() As Boolean
            Get
                Return mVisible
            End Get
            Set(ByVal value As Boolean)
                mVisible = value
            End Set
        End Property
        Public Property FlotoolsReport() As Boolean
            Get
                Return mFlotoolsReport
            End Get
            Set(ByVal value As Boolean)
                mFlotoolsReport = value
            End Set
        End Property
        Public Property IsEnabled() As Boolean
            Get
                Return mEnabled
            End Get
            Set(ByVal value As Boolean)
                mEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' Plain integer store; no code here gives its values a meaning.
        ''' </summary>
        Public Property SyncFlag() As Integer
            Get
                Return sFlag
            End Get
            Set(ByVal value As Integer)
                sFlag = value
            End Set
        End Property

        Public Property HasUseInput As Boolean
            Get
                Return mHasUseInput
            End Get
            Set(ByVal value As Boolean)
                ' Only a real change is passed on, so the model's IsImputComplete is set to the
                ' new value once per toggle. With no owning model the flag is just stored.
                If mHasUseInput <> value Then
                    mHasUseInput = value
                    If mUser IsNot Nothing Then
                        mUser.IsImputComplete = value
                    End If

                End If
            End Set
        End Property

        Public Property SaveResult As Boolean
            Get
                Return mSaveResult
            End Get
            Set(ByVal value As Boolean)
                mSaveResult = value
            End Set
        End Property

        Public Property CloneSample As AbstractParameter
            Get
                Return mCloneSample
            End Get
            Set(ByVal value As AbstractParameter)
                mCloneSample = value
            End Set
        End Property


        Public Property XMLInputNode() As XElement
            Get
                Return mParamInputNode
            End Get
            Set(ByVal value As XElement)
                mParamInputNode = value
            End Set
        End Property
        Public Property XMLNode() As XElement
            Get
                Return mXMLNode
            End Get
            Set(ByVal value As XElement)
                mXMLNode = value
            End Set
        End Property
        Public Property ShowInTable As AbstractModel.ShowInTableOptions
            Get
                Return mShowInTable
            End Get
            Set(ByVal value As AbstractModel.ShowInTableOptions)
                mShowInTable = value
            End Set

        End Property

        Public Property Imported As Boolean
            Get
                Return isImported
            End Get
            Set(value As Boolean)
                isImported = value
            End Set
        End Property

#End Region

#Region "Reading Defaults"

        ''' <summary>
        ''' Method to return the parameter Tag name that is used in the XML node
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function getTagName() As String
            Return "Parameter"
        End Function

        ''' <summary>
        ''' Read the attribute values  from default node  to define the parameter in the Properties table
        ''' </summary>
        ''' <param name="defaultDoc"></param>
        ''' <param name="isOverwriting"></param>
        ''' <remarks></remarks>
        Public Sub readDefaultValue(defaultDoc As XContainer, ByVal isOverwriting As Boolean) Implements Globalresources.IInputFileReadable.readDefaultValue
            ' Any failure, including a malformed attribute value inside readParamAttributes, is
            ' written to Trace with the Error category and not rethrown.
            Try
                Dim defaultParamItems As IEnumerable(Of XElement) = Nothing
                ' An element matches only when its name attribute equals this parameter's name and
                ' its parent's name attribute equals the owning model's ModelName. The tag
                ' searched is the literal "Parameter", not getTagName.
                If mParamName <> "" And mUser IsNot Nothing Then
                    defaultParamItems = From element In defaultDoc.Descendants(XName.Get("Parameter", "")) _
                           Where element.@name = mParamName And element.Parent.@name = mUser.ModelName
                End If
                ' Only a found match replaces mXMLNode, so a node kept from an earlier call is
                ' still used when the new document has none.
                If defaultParamItems.Count > 0 Then
                    mXMLNode = defaultParamItems.FirstOrDefault
                End If

                ' readParamAttributes throws when there is no node, so this early exit is what
                ' lets a parameter missing from the defaults keep its current values.
                If mXMLNode Is Nothing Then
                    Exit Sub
                End If

                readParamAttributes(isOverwriting)

            Catch ex As Exception
                Trace.WriteLine("Error when reading default attributes of '" & Me.ParamName & "'" & vbCrLf & _
                                "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString)
            End Try
        End Sub

        ''' <summary>
        '''  Read the attribute values  from default Spreadsheet to define the parameter in the Properties table
        ''' </summary>
        ''' <param name="row"></param>
        ''' <remarks></remarks>
        Public Overridable Sub readDefaultValue_Settings(ByVal row As DataRow)


            ' Each column is optional: a missing column or a DBNull cell leaves the current value.
            ' Parsing is strict, so for example "yes" in isVisible makes Boolean.Parse throw.
            If row.Table.Columns.Contains("displayOrder") AndAlso row("displayOrder") IsNot DBNull.Value Then
                Me.DisplayOrder = Integer.Parse(row("displayOrder"))
            End If

            If row.Table.Columns.Contains("displayName") AndAlso row("displayName") IsNot DBNull.Value Then
                Me.DisplayName = CType(row("displayName"), String)
            End If
            If row.Table.Columns.Contains("isVisible") AndAlso row("isVisible") IsNot DBNull.Value Then
                Me.IsVisible = Boolean.Parse(row("isVisible"))
            End If
            If row.Table.Columns.Contains("isOutput") AndAlso row("isOutput") IsNot DBNull.Value Then
                Me.IsOutput = Boolean.Parse(row("isOutput"))
            End If
            If row.Table.Columns.Contains("enabled") AndAlso row("enabled") IsNot DBNull.Value Then
                Me.IsEnabled = Boolean.Parse(row("enabled"))
            End If

            If row.Table.Columns.Contains("isParametric") AndAlso row("isParametric") IsNot DBNull.Value Then
                Me.IsParametric = Boolean.Parse(row("isParametric"))
            End If

            ' The text is lower-cased first because Enum.Parse is case-sensitive here; for example
            ' "True" becomes "true" and matches ShowInTableOptions.[true].
            If row.Table.Columns.Contains("showInTable") AndAlso row("showInTable") IsNot DBNull.Value AndAlso row("showInTable").ToString() <> "" Then
                Me.ShowInTable = System.Enum.Parse(GetType(AbstractModel.ShowInTableOptions), row("showInTable").ToLower())
            End If
            If row.Table.Columns.Contains("saveResult") AndAlso row("saveResult") IsNot DBNull.Value Then
                Me.SaveResult = Boolean.Parse(row("saveResult"))
            End If
        End Sub

        ''' <summary>
        ''' Gets values from the default node  to define the parameter in the Properties table 
        ''' </summary>
        ''' <param name="isOverwriting"></param>
        ''' <remarks></remarks>
        Public Overridable Sub readParamAttributes(ByVal isOverwriting As Boolean)

            ' isOverwriting is not used in this base version. Overrides such as CheckBoxParameter
            ' use it to decide whether stored values are replaced.
            If mXMLNode IsNot Nothing Then

                ' An absent attribute leaves its property unchanged, while a present but malformed
                ' value throws FormatException to the caller. Unlike the spreadsheet path, this
                ' method also reads flotoolsReport and isUsed.
                If mXMLNode.Attribute("displayOrder") IsNot Nothing Then
                    Me.DisplayOrder = Integer.Parse(mXMLNode.Attribute("displayOrder").Value)
                End If

                If mXMLNode.Attribute("displayName") IsNot Nothing Then
                    Me.DisplayName = mXMLNode.Attribute("displayName").Value
                End If

                If mXMLNode.Attribute("isVisible") IsNot Nothing Then
                    Me.IsVisible = Boolean.Parse(mXMLNode.Attribute("isVisible").Value)
                End If

                If mXMLNode.Attribute("flotoolsReport") IsNot Nothing Then
                    Me.FlotoolsReport = Boolean.Parse(mXMLNode.Attribute("flotoolsReport").Value)
                End If

                If mXMLNode.Attribute("isOutput") IsNot Nothing Then
                    Me.IsOutput = Boolean.Parse(mXMLNode.Attribute("isOutput").Value)
                End If

                If mXMLNode.Attribute("enabled") IsNot Nothing Then
                    Me.IsEnabled = Boolean.Parse(mXMLNode.Attribute("enabled").Value)
                End If

                If mXMLNode.Attribute("isParametric") IsNot Nothing Then
                    Me.IsParametric = Boolean.Parse(mXMLNode.Attribute("isParametric").Value)
                End If
                If mXMLNode.Attribute("showInTable") IsNot Nothing Then

                    Me.ShowInTable = System.Enum.Parse(GetType(AbstractModel.ShowInTableOptions), mXMLNode.Attribute("showInTable").Value.ToLower())
                End If


                If mXMLNode.Attribute("saveResult") IsNot Nothing Then
                    Me.SaveResult = Boolean.Parse(mXMLNode.Attribute("saveResult").Value)
                End If
                If mXMLNode.Attribute("isUsed") IsNot Nothing Then
                    Me.IsUsed = Boolean.Parse(mXMLNode.Attribute("isUsed").Value)
                End If

            Else
                ' Callers must set mXMLNode first; readDefaultValue does so and returns early when
                ' it cannot.
                Throw New Exception("Parameter object for '" + Me.ParamName + "' does not exist! Cannot load attributes.")
            End If

        End Sub

#End Region

#Region "DOM Handling"

        Public Overridable Function getXPathForNode(docType As Integer) As String
            ' Needs mUser set. The result extends the model's XPath; for example, ParamName "flow"
            ' with the default tag appends //Parameter[@name='flow'], which matches at any depth
            ' below the model's node.
            Return Me.mUser.getXPathForNode(docType, Me.mUser.getXMLId(docType)) + "//" + getTagName() + "[@name='" + ParamName + "']"
        End Function

        ''' <summary>
        ''' Tries the XPath first, then falls back to GetElementById with the digit-stripped id from
        ''' getXMLId. XmlDocument finds elements that way only for attributes declared as ID type in
        ''' a DTD. Errors are traced and Nothing is returned, the same result as when neither lookup
        ''' finds a node.
        ''' </summary>
        Public Overridable Function getNode(doc As XmlDocument, docType As Integer) As Object
            Dim node As XmlNode = Nothing
            Dim nodeXPath As String = Nothing

            nodeXPath = getXPathForNode(docType)

            Try
                node = doc.SelectSingleNode(nodeXPath)

                If node Is Nothing Then
                    node = doc.GetElementById(getXMLId(docType))
                End If

            Catch ex As Exception
                Trace.WriteLine("ERROR: Could not retrieve node!" + vbCrLf + "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace)
            End Try
            Return node
        End Function

        ''' <summary>
        ''' getNode returns Object, so the implicit conversion here throws InvalidCastException if
        ''' the node found is not an XmlElement.
        ''' </summary>
        Public Overridable Function getParamNode(ByVal xDoc As XmlDocument, ByVal xDocType As Integer) As XmlElement
            Return getNode(xDoc, xDocType)
        End Function

        ''' <summary>
        ''' Read the attribute values from the input node of this parameter.
        ''' </summary>
        ''' <param name="inputDoc"></param>
        ''' <remarks></remarks>
        Public Sub readInputValue(inputDoc As XDocument) Implements Globalresources.IInputFileReadable.readInputValue
            Try
                ' The input node is searched only while it is still Nothing. After the first find,
                ' later calls reuse it even when given a different document.
                If mParamInputNode Is Nothing Then
                    Dim inputParamItems As IEnumerable(Of XElement) = From element In inputDoc.Descendants(XName.Get("Parameter", "")) _
                           Where element.@name = mParamName And element.Parent.@name = mUser.ModelName
                    If inputParamItems.FirstOrDefault IsNot Nothing Then
                        mParamInputNode = inputParamItems.FirstOrDefault
                    Else
                        ' No matching node means the parameter keeps its current settings.
                        Exit Sub
                    End If
                End If

                readParamInputAttributes()

            Catch ex As Exception
                Trace.WriteLine("Error when reading input attributes of " & Me.ParamName & vbCrLf & ex.StackTrace, TraceEventType.Error.ToString)
            End Try
        End Sub

        Public Overridable Sub readParamInputAttributes()
            ' Needs mParamInputNode set. The base reads only isVisible, and overrides add their
            ' own attributes after calling it.
            If mParamInputNode.Attribute("isVisible") IsNot Nothing Then
                Me.IsVisible = Boolean.Parse(mParamInputNode.Attribute("isVisible").Value)
            End If
        End Sub

        ''' <summary>
        ''' Resets the flags to those of a plain, editable input shown in tables; visibility and
        ''' display order are left as they are.
        ''' </summary>
        Public Overridable Sub populateAttributeManual()
            Me.HasResult = False
            Me.IsOutput = False
            Me.IsEnabled = True
            Me.IsParametric = False
            Me.ShowInTable = AbstractModel.ShowInTableOptions.[true]
        End Sub

        ''' <summary>
        ''' Return an XElement for the Parameter node to be used to create XML file.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function createXElement() As XElement Implements Globalresources.IInputFileWritable.createXElement
            ' Subclass overrides add their attributes after the base ones. The element therefore
            ' gets className, name, an optional hasResult, then any subclass attributes.
            createParameterAttributes()
            Dim paramXNode As New XElement(getParameNodeName(), paramAttributes.ToArray)
            ' Clearing is needed because the list is a field reused on every call. Without it, the
            ' next call would add a second name attribute and the XElement constructor would throw
            ' on the duplicate.
            paramAttributes.Clear()

            Return paramXNode
        End Function

        Public Overridable Function getParameNodeName() As String
            Return XmlAttrName.xml_tagName_parameter
        End Function


        ''' <summary>
        ''' Prepare the member  paramAttributes containing all xml attributes needed to store in XML node.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Sub createParameterAttributes()

            If paramAttributes Is Nothing Then paramAttributes = New List(Of XAttribute)

            ' ToString is overridden below to return ParamName, so unless a subclass overrides
            ' ToString this holds the same text as name.
            paramAttributes.Add(New XAttribute("className", Me.ToString()))

            paramAttributes.Add(New XAttribute("name", Me.ParamName))

            ' hasResult is written only when True; when False the attribute is absent.
            If HasResult = True Then
                paramAttributes.Add(New XAttribute("hasResult", Me.HasResult.ToString))
            End If

        End Sub


        Public Overridable Sub modifyContent(xDoc As XDocument, xDocType As Integer, xDocPath As String) Implements Globalresources.IInputFileWritable.modifyContent

        End Sub

        Public Overridable Sub writeValue_Setting()

        End Sub
#End Region

#Region "Listener handling"

        ''' <summary>
        ''' Empties the list but keeps it, so later registrations reuse the same list.
        ''' </summary>
        Public Overridable Sub clearListener() Implements INotifier.clearListener
            If mValueChangeListeners IsNot Nothing Then
                mValueChangeListeners.Clear()
            End If
        End Sub

        ''' <summary>
        ''' All listener kinds share one list. This method sends a value change only to
        ''' ParameterValueChangeListener entries and does not pass msg on. Listeners must not
        ''' register or remove themselves during the loop, because changing a List inside For Each
        ''' throws.
        ''' </summary>
        Public Overridable Sub notifyListeners(ByVal msg As String) Implements INotifier.notifyListeners
            If mValueChangeListeners IsNot Nothing Then
                For Each vl As IListener In mValueChangeListeners
                    If TypeOf vl Is ParameterValueChangeListener Then
                        Dim pvc As ParameterValueChangeListener = vl
                        pvc.onParamValueChanged(Me)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Chooses setAsOutput or setAsInput on each ParameterTypeChangeListener from the current
        ''' IsOutput, so callers must set the flag before calling.
        ''' </summary>
        Public Sub notifyParamTypeChangeListeners()
            If mValueChangeListeners IsNot Nothing Then
                If Me.IsOutput Then
                    For Each vl As IListener In mValueChangeListeners
                        If TypeOf vl Is ParameterTypeChangeListener Then
                            CType(vl, ParameterTypeChangeListener).setAsOutput()
                        End If
                    Next
                Else
                    For Each vl As IListener In mValueChangeListeners
                        If TypeOf vl Is ParameterTypeChangeListener Then
                            CType(vl, ParameterTypeChangeListener).setAsInput()
                        End If
                    Next
                End If

            End If
        End Sub

        ''' <summary>
        ''' Passes isUserInput to onGetUserInput of each ParamInputListener and skips other listener
        ''' kinds.
        ''' </summary>
        Public Overridable Sub notifyParamInputStateListeners(ByVal isUserInput As Boolean)
            If mValueChangeListeners IsNot Nothing Then
                For Each vl As IListener In mValueChangeListeners
                    If TypeOf vl Is ParamInputListener Then
                        CType(vl, ParamInputListener).onGetUserInput(isUserInput)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' The list is created lazily, which is why every notify method checks for Nothing. A
        ''' listener already present is not added twice.
        ''' </summary>
        Public Overridable Sub registerListener(ByVal vl As IListener) Implements INotifier.registerListener
            If mValueChangeListeners Is Nothing Then
                mValueChangeListeners = New List(Of IListener)
            End If

            If Not mValueChangeListeners.Contains(vl) Then
                mValueChangeListeners.Add(vl)
            End If
        End Sub

        ''' <summary>
        ''' Removing a listener that is absent, or removing before any list exists, does nothing.
        ''' </summary>
        Public Overridable Sub removeListener(ByVal vl As IListener) Implements INotifier.removeListener
            If mValueChangeListeners IsNot Nothing Then
                mValueChangeListeners.Remove(vl)
            End If
        End Sub

#End Region

#Region "Value manipulation"

        ''' <summary>
        ''' The base value accessors return the type's default: 0 for Double and Integer, Nothing
        ''' for String and Object. Subclasses override the ones they support.
        ''' </summary>
        Public Overridable Function getDoubleValue() As Double
            Return Nothing
        End Function
        Public Overridable Function getModelValue(ByRef un As Unit, Optional ByVal isIntervalValue As Boolean = False) As Double
            Return Nothing
        End Function
        ''' <summary>
        ''' IsOutput is set before notifying because notifyParamTypeChangeListeners reads it to
        ''' choose which call to make.
        ''' </summary>
        Public Overridable Sub setAsOutput(ByVal hasResult As Boolean)
            Me.IsOutput = True
            Me.HasResult = hasResult
            notifyParamTypeChangeListeners()
        End Sub

        Public Overridable Sub setAsInput()
            Me.IsOutput = False
            notifyParamTypeChangeListeners()
        End Sub

        ''' <summary>
        ''' IsVisible is updated first; listeners then get a call with no argument telling them only
        ''' that visibility changed.
        ''' </summary>
        Public Overridable Sub setVisibility(ByVal visible As Boolean)
            Me.IsVisible = visible
            If mValueChangeListeners IsNot Nothing Then
                For Each vl As IListener In mValueChangeListeners
                    If TypeOf vl Is ParameterTypeChangeListener Then
                        CType(vl, ParameterTypeChangeListener).setVisibility()
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Does nothing in the base, so calling it on a subclass without an override leaves the
        ''' parameter unchanged.
        ''' </summary>
        Public Overridable Sub setValue(ByVal v As Object, Optional ByVal calculate As Boolean = True, Optional ByVal checkHardLimit As Boolean = True, Optional ByVal checkSoftLimit As Boolean = False)
            'For overriding
        End Sub

        ''' <summary>
        ''' isResult True sets a value worked out by the program (a result copied in from another
        ''' model) the way an output's value is set: stored and announced even when unchanged, with
        ''' no autoCalculate. False is the four-argument call.
        ''' </summary>
        Public Sub setValue(ByVal v As Object, ByVal calculate As Boolean, ByVal checkHardLimit As Boolean, ByVal checkSoftLimit As Boolean, ByVal isResult As Boolean)
            If isResult And Not IsOutput Then
                IsOutput = True
                Try
                    setValue(v, calculate, checkHardLimit, checkSoftLimit)
                Finally
                    IsOutput = False
                End Try
            Else
                setValue(v, calculate, checkHardLimit, checkSoftLimit)
            End If
        End Sub

        ''' <summary>
        ''' Same effect as the User setter.
        ''' </summary>
        Public Sub setModel(ByRef model As AbstractModel)
            mUser = model
        End Sub
        Public Overridable Function getIntegerValue() As Integer
            Return Nothing
        End Function
        Public Overridable Function getStringValue() As String
            Return Nothing
        End Function
        Public Overridable Function getValue() As Object
            Return Nothing
        End Function


        ''' <summary>
        ''' Removes every digit from the name, so "Stream12In" gives "StreamIn"; names that differ
        ''' only in digits get the same id.
        ''' </summary>
        Public Overridable Function getXMLId(ByVal docType As Integer) As String

            Return ParamName.Replace("0", "").Replace("1", "").Replace("2", "").Replace("3", "").Replace("4", "").Replace("5", "").Replace("6", "").Replace("7", "").Replace("8", "").Replace("9", "")

        End Function

        Public Sub removeContent(xDoc As XmlDocument, xDocPath As String, parent As XmlElement) Implements Globalresources.IInputFileWritable.removeContent

        End Sub

#Region "Text input file"
        Public Overridable Sub writeTxtCaseFile(ByVal fileWrite As System.IO.StreamWriter)
            ' Writes a line made of "#" and the name, for example "#flow" for ParamName "flow".
            fileWrite.WriteLine("#" & ParamName)
        End Sub
#End Region

#End Region

#Region "String outputting"
        Public Overrides Function ToString() As String
            Return ParamName
        End Function

        ''' <summary>
        ''' Base text returned when a subclass gives no case-file value.
        ''' </summary>
        Public Overridable Function toCaseFileString() As String
            Return "no value given"
        End Function


        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        End Function

        Public Overridable Function toCommentsString() As String
            Return ParamName
        End Function

        ''' <summary>
        ''' In the base, this overload and the prefix/infix/suffix one ignore the extra text and
        ''' return the name only.
        ''' </summary>
        Public Overridable Function toCommentsString(ByVal text As String, ByVal location As TextLocation) As String
            Return ParamName
        End Function

        Public Overridable Function toCommentsString(ByRef u As Unit) As String
            ' For example, name "flow" with a unit whose ToString is "kg/s" gives "flow / (kg/s)".
            Return ParamName + " / (" + u.ToString + ")"
        End Function

        Public Overridable Function toCommentsString(ByVal prefix As String, ByVal infix As String, ByVal suffix As String) As String
            Return ParamName
        End Function

        ''' <summary>
        ''' Graph labels reuse the comment strings, so overriding a toCommentsString overload also
        ''' changes the matching toGraphString.
        ''' </summary>
        Public Overridable Function toGraphString() As String
            Return toCommentsString()
        End Function

        Public Overridable Function toGraphString(ByVal text As String, ByVal location As TextLocation) As String
            Return toCommentsString(text, location)
        End Function

        Public Overridable Function toGraphString(ByVal prefix As String, ByVal infix As String, ByVal suffix As String) As String
            Return toCommentsString(prefix, infix, suffix)
        End Function

#End Region

#Region "Misc"
        ''' <summary>
        ''' Each concrete parameter writes itself at the given cell position; CheckBoxParameter uses
        ''' two adjacent columns.
        ''' </summary>
        Public MustOverride Sub writeInExcel(ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer)

        ''' <summary>
        ''' Concrete types return a copy attached to the given model.
        ''' </summary>
        Public MustOverride Function Clone(ByVal user As AbstractModel) As AbstractParameter

#End Region

    End Class

End Namespace
