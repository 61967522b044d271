Imports Microsoft.Win32
Imports ElmeTro.ObjConMod
Imports Newtonsoft.Json.Linq


''' <summary>
''' Login and sign-up window made of five panels, with one shown at a time at (_PnlX, _PnlY).
''' Sign-up runs Generate OTP, then verify OTP, then set password. Each step sends an encrypted JSON
''' request through objMaster.SendRequest and parses the decrypted reply into the shared
''' MainModule.readingJson. Login and forgot-password branch from the same form, and ClearALL
''' returns everything to the login panel.
''' </summary>
Public Class Register

    ''' <summary>
    ''' Supplies emailaddresscheck, ClearInject and SendRequest, which every handler here uses for
    ''' validation and server calls.
    ''' </summary>
    Private objMaster As New LibMain
    ''' <summary>
    ''' Counts OTP resends made from the link. Three are allowed before the form resets.
    ''' </summary>
    Private _ReqCount As Integer = 0
    ''' <summary>
    ''' The server's last reported "retry" value for OTP checks. At 3 or more, the OTP is treated as
    ''' expired.
    ''' </summary>
    Private _RetryCount As Integer = 0
    Private _FormWidth As Integer = 460
    Private _FormHeight As Integer = 260
    ''' <summary>
    ''' Top-left point where each panel is placed when shown, so every panel occupies the same spot.
    ''' </summary>
    Private _PnlX As Integer = 14
    Private _PnlY As Integer = 12
    ''' <summary>
    ''' Result and failure text from SendOTP. BtnActivate shows _GlobalMsg when SendOTP returns
    ''' False.
    ''' </summary>
    Private _boolResult As Boolean = False
    Private _GlobalMsg As String = ""

    ''' <summary>
    ''' Checks the email as it is typed. An address that fails emailaddresscheck gets a yellow
    ''' background, and only one that passes shows the tick in PictureBox1.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        TextBox1.BackColor = Color.White
        Dim vEmail As String = TextBox1.Text

        If objMaster.emailaddresscheck(vEmail) = True Then
            PictureBox1.Visible = True


        Else
            TextBox1.BackColor = Color.Yellow
            PictureBox1.Visible = False


        End If
    End Sub

    ''' <summary>
    ''' Starts sign-up: validates the email, asks the user to confirm it, then requests an OTP. On
    ''' success it switches to the OTP panel, and lblEmail keeps the address that later requests
    ''' use.
    ''' </summary>
    Private Sub BtnActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnActivate.Click
        Try
            ' Disabled first so a second click can't send a duplicate request while the dialog and
            ' request are running.
            BtnActivate.Enabled = False
            If (objMaster.emailaddresscheck(TextBox1.Text)) Then
                If (MessageBox.Show("Is this your correct email? It would be verified by sending one time password(OTP) to this email.", _Company, MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK) Then
                    BtnActivate.Text = "Requesting..."
                    BtnActivate.Enabled = False

                    ' When SendOTP fails, the button label and state are restored and SendOTP's
                    ' message is shown.
                    If SendOTP(TextBox1.Text) = True Then
                        If (MessageBox.Show("Your OTP has been sent to your provided email.", _Company, MessageBoxButtons.OK) = Windows.Forms.DialogResult.OK) Then
                            lblEmail.Text = TextBox1.Text
                            PnlRegister.Visible = False
                            PnlLogin.Visible = False
                            PnlOTP.Visible = True
                            PnlPassword.Visible = False
                            PnlForgotPassw.Visible = False

                            PnlOTP.Location = New System.Drawing.Point(_PnlX, _PnlY)
                        End If

                    Else
                        BtnActivate.Text = "Generate OTP"
                        BtnActivate.Enabled = True
                        MessageBox.Show(_GlobalMsg, _Company)
                    End If

                End If
            Else
                MessageBox.Show("invalid email", _Company)
            End If

            ' Every path without an exception reaches this, including Cancel and success, so the
            ' button always ends up enabled. Its label is reset only by the failure branch and by
            ' ClearALL.
            BtnActivate.Enabled = True
        Catch ex As Exception
            BtnActivate.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Asks the server to email an OTP. It returns True only when the reply has response OK and
    ''' isuser N, meaning the email is not registered yet; otherwise _GlobalMsg explains the
    ''' failure. A reply that fails to decrypt or parse, or that lacks "isuser", throws and falls to
    ''' the generic message.
    ''' </summary>
    Private Function SendOTP(ByVal Email As String) As Boolean
        Try
            _boolResult = False
            MainModule.jsonString = "{""reqtype"":""reqotp"",""email"":""" & Email & """}"
            MainModule.result_post = objMaster.SendRequest(ObjConMod.EncryptWithKey(MainModule.jsonString, "<encryption-key>"))
            MainModule.readingJson = JObject.Parse(ObjConMod.DecryptWithKey(MainModule.result_post, "<encryption-key>"))
            ' Double quotes are removed from the token text before comparing, so OK matches
            ' whether or not the value's text includes quotes.
            If Replace(MainModule.readingJson("response").ToString, """", "") = "OK" Then
                If Replace(MainModule.readingJson("isuser").ToString, """", "") = "N" Then
                    _boolResult = True
                Else
                    _GlobalMsg = "Sorry, Your email is already registered with us. Try lost your password option or contact customer support."
                End If
            Else
                _GlobalMsg = "Sorry, We are unable to process your request..Try After Some time!"
            End If

        Catch ex As Exception
            _boolResult = False
            _GlobalMsg = "Sorry, We are unable to process your request..Try After Some time!"
        End Try
        Return _boolResult
    End Function


    ''' <summary>
    ''' Sizes and centres the window and hides the splash form. CheckForIllegalCrossThreadCalls is a
    ''' shared Control setting, so switching it off applies to every control in the process, not
    ''' just this form.
    ''' </summary>
    Private Sub register_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CheckForIllegalCrossThreadCalls = False
        Me.Height = _FormHeight
        Me.Width = _FormWidth
        Me.StartPosition = FormStartPosition.CenterScreen
        Splash.Visible = False

    End Sub



    ''' <summary>
    ''' Resend-OTP link. It allows three resends per flow, and the counter rises even when a send
    ''' fails. The fourth click shows the busy message and resets the whole form.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        TxtOTP.Text = ""

        If _ReqCount < 3 Then
            If SendOTP(lblEmail.Text) = True Then
                MessageBox.Show("Your OTP has been sent to your provided email.", _Company)
            End If
            _ReqCount = _ReqCount + 1
        Else
            MessageBox.Show("Sorry, We are unable to process your request..Try After Some time!", _Company)
            Call ClearALL()
            _ReqCount = 0
        End If
    End Sub

    ''' <summary>
    ''' Returns the form to the login panel and clears every counter, message, input, tick image and
    ''' button label, so the next attempt starts fresh. All cancel buttons, the expired-OTP path and
    ''' the resend limit end here.
    ''' </summary>
    Private Sub ClearALL()
        _RetryCount = 0
        _ReqCount = 0
        _boolResult = False
        _GlobalMsg = ""

        PnlLogin.Visible = True
        PnlRegister.Visible = False
        PnlOTP.Visible = False
        PnlPassword.Visible = False
        PnlForgotPassw.Visible = False


        PictureBox1.Visible = False
        PictureBox2.Visible = False
        PictureBox3.Visible = False

        TxtUserName.Text = ""
        TxtUserName.BackColor = Color.White
        TxtPassword.Text = ""
        TextBox1.Text = ""
        TxtOTP.Text = ""
        TxtfEmail.Text = ""
        TxtNewPass.Text = ""
        TxtConfirmPass.Text = ""
        BtnActivate.Enabled = True
        BtnActivate.Text = "Generate OTP"
        TextBox1.BackColor = Color.White
        BtnGetPassw.Enabled = True
        BtnGetPassw.Text = "Get Your Password"

        TxtfEmail.BackColor = Color.White

        TxtUserName.Focus()

    End Sub

    ''' <summary>
    ''' Checks the typed OTP with the server, rejecting non-numeric input locally. On OK it moves to
    ''' the password panel and copies the email into lblpemail, which BtnSetPassw sends. On any
    ''' other reply, the server's "retry" value replaces _RetryCount. For example, a reply of 3
    ''' makes the next click show the expired message and reset.
    ''' </summary>
    Private Sub BtnVerify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnVerify.Click
        Try
            If IsNumeric(TxtOTP.Text) = True Then
                If _RetryCount < 3 Then
                    MainModule.jsonString = "{""reqtype"":""validotp"",""email"":""" & lblEmail.Text & """,""otpcode"":""" & TxtOTP.Text & """}"
                    MainModule.result_post = objMaster.SendRequest(ObjConMod.EncryptWithKey(MainModule.jsonString, "<encryption-key>"))
                    MainModule.readingJson = JObject.Parse(ObjConMod.DecryptWithKey(MainModule.result_post, "<encryption-key>"))
                    If Replace(MainModule.readingJson("response").ToString, """", "") = "OK" Then
                        PnlRegister.Visible = False
                        PnlLogin.Visible = False
                        PnlOTP.Visible = False
                        PnlPassword.Visible = True
                        PnlForgotPassw.Visible = False
                        lblpemail.Text = lblEmail.Text
                        PnlPassword.Location = New System.Drawing.Point(_PnlX, _PnlY)
                    Else
                        MessageBox.Show("Invalid Attempt", _Company)
                        ' CInt throws if "retry" is missing or not numeric. The Catch below then
                        ' shows the generic message, and _RetryCount keeps its old value.
                        _RetryCount = CInt(Replace(MainModule.readingJson("retry").ToString, """", ""))
                    End If
                Else
                    If MessageBox.Show("Sorry, your OTP has been expired, Try Again..", _Company, MessageBoxButtons.OK) = Windows.Forms.DialogResult.OK Then
                        Call ClearALL()
                    End If
                End If
            Else
                MessageBox.Show("Invalid OTP!", _Company)
            End If
        Catch ex As Exception
            MessageBox.Show("Sorry, We are unable to process your request..Try After Some time!", _Company)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the register panel, which starts sign-up, in the shared panel position.
    ''' </summary>
    Private Sub LnkSignIn_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LnkSignIn.LinkClicked
        Try
            PnlRegister.Visible = True
            PnlLogin.Visible = False
            PnlOTP.Visible = False
            PnlPassword.Visible = False
            PnlForgotPassw.Visible = False
            PnlRegister.Location = New System.Drawing.Point(_PnlX, _PnlY)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' All four cancel buttons reset through ClearALL, whichever panel they sit on.
    ''' </summary>
    Private Sub BtnCancel0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel0.Click
        Call ClearALL()

    End Sub

    Private Sub BtnCancel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel1.Click
        Call ClearALL()

    End Sub

    Private Sub BtnCancel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel2.Click
        Call ClearALL()

    End Sub

    Private Sub BtnCancel3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel3.Click
        Call ClearALL()

    End Sub

    ''' <summary>
    ''' Shows the forgot-password panel in the shared panel position.
    ''' </summary>
    Private Sub LnkForgot_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LnkForgot.LinkClicked
        Try

            PnlRegister.Visible = False
            PnlLogin.Visible = False
            PnlOTP.Visible = False
            PnlPassword.Visible = False
            PnlForgotPassw.Visible = True
            PnlForgotPassw.Location = New System.Drawing.Point(_PnlX, _PnlY)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Logs in. It requires a valid email and a password that is non-empty after ClearInject, then
    ''' calls checkLogin with the cleaned password. With Remember checked, the email and cleaned
    ''' password are stored encrypted in the current user's registry, along with islog Y. The
    ''' cleaned values go into the ObjConMod globals before the main MDI window opens and this form
    ''' hides.
    ''' </summary>
    Private Sub BtLoginClick()
        Try

            If (objMaster.emailaddresscheck(TxtUserName.Text)) Then
                If (objMaster.ClearInject(TxtPassword.Text) <> "") Then

                    If checkLogin(TxtUserName.Text, objMaster.ClearInject(TxtPassword.Text)) Then
                        If (ChkRemember.Checked = True) Then
                            ' OpenSubKey returns Nothing when the key is absent, so SetValue would
                            ' throw and the Catch would report "Unable to login". The _RegPath key
                            ' therefore has to exist before login with Remember checked.
                            MainModule.regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
                            MainModule.regKey.SetValue("email", EncryptWithKey(TxtUserName.Text, "<encryption-key>"))
                            MainModule.regKey.SetValue("passwd", EncryptWithKey(objMaster.ClearInject(TxtPassword.Text), "<encryption-key>"))
                            MainModule.regKey.SetValue("islog", "Y")
                            MainModule.regKey.Close()
                        End If
                        ObjConMod.GlobleEMail = TxtUserName.Text
                        ' ClearInject runs again here, so the global holds the same cleaned
                        ' password that checkLogin received.
                        ObjConMod.GloblePass = objMaster.ClearInject(TxtPassword.Text)

                        Splash.Visible = True
                        Me.Hide()
                        ' This form is only hidden, not closed. FormClosing keeps it alive while a
                        ' MainMDIForm is open.
                        Dim frmMDI As New MainMDIForm
                        frmMDI.Show()

                    Else
                        MessageBox.Show("Invalid User name or Password.", _Company)
                        TxtPassword.Focus()
                    End If
                Else
                    MessageBox.Show("Invalid User name or Password.", _Company)
                    TxtPassword.Focus()
                End If
            Else
                MessageBox.Show("Invalid User name or Password.", _Company)

                TxtUserName.Focus()
            End If
        Catch ex As Exception
            MessageBox.Show("Unable to login. Try again later.", _Company)

        End Try
    End Sub

    Private Sub BtnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnLogin.Click
        BtLoginClick()
    End Sub

    ''' <summary>
    ''' Sets the first password after the OTP is verified. Both boxes must hold at least 6
    ''' characters after ClearInject and must match. The request also sends GetHDSno's value as
    ''' hdsno. On OK the globals are set and the default MainMDIForm instance is shown.
    ''' </summary>
    Private Sub BtnSetPassw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSetPassw.Click
        Try
            BtnSetPassw.Enabled = False
            ' Len measures the cleaned text, so only what survives ClearInject counts toward the
            ' 6-character minimum.
            If objMaster.ClearInject(TxtNewPass.Text) <> "" And Len(objMaster.ClearInject(TxtNewPass.Text)) >= 6 Then
                If (objMaster.ClearInject(TxtConfirmPass.Text) <> "" And Len(objMaster.ClearInject(TxtConfirmPass.Text)) >= 6) Then
                    If objMaster.ClearInject(TxtNewPass.Text) = objMaster.ClearInject(TxtConfirmPass.Text) Then
                        MainModule.jsonString = "{""reqtype"":""setpasswd"",""email"":""" & lblpemail.Text & """,""passwd"":""" & objMaster.ClearInject(TxtNewPass.Text) & """,""hdsno"":""" & GetHDSno() & """}"
                        MainModule.result_post = objMaster.SendRequest(ObjConMod.EncryptWithKey(MainModule.jsonString, "<encryption-key>"))
                        MainModule.readingJson = JObject.Parse(ObjConMod.DecryptWithKey(MainModule.result_post, "<encryption-key>"))

                        If Replace(MainModule.readingJson("response").ToString, """", "") = "OK" Then
                            ObjConMod.GlobleEMail = lblpemail.Text
                            ObjConMod.GloblePass = objMaster.ClearInject(TxtNewPass.Text)
                            MessageBox.Show("We sent an email to you and 5 ElmeTro ID's to build and connect your B2B network." & vbNewLine & vbNewLine & "Please check your mailbox.", "ElmeTro")
                            MainMDIForm.Show()
                            Me.Hide()
                        Else
                            MessageBox.Show("Sorry, We are unable to process your request..Try After Some time!", _Company)
                        End If
                    Else
                        MessageBox.Show("New and Confirm password do not match, check.", _Company)
                    End If
                Else
                    MessageBox.Show("Invalid Confirm Password", _Company)
                End If
            Else
                MessageBox.Show("Invalid New Password", _Company)
            End If

        Catch ex As Exception
            MessageBox.Show("Sorry, We are unable to process your request..Try After Some time!", _Company)
        End Try
        ' Sits outside the Try, so the button is re-enabled after success, after every validation
        ' message and after an exception alike.
        BtnSetPassw.Enabled = True
    End Sub

    ''' <summary>
    ''' Forgot-password request. Response OK means the password was emailed. Otherwise isuser Y
    ''' gives the generic busy message, and any other value is reported as an invalid email. The
    ''' button label and state are restored on both the normal path and the exception path.
    ''' </summary>
    Private Sub BtnGetPassw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnGetPassw.Click
        Try
            If (objMaster.emailaddresscheck(TxtfEmail.Text)) Then

                BtnGetPassw.Text = "Requesting..."
                BtnGetPassw.Enabled = False
                MainModule.jsonString = "{""reqtype"":""forgot"",""email"":""" & TxtfEmail.Text & """}"
                MainModule.result_post = objMaster.SendRequest(ObjConMod.EncryptWithKey(MainModule.jsonString, "<encryption-key>"))
                MainModule.readingJson = JObject.Parse(ObjConMod.DecryptWithKey(MainModule.result_post, "<encryption-key>"))
                If Replace(MainModule.readingJson("response").ToString, """", "") = "OK" Then
                    MessageBox.Show("Your Password has been sent to your email.", _Company)
                Else
                    ' A reply without "isuser" throws here, and the Catch shows the generic
                    ' message.
                    If Replace(MainModule.readingJson("isuser").ToString, """", "") = "Y" Then
                        MessageBox.Show("Sorry, We are unable to process your request..Try After Some time!", _Company)
                    Else
                        MessageBox.Show("Invalid Email!", _Company)
                    End If
                End If
                BtnGetPassw.Text = "Get Your Password"
                BtnGetPassw.Enabled = True
            Else
                MessageBox.Show("invalid email", _Company)
            End If

        Catch ex As Exception
            BtnGetPassw.Text = "Get Your Password"
            BtnGetPassw.Enabled = True
            MessageBox.Show("Sorry, We are unable to process your request..Try After Some time!", _Company)
        End Try
    End Sub

    ''' <summary>
    ''' Same live check as the sign-up email, applied to the forgot-password box and using
    ''' PictureBox2.
    ''' </summary>
    Private Sub TxtfEmail_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtfEmail.TextChanged
        TxtfEmail.BackColor = Color.White
        Dim vEmail As String = TxtfEmail.Text

        If objMaster.emailaddresscheck(vEmail) = True Then
            PictureBox2.Visible = True


        Else
            TxtfEmail.BackColor = Color.Yellow
            PictureBox2.Visible = False


        End If
    End Sub

    ''' <summary>
    ''' Live check for the login email. An invalid address turns the background yellow, and a valid
    ''' one shows PictureBox3.
    ''' </summary>
    Private Sub TxtUserName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtUserName.TextChanged
        TxtUserName.BackColor = Color.White
        Dim vEmail As String = TxtUserName.Text

        If objMaster.emailaddresscheck(vEmail) = True Then
            PictureBox3.Visible = True
        Else
            TxtUserName.BackColor = Color.Yellow

        End If
    End Sub

    Private Sub handleTextChanged(ByVal objText As TextBox, ByVal objPicture As PictureBox)

    End Sub

    Private Sub TxtPassword_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtPassword.KeyPress
    End Sub

    ''' <summary>
    ''' While a MainMDIForm is open, closing this window only hides it. With none open, the process
    ''' ends at once with code -1.
    ''' </summary>
    Private Sub Register_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Application.OpenForms.OfType(Of MainMDIForm).Any Then
            Me.Hide()
            e.Cancel = True
        Else
            Environment.Exit(-1)
        End If
    End Sub

    ''' <summary>
    ''' Turns Enter into Tab so focus moves to the next control. For keys typed into child controls,
    ''' this form-level handler runs only when KeyPreview is on.
    ''' </summary>
    Private Sub Register_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(13) Then
            SendKeys.Send(vbTab)
        End If
    End Sub


    ''' <summary>
    ''' Ends the process immediately with code -1, whatever other forms are open.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Environment.Exit(-1)
    End Sub
End Class
