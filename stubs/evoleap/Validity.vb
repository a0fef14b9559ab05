' Stand-in for the session-validity and control-state types of evoleap.Licensing (the licence-server
' client library, not served by NuGet).

''' <summary>Why a session is not valid.</summary>
Public Enum InvalidReason
    Undefined
    ExpiredInstance
    LicenseServerUnavailable
    LicenseTerminalDate
    SessionTerminated
    InstancePending
    LicenseNotActivated
    LicenseNotFound
    LicenseSessionsInUse
    LicenseVerification
    InstanceNotFound
    ActivationIntervalExceeded
    InstanceUseLimitReached
    InstanceDisabled
    LicenseDisabled
    NotPurchased
End Enum

''' <summary>The server's answer to a session validation.</summary>
Public Class SessionValidity
    Public ReadOnly Property IsValid As Boolean
    Public ReadOnly Property InvalidReason As InvalidReason

    Public Sub New(ByVal isValid As Boolean, ByVal reason As InvalidReason)
        _IsValid = isValid
        _InvalidReason = reason
    End Sub
End Class

''' <summary>What the client remembers of its registration and validations.</summary>
Public Interface IControlState
    ReadOnly Property Registered As Boolean
    ReadOnly Property FailedRegistrationTimes As ReadOnlyCollection(Of Date)
    ReadOnly Property RegisteredAt As Date?
    ReadOnly Property FirstLaunchTime As Date
    ReadOnly Property FailedValidationTimes As ReadOnlyCollection(Of Date)
    ReadOnly Property LastSuccessfulValidationTime As Date?
    ReadOnly Property LastValidationStatus As Integer
    ReadOnly Property Features As ReadOnlyCollection(Of String)
    ReadOnly Property GracePeriodForValidationFailures As TimeSpan
End Interface

Public Interface ISessionControlState
    Inherits IControlState
    ReadOnly Property SessionDuration As TimeSpan
End Interface
