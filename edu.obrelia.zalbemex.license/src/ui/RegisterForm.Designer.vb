Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegisterForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RegisterForm))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.nameTextBox = New System.Windows.Forms.TextBox()
        Me.emailTextBox = New System.Windows.Forms.TextBox()
        Me.orgnizationTextBox = New System.Windows.Forms.TextBox()
        Me.phoneTextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.registerButton = New System.Windows.Forms.Button()
        Me.emailWarning = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.registerPanel = New System.Windows.Forms.Panel()
        Me.organizationWarning = New System.Windows.Forms.Label()
        Me.internetConnectionWarning = New System.Windows.Forms.Label()
        Me.SuccessIcon = New System.Windows.Forms.PictureBox()
        Me.congratualtionLabel = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.registerWarning = New System.Windows.Forms.Label()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.agreementCheckBox = New System.Windows.Forms.CheckBox()
        Me.registerPanel.SuspendLayout()
        CType(Me.SuccessIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 102)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Name:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 140)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 20)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Email:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(12, 177)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(103, 20)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Organization:"
        '
        'nameTextBox
        '
        Me.nameTextBox.Location = New System.Drawing.Point(112, 101)
        Me.nameTextBox.Name = "nameTextBox"
        Me.nameTextBox.Size = New System.Drawing.Size(372, 24)
        Me.nameTextBox.TabIndex = 3
        '
        'emailTextBox
        '
        Me.emailTextBox.Location = New System.Drawing.Point(112, 136)
        Me.emailTextBox.Name = "emailTextBox"
        Me.emailTextBox.Size = New System.Drawing.Size(372, 24)
        Me.emailTextBox.TabIndex = 4
        '
        'orgnizationTextBox
        '
        Me.orgnizationTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.orgnizationTextBox.Location = New System.Drawing.Point(112, 175)
        Me.orgnizationTextBox.Name = "orgnizationTextBox"
        Me.orgnizationTextBox.Size = New System.Drawing.Size(372, 24)
        Me.orgnizationTextBox.TabIndex = 5
        '
        'phoneTextBox
        '
        Me.phoneTextBox.ForeColor = System.Drawing.SystemColors.InactiveCaption
        Me.phoneTextBox.Location = New System.Drawing.Point(112, 213)
        Me.phoneTextBox.Name = "phoneTextBox"
        Me.phoneTextBox.Size = New System.Drawing.Size(372, 24)
        Me.phoneTextBox.TabIndex = 7
        Me.phoneTextBox.Text = "Optional"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 215)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(59, 20)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Phone:"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(270, 14)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(367, 63)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Please provide the following information to register " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "FREECORP™ 2.0 for fr" & _
    "ee."
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'registerButton
        '
        Me.registerButton.Location = New System.Drawing.Point(260, 319)
        Me.registerButton.Name = "registerButton"
        Me.registerButton.Size = New System.Drawing.Size(86, 30)
        Me.registerButton.TabIndex = 10
        Me.registerButton.Text = "Register"
        Me.registerButton.UseVisualStyleBackColor = True
        '
        'emailWarning
        '
        Me.emailWarning.AutoSize = True
        Me.emailWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.emailWarning.ForeColor = System.Drawing.Color.Red
        Me.emailWarning.Location = New System.Drawing.Point(490, 142)
        Me.emailWarning.Name = "emailWarning"
        Me.emailWarning.Size = New System.Drawing.Size(150, 18)
        Me.emailWarning.TabIndex = 11
        Me.emailWarning.Text = "Invalid Email Address!"
        Me.emailWarning.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Red
        Me.Label7.Location = New System.Drawing.Point(490, 104)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(67, 18)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Warning:"
        Me.Label7.Visible = False
        '
        'registerPanel
        '
        Me.registerPanel.BackColor = System.Drawing.SystemColors.ControlLight
        Me.registerPanel.Controls.Add(Me.organizationWarning)
        Me.registerPanel.Controls.Add(Me.internetConnectionWarning)
        Me.registerPanel.Controls.Add(Me.SuccessIcon)
        Me.registerPanel.Controls.Add(Me.congratualtionLabel)
        Me.registerPanel.Controls.Add(Me.Panel1)
        Me.registerPanel.Controls.Add(Me.ProgressBar1)
        Me.registerPanel.Controls.Add(Me.registerWarning)
        Me.registerPanel.Controls.Add(Me.LinkLabel1)
        Me.registerPanel.Controls.Add(Me.Label8)
        Me.registerPanel.Controls.Add(Me.agreementCheckBox)
        Me.registerPanel.Controls.Add(Me.Label7)
        Me.registerPanel.Controls.Add(Me.Label1)
        Me.registerPanel.Controls.Add(Me.emailWarning)
        Me.registerPanel.Controls.Add(Me.Label2)
        Me.registerPanel.Controls.Add(Me.registerButton)
        Me.registerPanel.Controls.Add(Me.Label3)
        Me.registerPanel.Controls.Add(Me.nameTextBox)
        Me.registerPanel.Controls.Add(Me.emailTextBox)
        Me.registerPanel.Controls.Add(Me.phoneTextBox)
        Me.registerPanel.Controls.Add(Me.orgnizationTextBox)
        Me.registerPanel.Controls.Add(Me.Label4)
        Me.registerPanel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.registerPanel.Location = New System.Drawing.Point(0, 0)
        Me.registerPanel.Name = "registerPanel"
        Me.registerPanel.Size = New System.Drawing.Size(640, 370)
        Me.registerPanel.TabIndex = 13
        '
        'organizationWarning
        '
        Me.organizationWarning.AutoSize = True
        Me.organizationWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.organizationWarning.ForeColor = System.Drawing.Color.Red
        Me.organizationWarning.Location = New System.Drawing.Point(490, 181)
        Me.organizationWarning.Name = "organizationWarning"
        Me.organizationWarning.Size = New System.Drawing.Size(105, 18)
        Me.organizationWarning.TabIndex = 23
        Me.organizationWarning.Text = "Required Field!"
        Me.organizationWarning.Visible = False
        '
        'internetConnectionWarning
        '
        Me.internetConnectionWarning.AutoSize = True
        Me.internetConnectionWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.internetConnectionWarning.ForeColor = System.Drawing.Color.Red
        Me.internetConnectionWarning.Location = New System.Drawing.Point(109, 288)
        Me.internetConnectionWarning.Name = "internetConnectionWarning"
        Me.internetConnectionWarning.Size = New System.Drawing.Size(454, 18)
        Me.internetConnectionWarning.TabIndex = 22
        Me.internetConnectionWarning.Text = "Could not connect to server. Please check your internet connection."
        Me.internetConnectionWarning.Visible = False
        '
        'SuccessIcon
        '
        Me.SuccessIcon.BackgroundImage = My.Resources.Resources.checkmark_nobackground
        Me.SuccessIcon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.SuccessIcon.Location = New System.Drawing.Point(32, 262)
        Me.SuccessIcon.Name = "SuccessIcon"
        Me.SuccessIcon.Size = New System.Drawing.Size(65, 64)
        Me.SuccessIcon.TabIndex = 10
        Me.SuccessIcon.TabStop = False
        Me.SuccessIcon.Visible = False
        '
        'congratualtionLabel
        '
        Me.congratualtionLabel.AutoSize = True
        Me.congratualtionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.congratualtionLabel.ForeColor = System.Drawing.Color.Black
        Me.congratualtionLabel.Location = New System.Drawing.Point(109, 259)
        Me.congratualtionLabel.Name = "congratualtionLabel"
        Me.congratualtionLabel.Size = New System.Drawing.Size(530, 90)
        Me.congratualtionLabel.TabIndex = 21
        Me.congratualtionLabel.Text = resources.GetString("congratualtionLabel.Text")
        Me.congratualtionLabel.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(640, 95)
        Me.Panel1.TabIndex = 20
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.GrayText
        Me.Label6.Location = New System.Drawing.Point(451, 77)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(184, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Powered by evoleap license manager"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = My.Resources.Resources.ZALBEMEX_Seal
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.Location = New System.Drawing.Point(3, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(88, 92)
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 357)
        Me.ProgressBar1.MarqueeAnimationSpeed = 25
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(640, 14)
        Me.ProgressBar1.Step = 50
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.ProgressBar1.TabIndex = 19
        Me.ProgressBar1.Value = 30
        Me.ProgressBar1.Visible = False
        '
        'registerWarning
        '
        Me.registerWarning.AutoSize = True
        Me.registerWarning.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.registerWarning.ForeColor = System.Drawing.Color.Red
        Me.registerWarning.Location = New System.Drawing.Point(133, 288)
        Me.registerWarning.Name = "registerWarning"
        Me.registerWarning.Size = New System.Drawing.Size(320, 18)
        Me.registerWarning.TabIndex = 18
        Me.registerWarning.Text = "Please check the box above before proceeding."
        Me.registerWarning.Visible = False
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(221, 259)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(140, 18)
        Me.LinkLabel1.TabIndex = 15
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Terms && Conditions"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(133, 259)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(93, 18)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "I agree to the"
        '
        'agreementCheckBox
        '
        Me.agreementCheckBox.AutoSize = True
        Me.agreementCheckBox.Location = New System.Drawing.Point(112, 262)
        Me.agreementCheckBox.Name = "agreementCheckBox"
        Me.agreementCheckBox.Size = New System.Drawing.Size(15, 14)
        Me.agreementCheckBox.TabIndex = 13
        Me.agreementCheckBox.UseVisualStyleBackColor = True
        '
        'RegisterForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.Menu
        Me.ClientSize = New System.Drawing.Size(640, 372)
        Me.Controls.Add(Me.registerPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "RegisterForm"
        Me.Text = "Registration"
        Me.registerPanel.ResumeLayout(False)
        Me.registerPanel.PerformLayout()
        CType(Me.SuccessIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents nameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents emailTextBox As System.Windows.Forms.TextBox
    Friend WithEvents orgnizationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents phoneTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents registerButton As System.Windows.Forms.Button
    Friend WithEvents emailWarning As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents registerPanel As System.Windows.Forms.Panel
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents agreementCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents registerWarning As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents congratualtionLabel As System.Windows.Forms.Label
    Friend WithEvents SuccessIcon As System.Windows.Forms.PictureBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents internetConnectionWarning As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents organizationWarning As System.Windows.Forms.Label
End Class
End Namespace
