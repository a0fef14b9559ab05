' A registration dialog collects a name, email, organization and optional phone, then activates a
' license through the LicenseManager passed to the second constructor. That constructor is the one
' that creates the BackgroundWorker and wires its handlers. The button click first checks that the
' registration server can be reached and that the agreement box is ticked, then starts the worker.
' DoWork disables the inputs, runs validateForm, which builds UserInfo and UserIdentity for
' license.activate, and then shows the success controls or re-enables the inputs.
' RunWorkerCompleted hides the progress bar and reports any exception thrown during the work.
Imports edu.obrelia.zalbemex.license.licensing
Imports evoleap.Licensing
Imports System.Text.RegularExpressions
Imports System.Threading
Namespace ui
Public Class RegisterForm


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Holds the manager whose activate call decides whether registration succeeded; only the
    ''' second constructor sets it.
    ''' </summary>
    Dim license As LicenseManager

    Public Sub New(ByVal license As LicenseManager)

        ' This call is required by the designer.
        InitializeComponent()
        Me.license = license

        ' Add any initialization after the InitializeComponent() call.
        _bw = New System.ComponentModel.BackgroundWorker()
        _bw.WorkerSupportsCancellation = True
        _bw.WorkerReportsProgress = True
        ' DoWork runs on a thread-pool thread, so it changes controls through Invoke or through
        ' enableDisbaleInput's own marshalling.
        AddHandler _bw.DoWork, AddressOf bw_DoWork
        AddHandler _bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
        AddHandler _bw.ProgressChanged, AddressOf bw_ProgressChanged
    End Sub
    Private _bw As System.ComponentModel.BackgroundWorker
    Private registerTimer As System.Windows.Forms.Timer

    Private Sub bw_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Runs on the UI thread after DoWork ends. e.Error is set only when DoWork threw, so the
    ''' inputs are re-enabled here just for that case; an ordinary failure re-enables them inside
    ''' DoWork.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Me.ProgressBar1.Visible = False
        If e.Error IsNot Nothing Then
            enableDisbaleInput(True)
            MessageBox.Show("An error occured during registration: " & e.Error.Message)
        End If
    End Sub

    Private Sub bw_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ProgressBar1.Invoke(Sub() ProgressBar1.Visible = True)
        _bw.ReportProgress(30)
        enableDisbaleInput(False)

        _bw.ReportProgress(60)
        ' Blocks the worker thread for the duration of the activation call, while the dialog
        ' itself stays responsive.
        Dim successResult As Boolean = validateForm()
        _bw.ReportProgress(100)
        ' On success the inputs stay disabled, so the same details cannot be submitted again from
        ' this dialog.
        If successResult Then
            ProgressBar1.Invoke(Sub() ProgressBar1.Visible = False)
            congratualtionLabel.Invoke(Sub() congratualtionLabel.Visible = True)
            SuccessIcon.Invoke(Sub() SuccessIcon.Visible = True)

        Else
            enableDisbaleInput(True)
            MessageBox.Show("Registration failed! Please fill all required fields and check your internet connection.")
        End If

    End Sub

    Private Sub RegisterForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub
    'check internet connection
    Private Function CheckForInternetConnection() As Boolean
        ' Reachability is tested by opening a read stream on the configured server address. Any
        ' exception, such as a DNS or HTTP error, yields False, and the Using blocks dispose the
        ' stream and client on both paths.
        Try
            Using client = New System.Net.WebClient()
                Using stream = client.OpenRead(My.Resources.Resources.REGISTRATION_SERVER)
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Sub registerButton_Click(sender As System.Object, e As System.EventArgs) Handles registerButton.Click
        Try

            ' The connection is checked before the agreement, so at most one of the two warnings
            ' is newly shown per click.
            If Not CheckForInternetConnection() Then
                internetConnectionWarning.Visible = True
                Return
            End If
            internetConnectionWarning.Visible = False

            If Not agreementCheckBox.Checked Then
                registerWarning.Visible = True
                Return
            End If
            registerWarning.Visible = False
            ' RunWorkerAsync throws if the worker is still busy, and the catch below shows that
            ' exception as a message.
            _bw.RunWorkerAsync()


        Catch ex As Exception
            MessageBox.Show("An error occured during registration: " & ex.Message)

        End Try
    End Sub
    Private Sub registerTimerTick(ByVal sender As Object, ByVal e As System.EventArgs)
        MessageBox.Show("Registration failed! Please check your internet connection or try again later.")
        Me.Close()
    End Sub
    Private Delegate Sub enableDisbaleInputSafely(ByVal enable As Boolean)
    ''' <summary>
    ''' Safe to call from any thread: off the UI thread it re-invokes itself through the delegate,
    ''' so the assignments in Else always run on the UI thread.
    ''' </summary>
    Private Sub enableDisbaleInput(ByVal enable As Boolean)
        If Me.InvokeRequired Then
            Dim d As New enableDisbaleInputSafely(AddressOf enableDisbaleInput)
            Me.Invoke(d, New Object() {enable})
        Else
            nameTextBox.Enabled = enable
            emailTextBox.Enabled = enable
            orgnizationTextBox.Enabled = enable
            phoneTextBox.Enabled = enable
            registerButton.Enabled = enable

        End If
    End Sub



    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim termForm As New RegisterAgreement()


        termForm.Show()
    End Sub

    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        LinkLabel1_LinkClicked(sender, e)
    End Sub

    Private Sub orgnizationTextBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles orgnizationTextBox.LostFocus
        If String.IsNullOrEmpty(orgnizationTextBox.Text.Trim()) Then
            organizationWarning.Visible = True
        Else
            organizationWarning.Visible = False
        End If
    End Sub

    Private Sub phoneTextBox_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles phoneTextBox.GotFocus
        ' Clears the "Optional" placeholder on focus; the text colour is set to black either way.
        If phoneTextBox.Text = "Optional" Then
            phoneTextBox.Text = ""
        End If
        phoneTextBox.ForeColor = Color.Black
    End Sub

    Private Sub emailTextBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles emailTextBox.LostFocus
        If Not emailaddresscheck(emailTextBox.Text.Trim()) Then
            emailWarning.Visible = True

        Else
            emailWarning.Visible = False

        End If
    End Sub
    'check the validation of email address when lost focus on the email text box. 
    Private Function emailaddresscheck(ByVal emailaddress As String) As Boolean
        Dim pattern As String = "^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
        Dim emailAddressMatch As Match = Regex.Match(emailaddress, pattern)

        If (emailAddressMatch.Success) Then
            emailaddresscheck = True
        Else
            emailaddresscheck = False
        End If
    End Function
    'validate the registerForm, if success, activate the license with the input data
    Private Function validateForm() As Boolean
        ' Phone is the only field that may be blank; name, email and organization must hold
        ' non-whitespace text.
        If String.IsNullOrEmpty(nameTextBox.Text.Trim()) Or String.IsNullOrEmpty(emailTextBox.Text.Trim()) Or String.IsNullOrEmpty(orgnizationTextBox.Text.Trim()) Then
            Return False
        Else
            Dim user As New UserInfo(nameTextBox.Text.Trim(), emailTextBox.Text.Trim())
            Dim identity As New UserIdentity()
            ' textBoxIsEmpty also treats the literal text "Optional" as empty, so a box still
            ' showing the placeholder adds no entry.
            If Not textBoxIsEmpty(orgnizationTextBox) Then
                identity.Data.Add("Organization", orgnizationTextBox.Text.Trim())
            End If
            If Not textBoxIsEmpty(phoneTextBox) Then
                identity.Data.Add("Phone", phoneTextBox.Text.Trim())
            End If

            ' Exceptions from activate propagate out of DoWork and arrive as e.Error in
            ' bw_RunWorkerCompleted.
            Return license.activate(user, identity)
        End If


    End Function

    ''' <summary>
    ''' Because of the Trim, whitespace-only input also counts as empty.
    ''' </summary>
    Private Function textBoxIsEmpty(ByVal inputBox As TextBox) As Boolean
        If inputBox.Text.Trim().Equals("Optional") Or inputBox.Text.Trim().Equals("") Then
            Return True
        End If
        Return False
    End Function
End Class
End Namespace
