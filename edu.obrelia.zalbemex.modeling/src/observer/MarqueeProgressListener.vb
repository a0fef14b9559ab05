Namespace observer
''' <summary>
''' this listener waits for incoming event of state changes by the models,
''' it consider the models are marqueeProgressable, their state is marquee animation supported
''' </summary>
''' <remarks></remarks>
Public Interface MarqueeProgressListener
    Inherits IListener
    ''' <summary>
    ''' The running flag and the text arrive together in one call, so they always stay in step.
    ''' </summary>
    Sub onStateChanged(ByVal running As Boolean, ByVal text As String)
End Interface
End Namespace
