Imports edu.obrelia.zalbemex.modeling.basemodel
Namespace controller
''' <summary>
''' creates cases, controls them, stores them, etc.
''' </summary>
''' <remarks></remarks>
Public Class MSession

    ''' <summary>
    ''' Hashtable to store cases, caseID is the key and the case is the value
    ''' </summary>
    ''' <remarks></remarks>
    Private caseList As New Hashtable()

    ''' <summary>
    ''' This method adds new case to hashtable and assigns an ID
    ''' </summary>
    ''' <param name="caseName">name of case</param>
    ''' <remarks>DataController has the same function. I think we don't need this one</remarks>
    Public Sub addCase(ByVal caseName As String)
        generateCaseID(caseName)
    End Sub

    ''' <summary>
    ''' Generates a unique case ID
    ''' </summary>
    ''' <returns>caseID</returns>
    ''' <remarks></remarks>
    Private Function generateCaseID(ByVal caseName As String) As String
        Dim caseID As String
        ' An empty name gives "NewCase" followed by a GUID. Otherwise the GUID is appended
        ' directly to the name with no separator. A null name throws on Length.
        If caseName.Length = 0 Then
            caseID = "NewCase" & Guid.NewGuid.ToString
        Else
            caseID = caseName & Guid.NewGuid.ToString
        End If
        Return caseID

    End Function

End Class
End Namespace
