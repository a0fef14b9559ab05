' Declares an empty public Decorator class in the plot namespace.
Namespace plot
Public Class Decorator

End Class
End Namespace
