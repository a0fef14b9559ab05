Option Explicit On
Option Strict On


Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.globalresources
Imports edu.obrelia.zalbemex.multicorp.basemodel


Namespace composition


    ''' <summary>
    ''' MICComposition class
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class MICComposition
        Inherits CompositionModel

        'minimum amount of species for mic supercorpchemistry.dll component
        Public Const Minimum_Num_Species As Integer = 7

        Private mPH As Double
        Private mTotalHAcAc As Double


        ''' <summary>
        ''' Constructor of MICComposition without initializing mCorrosionCase
        ''' </summary>
        ''' <remarks></remarks>
        Sub New()
            MyBase.New()
            'NOTE: MUST make sure that the model name is the unique identifier
            mModelName = NameList.MODEL_NAME_MICCOMPOSITION
        End Sub

        ''' <summary>
        ''' Constructor of MICComposition with initializing mCorrosionCase
        ''' </summary>
        ''' <param name="cc">mCorrosionCase</param>
        ''' <remarks></remarks>
        Sub New(ByRef cc As AbstractCase)
            MyBase.New(cc)
            'NOTE: MUST make sure that the model name is the unique identifier
            mModelName = NameList.MODEL_NAME_MICCOMPOSITION
        End Sub

        ''' <summary>
        ''' Returns 4 as this model's corrosion type; SupercorpChemistry returns 3, so the value
        ''' tells the models apart.
        ''' </summary>
        Public Overrides Function getCorrosionType() As Double
            Return 4
        End Function


        ''' <summary>
        ''' With no case given, the clone shares this model's corrosion case. Otherwise the argument
        ''' must be an AggregateModel or the cast throws, and the same object is handed back through
        ''' corrCase.
        ''' </summary>
        Public Overrides Function newClone(ByRef corrCase As AbstractModel) As AbstractModel
            Dim pModel As New MICComposition()
            If corrCase Is Nothing Then
                pModel.setCorrosionCase(getCorrosionCase())
            Else
                Dim aggCase As AggregateModel = CType(corrCase, AggregateModel)
                pModel.setCorrosionCase(aggCase)
                corrCase = aggCase
            End If

            Return pModel
        End Function


    End Class
End Namespace
