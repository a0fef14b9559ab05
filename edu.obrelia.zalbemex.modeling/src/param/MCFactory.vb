' Orders parameters and parameter groups by DisplayOrder for sorting through the non-generic
' IComparer. It also builds a parameter instance by reflection from an XML element that names its
' class and its parameter name.
Imports System.Reflection
Imports System.Xml
Imports edu.obrelia.zalbemex.modeling.basemodel

Namespace param
Public Class ParameterDisplayOrderComparer
    Implements IComparer

    ''' <summary>
    ''' Both arguments must be AbstractParameter instances; a lower DisplayOrder sorts first, so 2
    ''' comes before 5.
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Return CType(x, AbstractParameter).DisplayOrder.CompareTo(CType(y, AbstractParameter).DisplayOrder)
    End Function

End Class

Public Class ParameterGroupDisplayOrderComparer
    Implements IComparer

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Return CType(x, ParamGroup).DisplayOrder.CompareTo(CType(y, ParamGroup).DisplayOrder)
    End Function

End Class

Public Class MCFactory
    Public Shared Function getNode(doc As XmlDocument)
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks the element up by ID, falls back to getNode, and yields Nothing when neither finds
    ''' one. The className attribute must be a type name that Type.GetType can resolve. The first
    ''' constructor it reports is invoked with a null model and the name attribute, so that
    ''' constructor must accept those two arguments.
    ''' </summary>
    Public Shared Function generateParam(xDoc As XmlDocument, modelName As String, nodeId As String) As AbstractParameter
        Dim node As XmlNode = Nothing
        node = xDoc.GetElementById(nodeId)
        If node Is Nothing Then node = getNode(xDoc)
        If node Is Nothing Then
            Return Nothing
        End If
        Dim ctors() As ConstructorInfo
        ctors = System.Type.GetType(CType(node, XmlElement).GetAttribute("className")).GetConstructors()
        Dim paramName As String = CType(node, XmlElement).GetAttribute("name")
        Return CType(ctors(0).Invoke(BindingFlags.CreateInstance, Nothing, New Object() {Nothing, paramName}, Nothing), AbstractParameter)
    End Function

    Public Shared Function generateModel() As AbstractModel
        Return Nothing
    End Function


End Class
End Namespace
