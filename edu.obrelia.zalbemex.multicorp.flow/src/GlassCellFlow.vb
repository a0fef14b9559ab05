' A single-phase flow model whose constructor only sets its model name and display name from
' NameList constants.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.modeling.param

Public Class GlassCellFlow
    Inherits SinglePhaseFlow

  Public Sub New()
    ModelName = NameList.MODEL_NAME_GLASSCELL_FLOW
    DisplayName = NameList.MODEL_NAME_GLASSCELL_FLOW_DISP
  End Sub

End Class
