Imports System.Xml.Linq

Namespace globalresources
''' <summary>
''' User input arrives as a whole XDocument, while defaults accept any XContainer, either a document
''' or an element.
''' </summary>
Public Interface IInputFileReadable
    Overloads Sub readInputValue(ByVal inputDoc As XDocument)

    ''' <summary>
    ''' readinng the defaults from XML document
    ''' </summary>
    ''' <param name="defaultDoc">
    ''' if defaultDoc = DEFAULT_DOC, constrained by xsd_files;
    ''' if defaultDoc = DATA_STRUCTURE, constraint by ValueBound 
    ''' </param>
    ''' <param name="isOverwriting"></param>
    ''' <remarks></remarks>
    Overloads Sub readDefaultValue(ByVal defaultDoc As XContainer, ByVal isOverwriting As Boolean)
End Interface
End Namespace
