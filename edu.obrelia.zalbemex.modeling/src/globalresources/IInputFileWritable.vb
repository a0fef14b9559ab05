Imports System.Xml.Linq
Namespace globalresources
''' <summary>
''' create XElement to represent the parameters as XElements
''' create strings to remove the parameters from document
''' </summary>
Public Interface IInputFileWritable
    ''' <summary>
    ''' Writing uses LINQ to XML, but removeContent takes the older XmlDocument DOM. Implementers
    ''' must handle both APIs.
    ''' </summary>
    Overloads Function createXElement() As XElement

    ''' <summary>
    ''' remove the content from the current XmlDocument, this is in the form of string
    ''' the content is typically matched by using xPath
    ''' </summary>
    ''' <param name="xDoc"></param>
    ''' <remarks></remarks>
    Overloads Sub removeContent(ByVal xDoc As Xml.XmlDocument, ByVal xDocPath As String, ByVal parent As Xml.XmlElement)

    ''' <summary>
    ''' The meaning of the xDocType integer codes is not defined in this interface.
    ''' </summary>
    Overloads Sub modifyContent(ByVal xDoc As XDocument, ByVal xDocType As Integer, ByVal xDocPath As String)
End Interface
End Namespace
