Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.basemodel

Namespace point

    Partial Public Class LocalizedCorrosionModel

        ''' <summary>
        ''' The model registers in the case under its own name, so the uniform corrosion model it
        ''' reads (and listens to) stays the case's corrosion model. The rate series start empty.
        ''' </summary>
        Public Sub New(ByRef cc As AbstractCase, ByVal name As String)
            MyBase.New(cc, name)
            mModelType = NameList.MODEL_NAME_LOCALIZED_CORROSION
            mPR = New ArrayList
            mCR = New ArrayList
        End Sub

    End Class

End Namespace
