Namespace linetopography

    Partial Public Class PipeLine
        ''' <summary>What happened to the sections of the line.</summary>
        Public Enum PipeLineChange
            Add
            Remove
            Refresh
            Clear
        End Enum
    End Class

    ''' <summary>Told when a section of the line is added, removed or renamed, or all are cleared.</summary>
    Public Interface PipeLineChangeListener
        Inherits edu.obrelia.zalbemex.modeling.observer.IListener
        Sub onPipeSectionChanged(ByVal section As PipeSection, ByVal change As PipeLine.PipeLineChange)
    End Interface
End Namespace
