Namespace observer
''' <summary>
''' CorrosionAnimation is a listener to the model and panel by both being Listener.
''' </summary>
Public Interface CorrosionAnimationListener
    Inherits IListener
    '------------FLOW ANIMATION--------------------
    ''' <summary>
    ''' update is a function called by the INotifier to event
    ''' The event has parameters of value porFeCO3 and porFeS.
    ''' porFeCO3 and porFeS are ratio of FeCO3/Fe and FeS/Fe, and by knowing this ratio,
    ''' the lookup table created for the cooresponding legend, We can easily get those number.
    ''' </summary>
    ''' <param name="porFeCO3">FeCo3 vs. Fe</param>
    ''' <param name="porFeS">Fes vs. Fe</param>
    ''' <param name="distance"></param>
    ''' <remarks></remarks>
    Sub UpdateAnimation(ByVal porFeCO3 As Double, ByVal porFeS As Double, ByVal distance As Double, ByVal por(,) As Double)
End Interface
End Namespace
