Namespace observer
''' <summary>
''' Carries no arguments; the reset values are not passed.
''' </summary>
Public Interface OptionsResetListener
    Inherits IListener
    ''' <summary>
    ''' This is a listener interface to help user lead to go back to the beginning 
    ''' </summary>
    ''' <remarks></remarks>
    Sub onOptionsReset()
End Interface
End Namespace
