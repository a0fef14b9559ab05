' Defines a multiplex model type built on MultiPlexModel, with overrides that mostly log through
' Trace or raise an exception instead of producing a result. It tells the user interface to show
' the parameter selection button but not the output button. Clones are built empty and then handed
' the case this model holds.
Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.param
Imports System.IO

Namespace multiplex
Public Class RandomModel
    Inherits MultiPlexModel
    ''' <summary>
    ''' Default constructor for Serialization purposes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Constructor that initialized the model but sets the data sources for an already
    ''' allocated CorrosionCase object.
    ''' </summary>
    ''' <param name="cc">the CorrosionCase object to initialize with this model</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal cc As AbstractCase)
        ' Passes the case straight to the base constructor, which sets the model's data sources
        ' from it.
        MyBase.New(cc)
    End Sub

    Protected Overloads Overrides Function hasNextSimulation() As Boolean
        Trace.WriteLine("TRACE: Need to implement hasNextSimulation in " & mModelName)
        Return True
    End Function

    Protected Overloads Overrides Sub saveCurrentSimuResult(ByVal fs As StreamWriter, ByVal rate As Double)
        Trace.WriteLine("TRACE: Need to implement saveCurrentSimuResult in " & mModelName)
    End Sub
    Protected Overloads Overrides Function scheduleNextSimulation() As PointModel
        Throw New Exception("Method getTemperatureParam() is not supported in this version of PittCorpModel.")
    End Function
    ''' <summary>
    ''' Does not apply to RandomModel
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Overrides Function wasSimulationSuccess() As Boolean
        ' Every call raises an exception, so callers must not ask this model whether a run
        ' succeeded.
        Throw New Exception("Method wasSimulationSuccess() is not supported in this version of RandomModel.")
    End Function

    Public Overloads Overrides Function useOutputButton() As Boolean
        ' False keeps the interface from offering an output button for this model.
        Return False
    End Function

    Public Overloads Overrides Function useSelectParamButton() As Boolean
        ' True keeps parameter selection available even though the output button is hidden.
        Return True
    End Function

    Public Overloads Overrides Sub makeOutputOptionList()
        Trace.WriteLine("TRACE: Need to implement makeOutputOptionList in " & mModelName)
        Throw New NotImplementedException("makeOutputOptionList not implemented in RandomModel")
    End Sub

    Public Overloads Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        ' The clone starts from the parameterless constructor, ignores the parent argument, and
        ' carries over only the case, not any other state of this model.
        Dim newMod As New RandomModel()
        newMod.setCorrosionCase(getCorrosionCase())
        Return newMod
    End Function

    Public Overloads Overrides Function prepareSimulation() As Boolean

    End Function

End Class
End Namespace
