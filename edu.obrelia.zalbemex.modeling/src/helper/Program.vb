' Provides helpers for number display, command-line options and case files. validataInput walks
' the arguments in option/value pairs and returns the first problem as text, or Nothing.
' parseInput runs that check first and only on success clears the shared values and refills them
' from the pairs. NumberFormatter picks fixed or scientific form by magnitude, and
' CaseFileOperater's read and write methods only write a trace line.
Namespace helper
    Public Class NumberFormatter

        Public Shared Function getProperDisplayOfDouble(ByVal d As Double) As String
            ' Examples: 0.5 gives "0.50" and 0 gives "0.00". Exactly 0.01 is not greater than
            ' 0.01, so it gives "1.00e-002". The decimal separator comes from the translator's
            ' culture.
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
            ' The second argument is the trace category, so the text is tagged Information.
            Trace.Write("usage:" & vbCrLf _
                        & "Options:" & vbCrLf _
                        & "-f: directory of case file" & vbCrLf _
                        & "-o: output file" & vbCrLf _
                        & "-m: mode of run-singlerun, linerun..." & vbCrLf _
                        & "-b: num of batch (only applied to parametric run)" & vbCrLf _
                        , TraceEventType.Information.ToString)
        End Sub

        ''' <summary>
        ''' The options printUsageHelp lists; each takes the value that follows it.
        ''' </summary>
        Public Shared ReadOnly OPTIONS As String() = {"-f", "-o", "-m", "-b"}

        ''' <summary>
        ''' Values kept by parseInput: Nothing (0 for Batch) for an option not given.
        ''' </summary>
        Public Shared Property CaseFile As String
        Public Shared Property OutputFile As String
        Public Shared Property RunMode As String
        Public Shared Property Batch As Integer

        ''' <summary>
        ''' return a message if error found
        ''' </summary>
        Public Shared Function validataInput(ByVal cmdArgs As String()) As String
            ' Arguments are taken two at a time, with the option at an even position and its value
            ' after it. An empty array passes, and parseInput then clears every value.
            For i As Integer = 0 To cmdArgs.Length - 1 Step 2
                Dim opt As String = cmdArgs(i)
                If Array.IndexOf(OPTIONS, opt) < 0 Then
                    Return "Unknown option: " & opt
                End If
                ' A value that is itself an option counts as missing, so "-f -o out" reports a
                ' missing value after -f.
                If i + 1 >= cmdArgs.Length OrElse Array.IndexOf(OPTIONS, cmdArgs(i + 1)) >= 0 Then
                    Return "Missing value after " & opt
                End If
                If opt = "-f" AndAlso Not IO.File.Exists(cmdArgs(i + 1)) Then
                    Return "Case file not found: " & cmdArgs(i + 1)
                End If
                ' TryParse rejects "2.5" and numbers beyond Integer range alike.
                If opt = "-b" AndAlso Not Integer.TryParse(cmdArgs(i + 1), Nothing) Then
                    Return "The number of batches is not a whole number: " & cmdArgs(i + 1)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' A command line that validataInput refuses leaves the kept values as they were.
        ''' </summary>
        Public Shared Sub parseInput(ByVal cmdArgs As String())
            ' Nothing from validataInput means success, so only a clean command line resets and
            ' refills the values.
            If String.IsNullOrEmpty(validataInput(cmdArgs)) Then
                CaseFile = Nothing
                OutputFile = Nothing
                RunMode = Nothing
                Batch = 0
                ' For a repeated option, the last pair wins.
                For i As Integer = 0 To cmdArgs.Length - 2 Step 2
                    Select Case cmdArgs(i)
                        Case "-f"
                            CaseFile = cmdArgs(i + 1)
                        Case "-o"
                            OutputFile = cmdArgs(i + 1)
                        Case "-m"
                            RunMode = cmdArgs(i + 1)
                        Case "-b"
                            ' Parse cannot fail here, because validataInput already accepted this
                            ' text with TryParse.
                            Batch = Integer.Parse(cmdArgs(i + 1))
                    End Select
                Next
            End If

        End Sub


    End Class

    Public Class CaseFileOperater

        Sub New()

        End Sub
        Sub New(ByVal caseFileName As String)

        End Sub

        ''' <summary>
        ''' fileName and cc are not used; only a trace line is written.
        ''' </summary>
        Public Sub readCaseFile(ByVal fileName As String, ByRef cc As basemodel.AggregateModel)
            Trace.WriteLine("read case file", TraceEventType.Information.ToString)
        End Sub


        Public Sub writeCaseFile(ByVal paraName As String, ByRef cc As basemodel.AggregateModel)
            Trace.WriteLine("update case file", TraceEventType.Information.ToString)
        End Sub

    End Class
End Namespace
