Imports evoleap.Licensing
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization
Imports System.Security.Cryptography
Imports edu.obrelia.zalbemex.license.ui
Imports System.IO
Imports System.Threading
Imports edu.obrelia.zalbemex

Namespace licensing
''' <summary>
''' Serializable class that ties the licensing library's control manager to a per-user
''' registration-state file. The fields hold the product data, the cached identities and the state
''' loaded from that file.
''' </summary>
<Serializable()> _
Public Class LicenseManager
    ''' <summary>
    ''' Product identifier parsed from a resource string in the constructor and passed to every
    ''' control manager built here.
    ''' </summary>
    Private productID As Guid
    ''' <summary>
    ''' Public key read once in the constructor and passed with the product identifier to each new
    ''' control manager.
    ''' </summary>
    Private publicKey As PublicKeyFile
    Private licenseKey As String
    ''' <summary>
    ''' Replaced with a new manager on every call to activate or validateSession. updateAvailable
    ''' and endSession use it without a Nothing check, so one of those two must have run first.
    ''' Shutdown does check for Nothing.
    ''' </summary>
    Private licenseManager As evoleap.Licensing.Desktop.ControlManager
    ''' <summary>
    ''' Path of the file that saveRegistrationState writes and getRegistrationStatus reads.
    ''' createLicense and readLicense use the same path, and reRegister deletes it.
    ''' </summary>
    Private registrationState As String
    ''' <summary>
    ''' Left Nothing when no registration file exists; checkAuthorization treats that the same as an
    ''' unregistered state.
    ''' </summary>
    Private validationState As ValidationState
    ''' <summary>
    ''' Base instance identity cached by getInstanceIdentity on its first call.
    ''' </summary>
    Private instanceID As InstanceIdentity
    Private userID As UserIdentity
    ''' <summary>
    ''' Organization and phone are filled from the stored state by getRegistrationStatus and added
    ''' to the user identity in validateSession when non-empty.
    ''' </summary>
    Private organization As String
    Private phone As String
    ''' <summary>
    ''' Written by validateSession from the server's answer; IsSessionValid exposes it.
    ''' </summary>
    Private isValid As Boolean = False

    Public Property IsSessionValid As Boolean
        Get
            Return isValid
        End Get
        Set(ByVal value As Boolean)
            isValid = value
        End Set
    End Property


    ''' <summary>
    ''' The stored state is loaded during construction. A missing file leaves validationState
    ''' Nothing. A file that is present but cannot be decoded, unprotected or deserialized makes the
    ''' constructor throw.
    ''' </summary>
    Sub New(ByVal publicKeyPath As String, ByVal registrationState As String)
        productID = New Guid(My.Resources.FREECORP_ID)
        Me.publicKey = PublicKeyFile.ReadFrom(publicKeyPath)
        Me.registrationState = registrationState
        validationState = getRegistrationStatus
    End Sub

    ''' <summary>
    ''' Check whether there is any update available and ask whether to install it.
    ''' </summary>
    Public Function updateAvailable() As Boolean
        Dim name = "release_external"
        ' Asks the server for the current release on the named channel; reading Result blocks the
        ' calling thread until the query completes.
        Dim taskReleaseInfo = licenseManager.GetCurrentReleaseAsync(name)
        Dim releaseInfo = taskReleaseInfo.Result
        If releaseInfo.Success AndAlso releaseInfo.HasCurrentRelease Then
            Dim xmlDoc As System.Xml.XmlDocument
            xmlDoc = New System.Xml.XmlDocument()
            ' The release data is parsed as XML with a ReleaseNote root holding Version and
            ' Feature elements. If the Version node is absent, versionNode is Nothing and reading
            ' InnerText throws.
            xmlDoc.LoadXml(releaseInfo.Data)
            Dim versionNode = xmlDoc.SelectSingleNode("/ReleaseNote/Version")
            Dim newVersion = New Version(versionNode.InnerText)
            Dim currVersion = New Version(2.1)
            newVersion.CompareTo(currVersion)
            ' An update is offered only when the server version is strictly greater than the
            ' built-in one. An equal or older version returns False without showing anything.
            If newVersion.CompareTo(currVersion) > 0 Then
                Dim featureNode = xmlDoc.SelectSingleNode("/ReleaseNote/Feature")
                Dim feature = featureNode.InnerText
                Dim message = "What's new in FREECORP™ Version " + xmlDoc.SelectSingleNode("/ReleaseNote/Version").InnerText + ": " + vbNewLine
                message = message + vbNewLine + feature
                ' The modal dialog blocks until closed; only a Yes result counts as accepting the
                ' update.
                Dim sayUpdate As New UpdateInfo(message)
                sayUpdate.TopMost = True
                sayUpdate.ShowDialog()


                If sayUpdate.DialogResult = Windows.Forms.DialogResult.Yes Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
        ' Reached when the release query fails or reports no current release.
        Return False
    End Function

   
    ''' <summary>
    ''' Returns true if program is properly registered and valid session
    ''' </summary>
    Public Function checkAuthorization() As Boolean
        ' There are three outcomes. No stored state, or a state that is not registered, opens the
        ' registration form on a new thread and returns False at once, without waiting for the
        ' user. A registered state goes on to server validation.
        If validationState Is Nothing Then
            Dim registrationThread As New Thread(Sub()
                                                     showRegistrationForm()
                                                 End Sub)
            registrationThread.Start()
            Return False
        ElseIf Not validationState.Registered Then
            Dim registrationThread As New Thread(Sub()
                                                     showRegistrationForm()
                                                 End Sub)
            registrationThread.Start()
            Return False
        Else
            ' The update check runs only after a valid session. If the user accepts the update,
            ' the downloader runs and False is returned so the caller does not continue as
            ' authorized.
            Dim returnValue = validateSession()
            If returnValue Then
                If updateAvailable() Then
                    installUpdate()
                    Return False
                End If
                Return True
            Else
                Return False
            End If
        End If

    End Function

    Public Sub installUpdate()
        Dim downLoader As New ui.Downloader()
        ' The download is started before ShowDialog because ShowDialog blocks until the dialog
        ' closes.
        downLoader.start()
        downLoader.ShowDialog()
    End Sub

    ''' <summary>
    ''' Callers here run this on its own thread. Application.Run gives that thread a message loop
    ''' for the form and blocks until the form closes. Any exception, including one from building
    ''' the form, ends in the same connection message.
    ''' </summary>
    Public Sub showRegistrationForm()
        Try
            Dim registerform As New RegisterForm(Me)
            registerform.Icon = My.Resources.freecorp2_logo_small_icon
            registerform.WindowState = FormWindowState.Minimized
            registerform.StartPosition = FormStartPosition.CenterScreen
            registerform.Show()
            registerform.WindowState = FormWindowState.Normal
            Application.EnableVisualStyles()
            Application.Run(registerform)
        Catch ex As Exception
            MessageBox.Show("Registration failed! Please check your internet connection or try again later.")
        End Try
    End Sub

    ''' <summary>
    ''' Register FREECORP™ using the License manager API.
    ''' </summary>
    Public Function activate(ByVal userinfo As UserInfo, ByVal userIdentity As UserIdentity) As Boolean
        ' A hardware-based instance identity and an Active Directory based user identity are
        ' fetched, and every key of the passed identity is added to the fetched user identity.
        Dim instanceIdentity = getInstanceIdentity()
        Dim userIdentity1 = getUserIdentity()
        For Each key As String In userIdentity.Data.Keys
            userIdentity1.Data.Add(key, userIdentity.Data(key))
        Next
        ' The manager is built with the current validationState, which is Nothing on a first
        ' registration.
        licenseManager = New Desktop.ControlManager(productID, New LicenseVersion().Version, publicKey, userIdentity1, instanceIdentity, Nothing, validationState, Nothing)
        Dim taskRegistrationResult = licenseManager.RegisterAsync(My.Resources.FREECORP_LICENSE, userinfo)
        ' Blocks until the server answers the registration request.
        taskRegistrationResult.Wait()
        Dim registrationResult = taskRegistrationResult.Result
        ' The library's state is copied into the serializable ValidationState and extended with
        ' the user's contact details so it can be written to disk.
        Dim myValidationState = New ValidationState(licenseManager.ValidationState)
        myValidationState.Name = userinfo.Name
        myValidationState.Email = userinfo.Email
        ' Only the "Organization" and "Phone" keys are copied. These are the same keys
        ' validateSession adds back from the stored state.
        For Each key As String In userIdentity1.Data.Keys
            If (key.Equals("Organization")) Then
                myValidationState.Organization = userIdentity1.Data.Item(key)
            ElseIf (key.Equals("Phone")) Then
                myValidationState.PhoneNum = userIdentity1.Data.Item(key)
            End If
        Next
        ' The state is saved whatever the result; the return value is the server's success flag.
        saveRegistrationState(myValidationState)
        Return taskRegistrationResult.Result.Success
    End Function

    ''' <summary>
    ''' Validates the session against the License server
    ''' </summary>
    Public Function validateSession As Boolean
        ' Organization and phone from the stored state are added to the identity, so the server
        ' receives the same user data as at registration.
        Dim userID = getUserIdentity()
        If organization IsNot Nothing AndAlso organization.Length > 0 Then
            userID.Data.Add("Organization", organization)
        End If
        If (phone IsNot Nothing AndAlso phone.Length > 0) Then
            userID.Data.Add("Phone", phone)
        End If
        Dim instanceID = getInstanceIdentity()
        licenseManager = New Desktop.ControlManager(productID, New LicenseVersion().Version, publicKey, userID, instanceID, Nothing, validationState, Nothing)
        ' Wait blocks until the server answers; the result's IsValid flag becomes IsSessionValid.
        Dim taskValidity As Task(Of SessionValidity) = licenseManager.ValidateSessionAsync(Nothing)
        taskValidity.Wait()
        Dim validity = taskValidity.Result
        IsSessionValid = validity.IsValid
        If Not IsSessionValid Then
            ' The explanation is shown on a separate thread, so this method returns False without
            ' waiting for the user to respond.
            Dim messageThread As New Thread(Sub()
                                                showMessageForInvalidSession(validity)
                                            End Sub)
            messageThread.Start()
        End If
        Return IsSessionValid
    End Function

    Private Sub showMessageForInvalidSession(ByVal validity As SessionValidity)
        ' Reasons map to three behaviours. Most show an OK prompt that calls reRegister. Server
        ' unavailable, terminal date, session terminated, and instance or license disabled only
        ' inform the user. NotPurchased asks Yes/No and re-registers on Yes. Any reason not listed
        ' shows nothing.
        Select Case validity.InvalidReason
            Case InvalidReason.Undefined
                Dim result = MessageBox.Show("Oops! Something went wrong.
Please re-register to continue using FREECORP™.
Y" + "ou may close this message now to launch the registration form.", "", MessageBoxButtons.OK)
                If result = Windows.Forms.DialogResult.OK Then
                    reRegister()
                End If
            Case InvalidReason.ExpiredInstance
                Dim result = MessageBox.Show("Oops! Something went wrong.
Please re-register to continue using FREECORP™.
Y" + "ou may close this message now to launch the registration form.", "", MessageBoxButtons.OK)
                If result = Windows.Forms.DialogResult.OK Then
                    reRegister()
                End If
            Case InvalidReason.LicenseServerUnavailable
                MessageBox.Show("The license server is temporarily unavailable!
Please check your network connection and try again later.")
            Case InvalidReason.LicenseTerminalDate
                MessageBox.Show("The license has expired!
Please contact support@vendor.example for more information. ")
            Case InvalidReason.SessionTerminated
                MessageBox.Show("This session is terminated by license server!
Please try again later.")
            Case InvalidReason.InstancePending
                Dim result = MessageBox.Show("Oops! Something went wrong.
Please re-register to continue using FREECORP™.
Y" + "ou may close this message now to launch the registration form.", "", MessageBoxButtons.OK)
                If result = Windows.Forms.DialogResult.OK Then
                    reRegister()
                End If
            Case InvalidReason.LicenseNotActivated
                Dim result = MessageBox.Show("Oops! Something went wrong.
Please re-register to continue using FREECORP™.
Y" + "ou may close this message now to launch the registration form.", "", MessageBoxButtons.OK)
                If result = Windows.Forms.DialogResult.OK Then
                    reRegister()
                End If
            Case InvalidReason.LicenseNotFound
                Dim result = MessageBox.Show("Oops! Something went wrong.
Please re-register to continue using FREECORP™.
Y" + "ou may close this message now to launch the registration form.", "", MessageBoxButtons.OK)
                If result = Windows.Forms.DialogResult.OK Then
                    reRegister()
                End If
            Case InvalidReason.LicenseSessionsInUse
                Dim result = MessageBox.Show("Oops! Something went wrong.
Please re-register to continue using FREECORP™.
Y" + "ou may close this message now to launch the registration form.", "", MessageBoxButtons.OK)
                If result = Windows.Forms.DialogResult.OK Then
                    reRegister()
                End If
            Case InvalidReason.LicenseVerification
                Dim result = MessageBox.Show("Oops! Something went wrong.
Please re-register to continue using FREECORP™.
Y" + "ou may close this message now to launch the registration form.", "", MessageBoxButtons.OK)
                If result = Windows.Forms.DialogResult.OK Then
                    reRegister()
                End If
            Case InvalidReason.InstanceNotFound
                Dim result = MessageBox.Show("Oops! Something went wrong.
Please re-register to continue using FREECORP™.
Y" + "ou may close this message now to launch the registration form.", "", MessageBoxButtons.OK)
                If result = Windows.Forms.DialogResult.OK Then
                    reRegister()
                End If
            Case InvalidReason.ActivationIntervalExceeded
                Dim result = MessageBox.Show("Oops! Something went wrong.
Please re-register to continue using FREECORP™.
Y" + "ou may close this message now to launch the registration form.", "", MessageBoxButtons.OK)
                If result = Windows.Forms.DialogResult.OK Then
                    reRegister()
                End If
            Case InvalidReason.InstanceUseLimitReached
                Dim result = MessageBox.Show("Oops! Something went wrong.
Please re-register to continue using FREECORP™.
Y" + "ou may close this message now to launch the registration form.", "", MessageBoxButtons.OK)
                If result = Windows.Forms.DialogResult.OK Then
                    reRegister()
                End If
            Case InvalidReason.InstanceDisabled
                MessageBox.Show("This installation is disabled by license server!
Please contact support@vendor.example for more information.")
            Case InvalidReason.LicenseDisabled
                MessageBox.Show("This installation is disabled by license server!
Please contact support@vendor.example for more information.")
            Case InvalidReason.NotPurchased
                Dim result = MessageBox.Show("The software is registered but pending activation. Please click on the link provided in the activation mail sent to the e-mail provided during registration.
Please also check your clutter or junk folders.
If you mistakenly provided a wrong e-mail, please click yes, otherwise no.", "", MessageBoxButtons.YesNo)
                If result = Windows.Forms.DialogResult.Yes Then
                    reRegister()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Deleting the state file means the next construction finds no state and asks for
    ''' registration. The form then opens on a new thread so the caller is not blocked.
    ''' </summary>
    Private Sub reRegister()
        If File.Exists(registrationState) Then
            File.Delete(registrationState)
        End If
        Dim registrationThread As New Thread(Sub()
                                                 showRegistrationForm()
                                             End Sub)
        registrationThread.Start()
    End Sub

    ''' <summary>
    ''' The base identity is cached in instanceID, while the returned value is the identity produced
    ''' by the library after adding the hardware keys to it.
    ''' </summary>
    Private Function getInstanceIdentity() As InstanceIdentity
        If instanceID IsNot Nothing Then
            Return instanceID
        Else
            instanceID = New InstanceIdentity(Nothing, 1, 1)
            Dim task = HardwareBasedInstanceIdentity.AddAllHardwareKeysAsync(instanceID)
            task.Wait()
            Return task.Result
        End If
    End Function

    ''' <summary>
    ''' Returns userID when set; nothing shown here assigns it, so each call otherwise queries the
    ''' current Active Directory user and blocks until that completes.
    ''' </summary>
    Private Function getUserIdentity() As UserIdentity
        If userID IsNot Nothing Then
            Return userID
        Else
            Dim task = ActiveDirectoryBasedUserIdentity.GetCurrentAsync()
            task.Wait()
            Return task.Result
        End If
    End Function

    ''' <summary>
    ''' Each call writes one "guid=license" line, creating the file if needed and otherwise
    ''' appending, so repeated guids produce repeated lines.
    ''' </summary>
    Private Sub createLicense(ByVal guid As String, ByVal license As String)
        If Not File.Exists(registrationState) Then
            Using sw As StreamWriter = File.CreateText(registrationState)
                sw.WriteLine(guid & "=" & license)
            End Using
        Else
            Using sw As StreamWriter = File.AppendText(registrationState)
                sw.WriteLine(guid & "=" & license)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Scans line by line and returns the text after the first "=" of the first line whose key
    ''' matches. For example, "abc=XYZ" gives "XYZ" for guid "abc". With no file or no match, the
    ''' license resource string is returned.
    ''' </summary>
    Private Function readLicense(ByVal guid As String) As String
        If File.Exists(registrationState) Then
            Using sr As New StreamReader(registrationState)
                While sr.Peek() >= 0
                    Dim keyValue = sr.ReadLine().Split("="c)
                    If keyValue(0) = guid Then
                        Return keyValue(1)
                    End If
                End While
            End Using
        End If
        Return My.Resources.FREECORP_LICENSE
    End Function

    ''' <summary>
    ''' The state is binary-serialized, protected with the current Windows user's data-protection
    ''' key, and written as Base64 text. The whole file is overwritten, and only the same user can
    ''' read it back.
    ''' </summary>
    Private Sub saveRegistrationState(ByVal vState As ValidationState)
        Dim bf As IFormatter = New BinaryFormatter()
        Dim ms As New MemoryStream()
        bf.Serialize(ms, vState)
        Dim vStatebytes = ProtectedData.Protect(ms.ToArray(), Nothing, DataProtectionScope.CurrentUser)
        File.WriteAllText(registrationState, Convert.ToBase64String(vStatebytes))
    End Sub

    ''' <summary>
    ''' Reverses saveRegistrationState: Base64 decode, unprotect for the current user, then
    ''' deserialize. As a side effect it loads organization and phone for validateSession. Returns
    ''' Nothing when the file does not exist.
    ''' </summary>
    Private Function getRegistrationStatus() As Desktop.IValidationState
        Dim st As ValidationState = Nothing
        Dim bf As IFormatter = New BinaryFormatter()
        If File.Exists(registrationState) Then
            Using sr As New StreamReader(registrationState)
                Dim base64Value = sr.ReadToEnd()
                Dim data As Byte() = ProtectedData.Unprotect(Convert.FromBase64String(base64Value), Nothing, DataProtectionScope.CurrentUser)
                st = bf.Deserialize(New MemoryStream(data))
                organization = st.Organization
                phone = st.PhoneNUm
                Return st
            End Using
        End If
        Return st
    End Function

    ''' <summary>
    ''' As an Async Sub it cannot be awaited, so the caller resumes at the first Await before the
    ''' session has ended. It does nothing when no manager was ever created.
    ''' </summary>
    Public Async Sub Shutdown()
        If licenseManager IsNot Nothing Then
            Await licenseManager.EndSessionAsync()
        End If
    End Sub

    ''' <summary>
    ''' Same as Shutdown but without the Nothing check, so activate or validateSession must have
    ''' created the manager first.
    ''' </summary>
    Public Async Sub endSession()
        Await licenseManager.EndSessionAsync()
    End Sub

End Class

End Namespace
