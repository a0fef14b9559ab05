Imports edu.obrelia.zalbemex.multicorp.basemodel
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.param

Namespace point
''' <summary>
''' Point model for crude oil. Temperature and success queries throw on every call.
''' </summary>
Public Class CrudeCorpModel
    Inherits PointModel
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
    Public Sub New(ByRef cc As AbstractCase)
        MyBase.New(cc)
    End Sub


    ''' <summary>
    ''' Code that reads the temperature parameter across models must skip this one or catch the
    ''' exception.
    ''' </summary>
    Public Overloads Overrides Function getTemperatureParameter() As Parameter
        Throw New Exception("Method getTemperatureParam() is not supported in this version of CrudeCorpModel.")
    End Function

    ''' <summary>
    ''' Does not apply to CrudeCorpModel
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Overrides Function wasSimulationSuccess() As Boolean
        Throw New Exception("Method wasSimulationSuccess() is not supported in this version of CrudeCorpModel.")
    End Function

    ''' <summary>
    ''' Returns a fresh model set to this model's case. The parent argument is ignored and nothing
    ''' else is copied.
    ''' </summary>
    Public Overloads Overrides Function newClone(ByRef parent As AbstractModel) As AbstractModel
        Dim newMod As New CrudeCorpModel()
        newMod.setCorrosionCase(getCorrosionCase())
        Return newMod
    End Function
End Class
End Namespace
