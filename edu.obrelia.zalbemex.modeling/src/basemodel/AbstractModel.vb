' Provides the abstract base for models in a tree. Each model holds named parameters plus child
' ParamGroups and ParamTables, which are models too, and links upward through mParent to an
' AggregateModel case. Setup reads a default XML document or a settings DataSet and builds the
' parameters by reflection. readInputValue then overlays values from an input document, and
' createXElement and modifyContent write them back. doCalculation runs the calculation, and
' afterCalculation or FinalizeCalculation pushes values to listeners. State is recomputed by
' identifyState and spreads through listeners that models register on their prerequisites through
' listenToModel.
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.globalization
Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.license.licensing
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms

Namespace basemodel
''' <summary>
''' Marked serializable and cloneable. Clone copies the parameter and group tables entry by entry,
''' shares mInputXmlNode with the copy and relies on newClone for the concrete instance.
''' </summary>
<Serializable()> _
Public MustInherit Class AbstractModel
    Implements IInputFileWritable, IInputFileReadable, INotifier, ModelStateListener, PrereqModelStateListener, ICloneable
    Protected isInstanceDisposed As Boolean = False
    ''' <summary>
    ''' Shared across all models and raised only by the AggregateModel constructor, so mModelID is 1
    ''' for the first model built that way, 2 for the next, and so on.
    ''' </summary>
    Protected Shared modelCount As Integer = 0
    Public Shared ReadOnly LicenseDate As Date = New Date(2021, 12, 31, 23, 59, 59)
    ''' <summary>
    ''' Created on first use by doUpdateCheck or licenseValid, then reused by both.
    ''' </summary>
    Protected Shared license As LicenseManager
    ''' <summary>
    ''' Format for each value after the first in the values overload of writeParamsToCaseFile. G15
    ''' keeps up to 15 significant digits, so 1/3 is written as 0.333333333333333.
    ''' </summary>
    Public Shared caseFileNumberFormat As String = "G15"
    Protected mModelID As Integer
    'reference to the case that includes this model
    Protected mParent As AbstractModel = Nothing
    ''' <summary>
    ''' Set only by the AggregateModel constructor and setCorrosionCase. When it is Nothing,
    ''' getCorrosionCase climbs mParent to find a case.
    ''' </summary>
    Protected mCorrosionCase As AggregateModel
    ''' <summary>
    ''' This level's parameters keyed by ParamName. A second parameter with the same name replaces
    ''' the first (see addParameter).
    ''' </summary>
    Protected mParamHashTable As Hashtable
    ''' <summary>
    ''' Child ParamGroup and ParamTable objects keyed by their ModelName. getParamGroup and
    ''' getParameter search them depth first.
    ''' </summary>
    Protected mParamGroupsHashTable As Hashtable
    'stores the reading of the input file.
    Protected mInputParamHashTable As Hashtable
    ''' <summary>
    ''' Input ParamGroup and ParamTable elements keyed by their name attribute, filled by
    ''' readParamNode. readInputValue removes each entry it matches to a child group.
    ''' </summary>
    Protected mInputParamGroupsHashTable As Hashtable
    ''' <summary>
    ''' Empty or Nothing makes DisplayName fall back to mModelName.
    ''' </summary>
    Protected mDisplayName As String = ""
    Protected mIsTitleVisible As Boolean = True
    Protected mRibbonTabName As String = ""
    Protected mProcessNodeName As String = ""
    Protected mModelName As String
    Protected mModelType As String
    Protected mParentModel As String
    ''' <summary>
    ''' Created by the first registerListener call. Until then it is Nothing, which the notify
    ''' methods treat as having no listeners.
    ''' </summary>
    Protected mModelListener As List(Of IListener)
    Protected mHelpIdentifier As String
    Protected mNotes As String
    Protected mTemplateName As String
    Protected mCalThd As System.Threading.Thread
    ''' <summary>
    ''' NOT_GIVEN makes getTableParameters pick individual flagged parameters and group contents
    ''' instead of returning everything or nothing.
    ''' </summary>
    Protected mShowInTable As ShowInTableOptions = ShowInTableOptions.NOT_GIVEN
    ''' <summary>
    ''' -1 means unset; createModelAttributes writes displayOrder only for other values.
    ''' </summary>
    Protected mDisplayOrder As Integer = -1
    Protected mFlowDirection As Integer = 0
    Protected mIsAccessible As Boolean = False
    Protected mIsInputCompleted As Boolean = False
    Protected mIsCalculationDone As Boolean = False
    Protected mIsModified As Boolean = False
    ''' <summary>
    ''' Models this one registered on through listenToModel. quitListeningToPrerequisiteModels walks
    ''' this list to unregister.
    ''' </summary>
    Protected mPrerequisiteModels As List(Of AbstractModel)
    Public Shared Property IsSilentUpdate As Boolean = True
    Protected mIsUseDefault As Boolean = False
    Protected mIsSaved As Boolean = False
    ''' <summary>
    ''' Holds a ModelState value as an Integer, so every alias with the same number compares equal.
    ''' </summary>
    Protected mState As Integer = ModelState.Locked
    Protected mIsVisible As Boolean = True
    ''' <summary>
    ''' Model element from the input document. readInputValue looks it up only while it is Nothing,
    ''' so a value set beforehand through XmlNode is used as is.
    ''' </summary>
    Protected mInputXmlNode As XElement
    ''' <summary>
    ''' Model element from the default document. It is set by readDefaultValue(XContainer, Boolean)
    ''' and read by readModelAttributes.
    ''' </summary>
    Protected mXMLNode As XElement
    Protected mNewXMLNode As System.Xml.XmlElement
    ''' <summary>
    ''' Scratch list filled by createModelAttributes and emptied by createXElement once the
    ''' attributes are copied, so repeated writes do not pile up duplicates.
    ''' </summary>
    Protected modelAttributes As List(Of XAttribute)
    Protected mDescID As String

    Protected mInstruction As String = ""
    Public Enum YesNo
        Yes
        No
    End Enum
    ''' <summary>
    ''' Backs SyncFlag. The readers store DefaultInputSyncFlag values here on parameters and groups
    ''' that the input does not mention.
    ''' </summary>
    Protected sFlag As Integer = 0
    Protected checkLimit As Boolean = True
    Public Property SyncFlag() As Integer
        Get
            Return sFlag
        End Get

        Set(ByVal value As Integer)
            Me.sFlag = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the flag pushes it down to every Parameter that getAllParameters returns, including
    ''' those in nested groups. Entries of other AbstractParameter kinds are skipped.
    ''' </summary>
    Public Property CheckHardLimit As Boolean
        Get
            Return checkLimit
        End Get
        Set(value As Boolean)
            checkLimit = value
            For Each o As Object In getAllParameters()
                If TypeOf o Is Parameter Then
                    CType(o, Parameter).CheckHardLimit = checkLimit
                End If
            Next
        End Set
    End Property

    'Flags that indicates status of tasks done
    Public Enum ModelState
        ''' <summary>
        ''' The base values run from Locked=0 to Idle=6, and the aliases below reuse these numbers.
        ''' For example Complete, FINISHED and VALID all equal 2, so IsDone is true for any of them.
        ''' </summary>
        Locked
        InProgress
        Done
        Running
        Paused
        NotApplicable
        Idle
        ' Names the callers use for the same markers: 0 not started, 1 needs input, 2 done,
        ' 3 running, 4 paused.
        NO_START = Locked
        NO_DONE = InProgress
        FINISHED = Done
        ''' <summary>
        ''' NO_DONE, NOT_FINISHED, Incomplete, DATA_UNLOADED and ParameterReady all equal InProgress
        ''' (1), so they cannot be told apart once stored in mState.
        ''' </summary>
        NOT_FINISHED = InProgress
        Complete = Done
        Incomplete = InProgress
        DATA_LOADED = Done
        DATA_UNLOADED = InProgress
        Ready = Done
        ParameterReady = InProgress
        State_Success = Done
        FLOW_CALC_SUCCEEDED = Done
        VALID = Done
        EDITABLE = Done
        ''' <summary>
        ''' [READONLY] shares 0 with Locked, and [OPTIONAL] shares 5 with NotApplicable.
        ''' </summary>
        [READONLY] = Locked
        [OPTIONAL] = NotApplicable
    End Enum
    ''' <summary>
    ''' Parsed from lower-cased text in readDefaultValue_Settings and readModelAttributes, so "True"
    ''' or "TRUE" maps to the [true] member. The values are [true]=0, [false]=1, NOT_GIVEN=2 and
    ''' IS_SUB_ROW=3.
    ''' </summary>
    Public Enum ShowInTableOptions
        [true]
        [false]
        NOT_GIVEN
        ' A row shown inside its table's row (a pipe section), not as a table of its own.
        IS_SUB_ROW
    End Enum
    ''' <summary>
    ''' Markers stored in SyncFlag. readInputValue sets NOT_IN_INPUT on parameters and groups that
    ''' have no matching input element.
    ''' </summary>
    Public Enum DefaultInputSyncFlag
        NOT_IN_INPUT
        NOT_IN_DEFAULT
    End Enum

    ''' <summary>
    ''' Set from mInstancesAbsoluteCount in the AggregateModel constructor, so it is a 1-based
    ''' creation index. It stays 0 for models built through the other constructors.
    ''' </summary>
    Protected mInstanceIndex As Integer = 0

    ''' <summary>
    ''' Shared by all models and raised by the AggregateModel constructor through
    ''' setInstancesCurrentCount.
    ''' </summary>
    Protected Shared mInstancesCurrentCount As Integer = 0
    Protected Shared mInstancesAbsoluteCount As Integer = 0
    ''' <summary>
    ''' Display text for mState, indexed by the base ModelState numbers. For example, the entry at
    ''' ModelState.Done (2) is "Done".
    ''' </summary>
    Public Shared sStateString As String() = {
        "Locked",
        "InProgress",
        "Done",
        "Running",
        "Paused",
        "Not Applicable",
        "Idle",
        "Selected"}
    ''' <summary>
    ''' Document kinds passed as docType or xDocType to the XPath, node and modifyContent methods.
    ''' </summary>
    Public Enum DocTypes
        INPUT_DOC = 1
        DEFAULT_DOC = 2
    End Enum

    ''' <summary>
    ''' True whenever mParent is set. getXPathForNode uses it to decide whether to prefix the
    ''' parent's path.
    ''' </summary>
    Public Overridable ReadOnly Property hasParentModel As Boolean
        Get
            If mParent Is Nothing Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property
    Public Property IsVisible As Boolean
        Get
            Return mIsVisible
        End Get
        Set(ByVal value As Boolean)
            mIsVisible = value
        End Set
    End Property
    Public ReadOnly Property InstanceIndex As Integer
        Get
            Return mInstanceIndex
        End Get
    End Property

    Public Shared ReadOnly Property InstancesCurrentCount As Integer
        Get
            Return mInstancesCurrentCount
        End Get
    End Property

    Public Shared ReadOnly Property InstancesAbsoluteCount As Integer
        Get
            Return mInstancesAbsoluteCount
        End Get
    End Property

    ''' <summary>
    ''' Creates the shared license manager on first use. It then either installs an available update
    ''' or shows the user a message box saying no update exists.
    ''' </summary>
    Public Shared Sub doUpdateCheck()
        If license Is Nothing Then
            license = New LicenseManager(DataController.USER_KEY_PATH, DataController.USER_REGISTRATION_STATE_PATH)
        End If
        If license.updateAvailable Then
            license.installUpdate()
        Else
            MessageBox.Show("You are already using the latest version.", "FREECORP™ Update")
        End If
    End Sub

    ''' <summary>
    ''' Get the model name of the current node
    ''' It calls recursively upstream for it is maybe a descendant of ParamGroup node
    ''' </summary>
    Public Function getParentModelNameOfNode(ByVal nodeId As System.Xml.XmlNode) As String
        ' Stops at a Model element, or at an element whose className attribute contains
        ' PipeSection, and returns that element's name attribute; otherwise it recurses on the
        ' parent. Every node visited before the match must be an XmlElement, since each one is
        ' cast to that type.
        If nodeId.Name.Equals(XmlAttrName.xml_tagName_Model) Then
            Return CType(nodeId, System.Xml.XmlElement).GetAttribute("name")
        ElseIf CType(nodeId, System.Xml.XmlElement).GetAttribute("className").Contains("PipeSection") Then
            Return CType(nodeId, System.Xml.XmlElement).GetAttribute("name")
        Else
            Return getParentModelNameOfNode(nodeId.ParentNode)
        End If
    End Function
    Public Overridable Function getParentModel() As AbstractModel
        ' Climbs mParent through ParamGroup, ParamTable and ParamRow layers until it reaches a
        ' model of another kind. Such layers need mParent set, because it is dereferenced without
        ' a check.
        If TypeOf Me Is ParamGroup = False And TypeOf Me Is ParamTable = False And TypeOf Me Is ParamRow = False Then
            Return Me
        Else
            Return mParent.getParentModel
        End If
    End Function
    ''' <summary>
    ''' Private wrapper over the shared counter so the constructor can apply += to it.
    ''' </summary>
    Private Property setInstancesCurrentCount As Integer
        Get
            Return mInstancesCurrentCount
        End Get
        Set(ByVal value As Integer)
            mInstancesCurrentCount = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the default, culture-dependent Date text format.
    ''' </summary>
    Public Shared Function getLicenseString() As String
        Return LicenseDate.ToString
    End Function
    Public Function getHelpIdentifier() As String
        Return mHelpIdentifier
    End Function
    Public Shared Function getLicenseDate() As Date
        Return LicenseDate
    End Function
    ''' <summary>
    ''' Writes the public key file before checking. It then reuses or creates the shared manager and
    ''' returns that manager's authorization result.
    ''' </summary>
    Public Shared Function licenseValid() As Boolean
        DataController.createPublicKeyFile()
        If license Is Nothing Then
            license = New LicenseManager(DataController.USER_KEY_PATH, DataController.USER_REGISTRATION_STATE_PATH)
        End If
        Return license.checkAuthorization()
    End Function
    Public Shared Sub endLicenseSession()
    End Sub

    ''' <summary>
    ''' Returns the connectivity result only when one of this host's IPv4 addresses passes the test
    ''' on its first two octets; otherwise it returns False.
    ''' </summary>
    Private Shared Function validIPAddress() As Boolean
        For Each ip As System.Net.IPAddress In System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName).AddressList
            If ip.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                Dim byteArray As String() = Split(ip.ToString, ".")
                If byteArray(0) = "203" And byteArray(1) = "0" Then
                    Return validConnectivity()
                End If
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' A non-success status or any exception raised by the send gives False.
    ''' </summary>
    Private Shared Function validConnectivity() As Boolean
        Try
            Dim r As System.Net.NetworkInformation.PingReply
            r = New System.Net.NetworkInformation.Ping().Send("www.university.example")
            If r.Status = Net.NetworkInformation.IPStatus.Success Then
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Delegates with the placeholder name "Unknown Model", so this model also receives an ID and
    ''' an instance index.
    ''' </summary>
    Public Sub New(ByRef cc As AggregateModel)
        Me.New(cc, "Unknown Model")
    End Sub

    ''' <summary>
    ''' A model with no parent and no name yet; the subclass sets them.
    ''' </summary>
    Public Sub New()
        ' Only the tables are created here. mParent, mModelName and the counters are left alone,
        ' so ID and InstanceIndex stay 0.
        mParamHashTable = New Hashtable
        mParamGroupsHashTable = New Hashtable
    End Sub

    ''' <summary>
    ''' Used for children such as groups and assigns no ID or instance index. When the argument's
    ''' static type is AggregateModel, overload resolution picks the other two-argument constructor
    ''' instead.
    ''' </summary>
    Public Sub New(ByRef parent As AbstractModel, ByVal name As String)
        mParent = parent
        mModelName = name
        mParamHashTable = New Hashtable
        mParamGroupsHashTable = New Hashtable
        Trace.WriteLine(" Constructing " & getClassName() & ", name: " & name & " ------<")
    End Sub
    ''' <summary>
    ''' Both shared counters rise together here and nowhere else in this class, so the third model
    ''' built this way gets ID 3 and InstanceIndex 3. The case is stored both as mCorrosionCase and
    ''' as mParent.
    ''' </summary>
    Public Sub New(ByRef cc As AggregateModel, ByVal name As String)
        modelCount = modelCount + 1
        mModelID = modelCount
        mCorrosionCase = cc
        mParent = cc
        mModelName = name
        mParamHashTable = New Hashtable
        mParamGroupsHashTable = New Hashtable
        Trace.WriteLine(" Constructing " & getClassName() & ", name: " & name & " ------<")
        mInstancesAbsoluteCount += 1
        mInstanceIndex = mInstancesAbsoluteCount
        setInstancesCurrentCount += 1
    End Sub

    Public Overrides Function ToString() As String
        Return "Model:" & mModelName
    End Function

    Public Function getClassName() As String
        Return (Me.GetType.ToString)
    End Function
    Public Function instanceOf(ByRef klas As String) As Boolean
        Dim t As Type = Type.ReflectionOnlyGetType(klas, True, False)
        System.Diagnostics.Trace.WriteLine("Warning: method instanceOf has not been imlemented yet")
    End Function

    Public Property ModelName() As String
        Get
            Return mModelName
        End Get
        Set(ByVal value As String)
            mModelName = value
        End Set
    End Property

    Public ReadOnly Property ModelType() As String
        Get
            Return mModelType
        End Get
    End Property

    Public Property DisplayName() As String
        Get
            ' When no display name is set, the getter returns mModelName without storing it.
            ' Assigning to DisplayName inside Get only sets the return value.
            If mDisplayName Is Nothing Or mDisplayName = "" Then
                DisplayName = mModelName
            Else
                Return mDisplayName
            End If
        End Get
        Set(ByVal value As String)
            mDisplayName = value
        End Set
    End Property
    Public Property TitleVisible() As Boolean
        Get
            Return mIsTitleVisible
        End Get
        Set(ByVal value As Boolean)
            mIsTitleVisible = value
        End Set
    End Property
    Public Property FlowDirection() As Integer
        Get
            Return mFlowDirection
        End Get
        Set(ByVal value As Integer)
            mFlowDirection = value
        End Set
    End Property

    Public ReadOnly Property ProcessNodeName() As String
        Get
            Return mProcessNodeName
        End Get
    End Property

    Public ReadOnly Property RibbobTabName() As String
        Get
            Return mRibbonTabName
        End Get
    End Property

    ''' <summary>
    ''' Cleared by resetModel, and by onModelStateChanged when the state is no longer Done.
    ''' </summary>
    Public Property IsCalculationDone As Boolean
        Get
            Return mIsCalculationDone
        End Get
        Set(ByVal value As Boolean)
            mIsCalculationDone = value
        End Set
    End Property
    ''' <summary>
    ''' Raw Integer access to mState, so callers may store any ModelState alias.
    ''' </summary>
    Public Property CurrentState() As Integer
        Get
            Return mState
        End Get
        Set(ByVal value As Integer)
            mState = value
        End Set
    End Property
    ''' <summary>
    ''' True for Done and for aliases such as Complete or VALID, since they share the number 2.
    ''' </summary>
    Public ReadOnly Property IsDone() As Boolean
        Get
            Return (mState = ModelState.Done)
        End Get
    End Property
    Public ReadOnly Property IsInprogress() As Boolean
        Get
            Return (mState = ModelState.InProgress)
        End Get
    End Property
    Public Property IsImputComplete() As Boolean
        Get
            Return mIsInputCompleted
        End Get
        Set(ByVal value As Boolean)
            mIsInputCompleted = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the input-document element, not mXMLNode from the default document.
    ''' </summary>
    Public Property XmlNode As XElement
        Get
            Return mInputXmlNode
        End Get
        Set(ByVal Value As XElement)
            mInputXmlNode = Value
        End Set
    End Property

    ''' <summary>
    ''' Keyed by ParamName, so adding a parameter whose name is already present replaces the stored
    ''' one instead of raising an error.
    ''' </summary>
    Public Overridable Sub addParameter(ByVal inParameter As AbstractParameter)
        If mParamHashTable.Contains(inParameter.ParamName) Then
            mParamHashTable.Item(inParameter.ParamName) = inParameter
        Else
            mParamHashTable.Add(inParameter.ParamName, inParameter)
        End If
    End Sub

    ''' <summary>
    ''' Removes by name only, so whatever parameter currently holds that name is removed, even if it
    ''' is a different object.
    ''' </summary>
    Public Overridable Sub removeParameter(ByVal param As AbstractParameter)
        If mParamHashTable.Contains(param.ParamName) Then
            mParamHashTable.Remove(param.ParamName)
        End If
    End Sub

    ''' <summary>
    ''' Keyed by the group's ModelName. A group with the same name replaces the earlier one at this
    ''' level only, not inside nested groups.
    ''' </summary>
    Public Overridable Sub addParamGroup(ByVal pg As ParamGroup)
        If mParamGroupsHashTable.Contains(pg.ModelName) Then
            mParamGroupsHashTable.Item(pg.ModelName) = pg
        Else
            mParamGroupsHashTable.Add(pg.ModelName, pg)
        End If
    End Sub

    'adds a group of parameters to this model
    Public Overridable Sub addParameterRange(ByVal params() As AbstractParameter)
        ' Nothing is ignored. Each element goes through addParameter in turn, so later duplicates
        ' win.
        If Not params Is Nothing Then
            For Each sp As AbstractParameter In params
                addParameter(sp)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Counts this level only, unlike getNumberOfParams, which also counts nested groups.
    ''' </summary>
    Public Function getNumberOfParam() As Integer
        If mParamHashTable Is Nothing Then
            Return 0
        Else
            Return mParamHashTable.Values.Count
        End If
    End Function

    'returns the array of parameters
    Public Overridable Function getParameterArray() As AbstractParameter()
        ' Copies this level's parameters into an array sized to the table; an empty table gives a
        ' zero-length array. The array is sorted with ParameterDisplayOrderComparer because
        ' Hashtable enumeration order is not defined.
        Dim iCount As Integer = 0
        Dim ap(mParamHashTable.Count - 1) As AbstractParameter
        For Each value In mParamHashTable.Values
            ap(iCount) = CType(value, AbstractParameter)
            iCount = iCount + 1
        Next
        Array.Sort(ap, New ParameterDisplayOrderComparer)
        Return ap
    End Function

    ''' <summary>
    ''' Returns the live table, not a copy. copyModel and copyParameter work on the returned object
    ''' directly.
    ''' </summary>
    Public Overridable Function getParameterTable() As Hashtable
        Return mParamHashTable
    End Function

    Public Overridable Function getParamGroupTable() As Hashtable
        Return mParamGroupsHashTable
    End Function

    Public Overridable Function getParamGroup(ByVal groupName As String) As ParamGroup
        ' Searches depth first. Each top-level group is compared by exact, case-sensitive name and
        ' then searched inside. The first hit wins, and with duplicate names in different branches
        ' the winner depends on Hashtable order.
        If mParamGroupsHashTable.Values.Count = 0 Then Return Nothing
        For Each pg As ParamGroup In mParamGroupsHashTable.Values
            If String.Compare(pg.ModelName, groupName) = 0 Then
                Return pg
            Else
                pg = pg.getParamGroup(groupName)
                If pg IsNot Nothing Then Return pg
            End If
        Next
        Return Nothing
    End Function
    Public Overridable Function getParamGroups() As ParamGroup()
        ' Works like getParameterArray but over child groups and tables, sorted by
        ' ParameterGroupDisplayOrderComparer.
        Dim iCount As Integer = 0
        Dim pga(mParamGroupsHashTable.Count - 1) As ParamGroup
        For Each pg As Object In mParamGroupsHashTable.Values
            pga(iCount) = pg
            iCount += 1
        Next
        Array.Sort(pga, New ParameterGroupDisplayOrderComparer)
        Return pga
    End Function
    ''' <summary>
    ''' For each of this model's parameters, copies the value from the same-named top-level
    ''' parameter of m; names absent from m are left untouched. Every stored value must be a
    ''' Parameter, since CopyTo fills a Parameter array.
    ''' </summary>
    Public Overridable Sub copyParameters(ByVal m As AbstractModel)
        If mParamHashTable Is Nothing Or mParamHashTable.Count = 0 Then
            Exit Sub
        End If
        Dim p As Parameter = Nothing
        'a new array to get more params than just user settable
        Dim ops As Parameter() = New Parameter(mParamHashTable.Count - 1) {}
        mParamHashTable.Values.CopyTo(ops, 0)
        For Each p In ops
            copyParameter(p.ParamName, m)
        Next
    End Sub

    ''' <summary>
    ''' Looks only at m's top-level table and passes the value as a Double. The name must also exist
    ''' in this model's own table, because the looked-up param is used without a check.
    ''' </summary>
    Public Sub copyParameter(ByVal name As String, ByVal m As AbstractModel)
        Dim otherHash As Hashtable = m.getParameterTable
        If otherHash.ContainsKey(name) Then
            Dim param As Parameter = CType(mParamHashTable.Item(name), Parameter)
            Dim otherParam As Parameter = CType(otherHash.Item(name), Parameter)
            param.setValue(otherParam.getDoubleValue, True, True)
        End If
    End Sub

    ''' <summary>
    ''' With the base getters, this takes over m's tables by reference. Afterwards both models share
    ''' the same Hashtable objects, so a change made through one shows in the other. Passing Nothing
    ''' leaves this model unchanged.
    ''' </summary>
    Public Sub copyModel(ByVal m As AbstractModel)
        If m Is Nothing = False Then
            mParamHashTable = m.getParameterTable
            mParamGroupsHashTable = m.getParamGroupTable
        End If
    End Sub

    ''' <summary>
    ''' Flattens this model with getParamAndParamTable, then copies each parameter's value into the
    ''' target's same-named parameter, found at any depth. A ParamTable is copied only when the
    ''' target already has a group of that name somewhere. In that case this model's table object is
    ''' added at the target's top level, replacing any same-named entry there.
    ''' </summary>
    Public Sub copyParamAndParamTableTo(ByRef model As AbstractModel)
        Dim htThis As Hashtable = Nothing
        Dim ht As Hashtable = getParamAndParamTable(htThis)
        For Each o As Object In ht
            Dim kvThis As DictionaryEntry = CType(o, DictionaryEntry)
            If TypeOf (kvThis.Value) Is AbstractParameter Then
                If model.getParameter(kvThis.Key.ToString) IsNot Nothing Then
                    model.getParameter(kvThis.Key.ToString).setValue(CType(kvThis.Value, AbstractParameter).getValue, True, True)
                End If
            Else
                If model.getParamGroup(kvThis.Key.ToString) IsNot Nothing Then
                    model.addParamGroup(CType(kvThis.Value, ParamGroup))
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds a flat name map. ParamTables are stored whole; other ParamGroups are expanded
    ''' recursively into the same map. This level's parameters are added last and overwrite earlier
    ''' entries with the same name. The ParamTable test runs first, so a table stays one entry
    ''' instead of being searched through. Two tables with one name make result.Add throw. Example:
    ''' group G holding parameter T plus a top-level T leaves the top-level T in the map.
    ''' </summary>
    Public Function getParamAndParamTable(Optional ByRef result As Hashtable = Nothing) As Hashtable
        If result Is Nothing Then result = New Hashtable
        Dim enum1 As IDictionaryEnumerator = mParamGroupsHashTable.GetEnumerator
        Dim kv As Object
        Do While enum1.MoveNext()
            kv = enum1.Current
            If TypeOf (kv.value) Is ParamTable Then
                result.Add(kv.Key, kv.value)
            ElseIf TypeOf (kv.value) Is ParamGroup Then
                CType(kv.value, ParamGroup).getParamAndParamTable(result)
            End If
        Loop

        Dim enum2 As IDictionaryEnumerator = mParamHashTable.GetEnumerator
        Dim kv1 As Object
        Do While enum2.MoveNext
            kv1 = enum2.Current
            If TypeOf (kv1.value) Is AbstractParameter Then
                If result.Contains(kv1.key) Then
                    result.Item(kv1.key) = kv1.value
                Else
                    result.Add(kv1.key, kv1.value)
                End If
            End If
        Loop

        Return result
    End Function
    ''' <summary>
    ''' Searches this level first, then the ProtoRow when this model is a ParamTable, then each
    ''' child group depth first. Returns Nothing when the name is found nowhere; Hashtable.Item
    ''' itself gives Nothing for a missing key.
    ''' </summary>
    Public Overridable Function getParameter(ByVal paraName As String) As AbstractParameter
        Dim p As AbstractParameter = CType(mParamHashTable.Item(paraName), AbstractParameter)
        If Not p Is Nothing Then Return p
        If TypeOf Me Is ParamTable Then
            p = CType(Me, ParamTable).ProtoRow.getParameter(paraName)
            If p IsNot Nothing Then
                Return p
            End If
        End If
        For Each pg As ParamGroup In mParamGroupsHashTable.Values
            p = pg.getParameter(paraName)
            If p IsNot Nothing Then
                Return p
            End If
        Next
        Return p
    End Function

    ''' <summary>
    ''' At this level the loop keeps going after a match, so if two parameters share a display name,
    ''' the last one enumerated is returned. Child groups are searched only when none matches here,
    ''' and the first hit wins.
    ''' </summary>
    Public Overridable Function getParameterByDisplayName(ByVal paraName As String) As AbstractParameter
        Dim p As AbstractParameter
        Dim result As AbstractParameter = Nothing
        For Each p In mParamHashTable.Values
            If p.DisplayName.Equals(paraName) Then
                result = p
            End If
        Next
        If result IsNot Nothing Then Return result
        For Each pg As ParamGroup In mParamGroupsHashTable.Values
            result = pg.getParameterByDisplayName(paraName)
            If result IsNot Nothing Then Return result
        Next
        Return result
    End Function

    ''' <summary>
    ''' The group must exist somewhere under this model; a missing group name dereferences Nothing
    ''' and throws.
    ''' </summary>
    Public Function getParameter(ByVal paramGroupName As String, ByVal paramName As String) As AbstractParameter
        Return getParamGroup(paramGroupName).getParameter(paramName)
    End Function

    ''' <summary>
    ''' Returns the Double boxed as an Object. An unknown name throws, because getParameter gives
    ''' Nothing.
    ''' </summary>
    Public Overridable Function getParamValue(ByVal paraName As String) As Object
        Return getParameter(paraName).getDoubleValue
    End Function

    ' only check current level
    Public Overridable Function getParameterByName(ByVal paraName As String) As AbstractParameter
        Return CType(mParamHashTable.Item(paraName), AbstractParameter)
    End Function


    Public Overridable Sub setupParamsDependency()
    End Sub

    Public ReadOnly Property ID As Integer
        Get
            Return mModelID
        End Get

    End Property
    'set a value for a parameter given the parameter name
    Public Sub setParameterValue(ByVal paramName As String, ByVal value As Double)
        ' Uses the deep search of getParameter, so a parameter inside a nested group can be set.
        ' An unknown name throws a null reference.
        Dim p As AbstractParameter = getParameter(paramName)
        p.setValue(value, True, True, False)
    End Sub

    ''' <summary>
    ''' Walks up mParent until it finds a model with mCorrosionCase set. Returns Nothing when it
    ''' reaches the top of a chain that has no case.
    ''' </summary>
    Public Overridable Function getCorrosionCase() As AggregateModel
        If Not mCorrosionCase Is Nothing Then
            Return mCorrosionCase
        ElseIf mParent IsNot Nothing Then
            Return mParent.getCorrosionCase
        End If
        Return Nothing
    End Function
    Public Function getListeners() As List(Of IListener)
        Return mModelListener
    End Function
    ''' <summary>
    ''' Sets both links so that getCorrosionCase and getXPathForNode agree, then registers this
    ''' model in the new case under mModelType. Passing Nothing detaches the model without
    ''' registering it anywhere.
    ''' </summary>
    Public Sub setCorrosionCase(ByRef newCase As AggregateModel)
        mCorrosionCase = newCase
        mParent = newCase
        If newCase IsNot Nothing Then
            newCase.setModel(mModelType, Me)
        End If
    End Sub
    ''' <summary>
    ''' Element name used by getXPathForNode; subclasses return their own tag.
    ''' </summary>
    Protected Overridable Function getTagName() As String
        Return "Model"
    End Function
    Public Overridable Function isModified() As Boolean
        Return mIsModified
    End Function
    ''' <summary>
    ''' Copies the flag to every ancestor. So setModified(False) on a child also clears its parents,
    ''' even when a sibling is still modified.
    ''' </summary>
    Public Overridable Sub setModified(ByVal modified As Boolean)
        mIsModified = modified
        If Not mParent Is Nothing Then
            mParent.setModified(mIsModified)
        End If
    End Sub

    Public Overridable Sub autoCalculate()
    End Sub

    'runs a calculation method
    'if this model has sub models then this should call the calculation methods of the sub-models
    Public Overridable Sub doCalculation()
        ' Turns the marquee on, runs the calculation, records every parameter in the
        ' configuration, then turns the marquee off. Calculation failures are only traced, so the
        ' closing notification still runs.
        notifyMarqueeProgressListeners(True, "Calculating...")
        ' A model named CondensationModel takes the three-step initialize, run and finalize path;
        ' all others call calculating. Only the name is compared, not the type.
        If Me.ModelName <> "CondensationModel" Then
            Try
                calculating()
            Catch ex As Exception
                Trace.WriteLine("ERROR: Calculating of model " & ModelName & " failed! " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace, TraceEventType.Error.ToString)
            End Try
        Else
            Try
                InitializeCalculation()
                RunCalculation()
                FinalizeCalculation()
            Catch ex As Exception
                Trace.WriteLine(ex.Message)
            End Try
        End If
        ' Runs after the calculation so the configuration receives the computed values, including
        ' those in nested groups.
        For Each p As AbstractParameter In getAllParameters()
            DataController.addParamToConfig(p)
        Next
        notifyMarqueeProgressListeners(False)
    End Sub
    Public Overridable Sub InitializeCalculation()
    End Sub
    Public Overridable Sub RunCalculation()
    End Sub
    ''' <summary>
    ''' Notifies state listeners first, then each parameter's listeners, then repeats the process
    ''' inside each child group.
    ''' </summary>
    Public Overridable Sub FinalizeCalculation()
        notifyStateListeners()
        For Each param As AbstractParameter In mParamHashTable.Values
            param.notifyListeners("")
        Next
        For Each pg As ParamGroup In mParamGroupsHashTable.Values
            pg.FinalizeCalculation()
        Next
    End Sub

    'runs calculation method
    Public Overridable Sub calculating()
    End Sub

    Public Overridable Sub setInputsAndOutputs()
        ' Marks disabled parameters, at any depth, as not being outputs; enabled ones are left
        ' unchanged.
        Dim ap As ArrayList = getAllParameters()
        For Each p As AbstractParameter In ap
            If p.IsEnabled = False Then
                p.setAsOutput(False)
            End If
        Next
    End Sub

    'imports the ParamGroup from input model to this model
    'This should be used while copying parameters  or when a model needs to use a particular group of parameters
    'from some other model
    Sub importParamGroups(ByVal model As AbstractModel, ByVal name As String)
        Dim pg As ParamGroup
        ' The group object is shared with the source model, not copied, and is flagged Imported. A
        ' missing group leaves pg as Nothing; the resulting exception is traced at verbose level
        ' and swallowed.
        Try
            pg = model.getParamGroup(name)
            pg.Imported = True
            addParamGroup(pg)
        Catch ex As Exception
            Trace.WriteLine("ParamGroup cannot be imported", TraceEventType.Verbose.ToString)
        End Try
    End Sub

    'imports the parameter from input model to this model
    'This should be used while copying parameters  or when a model needs to use a particular parameter
    'from some other model
    Sub importParameters(ByVal model As AbstractModel, ByVal name As String, ByVal paramGroupName As String)
        Dim param As AbstractParameter
        ' The parameter is found at any depth in the source and is shared, not copied. With a
        ' group name, it goes into that group, which is created under this model if no group of
        ' that name exists yet. An empty name puts it at this level. Any failure, including a
        ' missing parameter, is traced and ignored.
        Try
            param = model.getParameter(name)
            param.Imported = True
            If paramGroupName.Length > 0 Then
                Dim paramGroup As ParamGroup = getParamGroup(paramGroupName)
                If paramGroup Is Nothing Then
                    paramGroup = New ParamGroup(Me, paramGroupName)
                    Me.addParamGroup(paramGroup)
                End If
                paramGroup.addParameter(param)
            Else
                addParameter(param)
            End If

        Catch ex As Exception
            Trace.WriteLine("parameter cannot be imported", TraceEventType.Verbose.ToString)
        End Try
    End Sub

    'flushes the changed or updated values of parameters to the listeners
    'this method should be invoked only when all the calculations are done
    'example: in a CorrosionCase, this method is called once all the models have been
    'calculated. This is done so that, low level values from some other models (e.g. Cleaning Model) doesn't
    'accidentally change any of the higher level models (e.g PerformanceProtectionModel)
    Public Overridable Sub afterCalculation()
        For Each param As AbstractParameter In mParamHashTable.Values
            param.notifyListeners("")
        Next
        ' Recurses so nested groups also flush their parameters.
        For Each pg As ParamGroup In mParamGroupsHashTable.Values
            pg.afterCalculation()
        Next
    End Sub

    Public Function createXElement() As XElement Implements IInputFileWritable.createXElement
        ' Builds the element in a fixed order: attributes, the optional Note, one child per
        ' parameter, one per group or table, then any extra children from getChildrenElement. If
        ' that hook returns Nothing, Add adds nothing.
        Dim xe As XElement = New XElement(getModelTag)
        createModelAttributes()
        ' The list is cleared after use because createModelAttributes appends to it on each call.
        If modelAttributes.Count > 0 Then
            xe.Add(modelAttributes.ToArray)
            modelAttributes.Clear()
        End If
        Dim noteElement As XElement = getNoteElement()
        If Not noteElement Is Nothing Then
            xe.Add(noteElement)
        End If
        Dim key As String = Nothing
        For Each p As AbstractParameter In mParamHashTable.Values
            ' Each parameter is serialised in its own Try, so a failing parameter is traced and
            ' skipped instead of aborting the whole element.
            Try
                key = p.ParamName
                xe.Add(p.createXElement)
            Catch ex As Exception
                Trace.WriteLine("Error occurs when iterating down into parameter '" & key & "' XML content creation." & vbCrLf & _
                              "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString)
            End Try
        Next

        For Each pg As ParamGroup In mParamGroupsHashTable.Values
            Try
                key = pg.DisplayName
                xe.Add(pg.createXElement)
            Catch ex As Exception
                Trace.WriteLine("Error occurs when iterating down into parameter group '" & key & "' XML content creation." & vbCrLf & _
                              "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString)
            End Try
        Next

        xe.Add(getChildrenElement)
        Return xe
    End Function

    Public Overridable Function getModelTag() As String
        Return globalresources.XmlAttrName.xml_tagName_Model
    End Function
    'return nothing if mNotes is Nothing
    Public Function getNoteElement() As XElement
        Dim element As XElement = Nothing
        ' An empty string still produces an empty Note element; only Nothing omits it.
        If mNotes IsNot Nothing Then
            element = New XElement(XmlAttrName.xml_tagName_Note, mNotes)
        End If
        Return element
    End Function
    Public Overridable Sub createModelAttributes()
        ' Writes className, displayName and name on each call, and adds displayOrder only when it
        ' is not -1. Overrides that append more attributes still need the list created first.
        If modelAttributes Is Nothing Then modelAttributes = New List(Of XAttribute)
        modelAttributes.Add(New XAttribute("className", getClassName()))
        modelAttributes.Add(New XAttribute("displayName", mDisplayName))
        modelAttributes.Add(New XAttribute("name", mModelName))
        If mDisplayOrder <> -1 Then
            modelAttributes.Add(New XAttribute("displayOrder", mDisplayOrder.ToString))
        End If
    End Sub

    ''' <summary>
    ''' Hook for subclasses with sub-models. Nothing means no extra children.
    ''' </summary>
    Public Overridable Function getChildrenElement() As XElement()
        Return Nothing
    End Function
    Protected Overridable Sub makeLanguageXMLAttribute()

    End Sub
    Protected Overridable Sub makeVersionXMLAttribute()
    End Sub

    Protected Overridable Sub readLanguage()
    End Sub
    Public Sub readInputValue(ByVal inputDoc As XDocument) Implements IInputFileReadable.readInputValue
        ' Order matters here. The node is located first, then readParamNode indexes its children
        ' by name, then each known parameter and group claims and removes its entry. One Try
        ' covers everything, so the first failure stops the rest, and the trace names the last key
        ' attempted.
        Dim key As String = ""
        Try
            ' Looked up only when not already supplied, for example through XmlNode or by a parent
            ' group. If no matching Model element exists, nothing is read.
            If mInputXmlNode Is Nothing Then
                mInputXmlNode = getCurrentNode(inputDoc)
            End If
            If mInputXmlNode Is Nothing Then
                Exit Sub
            End If
            readLanguage()
            'For most of the models, need to set the xml node before calling getCurrentNode
            readParamNode(inputDoc, mModelName)
            readModelElements(mInputXmlNode)
            ' A displayOrder in the input overrides the value set from defaults.
            If Not mInputXmlNode Is Nothing AndAlso mInputXmlNode.Attribute("displayOrder") IsNot Nothing Then
                mDisplayOrder = Integer.Parse(mInputXmlNode.Attribute("displayOrder").Value)
            End If

            For Each p As AbstractParameter In mParamHashTable.Values
                key = p.ParamName
                ' Removing matched entries leaves only elements that no parameter claimed. A
                ' parameter without an element keeps its current value and is flagged
                ' NOT_IN_INPUT.
                If mInputParamHashTable.ContainsKey(p.ParamName) Then
                    p.XMLInputNode = mInputParamHashTable(p.ParamName)
                    mInputParamHashTable.Remove(p.ParamName)
                    p.readInputValue(inputDoc)
                Else
                    p.SyncFlag = DefaultInputSyncFlag.NOT_IN_INPUT
                End If
            Next
            If mParamGroupsHashTable.Count > 0 Then
                For Each pg As ParamGroup In mParamGroupsHashTable.Values
                    ' Groups and tables are matched the same way. The element is handed over
                    ' through the group's own mInputXmlNode, so the group's readInputValue does
                    ' not search the document.
                    If mInputParamGroupsHashTable.ContainsKey(pg.ModelName) Then
                        pg.mInputXmlNode = CType(mInputParamGroupsHashTable(pg.ModelName), XElement)
                        mInputParamGroupsHashTable.Remove(pg.mModelName)
                        pg.readInputValue(inputDoc)
                    Else
                        pg.SyncFlag = DefaultInputSyncFlag.NOT_IN_INPUT
                    End If
                Next
            End If
            ' Sub-models are read last, after this level's parameters and groups.
            readSubModels(inputDoc)
        Catch ex As Exception
            Trace.WriteLine("Error occurs when reading parameter '" & key & "' of model '" & mModelName & "' in input file." & vbCrLf & _
                            "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString)
        End Try
    End Sub
    Public Function createParameter(ByVal xe As XElement) As AbstractParameter
        ' The className attribute must resolve through Type.GetType. Each constructor is tried
        ' with (Nothing, name) until one succeeds. If none does, param stays Nothing and setting
        ' User throws.
        Dim cts() As System.Reflection.ConstructorInfo = System.Type.GetType(xe.Attribute("className").Value).GetConstructors
        Dim param As AbstractParameter = Nothing
        Dim paramName As String = xe.Attribute("name").Value
        For idx As Integer = 0 To cts.Length - 1
            Try
                param = cts(idx).Invoke(System.Reflection.BindingFlags.CreateInstance, Nothing, New Object() {Nothing, paramName}, Nothing)
            Catch ex As Exception
                Trace.WriteLine("ERROR: Failed to build constructor '" & idx.ToString & "' for parameter '" & paramName & "'" & vbCrLf & _
                                "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString)
                Continue For
            End Try
            Exit For
        Next
        param.User = Me
        Trace.WriteLine(String.Format(Messages.getTranslatedMsgDesc(Messages.TRACE_PARAM_CREATED), paramName))
        Return param
    End Function
    Overridable Sub readParamNode(ByVal xInputDoc As XDocument, ByVal nodeName As String)
        ' The base version ignores both arguments and works from mInputXmlNode; the tables are
        ' created on first use and kept across calls. Hashtable.Add throws on a repeated name.
        ' ParamGroup and ParamTable elements share one table, so a group and a table with the same
        ' name also collide.
        If mInputXmlNode Is Nothing = False Then
            If mInputParamHashTable Is Nothing Then
                mInputParamHashTable = New Hashtable
            End If
            If mInputParamGroupsHashTable Is Nothing Then
                mInputParamGroupsHashTable = New Hashtable
            End If
            Dim parameters As IEnumerable(Of XElement)
            parameters = mInputXmlNode.Elements("Parameter")
            If parameters.Count > 0 Then
                For Each xe As XElement In parameters
                    mInputParamHashTable.Add(xe.Attribute("name").Value, xe)
                Next
            End If
            parameters = mInputXmlNode.Elements("ParamGroup")
            If parameters.Count > 0 Then
                For Each xe As XElement In parameters
                    mInputParamGroupsHashTable.Add(xe.Attribute("name").Value, xe)
                Next
            End If

            parameters = mInputXmlNode.Elements("ParamTable")
            If parameters.Count > 0 Then
                For Each xe As XElement In parameters
                    mInputParamGroupsHashTable.Add(xe.Attribute("name").Value, xe)
                Next
            End If
        End If
    End Sub
    'When inherit, do not forget to call the parent method "readSubModels" in the child class
    Overridable Sub readSubModels(ByVal inputDoc As XDocument)
    End Sub
    Public Sub appendIndexToModelName(ByVal index As Integer)
        ' Appends the index text to the model name, to each top-level group's name and to each
        ' top-level parameter's name; index 2 turns Pipe into Pipe2 and parameter T into T2.
        ' Hashtable keys are not changed, so the entries stay stored under their old names.
        mModelName = mModelName & index
        If mParamGroupsHashTable IsNot Nothing Then
            For Each pg As ParamGroup In mParamGroupsHashTable.Values
                pg.ModelName = pg.ModelName & index
            Next
        End If
        If mParamHashTable IsNot Nothing Then
            For Each p As AbstractParameter In mParamHashTable.Values
                p.ParamName = p.ParamName & index
            Next
        End If
    End Sub
    Public Overridable Sub modifyContent(ByVal xDoc As XDocument, ByVal xDocType As Integer, ByVal xDocPath As String) Implements IInputFileWritable.modifyContent
        ' The language and version attribute hooks run before parameters and groups update their
        ' parts of the document. Each child runs in its own Try, so one failure is traced and the
        ' rest still run.
        makeLanguageXMLAttribute()
        makeVersionXMLAttribute()
        Dim key As String
        For Each prm As AbstractParameter In mParamHashTable.Values
            key = prm.ParamName
            Try
                prm.modifyContent(xDoc, xDocType, xDocPath)
            Catch ex As Exception
                Trace.WriteLine("Error occurs when modifying parameter '" & key & "' for " & _
                                "" & ModelName & " in input file." & vbCrLf & _
                                "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString)
            End Try
        Next
        For Each pg As ParamGroup In mParamGroupsHashTable.Values
            key = pg.DisplayName
            Try
                pg.modifyContent(xDoc, xDocType, xDocPath)
            Catch ex As Exception
                Trace.WriteLine("Error occurs when modifying parameter group '" & key & "' for " & _
                                "" & ModelName & " in input file." & vbCrLf & _
                                "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString)
            End Try
        Next
    End Sub

    ' To Be implemented in each model
    Public Overridable Sub save(inTemp As Boolean, saveAs As Boolean, saveFloReport As Boolean, Optional newFileName As String = "")
    End Sub
    Public Overridable Sub readDefaultValue()
        ' Reads the application's default document with overwriting switched on.
        readDefaultValue(DataController.getDefaultXDoc, True)
    End Sub
    ' each model overrides this funciton to iterate down to every parameter
    Public Overridable Sub generateParamsOfModel(ByVal xNode As XElement, ByVal isOverwriting As Boolean)
        ' Generates parameters only while both tables are empty, so reading defaults a second time
        ' does not create a second set.
        If mParamHashTable.Count = 0 And mParamGroupsHashTable.Count = 0 Then
            generateParamsOfNode(xNode)
        End If
    End Sub
    Public Overridable Function writeInExcel(ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer) As Integer()
        ' r holds {row, column}. The model name goes at (row, column) with a heading style. If
        ' there are parameters, the column moves one to the right and each enabled, visible,
        ' reportable parameter takes the next row. Example: row 5, column 1 with two such
        ' parameters puts them at (6,2) and (7,2) and returns {7, 2}. With no parameters it
        ' returns {5, 1}.
        Dim r As Integer() = {row, column}
        sheet.Cells(r(0), r(1)).value = ModelName
        sheet.Cells(r(0), r(1)).style = "Heading 4"
        ' Subclass hook that runs before the loop below reads ShowInReport.
        selectReportParameters()
        If getAllParameters().Count > 0 Then
            r(1) += 1
            For Each p As AbstractParameter In getAllParameters()
                If p.IsEnabled And p.IsVisible And p.ShowInReport Then
                    r(0) += 1
                    p.writeInExcel(sheet, r(0), r(1))
                End If
            Next
        End If
        Return r
    End Function
    Protected Overridable Sub selectReportParameters()
    End Sub
    Protected Overridable Function getActiveSheet(ByVal mBook As Microsoft.Office.Interop.Excel.Workbook) As Microsoft.Office.Interop.Excel.Worksheet
        ' Returns the first sheet named NameList.CASE_DATA, or adds a worksheet with that name
        ' when none exists.
        If (mBook.Sheets.Count > 0) Then
            For Each rsheet As Microsoft.Office.Interop.Excel.Worksheet In mBook.Sheets
                If rsheet.Name = NameList.CASE_DATA Then
                    Return rsheet
                End If
            Next
        End If
        Dim caseSheet As Microsoft.Office.Interop.Excel.Worksheet = mBook.Worksheets.Add()
        caseSheet.Name = NameList.CASE_DATA
        Return caseSheet
    End Function

    Public Overridable Function getXPathForNode(ByVal docType As Integer, ByVal nodeId As String) As String
        ' Chains paths from the root down. With the base tag, a model named Pipe under a case
        ' named Case gives //Model[@name='Case']//Model[@name='Pipe']. The parent's id comes from
        ' its own getXMLId, which returns the model name in the base class.
        Dim xpath As String = Nothing
        xpath = "//" & getTagName() & "[@name='" & nodeId & "']"
        If hasParentModel Then
            xpath = mParent.getXPathForNode(docType, mParent.getXMLId(docType)) & xpath
        End If
        Return xpath
    End Function
    Public Overridable Function getNode(ByVal doc As XmlDocument, ByVal docType As Integer, ByVal nodeId As String) As XmlNode
        Dim node As XmlNode = Nothing
        Dim xpath As String = Nothing
        ' Tries the chained XPath first, then falls back to an id lookup using getXMLId. Errors
        ' are traced and shown to the user, and Nothing is returned when neither lookup finds a
        ' node.
        xpath = getXPathForNode(docType, nodeId)
        Try
            node = doc.SelectSingleNode(xpath)
            If node Is Nothing Then
                node = doc.GetElementById(getXMLId(docType))
            End If
        Catch ex As Exception
            Dim msg As String = "ERROR: Could not retrieve node!" & vbCrLf & _
                                "Details: " & ex.Message & vbCrLf & _
                                "StackTrace: " & ex.StackTrace
            Trace.WriteLine(msg)
            MessageBox.Show(msg)
        End Try
        Return node

    End Function

    Public Overridable Sub readDefaultValue_Settings(ByVal dataSet As DataSet)
        ' Runs only when the DataSet has a ParamGroup row named after this model. It then walks
        ' every ParamGroup row, so each row becomes a group either under this model or under a
        ' parent group created from an earlier row.
        If (From pg As DataRow In dataSet.Tables("ParamGroup") Where pg.Field(Of String)("name") = mModelName).Count > 0 Then
            For Each row As Object In dataSet.Tables("ParamGroup").Rows
                Dim modelNameTmp As String = row.Item("name")
                ' The Settings row is a version marker, not a group. A version up to 2.1, such as
                ' 2.0, is skipped with Continue For. A version above 2.1 such as 2.2, one starting
                ' with 5, or a missing or unparsable one goes to the Catch. The Catch replaces the
                ' user settings file with the default copy, reloads settings and stops.
                If modelNameTmp = "Settings" Then
                    Dim version As String = ""
                    Try
                        version = row.Item("version")
                        If version.StartsWith("5") Or New Version(version).CompareTo(New Version("2.1")) = 1 Then
                            'this Default Setting is too old or broken, reload it by copy from the original version
                            Throw New Exception
                        Else
                            Continue For
                        End If
                    Catch ex As Exception
                        If IO.File.Exists(DataController.DEFAULT_SETTINGS_PATH) Then
                            IO.File.Copy(DataController.DEFAULT_SETTINGS_PATH, DataController.USER_SETTINGS_PATH, True)
                            'read setting (update .xml)
                            DataController.loadSettings(Nothing)
                            Exit Sub
                        Else
                            Trace.WriteLine("Failed to find default application settings!", TraceEventType.Error.ToString)
                            Exit Sub
                        End If
                    End Try
                End If
                ' A group is built for every row other than Settings, including the row named
                ' after this model itself.
                Dim paramGroup As New ParamGroup(Me, modelNameTmp)
                paramGroup.readDefaultValue_Settings(row)
                Dim parentParamGroup As ParamGroup = Nothing
                ' ParamGroup_Id_0 holds the parent row's id. The parent is found by name through
                ' getParamGroup, so it must have been created from an earlier row; otherwise the
                ' group lands at this model's top level.
                If Not row.Item("ParamGroup_Id_0") Is DBNull.Value Then
                    Dim parentGroupId As Object = row.Item("ParamGroup_Id_0")
                    Dim q = From pg As DataRow In dataSet.Tables("ParamGroup")
                                   Where pg.Field(Of Integer)("ParamGroup_Id") = parentGroupId
                    If q.Count > 0 Then
                        parentParamGroup = Me.getParamGroup(q.First().Item("name"))
                    End If
                End If
                If Not parentParamGroup Is Nothing Then
                    parentParamGroup.addParamGroup(paramGroup)
                Else
                    addParamGroup(paramGroup)
                End If

                Dim paramGroupId As Object = row.Item("ParamGroup_Id")
                ' Parameter rows point to their group through ParamGroup_Id. Each parameter is
                ' created by reflection from the executing assembly, so className must be a full
                ' type name there. The first constructor that accepts (Nothing, name) is used. If
                ' none works, param is Nothing and setting User throws.
                Dim matchedPG = From param As DataRow In dataSet.Tables("Parameter")
                                Where param.Field(Of Integer)("ParamGroup_Id") = paramGroupId
                If matchedPG.Count > 0 Then
                    For Each p As DataRow In matchedPG
                        Dim cts() As System.Reflection.ConstructorInfo = System.Reflection.Assembly.GetExecutingAssembly().GetType(p("className")).GetConstructors
                        Dim paramName As String = p("name")
                        Dim param As AbstractParameter = Nothing
                        For idx As Integer = 0 To cts.Length - 1
                            Try
                                param = cts(idx).Invoke(System.Reflection.BindingFlags.CreateInstance, Nothing, New Object() {Nothing, paramName}, Nothing)
                                Exit For
                            Catch ex As Exception
                                Trace.WriteLine("ERROR: Failed to build constructor '" & idx.ToString & "' for parameter '" & paramName & "'" & vbCrLf & _
                                                "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString)
                            End Try
                        Next
                        param.User = Me
                        Trace.WriteLine(String.Format(Messages.getTranslatedMsgDesc(Messages.TRACE_PARAM_CREATED), paramName))
                        paramGroup.addParameter(param)
                        param.readDefaultValue_Settings(p)
                    Next
                End If
            Next
        End If
    End Sub

    Public Overridable Sub readDefaultValue_Settings(ByVal row As DataRow)
        ' Copies each optional column only when the table has it and the cell is not DBNull. Only
        ' ribbonTabName is guarded by a Try, so a bad number or Boolean in another column throws
        ' to the caller. showInTable is lower-cased before parsing, and an empty value is skipped.
        Try
            If row.Table.Columns.Contains("ribbonTabName") = True Then
                If Not row.Item("ribbonTabName") Is DBNull.Value Then
                    mRibbonTabName = row.Item("ribbonTabName")
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine("Error occurs when retrieving XML node by ID." & vbCrLf & _
                                        "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace)
        End Try
        If row.Table.Columns.Contains("processNodeName") = True Then
            If Not row.Item("processNodeName") Is DBNull.Value Then
                mProcessNodeName = row.Item("processNodeName")
            End If
        End If
        If row.Table.Columns.Contains("displayOrder") = True Then
            If Not row.Item("displayOrder") Is DBNull.Value Then
                mDisplayOrder = Integer.Parse(row.Item("displayOrder"))
            End If
        End If
        If row.Table.Columns.Contains("flowDirection") = True Then
            If Not row.Item("flowDirection") Is DBNull.Value Then
                mFlowDirection = Integer.Parse(row.Item("flowDirection"))
            End If
        End If
        If row.Table.Columns.Contains("isTitleVisible") = True Then
            If Not row.Item("isTitleVisible") Is DBNull.Value Then
                mIsTitleVisible = Boolean.Parse(row.Item("isTitleVisible"))
            End If
        End If
        If row.Table.Columns.Contains("isVisible") = True Then
            If Not row.Item("isVisible") Is DBNull.Value Then
                mIsVisible = Boolean.Parse(row.Item("isVisible"))
            End If
        End If
        If row.Table.Columns.Contains("displayName") = True Then
            If Not row.Item("displayName") Is DBNull.Value Then
                mDisplayName = row.Item("displayName")
            End If
        End If
        If row.Table.Columns.Contains("helpName") = True Then
            If Not row.Item("helpName") Is DBNull.Value Then
                mHelpIdentifier = row.Item("helpName")
            End If
        End If
        If row.Table.Columns.Contains("showInTable") = True Then
            If Not row.Item("showInTable") Is DBNull.Value AndAlso row.Item("showInTable").ToString() <> "" Then
                mShowInTable = CType([Enum].Parse(GetType(ShowInTableOptions), row.Item("showInTable").ToLower), ShowInTableOptions)
            End If
        End If
    End Sub

    Public Overridable Sub writeValue_Setting()
        ' Writes groups before this level's parameters; each delegates further down.
        If mParamGroupsHashTable.Count > 0 Then
            For Each pg As ParamGroup In mParamGroupsHashTable.Values
                pg.writeValue_Setting()
            Next
        End If
        For Each p As AbstractParameter In mParamHashTable.Values
            p.writeValue_Setting()
        Next
    End Sub

    Public Sub readDefaultValue(ByVal defaultDoc As XContainer, ByVal isOverwriting As Boolean) Implements IInputFileReadable.readDefaultValue
        ' Order matters. Parameters and groups are generated from the node first (only if none
        ' exist yet), then model attributes and the note are read, then every parameter and group
        ' reads its own default from the same model node. If no Model element matches the name,
        ' nothing happens.
        mXMLNode = getCurrentNode(defaultDoc)
        If mXMLNode IsNot Nothing Then
            generateParamsOfModel(mXMLNode, isOverwriting)
            readModelAttributes(isOverwriting)
            readModelElements(mXMLNode)
            For Each p As AbstractParameter In mParamHashTable.Values
                p.readDefaultValue(mXMLNode, isOverwriting)
            Next
            If mParamGroupsHashTable.Count > 0 Then
                For Each pg As ParamGroup In mParamGroupsHashTable.Values
                    pg.readDefaultValue(mXMLNode, isOverwriting)
                Next
            End If
        End If
    End Sub

    'when inheriting, no need to call this method to achieve polymorphisim
    Public Overridable Function getCurrentNode(ByVal xmlDoc As XContainer) As XElement
        ' Matches Model elements in no namespace, anywhere in the document, whose name attribute
        ' equals mModelName. The first one in document order is returned when several share the
        ' name.
        Dim nodes As IEnumerable(Of XElement) = From node As XElement In xmlDoc.Descendants(XName.Get("Model", ""))
                                                Where node.@name = Me.mModelName
        If nodes.Count <= 0 Then
            Return Nothing
        Else
            Return nodes.FirstOrDefault()
        End If
    End Function
    Public Overridable Sub readModelElements(ByVal modelNode As XElement)
        ' modelNode must not be Nothing. mNotes is replaced only when a Note element exists, so an
        ' earlier note otherwise survives.
        If Not modelNode.Element(XmlAttrName.xml_tagName_Note) Is Nothing Then
            mNotes = modelNode.Element(XmlAttrName.xml_tagName_Note).Value
        End If
    End Sub
    Public Overridable Sub readModelAttributes(ByVal isOverwriting As Boolean)
        ' Reads from mXMLNode, so readDefaultValue must have set it first. Each attribute
        ' overrides its field only when present. A bad number or Boolean throws, except for
        ' ribbonTabName, which sits in its own Try.
        Try
            If Not mXMLNode.Attribute("ribbonTabName") Is Nothing Then
                mRibbonTabName = mXMLNode.Attribute("ribbonTabName").Value
            End If
        Catch ex As Exception
            Trace.WriteLine("Error occurs when retrieving XML node by ID." & vbCrLf & _
                                        "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString)
        End Try
        If Not mXMLNode.Attribute("processNodeName") Is Nothing Then
            mProcessNodeName = mXMLNode.Attribute("processNodeName").Value
        End If
        If Not mXMLNode.Attribute("displayOrder") Is Nothing Then
            mDisplayOrder = Integer.Parse(mXMLNode.Attribute("displayOrder").Value)
        End If
        If Not mXMLNode.Attribute("flowDirection") Is Nothing Then
            mFlowDirection = Integer.Parse(mXMLNode.Attribute("flowDirection").Value)
        End If
        If Not mXMLNode.Attribute("isTitleVisible") Is Nothing Then
            mIsTitleVisible = Boolean.Parse(mXMLNode.Attribute("isTitleVisible").Value)
        End If
        If Not mXMLNode.Attribute("displayName") Is Nothing Then
            mDisplayName = mXMLNode.Attribute("displayName").Value
        End If
        If Not mXMLNode.Attribute("helpName") Is Nothing Then
            mHelpIdentifier = mXMLNode.Attribute("helpName").Value
        End If
        If Not mXMLNode.Attribute("showInTable") Is Nothing Then
            mShowInTable = CType([Enum].Parse(GetType(ShowInTableOptions), mXMLNode.Attribute("showInTable").Value.ToLower), ShowInTableOptions)
        End If
    End Sub
    ''' <summary>
    ''' Id used by getNode's fallback and by child XPath chains; the base returns the model name.
    ''' </summary>
    Public Overridable Function getXMLId(ByVal docType As Integer) As String
        Return mModelName
    End Function
    'adds parameters in this node 
    'Parameter elements are nodes with attribute className.  These are used to construct corresponding java class to create AbstractModel objects
    'Param Group elements are nodes without attribute className.  No corresponding java class will be made.  
    ' A proto class ParamGroup is used to store these param groups
    Protected Overridable Sub generateParamsOfNode(ByVal xNode As XElement)
        Dim param As AbstractParameter = Nothing
        Try
            ' Each Parameter element needs className and name attributes. Every constructor is
            ' tried with (Nothing, name) and the first that succeeds is used. An element that all
            ' constructors reject is traced and skipped.
            Dim paramList As IEnumerable(Of XElement) = xNode.Elements(XmlAttrName.xml_tagName_parameter)
            If paramList.Count > 0 Then
                If mParamHashTable Is Nothing Then
                    mParamHashTable = New Hashtable
                End If
                For Each xe As XElement In paramList
                    Dim cts() As System.Reflection.ConstructorInfo = System.Type.GetType(xe.Attribute("className").Value).GetConstructors
                    Dim paramName As String = xe.Attribute("name").Value
                    Dim isGenerated As Boolean = False
                    For idx As Integer = 0 To cts.Length - 1
                        Try
                            param = cts(idx).Invoke(System.Reflection.BindingFlags.CreateInstance, Nothing, New Object() {Nothing, paramName}, Nothing)
                            isGenerated = True
                            Exit For
                        Catch ex As Exception
                            Trace.WriteLine("Unable to use constructor '" & idx.ToString & "' for parameter '" & paramName & "'" & vbCrLf & _
                                            "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace)
                        End Try
                    Next
                    If isGenerated = False Then
                        Trace.WriteLine("ERROR: Failed to build parameter '" & paramName, TraceEventType.Error.ToString)
                    Else
                        param.User = Me
                        Trace.WriteLine(String.Format(Messages.getTranslatedMsgDesc(Messages.TRACE_PARAM_CREATED), paramName))
                        addParameter(param)
                    End If
                Next
            End If
            paramList = xNode.Elements(XmlAttrName.xml_tagName_paramGroup)
            If paramList.Count > 0 Then
                Dim paramGroup As ParamGroup = Nothing
                If mParamGroupsHashTable Is Nothing Then
                    mParamGroupsHashTable = New Hashtable
                End If
                For Each xe As XElement In paramList
                    Dim paramGroupName As String = xe.Attribute("name").Value
                    Dim skipInstance As Boolean = False
                    ' A skipInstance attribute that parses as True leaves the group out entirely.
                    If Not xe.Attribute("skipInstance") Is Nothing Then
                        skipInstance = CBool(xe.Attribute("skipInstance").Value)
                    End If
                    If skipInstance = False Then
                        ' With a className attribute, the first constructor of that type in the
                        ' executing assembly is called with (Me, name). Without it, a plain
                        ' ParamGroup is made.
                        If Not xe.Attribute("className") Is Nothing Then
                            paramGroup = Reflection.Assembly.GetExecutingAssembly().GetType(xe.Attribute("className").Value).GetConstructors()(0).Invoke(System.Reflection.BindingFlags.CreateInstance, Nothing, New Object() {Me, paramGroupName}, Nothing)
                        Else
                            paramGroup = New ParamGroup(Me, paramGroupName)
                        End If
                        paramGroup.mParentModel = xNode
                        Me.addParamGroup(paramGroup)
                    End If
                Next
            End If

            ' ParamTable elements become ParamTable objects stored in the same table as the
            ' groups, so a table and a group with the same name replace each other.
            paramList = xNode.Elements(XmlAttrName.xml_tagName_paramTable)
            If paramList.Count > 0 Then
                If mParamGroupsHashTable Is Nothing Then
                    mParamGroupsHashTable = New Hashtable
                End If
                For Each xe As XElement In paramList
                    Dim paramGroupName As String = xe.Attribute("name").Value
                    Dim ptable As ParamTable = New ParamTable(Me, paramGroupName)
                    Me.addParamGroup(ptable)
                Next
            End If

        Catch ex As Exception
            Trace.WriteLine("ERROR: in generateParamsOfNode in '" & Me.DisplayName & "' trying to read '" & If(param Is Nothing, "", param.ParamName) & "'" & vbCrLf & _
                            "Details: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace, TraceEventType.Error.ToString)
            ' Unlike most readers here, this one rethrows after tracing, so a broken default node
            ' stops the caller.
            Throw ex
        End Try
    End Sub

    Public Overridable Function areOptionsConsistent() As Boolean
        Return True
    End Function
    Public Overridable Function arePreprocsDone() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' A missing prerequisite counts as not done.
    ''' </summary>
    Protected Function isPrereqDone(ByVal pre As AbstractModel) As Boolean
        If pre Is Nothing Then Return False
        Return pre.IsDone
    End Function
    Public Overridable Function areSubProcsDone() As Boolean
        Return True
    End Function
    Protected Overridable Sub notifyDependent()
    End Sub
    'identify correct State 
    Public Overridable Sub identifyState()
        ' Checks in priority order: unfinished prerequisites give Locked even when sub-processes
        ' are done, and only with both checks true is the state Done. With the base hooks, which
        ' return True, the result is always Done.
        If arePreprocsDone() = False Then
            mState = ModelState.Locked
        ElseIf areSubProcsDone() = False Then
            mState = ModelState.InProgress
        Else
            mState = ModelState.Done
        End If
    End Sub

    Public Sub clearListener() Implements INotifier.clearListener
        If Not mModelListener Is Nothing Then
            Me.mModelListener.Clear()
        End If
    End Sub
    Public Overridable Sub notifyListeners(ByVal msg As String) Implements INotifier.notifyListeners
        ' The msg argument is not used, so this behaves like notifyStateListeners.
        If mModelListener Is Nothing Then
            Exit Sub
        End If
        For Each lst As IListener In mModelListener
            If TypeOf lst Is ModelStateListener Then
                CType(lst, ModelStateListener).onModelStateChanged(Me)
            End If
        Next

    End Sub
    Public Overridable Sub notifyStateListeners()
        If mModelListener Is Nothing Then
            Exit Sub
        End If
        For Each lst As IListener In mModelListener
            If TypeOf lst Is ModelStateListener Then
                CType(lst, ModelStateListener).onModelStateChanged(Me)
            End If
        Next
    End Sub
    Public Overridable Sub notifyMarqueeProgressListeners(ByVal running As Boolean, Optional ByVal text As String = Nothing)
        ' Only MarqueeProgressListener entries receive progress; other listeners are skipped.
        If mModelListener Is Nothing Then
            Exit Sub
        End If
        For Each lst As IListener In mModelListener
            If TypeOf lst Is MarqueeProgressListener Then
                CType(lst, MarqueeProgressListener).onStateChanged(running, text)
            End If
        Next
    End Sub
    Public Sub registerListener(ByVal vl As IListener) Implements INotifier.registerListener
        ' The list is created on first registration, and a listener already present is not added
        ' twice.
        If mModelListener Is Nothing Then
            mModelListener = New List(Of IListener)
        End If
        If mModelListener.Contains(vl) = False Then
            mModelListener.Add(vl)
            Dim str As String = ""
            For Each lst As IListener In mModelListener
                str += lst.ToString & ", "
            Next
        End If
    End Sub
    Public Sub removeListener(ByVal vl As IListener) Implements INotifier.removeListener
        ' A listener list must already exist, meaning registerListener ran at least once, because
        ' mModelListener is used here without a Nothing check.
        If mModelListener.Contains(vl) = True Then
            mModelListener.Remove(vl)
        End If

    End Sub


    ' To be overridden at each leaf node. In inter node it will evaluate areOptionConsistent and its children
    ' to be overriden at internal node
    Public Overridable Function isModelValid() As Boolean
        Return True
    End Function

    Public Overridable Sub writeCaseFile(ByRef caseFileStream As StreamWriter)
        'empty function
    End Sub
    Public Overridable Function getResults() As Double()
        Return Nothing
    End Function
    ' implement for Manual Interface  
    Public Overridable Sub writeComments(ByRef caseFileStream As System.IO.StreamWriter)
        'default to do nothing 
    End Sub
    Public Overridable Sub writeParamsToCaseFile(ByRef caseFileStream As System.IO.StreamWriter, _
                                                 ByVal paramNames As String())
        ' Writes two lines: the comments starter followed by each parameter's comment text joined
        ' by commas, then a data line. The first value comes from getValue and the rest from
        ' toCaseFileString. Example: names {A, B} give the starter plus cA,cB, then vA,vB. Every
        ' name must resolve through getParameter, or a null reference is thrown.
        If paramNames Is Nothing = True Then
            Trace.WriteLine("No parameters passed in (paramNames is Nothing)! Exiting writeParamsToCaseFile() in AbstractModel.", _
                            TraceEventType.Error.ToString)
            Exit Sub
        End If
        If paramNames.Count() = 0 Then
            Trace.WriteLine("No parameters passed in (paramNames is empty)! Exiting writeParamsToCaseFile() in AbstractModel.", _
                            TraceEventType.Error.ToString)
            Exit Sub
        End If
        Dim comments As String = NameList.CASE_FILE_COMMENTS_STARTER
        Dim data As String = ""
        Dim paramTmp As AbstractParameter = getParameter(paramNames(0))
        comments += paramTmp.toCommentsString
        data += paramTmp.getValue.ToString
        For i As Integer = 1 To (paramNames.Count() - 1)
            paramTmp = getParameter(paramNames(i))
            comments += "," + paramTmp.toCommentsString
            data += "," + paramTmp.toCaseFileString
        Next
        caseFileStream.Write(comments + vbCrLf + data + vbCrLf)
    End Sub
    Public Overridable Sub writeParamsToCaseFile(ByRef caseFileStream As System.IO.StreamWriter, _
                                                 ByVal paramNames As String(), ByVal values As Double())
        ' values is read in step with paramNames, so it must be at least as long. Names go into
        ' the header and values into the data line, joined by NameList.CASE_FILE_DATA_SEPARATOR.
        ' The first value uses plain ToString; the rest use caseFileNumberFormat.
        If paramNames Is Nothing = True Then
            Trace.WriteLine("No parameters passed in (paramNames is Nothing)! Exiting writeParamsToCaseFile() in AbstractModel.", _
                            TraceEventType.Error.ToString)
            Exit Sub
        End If
        If paramNames.Count() = 0 Then
            Trace.WriteLine("No parameters passed in (paramNames is empty)! Exiting writeParamsToCaseFile() in AbstractModel.", _
                            TraceEventType.Error.ToString)
            Exit Sub
        End If
        Dim comments As String = NameList.CASE_FILE_COMMENTS_STARTER
        Dim data As String = ""
        comments += paramNames(0)
        data += values(0).ToString
        For i As Integer = 1 To (paramNames.Count - 1)
            comments += NameList.CASE_FILE_DATA_SEPARATOR + paramNames(i)
            data += NameList.CASE_FILE_DATA_SEPARATOR + values(i).ToString(caseFileNumberFormat)
        Next
        caseFileStream.Write(comments + vbCrLf + data + vbCrLf)
    End Sub
    Public Sub removeContent(ByVal xDoc As XmlDocument, ByVal xDocPath As String, ByVal parent As XmlElement) Implements IInputFileWritable.removeContent

    End Sub

    Public Overridable Sub removeNode(ByVal xDoc As XmlDocument, ByVal xDocType As Integer, ByVal xDocPath As String, ByVal elementId As String)
        ' Finds the element through getNode and detaches it from its parent. A missing node does
        ' nothing, and any error is traced.
        Try
            Dim xe As XmlElement = Nothing
            xe = getNode(xDoc, xDocType, elementId)
            If xe IsNot Nothing Then
                xe.ParentNode.RemoveChild(xe)
            End If
        Catch ex As Exception
            Trace.WriteLine(String.Format("Failed to remove node {0} or {1} is not found. ", elementId, elementId), TraceEventType.Error.ToString)
        End Try
    End Sub

    Public Overridable Sub resetModel()
        ' Clears the calculation flag before recomputing the state, then informs listeners so that
        ' dependent models recompute too.
        mIsCalculationDone = False
        identifyState()
        notifyStateListeners()
    End Sub
    Public Sub listenToModel(ByVal m As AbstractModel)
        ' Records m in the prerequisite list, even when it is Nothing, and registers this model on
        ' m. From then on, m's notifyStateListeners reaches onModelStateChanged here.
        If mPrerequisiteModels Is Nothing Then
            mPrerequisiteModels = New List(Of AbstractModel)
        End If
        mPrerequisiteModels.Add(m)
        If Not m Is Nothing Then
            m.registerListener(Me)
        End If
    End Sub

    Public Overridable Sub listenToPrerequisiteModels()
    End Sub
    Public Sub quitListeningToPrerequisiteModels()
        ' Unregisters this model from each recorded prerequisite; the list itself is kept.
        If mPrerequisiteModels Is Nothing Then
            Trace.WriteLine("No parameters passed in (paramNames is Nothing)! Exiting quitListeningToPrerequisiteModels() in AbstractModel.", _
                            TraceEventType.Error.ToString)
            Exit Sub
        End If
        If mPrerequisiteModels.Count = 0 Then
            Trace.WriteLine("No parameters passed in (paramNames is empty)! Exiting quitListeningToPrerequisiteModels() in AbstractModel.", _
                            TraceEventType.Error.ToString)
            Exit Sub
        End If
        For i As Integer = 0 To (mPrerequisiteModels.Count() - 1)
            If Not mPrerequisiteModels(i) Is Nothing Then
                mPrerequisiteModels(i).removeListener(Me)
            End If
        Next
    End Sub
    Public Overridable Sub onPrereqModelStateChanged() Implements PrereqModelStateListener.onPrereqModelStateChanged
        identifyState()
    End Sub

    Public Overridable Sub onModelStateChanged(ByVal sender As AbstractModel) Implements ModelStateListener.onModelStateChanged
        ' A state change upstream makes this model recompute its state, drop the calculation flag
        ' when it is no longer Done, and notify its own listeners. The change therefore travels
        ' down a chain: a change in A reaches B, which then passes it to C.
        identifyState()
        If mState <> AbstractModel.ModelState.Done And mIsCalculationDone Then mIsCalculationDone = False
        notifyStateListeners()
    End Sub

    ''' <summary>
    ''' Get all parameters of the model.
    ''' </summary>
    Public Function getTableParameters() As ArrayList
        ' mShowInTable decides the result. [true] returns every parameter at any depth. NOT_GIVEN
        ' returns this level's parameters flagged [true] plus whatever each child group returns.
        ' [false] and IS_SUB_ROW return an empty list. Any exception is traced and gives Nothing.
        Try
            If mShowInTable = ShowInTableOptions.true Then
                Return getAllParameters()
            Else
                If mShowInTable = ShowInTableOptions.NOT_GIVEN Then
                    Dim ap As ArrayList = New ArrayList
                    For Each p As AbstractParameter In getParameterArray()
                        If p.ShowInTable = ShowInTableOptions.true Then ap.Add(p)
                    Next
                    Dim pg() As ParamGroup = getParamGroups()
                    If Not pg Is Nothing And pg.Count > 0 Then
                        For Each p As ParamGroup In pg
                            ap.AddRange(p.getTableParameters)
                        Next
                    End If
                    Return ap
                Else
                    Return New ArrayList
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine("Failed to collect all parameters in " & mModelName, TraceEventType.Error.ToString)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Get all parameters of the model.
    ''' </summary>
    Public Function getAllParameters() As ArrayList
        ' Collects this level's parameters in display order, then each child group's full list in
        ' group display order, recursing through nested groups. An exception is traced and gives
        ' Nothing.
        Try
            Dim ap As ArrayList = New ArrayList
            Dim ps_local As AbstractParameter() = getParameterArray()
            If Not ps_local Is Nothing Then
                ap.AddRange(ps_local)
            End If
            Dim pgs() As ParamGroup = getParamGroups()
            If Not pgs Is Nothing And pgs.Count > 0 Then
                For Each pg As ParamGroup In pgs
                    Dim pgList As ArrayList = pg.getAllParameters
                    If Not pgList Is Nothing Then
                        ap.AddRange(pgList)
                    End If
                Next
            End If
            Return ap
        Catch ex As Exception
            Trace.WriteLine("Failed to collect all parameters in " & mModelName, TraceEventType.Error.ToString)
            Return Nothing
        End Try
    End Function

    Public Sub displayAllParam(Optional ByRef message As String = "no message")
        ' Debug dialog that lists name,value pairs for every parameter; the members are reached
        ' late-bound through the ArrayList items.
        Dim ap As ArrayList = getAllParameters()
        Dim pout As String = "                                                                   " & vbCrLf
        For i As Integer = 0 To ap.Count - 1
            pout = pout & ap(i).ParamName & "," & ap(i).getValue & vbCrLf
        Next
        MsgBox(pout, MsgBoxStyle.OkOnly, DisplayName & " at " & message)
    End Sub

    ' Return number of RealParameter of itself and Its ParamGroup hierarchy
    Public Function getNumberOfParams() As Integer
        ' Recursive count over this level and all nested groups.
        Dim i As Integer = mParamHashTable.Count
        For Each pg As ParamGroup In mParamGroupsHashTable.Values
            i += pg.getNumberOfParams()
        Next
        Return i
    End Function

    'This method copy all properties shown in the display. No other method does this.
    'When creating a copy, need to list all members on display.
    Public Overridable Sub cloneProperties(ByVal cloneObject As AbstractModel, ByVal cloneForDisplay As Boolean)
        ' Runs only when cloneForDisplay is set. The input element is shared with the clone, not
        ' copied. Names, parent and state are not set here; they come from newClone.
        If cloneForDisplay Then
            cloneObject.mIsTitleVisible = mIsTitleVisible
            cloneObject.mDisplayOrder = mDisplayOrder
            cloneObject.mFlowDirection = mFlowDirection
            cloneObject.mIsInputCompleted = mIsInputCompleted
            cloneObject.mIsCalculationDone = mIsCalculationDone
            cloneObject.mIsModified = mIsModified
            cloneObject.mDisplayName = mDisplayName
            cloneObject.mRibbonTabName = mRibbonTabName
            cloneObject.mProcessNodeName = mProcessNodeName
            cloneObject.mHelpIdentifier = mHelpIdentifier
            cloneObject.mShowInTable = mShowInTable
            cloneObject.mInputXmlNode = mInputXmlNode
        End If
    End Sub
    Public Overridable Function Clone() As Object Implements ICloneable.Clone
        ' ICloneable entry point: clones without a parent and with display properties.
        Dim parent As AbstractModel = Nothing
        Return Me.Clone(parent, True)
    End Function

    Public Overridable Function Clone(ByRef parent As AbstractModel, Optional ByVal cloneForDisplay As Boolean = True) As AbstractModel
        ' newClone supplies the concrete instance. Display properties and notes are copied next,
        ' then each group and parameter is cloned with the new model as owner. Entries that
        ' newClone already placed under a key are kept, so a subclass can pre-populate the tables.
        Dim newModel As AbstractModel = newClone(parent)
        cloneProperties(newModel, cloneForDisplay)
        If mNotes IsNot Nothing Then
            newModel.mNotes = mNotes
        End If
        Dim enums As IDictionaryEnumerator = mParamGroupsHashTable.GetEnumerator
        Dim kv As Object
        Do While enums.MoveNext()
            kv = enums.Current
            If TypeOf (kv.value) Is ParamGroup Then
                If newModel.mParamGroupsHashTable.ContainsKey(kv.key) = False Then
                    newModel.mParamGroupsHashTable.Add(kv.key, kv.value.clone(newModel, cloneForDisplay))
                End If
            End If
        Loop
        enums = mParamHashTable.GetEnumerator
        Do While enums.MoveNext()
            kv = enums.Current
            If TypeOf (kv.value) Is AbstractParameter Then
                If newModel.mParamHashTable.ContainsKey(kv.key) = False Then
                    Dim ap As AbstractParameter = kv.value.clone(newModel)
                    ' Checked again after clone, because the clone call may already have stored an
                    ' entry under this key; this keeps Add from throwing.
                    If newModel.mParamHashTable.ContainsKey(kv.key) = False Then
                        newModel.mParamHashTable.Add(kv.key, ap)
                    End If
                End If
            End If
        Loop
        Return newModel
    End Function

    Public Shared Function getElementById(ByVal parent As XmlElement, ByVal childName As String) As XmlNode
        ' Searches direct children only and returns the first one whose name attribute matches, or
        ' Nothing. Every child node must be an XmlElement, since the loop casts each one.
        Dim node As XmlElement = Nothing
        For Each child As XmlElement In parent.ChildNodes
            If child.HasAttribute("name") Then
                If child.GetAttribute("name") = childName Then
                    node = child
                    Exit For
                End If
            End If
        Next
        Return node
    End Function
    Public Overridable Function getDescId() As String
        Return ""
    End Function
    Public Function getInstructionText() As String
        ' Looks up the text for getDescId; the base id is an empty string.
        Return Translator.lookupDict(getDescId())
    End Function
    Shared Sub writeInFile(ByVal text As String)

    End Sub


    ''' <summary>
    ''' Backs the Note element that createXElement writes and readModelElements reads.
    ''' </summary>
    Public Property NoteText As String
        Get
            Return mNotes
        End Get
        Set(ByVal value As String)
            mNotes = value
        End Set
    End Property
    Protected Function setDifferent() As Object
        Return Nothing
    End Function
    Public MustOverride Function getModelType() As String
    ''' <summary>
    ''' Clone calls this to obtain a new instance, attached to parent, before copying contents into
    ''' it.
    ''' </summary>
    Public MustOverride Function newClone(ByRef parent As AbstractModel) As AbstractModel
    Public MustOverride Overloads Sub addSection()
    Public MustOverride Overloads Sub addSection(ByVal modelName As String, Optional ByVal displayName As String = Nothing)
End Class
End Namespace
