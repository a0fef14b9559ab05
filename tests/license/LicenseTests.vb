Imports System.Net
Imports System.Reflection
Imports System.Threading
Imports edu.obrelia.zalbemex.license.licensing
Imports edu.obrelia.zalbemex.license.ui

''' <summary>
''' The licence check against the evoleap stand-in (it always refuses). REGISTRATION_SERVER
''' (http://127.0.0.1:8765/) is served here on loopback when a test needs it to answer.
''' </summary>
Public Class LicenseTests
    Private ReadOnly statePath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".state")

    Private Function manager() As LicenseManager
        Return New LicenseManager(Path.Combine(Path.GetTempPath(), "no-public.key"), statePath)
    End Function

    ' Pumps this thread's messages until a form of that type is open (60 s at most).
    Friend Shared Function openForm(typeName As String) As Form
        Dim sw = Stopwatch.StartNew()
        Do
            Application.DoEvents()
            Thread.Sleep(20)
            Try
                Dim f = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.GetType().Name = typeName)
                If f IsNot Nothing Then Return f
            Catch ' OpenForms changed by another thread
            End Try
        Loop While sw.Elapsed.TotalSeconds < 60
        Return Nothing
    End Function

    ' Fills the form (name as given) and clicks Register.
    Private Function submit(name As String) As RegisterForm
        Dim form As New RegisterForm(manager())
        form.Show()
        form.Controls.Find("nameTextBox", True)(0).Text = name
        form.Controls.Find("emailTextBox", True)(0).Text = "ann@example.org"
        form.Controls.Find("orgnizationTextBox", True)(0).Text = "Lab"
        CType(form.Controls.Find("agreementCheckBox", True)(0), CheckBox).Checked = True
        CType(form.Controls.Find("registerButton", True)(0), Button).PerformClick()
        Return form
    End Function

    ' The text of the message box the worker shows (Mono's MessageBoxForm); closes both.
    Private Shared Function message(form As RegisterForm) As String
        Dim box = openForm("MessageBoxForm")
        Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
        box.Invoke(Sub() box.Close())
        form.Close()
        Return text
    End Function

    <Fact>
    Public Sub UnregisteredCheckOpensRegisterForm()
        Assert.False(manager().checkAuthorization())
        Dim form = openForm("RegisterForm")
        Assert.NotNull(form)
        form.Invoke(Sub() form.Close())
    End Sub

    <Fact>
    Public Sub RegistrationIsRefused()
        Using server As New HttpListener()
            server.Prefixes.Add("http://127.0.0.1:8765/")
            server.Start()
            Dim t As New Thread(Sub()
                                    Try
                                        Do
                                            server.GetContext().Response.Close()
                                        Loop
                                    Catch
                                    End Try
                                End Sub) With {.IsBackground = True}
            t.Start()
            ' An empty name fails in validateForm: activate (which saves the state) is not reached.
            Assert.StartsWith("Registration failed!", message(submit(" ")))
            Assert.False(File.Exists(statePath))
            ' A full form reaches activate, whose registration the server refuses.
            Assert.StartsWith("Registration failed!", message(submit("Ann")))
            Assert.True(File.Exists(statePath))
        End Using
        ' The saved (protected, serialized) state reads back unregistered: the form opens again.
        Assert.False(manager().checkAuthorization())
        Dim again = openForm("RegisterForm")
        again.Invoke(Sub() again.Close())
    End Sub

    <Fact>
    Public Sub NoServerShowsConnectionWarning()
        Using form = submit("Ann")
            Assert.True(form.Controls.Find("internetConnectionWarning", True)(0).Visible)
        End Using
        Assert.False(File.Exists(statePath))
    End Sub
End Class
