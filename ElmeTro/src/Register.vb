Imports Newtonsoft.Json.Linq

''' <summary>
''' Register is a single window that holds five panels: login, register, OTP, password and
''' forgot-password. Each navigation step shows one panel, hides the others and moves the shown
''' panel to (_PnlX, _PnlY). A new account goes through the register panel (OTP sent), then the OTP
''' panel (OTP verified), then the password panel (password set), and ends by opening MainMDIForm.
''' </summary>
Public Class Register
    ''' <summary>
    ''' objMaster provides the email-format check, the ClearInject input cleaning and SendRequest,
    ''' which is the single round-trip to the server used by every request here.
    ''' </summary>
    Private objMaster As New LibMain
    ''' <summary>
    ''' _ReqCount counts clicks on the OTP resend link. It goes back to 0 in ClearALL or once the
    ''' resend limit is hit.
    ''' </summary>
    Private _ReqCount As Integer = 0
    ''' <summary>
    ''' _RetryCount is not counted locally. It is overwritten with the server's "retry" value after
    ''' each rejected OTP, and verification stops once it reaches 3.
    ''' </summary>
    Private _RetryCount As Integer = 0
    ''' <summary>
    ''' The form size is applied in register_Load.
    ''' </summary>
    Private _FormWidth As Integer = 492
    Private _FormHeight As Integer = 260
    ''' <summary>
    ''' Every panel is moved to this shared origin when it becomes visible, so all panels occupy the
    ''' same spot.
    ''' </summary>
    Private _PnlX As Integer = 14
    Private _PnlY As Integer = 12
    ''' <summary>
    ''' _boolResult holds SendOTP's return value. SendOTP resets it to False at the start of every
    ''' call, so a value from an earlier call is never returned.
    ''' </summary>
    Private _boolResult As Boolean = False
    ''' <summary>
    ''' _GlobalMsg holds the reason for SendOTP's last failure, and BtnActivate_Click shows it.
    ''' </summary>
    Private _GlobalMsg As String = ""
    Private Const RetryLaterMsg As String = "Sorry, We are unable to process your request..Try After Some time!"

    ''' <summary>
    ''' The check mark appears and the background stays white only while the text passes the email
    ''' check. Every failing keystroke turns the box yellow.
    ''' </summary>
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        TextBox1.BackColor = Color.White
        If objMaster.emailaddresscheck(TextBox1.Text) Then
            PictureBox1.Visible = True
        Else
            PictureBox1.Visible = False
            TextBox1.BackColor = Color.Yellow
        End If
    End Sub

    Private Sub BtnActivate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnActivate.Click
        Try
            BtnActivate.Enabled = False
            If objMaster.emailaddresscheck(TextBox1.Text) Then
                If MessageBox.Show("Be sure, this is your correct email? ElmeTro will send OTP(One Time Password) to this email.", _Company, MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.OK Then
                    Me.BtnActivate.Text = "Requesting..."
                    Me.BtnActivate.Enabled = False

                    ' On success, lblEmail keeps the address. The resend link and BtnVerify read
                    ' the address from lblEmail, not from TextBox1.
                    If SendOTP(TextBox1.Text) Then
                        If MessageBox.Show("Your OTP(One Time Password) has been sent to your email.", _Company, MessageBoxButtons.OK) = Windows.Forms.DialogResult.OK Then
                            lblEmail.Text = TextBox1.Text
                            PnlRegister.Visible = False
                            PnlLogin.Visible = False
                            PnlOTP.Visible = True
                            PnlPassword.Visible = False
                            PnlForgotPassw.Visible = False
                            PnlOTP.Location = New Point(_PnlX, _PnlY)
                        End If
                    Else
                        Me.BtnActivate.Text = "Generate OTP"
                        Me.BtnActivate.Enabled = True
                        ' Shows whichever reason SendOTP stored: either the already-registered
                        ' message or the retry-later message.
                        MessageBox.Show(_GlobalMsg, _Company)
                    End If
                End If
            Else
                MessageBox.Show("invalid email", _Company)
            End If
            BtnActivate.Enabled = True
        Catch ex As Exception
            BtnActivate.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Builds a "reqotp" request, encrypts it, sends it, decrypts the reply and parses it as JSON.
    ''' It returns True only when "response" is OK and "isuser" is N. For example,
    ''' {"response":"OK","isuser":"Y"} returns False with the already-registered message.
    ''' </summary>
    Private Function SendOTP(ByVal Email As String) As Boolean
        Try
            _boolResult = False
            ' The email is concatenated into the JSON text as typed.
            jsonString = "{""reqtype"":""reqotp"",""email"":""" + Email + """}"
            result_post = objMaster.SendRequest(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"))


            readingJson = JObject.Parse(ObjConMod.DecryptWithKey(result_post, "YOUR_ENCRYPTION_KEY"))

            ' Quote characters are stripped from the token text before comparing, so the match
            ' works whether or not the text is quoted.
            If Replace(readingJson("response").ToString, """", "") = "OK" Then
                If Replace(readingJson("isuser").ToString, """", "") = "N" Then
                    _boolResult = True
                Else
                    _GlobalMsg = "Sorry, Your email is already registered with us. Try lost your password option or contact customer support."
                End If
            Else
                _GlobalMsg = RetryLaterMsg
            End If
        Catch ex As Exception
            _boolResult = False
            _GlobalMsg = RetryLaterMsg
        End Try
        Return _boolResult
    End Function

    Private Sub Register_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        '**here if mdi form is open , so don't close the process, just hide it, because we dont have way to exit the program after the initial login window is closed as the mdi form is not initialised until login
        Dim openFormColl As FormCollection = Application.OpenForms
        ' OfType(Of MainMDIForm).Any is true if any instance of the main form is among the
        ' application's open forms.
        If openFormColl.OfType(Of MainMDIForm).Any Then
            'This form is open
            Me.Hide()
            ' Cancelling the close keeps this form instance alive, so it can be shown again later.
            e.Cancel = True
        Else
            'This form is not open
            Environment.Exit(-1)
        End If
    End Sub

    Private Sub Register_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Enter behaves like Tab and moves focus to the next control.
        If e.KeyChar = ChrW(Keys.Enter) Then
            SendKeys.Send(vbTab)
        End If
    End Sub

    Private Sub register_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This property is shared by every control in the process, not only this form.
        Control.CheckForIllegalCrossThreadCalls = False
        Me.Height = _FormHeight
        Me.Width = _FormWidth
        Me.StartPosition = FormStartPosition.CenterScreen
        Splash.Visible = False
    End Sub

    ''' <summary>
    ''' Clears the OTP box and asks for a new OTP for the address in lblEmail. The count starts at
    ''' 0, so clicks one to three send, and the fourth click shows retry-later and resets to the
    ''' login panel. The count rises even when SendOTP fails.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        TxtOTP.Text = ""
        If _ReqCount < 3 Then
            If SendOTP(lblEmail.Text) Then
                MessageBox.Show("Your OTP has been sent to your provided email.", _Company)
            End If
        Else
            MessageBox.Show(RetryLaterMsg, _Company)
            ClearALL()
            _ReqCount = 0
            Exit Sub
        End If
        _ReqCount += 1
    End Sub

    ''' <summary>
    ''' Puts the form back to its login state by zeroing the counters, clearing the stored message,
    ''' showing only the login panel, hiding all three check marks and emptying every input. It is
    ''' called by every cancel button, by the resend limit and by OTP expiry.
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
    ''' Sends a "validotp" request with the lblEmail address and the typed code. On OK it shows the
    ''' password panel and copies the address to lblpemail, which BtnSetPassw_Click sends.
    ''' </summary>
    Private Sub BtnVerify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnVerify.Click
        Try
            If IsNumeric(TxtOTP.Text) Then
                ' The limit checks the last retry value the server returned. If the server answers
                ' retry "3", the next click reports the OTP as expired and resets the form.
                If _RetryCount < 3 Then
                    jsonString = "{""reqtype"":""validotp"",""email"":""" + lblEmail.Text + """,""otpcode"":""" + TxtOTP.Text + """}"
                    result_post = objMaster.SendRequest(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"))
                    readingJson = JObject.Parse(ObjConMod.DecryptWithKey(result_post, "YOUR_ENCRYPTION_KEY"))

                    If Replace(readingJson("response").ToString, """", "") = "OK" Then
                        PnlRegister.Visible = False
                        PnlLogin.Visible = False
                        PnlOTP.Visible = False
                        PnlPassword.Visible = True
                        PnlForgotPassw.Visible = False
                        lblpemail.Text = lblEmail.Text
                        PnlPassword.Location = New Point(_PnlX, _PnlY)
                    Else
                        MessageBox.Show("Invalid Attempt", _Company)
                        ' CInt throws if "retry" is missing or not numeric, and the Catch below
                        ' then shows the retry-later message.
                        _RetryCount = CInt(Replace(readingJson("retry").ToString, """", ""))
                    End If
                Else
                    If MessageBox.Show("Sorry, your OTP has been expired, Try Again..", _Company, MessageBoxButtons.OK) = Windows.Forms.DialogResult.OK Then
                        ClearALL()
                    End If
                End If
            Else
                ' IsNumeric rejects an empty box and any text that is not a number, so no request
                ' is sent for those.
                MessageBox.Show("Invalid OTP!", _Company)
            End If
        Catch ex As Exception
            MessageBox.Show(RetryLaterMsg, _Company)
        End Try

    End Sub

    ''' <summary>
    ''' Switches from the login panel to the register panel.
    ''' </summary>
    Private Sub LnkSignIn_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LnkSignIn.LinkClicked
        Try
            PnlRegister.Visible = True
            PnlLogin.Visible = False
            PnlOTP.Visible = False
            PnlPassword.Visible = False
            PnlForgotPassw.Visible = False
            PnlRegister.Location = New Point(_PnlX, _PnlY)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each of the four cancel buttons runs the same full reset back to login.
    ''' </summary>
    Private Sub BtnCancel0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel0.Click
        ClearALL()
    End Sub

    Private Sub BtnCancel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel1.Click
        ClearALL()
    End Sub

    Private Sub BtnCancel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel2.Click
        ClearALL()
    End Sub

    Private Sub BtnCancel3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel3.Click
        ClearALL()
    End Sub

    ''' <summary>
    ''' Switches to the forgot-password panel.
    ''' </summary>
    Private Sub LnkForgot_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LnkForgot.LinkClicked
        Try
            PnlRegister.Visible = False
            PnlLogin.Visible = False
            PnlOTP.Visible = False
            PnlPassword.Visible = False
            PnlForgotPassw.Visible = True
            PnlForgotPassw.Location = New Point(_PnlX, _PnlY)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' A login passes only when the email check succeeds, the cleaned password is non-empty and
    ''' checkLogin accepts both. Each failure shows the same message, so the user is not told which
    ''' part was wrong.
    ''' </summary>
    Private Sub BtLoginClick()
        Try
            '*****Check Email id is valid
            If objMaster.emailaddresscheck(TxtUserName.Text) Then
                '*****Check password is not blank
                If objMaster.ClearInject(TxtPassword.Text) <> "" Then
                    If checkLogin(TxtUserName.Text, objMaster.ClearInject(TxtPassword.Text)) Then
                        If ChkRemember.Checked Then
                            ' OpenSubKey returns Nothing when _RegPath does not exist under the
                            ' current user, and SetValue would then throw into the Catch, which
                            ' shows "Unable to login".
                            regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(_RegPath, True)
                            regKey.SetValue("email", ObjConMod.EncryptWithKey(TxtUserName.Text, "YOUR_ENCRYPTION_KEY"))
                            regKey.SetValue("passwd", ObjConMod.EncryptWithKey(objMaster.ClearInject(TxtPassword.Text), "YOUR_ENCRYPTION_KEY"))
                            ' Besides the encrypted email and password, "islog" is stored as Y.
                            regKey.SetValue("islog", "Y")
                            regKey.Close()
                        End If
                        '*********this globle parameter will help us login the user for all the automatic timer daemon service processes running in background
                        ObjConMod.GlobleEMail = TxtUserName.Text
                        ' The globals are set before MainMDIForm is shown, so it starts with these
                        ' credentials.
                        ObjConMod.GloblePass = objMaster.ClearInject(TxtPassword.Text)
                        Splash.Visible = True
                        Me.Hide()
                        ' Uses the default MainMDIForm instance, so the same form object is shown
                        ' on every login.
                        Dim mainMDI As MainMDIForm = MainMDIForm
                        mainMDI.Show()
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
    ''' Both boxes are cleaned with ClearInject, must be at least 6 characters long and must match.
    ''' For example, "abc12" has length 5 and is rejected as an invalid new password. The request
    ''' also carries the value from ObjConMod.GetHDSno.
    ''' </summary>
    Private Sub BtnSetPassw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSetPassw.Click
        Try
            BtnSetPassw.Enabled = False
            If objMaster.ClearInject(TxtNewPass.Text) <> "" And Len(objMaster.ClearInject(TxtNewPass.Text)) >= 6 Then
                If objMaster.ClearInject(TxtConfirmPass.Text) <> "" And Len(objMaster.ClearInject(TxtConfirmPass.Text)) >= 6 Then
                    If objMaster.ClearInject(TxtNewPass.Text) = objMaster.ClearInject(TxtConfirmPass.Text) Then
                        jsonString = "{""reqtype"":""setpasswd"",""email"":""" + lblpemail.Text + """,""passwd"":""" + objMaster.ClearInject(TxtNewPass.Text) + """,""hdsno"":""" + ObjConMod.GetHDSno() + """}"
                        result_post = objMaster.SendRequest(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"))
                        readingJson = JObject.Parse(ObjConMod.DecryptWithKey(result_post, "YOUR_ENCRYPTION_KEY"))

                        ' On OK, the new credentials become the globals, the main form opens and
                        ' this form hides, with no separate login step.
                        If Replace(readingJson("response").ToString, """", "") = "OK" Then
                            ObjConMod.GlobleEMail = lblpemail.Text
                            ObjConMod.GloblePass = objMaster.ClearInject(TxtNewPass.Text)
                            MessageBox.Show("Five ElmeTro ID has been sent to your email enabling you to register five companies." + vbCrLf + vbCrLf + "Please check your mail box.", "ElmeTro")
                            MainMDIForm.Show()
                            Me.Hide()
                        Else
                            MessageBox.Show(RetryLaterMsg, _Company)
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
            MessageBox.Show(RetryLaterMsg, _Company)
        End Try
        ' Runs after every outcome, including after the form has hidden.
        BtnSetPassw.Enabled = True
    End Sub

    ''' <summary>
    ''' Sends a "forgot" request for TxtfEmail. If "response" is not OK, "isuser" Y shows
    ''' retry-later and any other value shows invalid email.
    ''' </summary>
    Private Sub BtnGetPassw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnGetPassw.Click
        Try
            If objMaster.emailaddresscheck(TxtfEmail.Text) Then

                Me.BtnGetPassw.Text = "Requesting..."
                Me.BtnGetPassw.Enabled = False

                jsonString = "{""reqtype"":""forgot"",""email"":""" + TxtfEmail.Text + """}"
                result_post = objMaster.SendRequest(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"))
                readingJson = JObject.Parse(ObjConMod.DecryptWithKey(result_post, "YOUR_ENCRYPTION_KEY"))

                If Replace(readingJson("response").ToString, """", "") = "OK" Then
                    MessageBox.Show("Your Password has been sent to your email.", _Company)
                Else
                    If Replace(readingJson("isuser").ToString, """", "") = "Y" Then
                        MessageBox.Show(RetryLaterMsg, _Company)
                    Else
                        MessageBox.Show("Invalid Email!", _Company)
                    End If
                End If
                Me.BtnGetPassw.Text = "Get Your Password"
                Me.BtnGetPassw.Enabled = True
            Else
                MessageBox.Show("invalid email", _Company)
            End If
        Catch ex As Exception
            Me.BtnGetPassw.Text = "Get Your Password"
            Me.BtnGetPassw.Enabled = True
            MessageBox.Show(RetryLaterMsg, _Company)
        End Try
    End Sub

    ''' <summary>
    ''' Same validation pattern as TextBox1, with PictureBox2 as the check mark.
    ''' </summary>
    Private Sub TxtfEmail_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtfEmail.TextChanged
        TxtfEmail.BackColor = Color.White
        If objMaster.emailaddresscheck(TxtfEmail.Text) Then
            PictureBox2.Visible = True
        Else
            PictureBox2.Visible = False
            TxtfEmail.BackColor = Color.Yellow
        End If

    End Sub

    ''' <summary>
    ''' Same validation pattern for the login email, with PictureBox3 as the check mark.
    ''' </summary>
    Private Sub TxtUserName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtUserName.TextChanged
        TxtUserName.BackColor = Color.White
        If objMaster.emailaddresscheck(TxtUserName.Text) Then
            PictureBox3.Visible = True
        Else
            PictureBox3.Visible = False
            TxtUserName.BackColor = Color.Yellow
        End If
    End Sub

    Private Sub handleTextChanged(ByVal objText As System.Windows.Forms.TextBox, ByVal objPicture As System.Windows.Forms.PictureBox)

    End Sub


    Private Sub TxtPassword_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TxtPassword.KeyPress
    End Sub

    ''' <summary>
    ''' Exits the process with code -1 immediately, without the MainMDIForm check that FormClosing
    ''' does.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Environment.Exit(-1)
    End Sub

End Class
