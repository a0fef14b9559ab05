' Base tree node for the process view. Each node holds an integer state whose value doubles as the
' image index of its icon, plus default and prefix text and a list of listeners. setState updates
' the state and the icon only on a real change. updateStateSafely moves identifyNodeState onto the
' UI thread, so subclasses can react to events raised on other threads. Shared counters number
' each constructed node, giving each one a 1-based instance index, and notifyListeners passes the
' current state to process-state listeners.
Imports edu.obrelia.zalbemex.modeling.observer
Namespace process

Public Class ProcessNode
    Inherits System.Windows.Forms.TreeNode
    Implements INotifier

    Private isInstanceDisposed As Boolean = False

    Private mName As String
    ''' <summary>
    ''' Compared against ModelState values and used directly as the image index, so the image list
    ''' must be ordered to match those values.
    ''' </summary>
    Private mProcessState As Integer = 0
    Protected mNodeImages As System.Windows.Forms.ImageList
    Protected mListener As List(Of IListener)
    Protected mPrefix As String = Nothing
    Protected mPreProcNames() As String
    Protected mDefaultText As String
    Private mInstanceIndex As Integer = 0
    ''' <summary>
    ''' Incremented on each construction through setInstancesCurrentCount.
    ''' </summary>
    Protected Shared mInstancesCurrentCount As Integer = 0
    ''' <summary>
    ''' Counts all nodes constructed, so the first node gets index 1.
    ''' </summary>
    Protected Shared mInstancesAbsoluteCount As Integer = 0
    Public ReadOnly Property InstanceIndex() As Integer
        Get
            Return mInstanceIndex
        End Get
    End Property
    Public Shared ReadOnly Property InstancesCurrentCount() As Integer
        Get
            Return mInstancesCurrentCount
        End Get
    End Property

    Public Shared ReadOnly Property InstancesAbsoluteCount() As Integer
        Get
            Return mInstancesAbsoluteCount
        End Get
    End Property
    Private Property setInstancesCurrentCount() As Integer
        Get
            Return mInstancesCurrentCount
        End Get
        Set(ByVal value As Integer)
            mInstancesCurrentCount = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves the default text and the prefix unset.
    ''' </summary>
    Public Sub New()
        ForeColor = Drawing.Color.Blue
        mInstancesAbsoluteCount += 1
        mInstanceIndex = mInstancesAbsoluteCount
        setInstancesCurrentCount += 1
    End Sub

    Public Sub New(txt As String)
        Me.Text = txt
        mDefaultText = txt
        ' The starting text also serves as the prefix that ParamNode shows before a value exists.
        mPrefix = txt
        Trace.WriteLine("Create process node for " & Me.Text)
        mInstancesAbsoluteCount += 1
        mInstanceIndex = mInstancesAbsoluteCount
        setInstancesCurrentCount += 1
    End Sub

    Public Overridable Sub buildSubProcs()
        ' Do nothing
    End Sub

    Public Overridable Sub checkInitState()
        '' Do nothing
    End Sub

    Public Sub setText(nodTxt As String)
        Me.Text = nodTxt
    End Sub

    Public Sub resetTextToDefault()
        Me.Text = mDefaultText
    End Sub
    Public Function getName() As String
        Return mName
    End Function

    Public Sub setState(state As Integer)
        ' Skipping equal states avoids redundant icon updates; since the state starts at 0, a
        ' first call with 0 does nothing.
        If mProcessState <> state Then
            mProcessState = state
            markState(state)
        End If
    End Sub

    Public Function getState() As Integer
        Return mProcessState
    End Function

    ''' <summary>
    ''' The tooltip is the given name or the current Text, plus a phrase for the state. Running and
    ''' Paused get no phrase.
    ''' </summary>
    Public Sub setToolTipText(Optional NodeName As String = Nothing)
        If NodeName Is Nothing Then
            Me.ToolTipText = Me.Text
        Else
            Me.ToolTipText = NodeName
        End If
        Select Case getState()
            Case basemodel.AbstractModel.ModelState.Done
                Me.ToolTipText = Me.ToolTipText & " is done"
            Case basemodel.AbstractModel.ModelState.InProgress
                Me.ToolTipText = Me.ToolTipText & " is in progress"
            Case basemodel.AbstractModel.ModelState.Locked
                Me.ToolTipText = Me.ToolTipText & " is locked"
            Case basemodel.AbstractModel.ModelState.Running, basemodel.AbstractModel.ModelState.Paused
            Case basemodel.AbstractModel.ModelState.NotApplicable
                Me.ToolTipText = Me.ToolTipText & " is not required"
        End Select


    End Sub

    Private Delegate Sub changeNodeIconSafely()
    Protected Sub updateStateSafely()
        ' A node not attached to a tree is not updated at all. From a worker thread, the method
        ' re-enters itself on the UI thread through Invoke, which blocks until identifyNodeState
        ' has run there.
        If Not Me.TreeView Is Nothing Then
            If Me.TreeView.InvokeRequired Then
                Me.TreeView.Invoke(New changeNodeIconSafely(AddressOf updateStateSafely))
                Return
            Else
                identifyNodeState()
            End If
        End If
    End Sub

    Public Overridable Sub identifyNodeState()
    End Sub

    Public Overridable Function areAllSubProcsDone() As Boolean
        Return True
    End Function

    Public Overridable Function areAllPreProcsDone() As Boolean
        Return True
    End Function

    Public Overridable Sub setNodeValue()

    End Sub

    Public Sub markState(stateIndx As Integer)
        ' Sets both indices so the icon stays the same when the node is selected.
        ImageIndex = stateIndx
        SelectedImageIndex = stateIndx
    End Sub

    Public Sub clearListener() Implements INotifier.clearListener
    End Sub

    Public Sub notifyListeners(msg As String) Implements INotifier.notifyListeners
        ' Only listeners that are ProcessStateListener are called, each receiving the current
        ' state; msg is not passed on.
        If mListener Is Nothing Then
        Else
            For Each msgL As IListener In mListener
                If TypeOf (msgL) Is ProcessStateListener Then
                    CType(msgL, ProcessStateListener).onPreProcStateChange(mProcessState)
                End If
            Next
        End If
    End Sub

    Public Sub registerListener(vl As IListener) Implements INotifier.registerListener
        ' The list is created on the first registration; a listener registered twice is called
        ' twice.
        If mListener Is Nothing Then
            mListener = New List(Of IListener)
        End If
        mListener.Add(vl)

    End Sub

    Public Sub removeListener(vl As IListener) Implements INotifier.removeListener
        If mListener Is Nothing Then
        Else
            ' List.Remove drops only the first occurrence, so a listener registered twice stays
            ' registered once.
            mListener.Remove(vl)
        End If
    End Sub

    Public Sub listenToPreprocs()
    End Sub

    Public Sub removeFromTreeView()
    End Sub

End Class

End Namespace
