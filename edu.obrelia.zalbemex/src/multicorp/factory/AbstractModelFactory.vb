Imports edu.obrelia.zalbemex.modeling.basemodel

Namespace multicorp.factory
''' <summary>
''' The generic model factory: the base of the MultiCorp factories. getFactory hands out the
''' singleton of the factory that builds a kind of sub-model.
''' </summary>
Public MustInherit Class AbstractModelFactory

    ''' <summary>The kinds of sub-model a case asks a factory for.</summary>
    Public Enum AbstractModels
        FLOW
        PIPELINE
        COMPOSITION
        CONDENSATION
        CORROSION
    End Enum

    ''' <summary>
    ''' Builds a model that needs nothing from the caller (the case factory builds a new case).
    ''' Factories whose models are built for a case and a type take those in their own createModel,
    ''' so here there is nothing to build.
    ''' </summary>
    Public Overridable Function createModel() As AbstractModel
        Return Nothing
    End Function

    ''' <summary>Returns the singleton factory for the kind of model.</summary>
    Public Shared Function getFactory(ByVal kind As AbstractModels) As AbstractModelFactory
        Select Case kind
            Case AbstractModels.FLOW
                Return FlowFactory.getFlowFactory()
            Case AbstractModels.PIPELINE
                Return PipeLineFactory.getPipeLineFactory()
            Case AbstractModels.COMPOSITION
                Return CompositionFactory.getCorrosionFactory()
            Case AbstractModels.CONDENSATION
                Return CondensationFactory.getCondensationFactory()
            Case AbstractModels.CORROSION
                Return CorrosionFactory.getCorrosionFactory()
        End Select
        Return Nothing
    End Function
End Class
End Namespace
