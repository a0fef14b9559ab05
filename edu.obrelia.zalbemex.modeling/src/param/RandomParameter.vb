' Specializes VaryingParameter by carrying a random-number distribution, supplied either at
' construction or later through setParaDistribution.
Namespace param
Public Class RandomParameter
    Inherits VaryingParameter

    ''' <summary>
    ''' Stays Nothing when the two-argument constructor is used, until setParaDistribution assigns
    ''' it; a later call replaces the earlier distribution.
    ''' </summary>
    Private mRandomNumberGenerator As util.randomNumber.Distribution

    Public Sub New(ByRef user As basemodel.AbstractModel, ByVal para As AbstractParameter)
        MyBase.New(user, para)
    End Sub

    Public Sub New(ByRef user As basemodel.AbstractModel, ByVal para As AbstractParameter, ByVal paraDistribution As util.randomNumber.Distribution)
        MyBase.New(user, para)
        mRandomNumberGenerator = paraDistribution
    End Sub

    Public Sub setParaDistribution(ByVal paraDistribution As util.randomNumber.Distribution)
        mRandomNumberGenerator = paraDistribution
    End Sub

    Public Overrides Sub ValidateRange()
    End Sub

    Public Overrides Sub writeInExcel(ByVal sheet As Microsoft.Office.Interop.Excel.Worksheet, ByVal row As Integer, ByVal column As Integer)
    End Sub

    Public Overrides Function Clone(user As basemodel.AbstractModel) As AbstractParameter
        Throw New NotImplementedException
    End Function

End Class
End Namespace
