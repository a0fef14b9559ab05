Namespace observer
''' <summary>
''' stat is an Integer code whose values are not defined in this interface.
''' </summary>
Public Interface ProcessStateListener
    Inherits IListener
    ''' <summary>
    ''' each time the onSIMStateChange is called, they should call this function to tell the controlling part on GUI to enable disable appropriate actions
    ''' </summary>
    ''' <remarks></remarks>
    Sub onPreProcStateChange(ByVal stat As Integer)
End Interface
End Namespace
