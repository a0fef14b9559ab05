Option Explicit On
Option Strict On

Imports edu.obrelia.zalbemex.modeling.param
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.util.units
Imports edu.obrelia.zalbemex.multicorp.basemodel

Namespace composition
    ''' <summary>
    ''' FreeCompositionModel class 
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class FreeCompositionModel
        Inherits ChemistryModel
        Implements edu.obrelia.zalbemex.modeling.observer.ParameterValueChangeListener

        ''' <summary>
        ''' Constructor of FreeCompositionModel
        ''' </summary>
        ''' <remarks></remarks>
        Sub New()
            MyBase.new()
            'NOTE: MUST MAKE SURE THAT THE MODEL NAME IS THE UNIQUE IDENTIFIER
            mModelName = edu.obrelia.zalbemex.modeling.globalresources.NameList.MODEL_NAME_FREE_COMPOSITION
        End Sub

        ''' <summary>
        ''' Overrides setting state and calculating 
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub calculating()
        End Sub


        ''' <summary>
        ''' Following the concept of 2-level model, every top model should
        ''' implement this method. To perform the special ui-related feature
        ''' that is only applicable to the top model.
        ''' </summary>
        ''' <param name="sender">the object whose value triggers the event</param>
        ''' <remarks></remarks>
        Public Sub onParamValueChanged(ByRef sender As edu.obrelia.zalbemex.modeling.param.AbstractParameter) Implements edu.obrelia.zalbemex.modeling.observer.ParameterValueChangeListener.onParamValueChanged
            ' Only H2S gas content and O2 changes are acted on; all other parameters pass through
            ' untouched. The sender must be a Parameter or the cast throws.
            Select Case CType(sender, Parameter).ParamName
                Case edu.obrelia.zalbemex.modeling.globalresources.NameList.H2S_GAS_CONTENT
                    chooseH2SReduction()
                Case edu.obrelia.zalbemex.modeling.globalresources.NameList.WATER_SPEC_O2
                    chooseO2Reduction()
            End Select
        End Sub

        Public Sub markOutOfSoftLimits(ByVal resultOfCheck As String) Implements edu.obrelia.zalbemex.modeling.observer.ParameterValueChangeListener.markOutOfSoftLimits

        End Sub

        ''' <summary>
        ''' handling the event when one sets positive value to H2S_GAS_CONTENT.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub chooseH2SReduction()
            ' A positive H2S value forces O2 to zero, so both are never positive together. Zero or
            ' negative H2S leaves O2 as it is.
            If CType(getParameter(edu.obrelia.zalbemex.modeling.globalresources.NameList.H2S_GAS_CONTENT), Parameter).getDoubleValue > 0 Then
                getParameter(edu.obrelia.zalbemex.modeling.globalresources.NameList.WATER_SPEC_O2).setValue(0, True, True, False)
            End If
        End Sub


        ''' <summary>
        ''' handling the event when one sets positive value to WATER_SPEC_O2.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub chooseO2Reduction()
            ' Mirror of chooseH2SReduction. If the write below raises a change event, the handler
            ' then sees H2S at 0 and writes nothing, so the pair cannot bounce back and forth.
            If CType(getParameter(edu.obrelia.zalbemex.modeling.globalresources.NameList.WATER_SPEC_O2), Parameter).getDoubleValue > 0 Then
                getParameter(edu.obrelia.zalbemex.modeling.globalresources.NameList.H2S_GAS_CONTENT).setValue(0, True, True, False)
            End If
        End Sub

        ''' <summary>
        ''' constructs a cloned free composition model object
        ''' </summary>
        ''' <param name="corrCase"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function newClone(ByRef corrCase As AbstractModel) As AbstractModel
            ' Takes the case from the argument, or from this model when it is Nothing. Entered
            ' values are not copied here.
            Dim pModel As New FreeCompositionModel()

            If corrCase Is Nothing Then
                pModel.setCorrosionCase(getCorrosionCase())
            Else
                Dim aggCase As AggregateModel = CType(corrCase, AggregateModel)
                pModel.setCorrosionCase(aggCase)
                corrCase = aggCase
            End If

            Return pModel
        End Function

        Public Overrides Function getDescId() As String
            Return edu.obrelia.zalbemex.modeling.globalresources.NameList.FREE_COMPOSITION_DESC
        End Function
    End Class

End Namespace
