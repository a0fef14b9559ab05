' Tree nodes that reflect the state of a model or a parameter in the process tree. ModelNode
' registers itself as a listener on its model. On each model state change it re-evaluates its
' state through updateStateSafely, which runs identifyNodeState on the tree's UI thread.
' CalculateNode maps the model's lock and calculation flags to a node state. ParamNode follows a
' parameter's user-input flag, showing the value once input exists and its prefix text otherwise.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.param

Namespace process
Public Class ModelNode
    Inherits ProcessNode
    Implements ModelStateListener

    Private Property setInstancesCurrentCount As Integer
        Get
            Return mInstancesCurrentCount
        End Get
        Set(ByVal value As Integer)
            mInstancesCurrentCount = value
        End Set
    End Property

    Private isInstanceDisposed As Boolean = False
    Protected mModel As AbstractModel

    Private mInstanceIndex As Integer = 0

    Public Sub New(txt As String)
        MyBase.New(txt)

        ' Copies the shared counter right after the base constructor incremented it, so this index
        ' equals the base class's own instance index.
        mInstanceIndex = mInstancesAbsoluteCount
    End Sub

    Public Sub New(modelName As String, nodeTxt As String)
        MyBase.New(nodeTxt)
        ' The model is looked up by name in the current case; when none is found, the node stays
        ' unbound and registers no listener.
        mModel = controller.DataController.getCorrosionCase.getModel(modelName)
        If mModel IsNot Nothing Then
            mModel.registerListener(Me)
        End If

        mInstanceIndex = mInstancesAbsoluteCount
    End Sub

    Public Sub New(ByRef m As AbstractModel, nodeTxt As String)
        MyBase.New(nodeTxt)
        mModel = m
        ' m must not be Nothing, unlike in the CalculateNode constructor, which checks it.
        mModel.registerListener(Me)

        mInstanceIndex = mInstancesAbsoluteCount

    End Sub

    ''' <summary>
    ''' Rebinds to the model of the same type in the current case and registers on it; a node with
    ''' no model is left alone.
    ''' </summary>
    Public Overridable Sub updateModelRef()
        If Not (mModel Is Nothing) Then
            mModel = controller.DataController.getCorrosionCase().getModel(mModel.getModelType)
            mModel.registerListener(Me)
        End If
    End Sub

    Public Sub onModelStateChanged(sender As AbstractModel) Implements ModelStateListener.onModelStateChanged
        updateStateSafely()
    End Sub

End Class
Public Class CalculateNode

    Inherits ModelNode

    Private Property setInstancesCurrentCount As Integer
        Get
            Return mInstancesCurrentCount
        End Get
        Set(ByVal value As Integer)
            mInstancesCurrentCount = value
        End Set
    End Property

    Private isInstanceDisposed As Boolean = False

    Private mInstanceIndex As Integer = 0

    Public Sub New(ByRef m As AbstractModel, nodeTxt As String)
        MyBase.New(nodeTxt)
        mModel = m
        If Not mModel Is Nothing Then
            mModel.registerListener(Me)
        End If

        mInstanceIndex = mInstancesAbsoluteCount
    End Sub

    ''' <summary>
    ''' Locked takes priority over calculation progress. An unlocked model gives InProgress until
    ''' IsCalculationDone is true, then Done. mModel must be set.
    ''' </summary>
    Public Overrides Sub identifyNodeState()
        If mModel.CurrentState = basemodel.AbstractModel.ModelState.Locked Then
            setState(basemodel.AbstractModel.ModelState.Locked)
        ElseIf mModel.IsCalculationDone = False Then
            setState(basemodel.AbstractModel.ModelState.InProgress)
        Else
            setState(basemodel.AbstractModel.ModelState.Done)
        End If
    End Sub
End Class

Public Class ParamNode
    Inherits ProcessNode
    Implements ParamInputListener
    Protected mParam As AbstractParameter
    Sub New(txt As String)
        MyBase.New(txt)
    End Sub
    Sub New(ByRef p As AbstractParameter, txt As String, preProcs As List(Of ProcessNode))
        Me.New(txt)
        mParam = p
        mParam.registerListener(Me)
        setNodeValue()
        Trace.WriteLine("Create process node for " & Me.Text)
    End Sub
    Public Overrides Sub identifyNodeState()
        If mParam.HasUseInput Then
            setState(basemodel.AbstractModel.ModelState.Done)
        Else
            setState(basemodel.AbstractModel.ModelState.InProgress)
        End If
    End Sub
    Public Overrides Sub setNodeValue()
        If mParam IsNot Nothing Then
            Me.setNodeValue(mParam.getStringValue)
        End If
    End Sub
    ''' <summary>
    ''' Shows the parameter's current string once user input exists, and otherwise falls back to the
    ''' prefix set at construction.
    ''' </summary>
    Public Overloads Sub setNodeValue(stateValue As String)
        If mParam.HasUseInput Then
            Me.Text = mParam.getStringValue
        Else
            Me.Text = mPrefix
        End If
    End Sub
    ''' <summary>
    ''' Re-reads both state and text from the parameter on each input notification, whatever
    ''' didUserInput holds.
    ''' </summary>
    Public Sub onGetUserInput(didUserInput As Boolean) Implements ParamInputListener.onGetUserInput
        identifyNodeState()
        setNodeValue()
    End Sub

End Class
End Namespace
