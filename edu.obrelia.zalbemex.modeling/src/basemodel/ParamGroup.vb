Imports System.Xml.Linq
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.observer
Imports edu.obrelia.zalbemex.modeling.param

Namespace basemodel
''' <summary>
''' SimpleModel has a set of open properties which are not pre-defined.  Properties are created from the case
''' file.  Therefore, UI will not be available for controlling the data, both atributes and property values,
''' </summary>
''' <remarks>
''' Possible layers of models for the same simple model.
''' </remarks>
<Serializable()> Public Class ParamGroup : Inherits AbstractModel

    ''' <summary>
    ''' Set through Imported; nothing else in this class reads it.
    ''' </summary>
    Private isImported As Boolean = False
    Public Sub New(ByRef parent As AbstractModel, ByVal name As String)
        MyBase.New(parent, name)
    End Sub
    Public Sub New()
    End Sub

    Public Overrides Sub autoCalculate()
        ' A group does no calculation itself. The request climbs the parent chain, so a parent is
        ' required.
        mParent.autoCalculate()
    End Sub
    Protected Overrides Function getTagName() As String
        Return NameList.PARAMETER_GROUP
    End Function

    Public Overrides Function getModelType() As String
        Return NameList.PARAMETER_GROUP
    End Function

    'This parameter is for displaying on the table.  It allows control which sections will be displayed in
    'a table form in UI.
    'Default for a section should be true
    'Sections that depend on other section will be flagged as false for a better display
    Public Property ShowInTable() As ShowInTableOptions
        Set(ByVal value As ShowInTableOptions)
            mShowInTable = value
        End Set
        Get
            Return mShowInTable
        End Get
    End Property
    Public Property DisplayOrder() As Integer
        Set(ByVal value As Integer)
            mDisplayOrder = value
        End Set
        Get
            Return mDisplayOrder
        End Get
    End Property
    Public Property Imported() As Boolean
        Set(ByVal value As Boolean)
            isImported = value
        End Set
        Get
            Return isImported
        End Get
    End Property
    ''' <summary>
    ''' Listeners are notified even when the visibility value did not change.
    ''' </summary>
    Public Sub setVisibility(ByVal visible As Boolean)
        isVisible = visible

        If mModelListener IsNot Nothing Then
            'Forward event to mModelStateListener
            For Each mListener As IListener In mModelListener
                If TypeOf mListener Is ModelStateListener Then
                    DirectCast(mListener, ModelStateListener).onModelStateChanged(Me)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Returns a node of a corresponding model within a corresponding case
    ''' </summary>
    ''' <param name="xmlDoc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getCurrentNode(ByVal xmlDoc As XContainer) As XElement
        Dim qNodes As IEnumerable(Of XElement) = xmlDoc...<ParamGroup>
        Dim node As XElement
        ' Both the group name and the parent's name must match, because the same group name can
        ' appear under different parents. The first match wins.
        Dim nodes = From e In qNodes _
                    Where e.@name = mModelName _
                        And e.Parent.@name = mParent.ModelName
        Dim count As Integer = nodes.Count

        ' With no match the result is Nothing, so callers must check for it.
        If count <= 0 Then
            node = Nothing
        Else
            node = nodes.FirstOrDefault
        End If

        Return node
    End Function
    Public Overrides Function getModelTag() As String
        Return XmlAttrName.xml_tagName_paramGroup
    End Function
    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        ' Only the parent and name are set here. Values are carried over by cloneProperties.
        Return New ParamGroup(parent, mModelName)
    End Function

    'permits proper cloning of case which otherwise led to segfault
    Public Overrides Sub addSection()
    End Sub
    Public Overrides Sub addSection(ByVal modelName As String, Optional ByVal displayName As String = Nothing)
    End Sub

End Class
End Namespace
