' Stand-in for evoleap.Licensing.Desktop.ControlManager and its state types: the client of the
' evoleap licence server (not served by NuGet). There is no licence server here, so it ALWAYS
' refuses: registration fails, no session is valid and no release is offered. Each refusal is
' recorded in its ValidationState as the real client records a failed call.

Namespace Desktop
    ''' <summary>A licensed component (none are granted here).</summary>
    <Serializable()>
    Public Class ComponentInfo
    End Class

    Public Interface IValidationState
        Inherits ISessionControlState
        ReadOnly Property InstanceId As Guid
        ReadOnly Property HasUserId As Boolean
        ReadOnly Property UserId As Guid
        ReadOnly Property ComponentsLoaded As Boolean
        ReadOnly Property Components As ReadOnlyCollection(Of ComponentInfo)
    End Interface

    Public Class RegistrationResult
        Public ReadOnly Property Success As Boolean
    End Class

    Public Class CurrentReleaseResult
        Public ReadOnly Property Success As Boolean
        Public ReadOnly Property HasCurrentRelease As Boolean
        Public ReadOnly Property Data As String
    End Class

    Public Class ControlManager
        Private ReadOnly state As ControlState

        ''' <summary>
        ''' Only savedState is used; every other argument is ignored here, whereas the real client
        ''' uses the product id, key and identities to reach its licence server.
        ''' </summary>
        Public Sub New(ByVal productId As Guid, ByVal version As Version, ByVal publicKey As PublicKeyFile,
                       ByVal user As UserIdentity, ByVal instance As InstanceIdentity, ByVal options As Object,
                       ByVal savedState As IValidationState, ByVal componentCheckout As Object)
            state = New ControlState(savedState)
        End Sub

        Public ReadOnly Property ValidationState As IValidationState
            Get
                Return state
            End Get
        End Property

        ''' <summary>Refused: the failure time is recorded and the state stays unregistered.</summary>
        Public Function RegisterAsync(ByVal licenseKey As String, ByVal user As UserInfo) As Task(Of RegistrationResult)
            state.failedRegistrations.Add(Date.Now)
            Return Task.FromResult(New RegistrationResult())
        End Function

        ''' <summary>Never valid: the server cannot be reached.</summary>
        Public Function ValidateSessionAsync(ByVal cancel As Object) As Task(Of SessionValidity)
            state.failedValidations.Add(Date.Now)
            state.lastStatus = InvalidReason.LicenseServerUnavailable
            Return Task.FromResult(New SessionValidity(False, InvalidReason.LicenseServerUnavailable))
        End Function

        Public Function GetCurrentReleaseAsync(ByVal name As String) As Task(Of CurrentReleaseResult)
            Return Task.FromResult(New CurrentReleaseResult())
        End Function

        ''' <summary>
        ''' Ends nothing in this stub: it opens no session, so the returned task is already
        ''' complete.
        ''' </summary>
        Public Function EndSessionAsync() As Task
            Return Task.CompletedTask
        End Function
    End Class

    ''' <summary>The client's state, starting from a saved one when given.</summary>
    Friend Class ControlState
        Implements IValidationState
        Friend failedRegistrations As New List(Of Date)
        Friend failedValidations As New List(Of Date)
        Friend lastStatus As Integer
        Private ReadOnly saved As IValidationState
        Private ReadOnly firstLaunch As Date = Date.Now

        Friend Sub New(ByVal saved As IValidationState)
            Me.saved = saved
            If saved Is Nothing Then Return
            If saved.FailedRegistrationTimes IsNot Nothing Then failedRegistrations.AddRange(saved.FailedRegistrationTimes)
            If saved.FailedValidationTimes IsNot Nothing Then failedValidations.AddRange(saved.FailedValidationTimes)
            lastStatus = saved.LastValidationStatus
            firstLaunch = saved.FirstLaunchTime
        End Sub

        Public ReadOnly Property InstanceId As Guid Implements IValidationState.InstanceId
            Get
                Return If(saved Is Nothing, Guid.Empty, saved.InstanceId)
            End Get
        End Property
        Public ReadOnly Property HasUserId As Boolean Implements IValidationState.HasUserId
        Public ReadOnly Property UserId As Guid Implements IValidationState.UserId
        Public ReadOnly Property ComponentsLoaded As Boolean Implements IValidationState.ComponentsLoaded
        Public ReadOnly Property Components As ReadOnlyCollection(Of ComponentInfo) Implements IValidationState.Components
            Get
                Return New List(Of ComponentInfo)().AsReadOnly()
            End Get
        End Property
        Public ReadOnly Property SessionDuration As TimeSpan Implements ISessionControlState.SessionDuration
        Public ReadOnly Property Registered As Boolean Implements IControlState.Registered
        Public ReadOnly Property FailedRegistrationTimes As ReadOnlyCollection(Of Date) Implements IControlState.FailedRegistrationTimes
            Get
                Return failedRegistrations.AsReadOnly()
            End Get
        End Property
        Public ReadOnly Property RegisteredAt As Date? Implements IControlState.RegisteredAt
        Public ReadOnly Property FirstLaunchTime As Date Implements IControlState.FirstLaunchTime
            Get
                Return firstLaunch
            End Get
        End Property
        Public ReadOnly Property FailedValidationTimes As ReadOnlyCollection(Of Date) Implements IControlState.FailedValidationTimes
            Get
                Return failedValidations.AsReadOnly()
            End Get
        End Property
        Public ReadOnly Property LastSuccessfulValidationTime As Date? Implements IControlState.LastSuccessfulValidationTime
        Public ReadOnly Property LastValidationStatus As Integer Implements IControlState.LastValidationStatus
            Get
                Return lastStatus
            End Get
        End Property
        Public ReadOnly Property Features As ReadOnlyCollection(Of String) Implements IControlState.Features
            Get
                Return New List(Of String)().AsReadOnly()
            End Get
        End Property
        Public ReadOnly Property GracePeriodForValidationFailures As TimeSpan Implements IControlState.GracePeriodForValidationFailures
    End Class
End Namespace
