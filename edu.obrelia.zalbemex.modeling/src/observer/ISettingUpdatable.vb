Namespace observer
''' <summary>
''' this listener listens the event happened in the user interface
''' </summary>
''' <remarks></remarks>
Public Interface ISettingUpdatable
    Inherits IListener
    ''' <summary>
    ''' Carries no arguments; nothing about the settings is passed.
    ''' </summary>
    Sub onApplySettings()
End Interface
End Namespace
