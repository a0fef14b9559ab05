Imports System.Linq

Imports System.Xml
Imports System.Xml.Linq
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.observer

Namespace basemodel
''' <summary>
''' ParamRow is a generic model to accomodate most model types.  This accomodates most types.  
''' The structure of ParamRow model is:
''' Node.ParamGroup: contains only ignorechar and displaygroup for Excel [parent model is ParamTable]
''' Node.Param: contains
''' </summary>
''' <remarks></remarks>
<Serializable()> Public Class ParamRow : Inherits ParamGroup
    ''' <summary>
    ''' Set by createNewRow and copied by cloneProperties.
    ''' </summary>
    Dim mRowTemplateName As String = ""
    Public Sub New(ByVal containingTable As AbstractModel, ByVal modelName As String)
        MyBase.New(containingTable, modelName)
        ' Rows are shown in tables by default.
        ShowInTable = AbstractModel.ShowInTableOptions.True
    End Sub
    Public Property RowTemplateName() As String
        Get
            Return mRowTemplateName
        End Get
        Set(ByVal value As String)
            mRowTemplateName = value
        End Set
    End Property
    Public ReadOnly Property ColCount() As Integer
        Get
            ' Counts every parameter of the row. This can differ from the table's column list,
            ' which comes from getTableParameters.
            Return mParamHashTable.Values.Count
        End Get
    End Property
    Private ReadOnly Property parentTable() As ParamTable
        Get
            ' Throws InvalidCastException if the parent is not a ParamTable.
            Return mParent
        End Get
    End Property

    Protected Overrides Function getTagName() As String
        Return NameList.PARAMETER_ROW
    End Function


    Public Overrides Function getXMLId(ByVal docType As Integer) As String
        ' docType 2 locates the node by template name; every other docType uses the model name.
        If docType = 2 Then
            Return mRowTemplateName
        Else : Return mModelName
        End If
    End Function
    Public Overrides Function getXPathForNode(ByVal docType As Integer, ByVal nodeId As String) As String
        Return MyBase.getXPathForNode(docType, nodeId)
    End Function

    Public Overrides Sub readSubModels(ByVal inputDoc As System.Xml.Linq.XDocument)
        MyBase.readSubModels(inputDoc)
    End Sub
    Public Overrides Function getModelTag() As String
        Return XmlAttrName.xml_tagName_paramRow
    End Function

    Public Sub setParent(ByRef parent As AbstractModel)
        mParent = parent
    End Sub

    ''' <summary>
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Every pipe section has a mated layer.  So,
    ''' Given a corrosion case, et. al. number of sections to the Pipeline and number of layers to the Annulus
    ''' will not change; only the values of the parameters will be different.
    ''' </remarks>
    Public Overridable Function getDiameter() As Double
    End Function
    Public Overridable Function calculateArea() As Double
    End Function
    ''' <summary>
    ''' Returns a node of a corresponding model within a corresponding case
    ''' </summary>
    ''' <param name="xmlDoc"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function getCurrentNode(ByVal xmlDoc As XContainer) As XElement
        Dim qNodes As IEnumerable(Of XElement) = xmlDoc...<ParamRow>
        Dim node As XElement
        ' Matches on name alone, unlike ParamGroup, so the first ParamRow with this name anywhere
        ' in the document wins.
        Dim nodes = From e In qNodes _
                    Where e.@name = mModelName
        Dim count As Integer = nodes.Count

        If count <= 0 Then
            node = Nothing
        Else
            node = nodes.FirstOrDefault
        End If

        Return node
    End Function


    Public Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        Return New ParamRow(If(parent, mParent), mModelName)
    End Function
    Public Overrides Sub cloneProperties(ByVal cloneObject As AbstractModel, ByVal cloneForDisplay As Boolean)
        MyBase.cloneProperties(cloneObject, cloneForDisplay)
        ' Copying the template name lets the clone resolve the same node for docType 2.
        CType(cloneObject, ParamRow).mRowTemplateName = Me.mRowTemplateName
    End Sub

End Class
End Namespace
