Imports edu.obrelia.zalbemex.modeling.controller
Imports edu.obrelia.zalbemex.modeling.basemodel
Imports edu.obrelia.zalbemex.multicorp.corrcase
Imports edu.obrelia.zalbemex.multicorp.composition
Imports edu.obrelia.zalbemex.multicorp.condensation
Imports edu.obrelia.zalbemex.multicorp.corrosion.point
Imports edu.obrelia.zalbemex.multicorp.corrosion.multiplex
Imports edu.obrelia.zalbemex.multicorp.flow
Imports edu.obrelia.zalbemex.freecorp.corrosion.steadystate
Imports edu.obrelia.zalbemex.freecorp.corrosion.transient
Imports edu.obrelia.zalbemex.multicorp.linetopography
Imports edu.obrelia.zalbemex.multicorp.thermocorp
Imports System.Reflection
Namespace multicorp.prototype
''' <summary>
''' When MultiCorp project is used with another project which used DLM dataconnection, or used as a XML database,
''' a data manager is need to manage the connection between classes in different assemblies to decouple these assemblies.
''' All interclass references like Composition's reference to Condensation should be replaced with a prototype.
''' </summary>
Public NotInheritable Partial Class ProtoManager

    ''' <summary>
    ''' Created lazily on the first getProtoManager call and then kept for the life of the process.
    ''' </summary>
    Private Shared instance As ProtoManager
    'If failed to distinguish the session, the temporary solution is to manage this flag outside dataconnect.
    Private Shared isStandAlone As Boolean = True
    ''' <summary>
    ''' The user should take care of this flag when switching between in & out models.
    ''' </summary>
    Public Shared Property standAloneSession As Boolean
        Get
            Return isStandAlone
        End Get
        Set(ByVal value As Boolean)
            isStandAlone = value
        End Set
    End Property
    Private prototypes As Dictionary(Of String, AbstractModel)

    ''' <summary>
    ''' The stand-alone flag is read here only once, because the instance is cached; changing it
    ''' later never calls loadAllPrototypes.
    ''' </summary>
    Private Sub New()
        prototypes = New Dictionary(Of String, AbstractModel)()
        If Not isStandAlone Then
            loadAllPrototypes()
        End If
    End Sub

    Public Shared Function getProtoManager() As ProtoManager
        If instance Is Nothing Then
            instance = New ProtoManager()
        End If
        Return instance
    End Function

    ''' <summary>
    ''' Does nothing when the default XML document has no Model element with this name attribute.
    ''' The name must also be listed in getModelByName, and must not be stored already, since
    ''' Dictionary.Add throws on a duplicate key.
    ''' </summary>
    Public Sub addPrototype(ByVal modelName As String)
        If (From m As XElement In DataController.getDefaultXDoc().Descendants(XName.Get("Model", "")) Where m.@name = modelName).FirstOrDefault() IsNot Nothing Then
            Dim model As AbstractModel = getModelByName(modelName)
            model.readDefaultValue()
            prototypes.Add(modelName, model)
        End If
    End Sub

    ''' <summary>
    ''' Get a new model. If its prototype has not been used, shares the prototype. If a prototype has been read, it means it has been used.
    ''' Loads new model are discarded.
    ''' </summary>
    Public Function getModel(ByVal modelName As String) As AbstractModel
        ' Outside a stand-alone session no template is built on demand, so only templates already
        ' loaded can be returned.
        If Not prototypes.ContainsKey(modelName) And isStandAlone Then
            addPrototype(modelName)
        End If

        If Not prototypes.ContainsKey(modelName) Then
            Return Nothing
        Else
            ' The case template itself is handed out and removed, so no two callers share one
            ' case. In stand-alone mode the next request builds a fresh one with default values;
            ' otherwise it returns Nothing.
            If modelName = "CorrosionCase" Then
                Dim proto As CorrosionCase = prototypes(modelName)
                prototypes.Remove(modelName)
                Return proto
            Else
                ' Other templates stay stored and only copies are handed out, so callers never
                ' change the template.
                Return prototypes(modelName).Clone
            End If
        End If
    End Function

    ''' <summary>
    ''' Invokes the first public constructor with no arguments, so that constructor must take none.
    ''' GetConstructors does not promise an order, so the class should expose only one public
    ''' constructor.
    ''' </summary>
    Private Function getModelByReflection(ByVal assemblyName As String, ByVal classPath As String) As AbstractModel
        Dim assemblyObj As Assembly = Assembly.Load(assemblyName)
        Return assemblyObj.GetType(classPath).GetConstructors()(0).Invoke(Nothing)
    End Function

    ''' <summary>
    ''' Keys must match the Model names in the default XML document; an unknown name returns
    ''' Nothing.
    ''' </summary>
    Private Function getModelByName(ByVal modelname As String) As AbstractModel
        Select Case modelname
            Case "CorrosionCase"
                Return New CorrosionCase
            Case "Composition"
                Return New CompositionModel
            Case "FreeComposition"
                Return New FreeCompositionModel
            Case "CondensationModel"
                Return New CondensationModel
            Case "SinglePhaseFlow"
                Return New SinglePhaseFlow
            Case "GasLiquidFlow"
                Return New GasLiquidFlow
            Case "LiquidLiquidFlow"
                Return New LiquidLiquidFlow
            Case "ThreePhaseFlow"
                Return New ThreePhaseFlow
            Case "ThreePhaseWWFlow"
                Return New ThreePhaseWWFlow
            Case "ThreePhaseWWShellFlow"
                Return New ThreePhaseWWShellFlow
            Case "OilWaterWWFlow"
                Return New OilWaterWWFlow
            Case "ThreePhaseShaleFlow"
                Return New ThreePhaseShaleFlow
            Case "OilWaterWWPRCI"
                Return New OilWaterWWPRCI
            Case "MulticorpModel"
                Return New MultiCorpModel
            Case "LocalizedCorrosionModel"
                Return New LocalizedCorrosionModel
            Case "SteadyStateModel"
                Return New SteadyStateModel
            Case "FreecorpModel"
                Return New FreeCorpModel
            Case "FreeFlowModel"
                Return New FreeFlowModel
            Case "TopcorpModel"
                Return New TopCorpModel
            Case "BatchModel"
                Return New BatchModel
            Case "LineModel"
                Return New LineModel
            Case "PipeLine"
                Return New PipeLine
            Case "PourbaixModel"
                Return New PourbaixModel
            Case "SliceModel"
                Return New SliceModel
            Case "SupercorpChemistry"
                Return New supercorp.SupercorpChemistry
            Case "MICComposition"
                Return New MICComposition
            Case "WetCO2Flow"
                Return New supercorp.WetCO2FlowModel
        End Select
        Return Nothing
    End Function
End Class
End Namespace
