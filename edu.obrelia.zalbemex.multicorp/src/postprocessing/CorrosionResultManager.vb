Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.basemodel


Namespace postprocessing

    Partial Public NotInheritable Class CorrosionResultManager
        ''' <summary>The case's one corrosion result.</summary>
        Private Shared cr As CorrosionResult

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Replaces the shared result; passing Nothing makes the next getInstance build a new one.
        ''' </summary>
        Public Shared Sub setCorrosionResult(ByVal cr As CorrosionResult)
            CorrosionResultManager.cr = cr
        End Sub

        Public Shared Function getInstance() As CorrosionResult
            If CorrosionResultManager.cr Is Nothing Then
                createInstance()
            End If

            Return CorrosionResultManager.cr
        End Function

        Public Shared Sub createInstance()
            ' Only the steady-state and transient types create a result. NONE has an empty body and
            ' VB cases never fall through, so NONE or any other value leaves cr unchanged, possibly
            ' Nothing.
            Select Case DataController.getCorrosionCase().getParameter(NameList.SIMU_TYPE).getIntegerValue()
                Case AbstractCase.ModelType.FREE_CORP_STEADY_STEADY
                    CorrosionResultManager.cr = New SteadyStateModelResult(DataController.getCorrosionCase())
                Case AbstractCase.ModelType.NONE
                Case AbstractCase.ModelType.FREE_CORP
                    CorrosionResultManager.cr = New FreePostProcessingResult(DataController.getCorrosionCase())
            End Select
        End Sub

        Public Shared Sub clearInstance()
            CorrosionResultManager.cr = Nothing
        End Sub

    End Class
End Namespace
