Namespace observer
''' <summary>
''' this listener will listen to the notifier(source) from GUI and notifier to listen to GUI TabSwitch event
''' </summary>
''' <remarks></remarks>
Public Interface TabSwitchListener
    Inherits IListener
    ''' <summary>
    ''' Both the previous and the current tab names arrive, while onSwitchToTab gets only the tab,
    ''' typed as Object.
    ''' </summary>
    Sub onSwitchToTabWithName(ByVal preTabName As String, ByVal curTabName As String)
    Sub onSwitchToTab(ByVal tab As Object)
End Interface
End Namespace
