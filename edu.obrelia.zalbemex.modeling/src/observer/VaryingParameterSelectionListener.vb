Namespace observer
''' <summary>
''' Carries no arguments; the new selection is not passed.
''' </summary>
Public Interface VaryingParameterSelectionListener
    Inherits IListener
    'we will only update once when clicking on the apply for varying parameterandset
    Sub onVaryingParameterSelectionChanged()

End Interface
End Namespace
