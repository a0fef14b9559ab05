' Returns the name of the current thread's culture, such as en-US, for callers that choose a
' language; the class holds no instance state.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.controller

Namespace globalization
<Serializable()> _
Public Class LangResourceManager
     
    Private Shared locRm As System.Resources.ResourceManager
    
    Public Shared Function getSysLanguage() As String
        Return System.Globalization.CultureInfo.CurrentCulture.Name
    End Function
    
End Class
End Namespace
