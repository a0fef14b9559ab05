Namespace observer
''' <summary>
''' Marker for every listener interface here, so that a notifier can hold listeners of any kind.
''' </summary>
Public Interface IListener
End Interface
End Namespace
