' Prepares for a simulation. Construction builds the unit conversion tables through UnitType, then
' sets up the models, which sets the global debug level between two trace messages. getAllModels
' returns the model list field as it is held.
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.modeling.tracer
#If CONFIG = "Debug" Then
Imports edu.obrelia.zalbemex.util
#End If


Imports edu.obrelia.zalbemex.util.units

Namespace simulation

''' <summary>
''' SimulationController is to execute a precipitation simulation
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class SimulationController

    Private corrosionCase As AggregateModel
    Private waterChemistry As AbstractModel
    Private batchModel As AbstractModel
    Private modelList As LinkedList(Of AbstractModel)


    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        setupUnitSystem()
        setupModels()

    End Sub

    ''' <summary>
    ''' These are the same two UnitType calls as DataController.setupUnitSystem, with the factor
    ''' list built before the bases.
    ''' </summary>
    Public Sub setupUnitSystem()
        UnitType.setFactorList()
        UnitType.populateBases()

    End Sub


    Private Sub setupModels()
        Trace.WriteLine("Setting Up Simulation")
        ' This is a global flag, so every later reader sees level 2.
        Flags.DEBUG_LEVEL = 2
        Trace.WriteLine("Setting Up is finished")
    End Sub

    Public Sub runSimulation(ByVal modelOfRun As String)

    End Sub

    Public Function getAllModels() As LinkedList(Of AbstractModel)
        Return modelList
    End Function

End Class
End Namespace
