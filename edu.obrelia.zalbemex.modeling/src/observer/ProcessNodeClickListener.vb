' Callback receiving the index of a clicked process node.
Namespace observer
Public Interface ProcessNodeClickListener
    Inherits IListener

    Sub onProcessNodeClicked(ByVal nodeIndex As Integer)

End Interface
End Namespace
