Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.basemodel

Namespace multicorp.prototype
Partial Class ProtoManager

    ''' <summary>
    ''' Outside a stand-alone session every template is built up front: one per Model element of the
    ''' default XML document that getModelByName knows, each holding its default values.
    ''' </summary>
    Private Sub loadAllPrototypes()
        For Each m As XElement In DataController.getDefaultXDoc().Descendants(XName.Get("Model", ""))
            Dim modelName As String = m.@name
            If modelName Is Nothing OrElse prototypes.ContainsKey(modelName) Then Continue For
            Dim model As AbstractModel = getModelByName(modelName)
            If model IsNot Nothing Then
                model.readDefaultValue()
                prototypes.Add(modelName, model)
            End If
        Next
    End Sub
End Class
End Namespace
