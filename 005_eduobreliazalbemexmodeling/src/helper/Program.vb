Namespace helper
    Public Class NumberFormatter

        ''' <summary>
        ''' Magnitudes above 0.01, and exact zero, get two decimals. Smaller nonzero values switch
        ''' to scientific notation so they do not show as 0.00. For example, 0.005 gives 5.00e-003,
        ''' and 0.01 itself takes the scientific branch.
        ''' </summary>
        Public Shared Function getProperDisplayOfDouble(ByVal d As Double) As String
            If (Math.Abs(d) > 0.01) Or (Math.Abs(d) = 0) Then
                Return d.ToString("F2", globalization.Translator.CurrentCulture)
            Else
                Return d.ToString("e2", globalization.Translator.CurrentCulture)
            End If
        End Function


    End Class

    ''' <summary>
    ''' parse the arguments from the command console   
    ''' </summary>
    Public Class ArgumentParser

        ''' <summary>
        ''' print the help to the command console
        ''' </summary>
        Public Shared Sub printUsageHelp()
            ' Output goes to the Trace listeners under the Information category, not straight to
            ' the console.
            Trace.Write("usage:" & vbCrLf _
                        & "Options:" & vbCrLf _
                        & "-f: directory of case file" & vbCrLf _
                        & "-o: output file" & vbCrLf _
                        & "-m: mode of run-singlerun, linerun..." & vbCrLf _
                        & "-b: num of batch (only applied to parametric run)" & vbCrLf _
                        , TraceEventType.Information.ToString)
        End Sub

        ''' <summary>
        ''' return a message if error found
        ''' </summary>
        Public Shared Function validataInput(ByVal cmdArgs As String()) As String
            Return Nothing
        End Function

        Public Shared Sub parseInput(ByVal cmdArgs As String())
            If String.IsNullOrEmpty(validataInput(cmdArgs)) Then

            End If

        End Sub


    End Class

    Public Class CaseFileOperater

        Sub New()

        End Sub
        ''' <summary>
        ''' The file name argument is not stored.
        ''' </summary>
        Sub New(ByVal caseFileName As String)

        End Sub

        Public Sub readCaseFile(ByVal fileName As String, ByRef cc As basemodel.AggregateModel)
            Trace.WriteLine("read case file", TraceEventType.Information.ToString)
        End Sub


        Public Sub writeCaseFile(ByVal paraName As String, ByRef cc As basemodel.AggregateModel)
            Trace.WriteLine("update case file", TraceEventType.Information.ToString)
        End Sub

    End Class
End Namespace
