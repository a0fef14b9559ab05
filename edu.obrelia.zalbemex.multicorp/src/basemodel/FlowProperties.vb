' Declares a serializable parameter group for flow properties that only passes its owning model
' and group name to the ParamGroup base.
Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.util.mathlib
Imports edu.obrelia.zalbemex.modeling.globalresources

Namespace basemodel

    <Serializable()> Public Class FlowProperties
        Inherits ParamGroup

        Public Sub New(ByRef parent As AbstractModel, ByVal name As String)
            MyBase.New(parent, name)
        End Sub

    End Class
End Namespace
