' Handles the password-change form. The input is checked locally first: all three fields must be
' filled, the new password must match its retype, and the old password must match GloblePass.
' After a Yes/No confirmation, an encrypted "changepasswd" request goes to ApiUrl through
' GetWebData. On an OK reply, the new password is encrypted into the registry under _RegPath and
' GloblePass is updated.
Imports System
Imports System.Windows.Forms
Imports System.Xml
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports Microsoft.Win32

Public Class frmChangePassword

    Private Sub BtnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnLogin.Click
        Try
            ' Whitespace-only entries count as empty here, but the later comparisons use the
            ' untrimmed text.
            If TxtNewPassword.Text.Trim = "" Or TxtOldPassword.Text.Trim = "" Or txtRetypePassword.Text.Trim = "" Then
                MsgBox("Please fill all fields.")
                Exit Sub
            End If
            If TxtNewPassword.Text <> txtRetypePassword.Text Then
                MsgBox("Password and retype password should be matched. Please retry.")
                Exit Sub
            End If
            If TxtOldPassword.Text <> GloblePass Then
                MsgBox("Invalid old password. Please check and retry.")
                Exit Sub
            End If
            If MsgBox("Are you sure, you want to change password.", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                Exit Sub
            End If
            ' The current password sent is GloblePass, which the check above has already matched
            ' to the typed old password.
            jsonString = "{""reqtype"":""changepasswd"",""email"":" + Newtonsoft.Json.JsonConvert.ToString(GlobleEMail) + ",""passwd"":" + Newtonsoft.Json.JsonConvert.ToString(GloblePass) + ",""newpasswd"":" + Newtonsoft.Json.JsonConvert.ToString(TxtNewPassword.Text) + "}"
            Dim readingJson As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl), "YOUR_ENCRYPTION_KEY"))
            Dim ChkMsg As String = readingJson.SelectToken("response").ToString
            ' Quotes are trimmed and the text is upper-cased, so "ok" is also accepted here.
            If ChkMsg.Trim(""""c).ToUpper = "OK" Then
                regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
                ' The stored value passes through ClearInject, while GloblePass gets the raw text;
                ' "a'b" is stored encrypted as "a''b".
                regKey.SetValue("passwd", EncryptWithKey(objMaster.ClearInject(TxtNewPassword.Text), "YOUR_ENCRYPTION_KEY"))
                regKey.Close()
                GloblePass = TxtNewPassword.Text
            Else
                ' Any reply other than OK shows the same message as a wrong old password.
                MsgBox("Invalid old password. Please check and retry.")
                Exit Sub
            End If
            MsgBox("Password successfully changed.")
            Me.Close()
        Catch ex As Exception
            ' Every exception, including decryption, parsing or registry errors, ends with this
            ' one generic message.
            MsgBox("Invalid request. Please check and retry.")
            Exit Sub
        End Try
    End Sub
    
End Class
