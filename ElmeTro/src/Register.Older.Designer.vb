<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Register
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Register))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.PnlForgotPassw = New System.Windows.Forms.Panel()
        Me.BtnCancel2 = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxtfEmail = New System.Windows.Forms.TextBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.BtnGetPassw = New System.Windows.Forms.Button()
        Me.PnlLogin = New System.Windows.Forms.Panel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.LnkSignIn = New System.Windows.Forms.LinkLabel()
        Me.LnkForgot = New System.Windows.Forms.LinkLabel()
        Me.ChkRemember = New System.Windows.Forms.CheckBox()
        Me.TxtPassword = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxtUserName = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.BtnLogin = New System.Windows.Forms.Button()
        Me.PnlPassword = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.lblpemail = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.BtnCancel3 = New System.Windows.Forms.Button()
        Me.TxtConfirmPass = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtNewPass = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.BtnSetPassw = New System.Windows.Forms.Button()
        Me.PnlOTP = New System.Windows.Forms.Panel()
        Me.BtnCancel1 = New System.Windows.Forms.Button()
        Me.BtnVerify = New System.Windows.Forms.Button()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtOTP = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.PnlRegister = New System.Windows.Forms.Panel()
        Me.BtnCancel0 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.BtnActivate = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.PnlForgotPassw.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlLogin.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlPassword.SuspendLayout()
        Me.PnlOTP.SuspendLayout()
        Me.PnlRegister.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.PnlForgotPassw)
        Me.Panel1.Controls.Add(Me.PnlLogin)
        Me.Panel1.Controls.Add(Me.PnlPassword)
        Me.Panel1.Controls.Add(Me.PnlOTP)
        Me.Panel1.Controls.Add(Me.PnlRegister)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(434, 176)
        Me.Panel1.TabIndex = 9
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Location = New System.Drawing.Point(1, 1)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(25, 22)
        Me.Button1.TabIndex = 14
        Me.Button1.Text = "X"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'PnlForgotPassw
        '
        Me.PnlForgotPassw.BackColor = System.Drawing.Color.Transparent
        Me.PnlForgotPassw.Controls.Add(Me.BtnCancel2)
        Me.PnlForgotPassw.Controls.Add(Me.Label9)
        Me.PnlForgotPassw.Controls.Add(Me.TxtfEmail)
        Me.PnlForgotPassw.Controls.Add(Me.PictureBox2)
        Me.PnlForgotPassw.Controls.Add(Me.BtnGetPassw)
        Me.PnlForgotPassw.Location = New System.Drawing.Point(443, 182)
        Me.PnlForgotPassw.Name = "PnlForgotPassw"
        Me.PnlForgotPassw.Size = New System.Drawing.Size(444, 89)
        Me.PnlForgotPassw.TabIndex = 13
        Me.PnlForgotPassw.Visible = False
        '
        'BtnCancel2
        '
        Me.BtnCancel2.Location = New System.Drawing.Point(148, 53)
        Me.BtnCancel2.Name = "BtnCancel2"
        Me.BtnCancel2.Size = New System.Drawing.Size(75, 26)
        Me.BtnCancel2.TabIndex = 43
        Me.BtnCancel2.Text = "Cancel"
        Me.BtnCancel2.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(12, 9)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(130, 13)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "ENTER YOUR EMAIL"
        '
        'TxtfEmail
        '
        Me.TxtfEmail.Location = New System.Drawing.Point(12, 28)
        Me.TxtfEmail.Name = "TxtfEmail"
        Me.TxtfEmail.Size = New System.Drawing.Size(236, 21)
        Me.TxtfEmail.TabIndex = 41
        '
        'PictureBox2
        '
        Me.PictureBox2.Location = New System.Drawing.Point(254, 10)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(41, 37)
        Me.PictureBox2.TabIndex = 3
        Me.PictureBox2.TabStop = False
        Me.PictureBox2.Visible = False
        '
        'BtnGetPassw
        '
        Me.BtnGetPassw.Location = New System.Drawing.Point(12, 54)
        Me.BtnGetPassw.Name = "BtnGetPassw"
        Me.BtnGetPassw.Size = New System.Drawing.Size(130, 23)
        Me.BtnGetPassw.TabIndex = 42
        Me.BtnGetPassw.Text = "Get Your Password"
        Me.BtnGetPassw.UseVisualStyleBackColor = True
        '
        'PnlLogin
        '
        Me.PnlLogin.BackColor = System.Drawing.Color.Transparent
        Me.PnlLogin.Controls.Add(Me.PictureBox3)
        Me.PnlLogin.Controls.Add(Me.LnkSignIn)
        Me.PnlLogin.Controls.Add(Me.LnkForgot)
        Me.PnlLogin.Controls.Add(Me.ChkRemember)
        Me.PnlLogin.Controls.Add(Me.TxtPassword)
        Me.PnlLogin.Controls.Add(Me.Label7)
        Me.PnlLogin.Controls.Add(Me.TxtUserName)
        Me.PnlLogin.Controls.Add(Me.Label8)
        Me.PnlLogin.Controls.Add(Me.BtnLogin)
        Me.PnlLogin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PnlLogin.Location = New System.Drawing.Point(0, 0)
        Me.PnlLogin.Name = "PnlLogin"
        Me.PnlLogin.Size = New System.Drawing.Size(432, 174)
        Me.PnlLogin.TabIndex = 12
        '
        'PictureBox3
        '
        Me.PictureBox3.Location = New System.Drawing.Point(352, 101)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(41, 37)
        Me.PictureBox3.TabIndex = 11
        Me.PictureBox3.TabStop = False
        Me.PictureBox3.Visible = False
        '
        'LnkSignIn
        '
        Me.LnkSignIn.AutoSize = True
        Me.LnkSignIn.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LnkSignIn.Location = New System.Drawing.Point(103, 136)
        Me.LnkSignIn.Name = "LnkSignIn"
        Me.LnkSignIn.Size = New System.Drawing.Size(154, 13)
        Me.LnkSignIn.TabIndex = 5
        Me.LnkSignIn.TabStop = True
        Me.LnkSignIn.Text = "New User? Register Now.."
        '
        'LnkForgot
        '
        Me.LnkForgot.AutoSize = True
        Me.LnkForgot.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LnkForgot.Location = New System.Drawing.Point(103, 156)
        Me.LnkForgot.Name = "LnkForgot"
        Me.LnkForgot.Size = New System.Drawing.Size(128, 13)
        Me.LnkForgot.TabIndex = 6
        Me.LnkForgot.TabStop = True
        Me.LnkForgot.Text = "Lost Your Password ?"
        '
        'ChkRemember
        '
        Me.ChkRemember.AutoSize = True
        Me.ChkRemember.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.ChkRemember.Location = New System.Drawing.Point(103, 80)
        Me.ChkRemember.Name = "ChkRemember"
        Me.ChkRemember.Size = New System.Drawing.Size(136, 17)
        Me.ChkRemember.TabIndex = 3
        Me.ChkRemember.Text = "Keep me Logged in"
        Me.ChkRemember.UseVisualStyleBackColor = True
        '
        'TxtPassword
        '
        Me.TxtPassword.Location = New System.Drawing.Point(103, 52)
        Me.TxtPassword.Name = "TxtPassword"
        Me.TxtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPassword.Size = New System.Drawing.Size(174, 21)
        Me.TxtPassword.TabIndex = 2
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(11, 58)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(69, 13)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Password"
        '
        'TxtUserName
        '
        Me.TxtUserName.Location = New System.Drawing.Point(103, 24)
        Me.TxtUserName.Name = "TxtUserName"
        Me.TxtUserName.Size = New System.Drawing.Size(174, 21)
        Me.TxtUserName.TabIndex = 1
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(11, 26)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(78, 13)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "User Name"
        '
        'BtnLogin
        '
        Me.BtnLogin.Location = New System.Drawing.Point(103, 103)
        Me.BtnLogin.Name = "BtnLogin"
        Me.BtnLogin.Size = New System.Drawing.Size(105, 23)
        Me.BtnLogin.TabIndex = 4
        Me.BtnLogin.Text = "Login"
        Me.BtnLogin.UseVisualStyleBackColor = True
        '
        'PnlPassword
        '
        Me.PnlPassword.BackColor = System.Drawing.Color.Transparent
        Me.PnlPassword.Controls.Add(Me.Label11)
        Me.PnlPassword.Controls.Add(Me.lblpemail)
        Me.PnlPassword.Controls.Add(Me.Label10)
        Me.PnlPassword.Controls.Add(Me.BtnCancel3)
        Me.PnlPassword.Controls.Add(Me.TxtConfirmPass)
        Me.PnlPassword.Controls.Add(Me.Label6)
        Me.PnlPassword.Controls.Add(Me.TxtNewPass)
        Me.PnlPassword.Controls.Add(Me.Label5)
        Me.PnlPassword.Controls.Add(Me.BtnSetPassw)
        Me.PnlPassword.Location = New System.Drawing.Point(443, 7)
        Me.PnlPassword.Name = "PnlPassword"
        Me.PnlPassword.Size = New System.Drawing.Size(444, 169)
        Me.PnlPassword.TabIndex = 11
        Me.PnlPassword.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(12, 8)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(104, 13)
        Me.Label11.TabIndex = 13
        Me.Label11.Text = "YOUR EMAIL ID"
        '
        'lblpemail
        '
        Me.lblpemail.AutoSize = True
        Me.lblpemail.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblpemail.ForeColor = System.Drawing.Color.Olive
        Me.lblpemail.Location = New System.Drawing.Point(12, 28)
        Me.lblpemail.Name = "lblpemail"
        Me.lblpemail.Size = New System.Drawing.Size(43, 13)
        Me.lblpemail.TabIndex = 12
        Me.lblpemail.Text = "Email"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(13, 146)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(272, 13)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "Password must contain at least six characters."
        '
        'BtnCancel3
        '
        Me.BtnCancel3.Location = New System.Drawing.Point(287, 114)
        Me.BtnCancel3.Name = "BtnCancel3"
        Me.BtnCancel3.Size = New System.Drawing.Size(75, 26)
        Me.BtnCancel3.TabIndex = 34
        Me.BtnCancel3.Text = "Cancel"
        Me.BtnCancel3.UseVisualStyleBackColor = True
        '
        'TxtConfirmPass
        '
        Me.TxtConfirmPass.Location = New System.Drawing.Point(176, 80)
        Me.TxtConfirmPass.Name = "TxtConfirmPass"
        Me.TxtConfirmPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtConfirmPass.Size = New System.Drawing.Size(178, 21)
        Me.TxtConfirmPass.TabIndex = 32
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(13, 86)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(140, 13)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "CONFIRM PASSWORD"
        '
        'TxtNewPass
        '
        Me.TxtNewPass.Location = New System.Drawing.Point(176, 52)
        Me.TxtNewPass.Name = "TxtNewPass"
        Me.TxtNewPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtNewPass.Size = New System.Drawing.Size(178, 21)
        Me.TxtNewPass.TabIndex = 31
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(12, 55)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(111, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "NEW PASSWORD"
        '
        'BtnSetPassw
        '
        Me.BtnSetPassw.Location = New System.Drawing.Point(176, 116)
        Me.BtnSetPassw.Name = "BtnSetPassw"
        Me.BtnSetPassw.Size = New System.Drawing.Size(105, 23)
        Me.BtnSetPassw.TabIndex = 33
        Me.BtnSetPassw.Text = "Set Password"
        Me.BtnSetPassw.UseVisualStyleBackColor = True
        '
        'PnlOTP
        '
        Me.PnlOTP.BackColor = System.Drawing.Color.Transparent
        Me.PnlOTP.Controls.Add(Me.BtnCancel1)
        Me.PnlOTP.Controls.Add(Me.BtnVerify)
        Me.PnlOTP.Controls.Add(Me.LinkLabel1)
        Me.PnlOTP.Controls.Add(Me.Label4)
        Me.PnlOTP.Controls.Add(Me.TxtOTP)
        Me.PnlOTP.Controls.Add(Me.Label3)
        Me.PnlOTP.Controls.Add(Me.Label2)
        Me.PnlOTP.Controls.Add(Me.lblEmail)
        Me.PnlOTP.Location = New System.Drawing.Point(5, 290)
        Me.PnlOTP.Name = "PnlOTP"
        Me.PnlOTP.Size = New System.Drawing.Size(432, 200)
        Me.PnlOTP.TabIndex = 9
        Me.PnlOTP.Visible = False
        '
        'BtnCancel1
        '
        Me.BtnCancel1.Location = New System.Drawing.Point(92, 137)
        Me.BtnCancel1.Name = "BtnCancel1"
        Me.BtnCancel1.Size = New System.Drawing.Size(75, 26)
        Me.BtnCancel1.TabIndex = 23
        Me.BtnCancel1.Text = "Cancel"
        Me.BtnCancel1.UseVisualStyleBackColor = True
        '
        'BtnVerify
        '
        Me.BtnVerify.Location = New System.Drawing.Point(10, 137)
        Me.BtnVerify.Name = "BtnVerify"
        Me.BtnVerify.Size = New System.Drawing.Size(75, 26)
        Me.BtnVerify.TabIndex = 22
        Me.BtnVerify.Text = "Verify"
        Me.BtnVerify.UseVisualStyleBackColor = True
        '
        'LinkLabel1
        '
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabel1.Location = New System.Drawing.Point(6, 170)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(88, 13)
        Me.LinkLabel1.TabIndex = 24
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Resend OTP..."
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 118)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(358, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "If You do not receive your EMAIL or EMAIL- OTP has expired," & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'TxtOTP
        '
        Me.TxtOTP.Location = New System.Drawing.Point(6, 92)
        Me.TxtOTP.Name = "TxtOTP"
        Me.TxtOTP.Size = New System.Drawing.Size(271, 21)
        Me.TxtOTP.TabIndex = 21
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(223, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "YOUR ONE TIME PASSWORD (OTP)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 17)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(104, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "YOUR EMAIL ID"
        '
        'lblEmail
        '
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmail.ForeColor = System.Drawing.Color.Olive
        Me.lblEmail.Location = New System.Drawing.Point(6, 41)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(43, 13)
        Me.lblEmail.TabIndex = 0
        Me.lblEmail.Text = "Email"
        '
        'PnlRegister
        '
        Me.PnlRegister.BackColor = System.Drawing.Color.Transparent
        Me.PnlRegister.Controls.Add(Me.BtnCancel0)
        Me.PnlRegister.Controls.Add(Me.Label1)
        Me.PnlRegister.Controls.Add(Me.TextBox1)
        Me.PnlRegister.Controls.Add(Me.PictureBox1)
        Me.PnlRegister.Controls.Add(Me.BtnActivate)
        Me.PnlRegister.Location = New System.Drawing.Point(8, 182)
        Me.PnlRegister.Name = "PnlRegister"
        Me.PnlRegister.Size = New System.Drawing.Size(429, 102)
        Me.PnlRegister.TabIndex = 10
        Me.PnlRegister.Visible = False
        '
        'BtnCancel0
        '
        Me.BtnCancel0.Location = New System.Drawing.Point(125, 62)
        Me.BtnCancel0.Name = "BtnCancel0"
        Me.BtnCancel0.Size = New System.Drawing.Size(75, 26)
        Me.BtnCancel0.TabIndex = 13
        Me.BtnCancel0.Text = "Cancel"
        Me.BtnCancel0.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(130, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "ENTER YOUR EMAIL"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(12, 28)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(242, 21)
        Me.TextBox1.TabIndex = 11
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(210, 59)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(41, 37)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'BtnActivate
        '
        Me.BtnActivate.Location = New System.Drawing.Point(12, 63)
        Me.BtnActivate.Name = "BtnActivate"
        Me.BtnActivate.Size = New System.Drawing.Size(108, 23)
        Me.BtnActivate.TabIndex = 12
        Me.BtnActivate.Text = "Generate OTP"
        Me.BtnActivate.UseVisualStyleBackColor = True
        '
        'Register
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = My.Resources.Resources.FormBG
        Me.ClientSize = New System.Drawing.Size(434, 176)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "Register"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Panel1.ResumeLayout(False)
        Me.PnlForgotPassw.ResumeLayout(False)
        Me.PnlForgotPassw.PerformLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlLogin.ResumeLayout(False)
        Me.PnlLogin.PerformLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlPassword.ResumeLayout(False)
        Me.PnlPassword.PerformLayout()
        Me.PnlOTP.ResumeLayout(False)
        Me.PnlOTP.PerformLayout()
        Me.PnlRegister.ResumeLayout(False)
        Me.PnlRegister.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
