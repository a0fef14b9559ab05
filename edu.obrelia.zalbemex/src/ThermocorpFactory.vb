' Builds a Pourbaix or slice chart model for a corrosion case. The chart type picks a copy of the
' matching prototype from the shared prototype manager. That copy is tied to the case, stored in
' the case under its model name, and has its parameter dependencies set up before it is returned.
' One factory instance is created on first request and reused afterwards.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.multicorp.factory
Imports edu.obrelia.zalbemex.multicorp.prototype
Imports edu.obrelia.zalbemex.multicorp.thermocorp
Public Class ThermocorpFactory
    Inherits AbstractModelFactory

    Public Enum ThermocorpChartType
        POURBAIX = 0
        SLICE
    End Enum

    Public Shared thermocorpFactory As ThermocorpFactory

    Public Overloads Shared Function getThermocorpFactory() As ThermocorpFactory
        If thermocorpFactory Is Nothing Then
            thermocorpFactory = New ThermocorpFactory()
        End If
        Return thermocorpFactory
    End Function

    Public Overloads Function createModel(ByVal corrosionCase As AbstractCase, ByVal chartType As Integer) As PourbaixModel
        Dim pourbaix As PourbaixModel

        Select Case chartType
            Case ThermocorpChartType.POURBAIX
                ' The prototype manager hands back a clone of its stored prototype for this name,
                ' so each call gets its own model.
                pourbaix = DirectCast(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_POURBAIX_MODEL), PourbaixModel)
            Case ThermocorpChartType.SLICE
                pourbaix = DirectCast(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_SLICE_MODEL), PourbaixModel)
            ' Any other number, such as 5, also gets a Pourbaix model. The second Select has no
            ' Case Else, so that model is never stored in the case.
            Case Else
                pourbaix = DirectCast(ProtoManager.getProtoManager().getModel(NameList.MODEL_NAME_POURBAIX_MODEL), PourbaixModel)
        End Select

        pourbaix.setCorrosionCase(corrosionCase)

        Select Case chartType
            Case ThermocorpChartType.POURBAIX
                corrosionCase.setModel(NameList.MODEL_NAME_POURBAIX_MODEL, pourbaix)
            Case ThermocorpChartType.SLICE
                corrosionCase.setModel(NameList.MODEL_NAME_SLICE_MODEL, pourbaix)
        End Select
        pourbaix.setupParamsDependency()
        Return pourbaix
    End Function

End Class
