Namespace observer
''' <summary>
''' The fraction done is value / max. Example: 3 of 12 simulations gives 0.25.
''' </summary>
Public Interface FlowMapProgressListener
    Inherits IListener
    '-----------FLOWMAP PROGRESS-------------
    ''' <summary>
    '''  The progress in the vary parameter sets is updated by using this approach
    ''' </summary>
    ''' <param name="value">
    ''' number of simulation progressed already
    ''' </param>
    ''' <param name="max">
    ''' total number of simulations to be done
    ''' </param>
    ''' <remarks></remarks>
    Sub updateOnProgressChange(ByVal value As Double, ByVal max As Double)
End Interface
End Namespace
