Imports System.Collections.ObjectModel
Imports evoleap.Licensing
Imports evoleap.Licensing.Desktop

Namespace licensing
''' <summary>
''' Serializable copy of the library's validation state, so saveRegistrationState can
''' binary-serialize it. It adds name, email, organization and phone, which activate fills in.
''' </summary>
<Serializable()> _
Public Class ValidationState
    Implements Desktop.IValidationState
    Private _HasUserID As Boolean
    Private _InstanceID As Guid
    Private _UserId As Guid
    Private _ComponentsLoaded As Boolean
    ''' <summary>
    ''' Marked NonSerialized, so after loading from the file this field is Nothing; the Components
    ''' property covers that case.
    ''' </summary>
    <NonSerialized()>
    Private _Components As ReadOnlyCollection(Of ComponentInfo)
    Private _SessionDuration As TimeSpan
    Private _Registered As Boolean
    ''' <summary>
    ''' This collection and the other ReadOnlyCollection fields except the components are serialized
    ''' as they were copied from the source state.
    ''' </summary>
    Private _FailedRegistrationTimes As ReadOnlyCollection(Of DateTime)
    Private _RegisteredAt As Nullable(Of DateTime)
    Private _FirstLaunchTime As DateTime
    Private _FailedValidationTimes As ReadOnlyCollection(Of DateTime)
    Private _LastSuccessfulValidationTime As Nullable(Of DateTime)
    ''' <summary>
    ''' Status kept as the raw integer the source state reports; no meaning is attached to it here.
    ''' </summary>
    Private _LastValidationStatus As Integer
    Private _Features As ReadOnlyCollection(Of String)
    Private _GracePeriodForValidationFailures As TimeSpan
    Private _Name As String
    Private _Email As String
    Private _Organization As String
    Private _PhoneNum As String

    ''' <summary>
    ''' Copies every interface value at construction, so later changes to the source state are not
    ''' reflected. The source is also cast to ISessionControlState and IControlState, so a state not
    ''' implementing them throws InvalidCastException here.
    ''' </summary>
    Public Sub New(ByVal state As Desktop.IValidationState)
        _HasUserID = state.HasUserId
        _InstanceID = state.InstanceId
        _UserId = state.UserId
        _ComponentsLoaded = state.ComponentsLoaded
        _Components = state.Components
        _SessionDuration = CType(state, ISessionControlState).SessionDuration
        _Registered = CType(state, IControlState).Registered
        _FailedRegistrationTimes = CType(state, IControlState).FailedRegistrationTimes
        _RegisteredAt = CType(state, IControlState).RegisteredAt
        _FirstLaunchTime = CType(state, IControlState).FirstLaunchTime
        _FailedValidationTimes = CType(state, IControlState).FailedValidationTimes
        _LastSuccessfulValidationTime = CType(state, IControlState).LastSuccessfulValidationTime
        _LastValidationStatus = CType(state, IControlState).LastValidationStatus
        _Features = CType(state, IControlState).Features
        _GracePeriodForValidationFailures = CType(state, IControlState).GracePeriodForValidationFailures
    End Sub

    Public ReadOnly Property InstanceId As System.Guid Implements Desktop.IValidationState.InstanceId
        Get
            Return _InstanceID
        End Get
    End Property

    Public ReadOnly Property HasUserId As Boolean Implements Desktop.IValidationState.HasUserId
        Get
            Return _hasUserID
        End Get
    End Property

    Public ReadOnly Property UserId As System.Guid Implements Desktop.IValidationState.UserId
        Get
            Return _UserId
        End Get
    End Property

    Public ReadOnly Property ComponentsLoaded As Boolean Implements Desktop.IValidationState.ComponentsLoaded
        Get
            Return _ComponentsLoaded
        End Get
    End Property

    Public ReadOnly Property Components As System.Collections.ObjectModel.ReadOnlyCollection(Of Desktop.ComponentInfo) Implements Desktop.IValidationState.Components
        Get
            ' Substitutes a new empty collection when the field is Nothing, as it is after
            ' deserialization, so callers never get Nothing from this property.
            If _Components Is Nothing Then
                Return New ReadOnlyCollection(Of ComponentInfo)(New List(Of ComponentInfo))
            Else
                Return _Components
            End If
        End Get
    End Property

    Public ReadOnly Property SessionDuration As System.TimeSpan Implements Desktop.IValidationState.SessionDuration
        Get
            Return _SessionDuration
        End Get
    End Property

    Public ReadOnly Property Registered As Boolean Implements Desktop.IValidationState.Registered
        Get
            Return _Registered
        End Get
    End Property

    ''' <summary>
    ''' Returned exactly as copied, with no empty substitute like Components has.
    ''' </summary>
    Public ReadOnly Property FailedRegistrationTimes As System.Collections.ObjectModel.ReadOnlyCollection(Of Date) Implements Desktop.IValidationState.FailedRegistrationTimes
        Get
            Return _FailedRegistrationTimes
        End Get
    End Property

    Public ReadOnly Property RegisteredAt As System.Nullable(Of Date) Implements Desktop.IValidationState.RegisteredAt
        Get
            Return _RegisteredAt
        End Get
    End Property

    Public ReadOnly Property FirstLaunchTime As Date Implements Desktop.IValidationState.FirstLaunchTime
        Get
            Return _FirstLaunchTime
        End Get
    End Property

    Public ReadOnly Property FailedValidationTimes As System.Collections.ObjectModel.ReadOnlyCollection(Of Date) Implements Desktop.IValidationState.FailedValidationTimes
        Get
            Return _FailedValidationTimes
        End Get
    End Property

    Public ReadOnly Property LastSuccessfulValidationTime As System.Nullable(Of Date) Implements Desktop.IValidationState.LastSuccessfulValidationTime
        Get
            Return _LastSuccessfulValidationTime
        End Get
    End Property

    Public ReadOnly Property LastValidationStatus As Integer Implements Desktop.IValidationState.LastValidationStatus
        Get
            Return _LastValidationStatus
        End Get
    End Property

    Public ReadOnly Property Features As System.Collections.ObjectModel.ReadOnlyCollection(Of String) Implements Desktop.IValidationState.Features
        Get
            Return _Features
        End Get
    End Property

    Public ReadOnly Property GracePeriodForValidationFailures As System.TimeSpan Implements Desktop.IValidationState.GracePeriodForValidationFailures
        Get
            Return _GracePeriodForValidationFailures
        End Get
    End Property

    ''' <summary>
    ''' Organization and PhoneNUm are set by activate from the "Organization" and "Phone" identity
    ''' keys and read back by getRegistrationStatus.
    ''' </summary>
    Public Property Organization As String
        Get
            Return _Organization
        End Get
        Set(ByVal value As String)
            _Organization = value
        End Set
    End Property

    Public Property PhoneNUm As String
        Get
            Return _PhoneNum
        End Get
        Set(ByVal value As String)
            _PhoneNum = value
        End Set
    End Property

    ''' <summary>
    ''' Name and Email come from the registration user info. They are not part of the library
    ''' interface and are only carried through the saved file.
    ''' </summary>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Public Property Email As String
        Get
            Return _Email
        End Get
        Set(ByVal value As String)
            _Email = value
        End Set
    End Property

End Class
End Namespace
