Imports edu.obrelia.zalbemex.multicorp.traditionalcorcase
Imports edu.obrelia.zalbemex.modeling.globalresources


''' <summary>
''' Wettability model
''' </summary>
''' <remarks></remarks>
Public Class Wettability

End Class
