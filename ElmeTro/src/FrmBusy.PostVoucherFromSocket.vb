' Posts a voucher received as JSON over a socket by relaying it as an XMPP message and logging it
' in the form's outbox list. The method resolves a party name, builds a new message id, rewrites
' the JSON text, and then sends it only when the XMPP session is authenticated and the internet
' check passes. ByRef Bool reports success to the caller. It is set False at the start and becomes
' True only once the send call returns.
Imports agsXMPP
Imports System.Data.OleDb
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Web

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    Public Sub PostVoucherFromSocket(ByRef json As JObject, ByRef Bool As Boolean)

        Bool = False
        Try
            ' The recipient JID is built from the "to" value with its quotes stripped, followed by
            ' "@" and Srvr.
            JidRecv = json.SelectToken("to").ToString.Replace("""", "") + "@" + Srvr
            Dim apikey As String
            apikey = ObjConMod.DecryptWithKey(json.SelectToken("apikey").ToString.Replace("""", ""), "YOUR_ENCRYPTION_KEY")
            Dim apiarr() As String
            ' Splitting the decrypted key on "#" decides below where the party name comes from.
            apiarr = apikey.Split("#")
            Dim dr As DataRow()
            ' Single quotes are doubled so the ids stay valid literals in the DataTable filter
            ' expression.
            dr = ObjConMod.dtRoaster.Select("CompanyID='" + txtUserID.Text.Replace("'", "''") + "' and LedgerID='" + json.SelectToken("to").ToString.Replace("""", "").Replace("'", "''") + "'")

            Dim ledname As String = ""
            ' A key with more than three parts takes the name from "partyname". Otherwise the
            ' ledger must exist in the roster for this company, or the method exits with Bool
            ' False.
            If apiarr.Length > 3 Then
                ledname = json.SelectToken("partyname").ToString.Replace("""", "")
            Else
                If dr.Length = 0 Then
                    Bool = False
                    Exit Sub
                Else
                    ledname = dr(0)("LedgerName")
                End If
            End If

            Dim vnewid, msgstr, descstr As String

            ' For example, user "C1", to "L5" and id "9" give "C1L59".
            vnewid = txtUserID.Text + json.SelectToken("to").ToString.Replace("""", "") + json.SelectToken("id").ToString.Replace("""", "")


            msgstr = json.ToString.Replace("~", "ÿ").Replace("||", "þ")

            descstr = json.SelectToken("message").ToString.Replace("""", "")

            ' This is plain text replacement, so the "id" key becomes "msgid" before its value is
            ' swapped for vnewid.
            msgstr = msgstr.Replace("""id""", """msgid""")
            msgstr = ReplacePropertyValue(msgstr, "msgid", json.SelectToken("id"), vnewid)
            ' The encrypted apikey text in the message is replaced by its decrypted form.
            msgstr = msgstr.Replace(json.SelectToken("apikey").ToString.Replace("""", ""), apikey)
            outMessage = msgstr

            If Not IsNumeric(json.SelectToken("to").ToString.Replace("""", "")) Then
                msgstr = msgstr.Replace(json.SelectToken("to").ToString.Replace("""", ""), ledname)
                ' This encrypts the copy captured into outMessage above, before the name
                ' replacement.
                outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
            Else
                msgstr = msgstr.Replace(json.SelectToken("message").ToString.Replace("""", ""), HttpUtility.HtmlEncode(descstr))
                outMessage = msgstr
            End If
            Dim bSucess As Integer = 1
            If xmpp.Authenticated = True And ObjConMod.IsInternetOn() Then

                ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text + UseSrvr), New Jid(JidRecv), "Notification")

                Bool = True
                Label2.Text = "Posted Successfully."
                Try
                    ' When called off the UI thread, the list update is marshalled with
                    ' BeginInvoke. Failures here are swallowed and Bool stays True.
                    If LvVoucherDetail.InvokeRequired Then
                        Dim d As New ListViewVoucherOutboxAddItem_Delegate(AddressOf ListViewVoucherOutboxAddItem)
                        LvVoucherDetailInbox.BeginInvoke(d, New Object() {vnewid, json.SelectToken("partyname").ToString.Replace("""", ""), json.SelectToken("vtype").ToString.Replace("""", ""), "Posted On " + Format(Date.Now, "dd-MMM-yyyy HH:mm:ss"), json.SelectToken("netamount").ToString.Replace("""", ""), "", "", json.SelectToken("vouchernumber").ToString.Replace("""", "") + "Posted On " + Format(Date.Now, "dd-MMM-yyyy HH:mm:ss") + " by API", "", "", "", "", "", bSucess})
                    Else
                        ListViewVoucherOutboxAddItem(vnewid, json.SelectToken("partyname").ToString.Replace("""", ""), json.SelectToken("vtype").ToString.Replace("""", ""), "Posted On " + Format(Date.Now, "dd-MMM-yyyy HH:mm:ss"), json.SelectToken("netamount").ToString.Replace("""", ""), "", "", json.SelectToken("vouchernumber").ToString.Replace("""", "") + "Posted On " + Format(Date.Now, "dd-MMM-yyyy HH:mm:ss") + " by API", "", "", "", "", "", bSucess)
                    End If
                Catch ex As Exception
                End Try
            Else
                Bool = False

            End If
        Catch ex As Exception
            ' Any exception, including a missing JSON token, leaves Bool False.
            Bool = False

        End Try
    End Sub

End Class
