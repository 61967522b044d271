Imports System.Windows.Forms
Imports System.Xml.XPath
Imports System.Data.SQLite
Imports Newtonsoft.Json.Linq
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports agsXMPP

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reports the outcome through Bool, which starts False and becomes True only after the message
    ''' is handed to SendXmppMessage. With LocalPostType True the message is prepared in
    ''' Me.outMessage but not sent.
    ''' </summary>
    Public Sub PostVoucherFromSocket(ByRef json As JObject, ByRef Bool As Boolean, Optional LocalPostType As Boolean = False)
        Bool = False

        Try
            ' JidRecv is shared form state. The "to" value has its JSON quotes stripped before the
            ' server part is added.
            JidRecv = json.SelectToken("to").ToString.Replace("""", "") & "@" & Srvr
            Dim apiKey As String = ObjConMod.DecryptWithKey(json.SelectToken("apikey").ToString.Replace("""", ""), "YOUR_ENCRYPTION_KEY")
            Dim ary() As String
            Dim VchList() As DataRow
            ' A decrypted key with more than three "#" parts takes the ledger name from partyname.
            ' Otherwise the ledger must be found in the roster.
            ary = apiKey.Split("#"c)
            ' Single quotes are doubled so the DataTable.Select filter stays valid.
            VchList = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "' and LedgerID='" & json.SelectToken("to").ToString.Replace("""", "").Replace("'", "''") & "'")
            Dim LedgerName As String = ""

            If ary.Length > 3 Then
                LedgerName = json.SelectToken("partyname").ToString.Replace("""", "")
            Else
                ' No roster match means there is no ledger name, so the method leaves with Bool
                ' False and nothing is sent.
                If VchList.Length = 0 Then
                    Bool = False
                    Exit Sub
                Else
                    LedgerName = CStr(VchList(0)("LedgerName"))
                End If
            End If
            ' The message id joins user id, recipient and voucher id, so user "U1", to "L5" and id
            ' "7" give "U1L57".
            Dim msgid As String = txtUserID.Text & json.SelectToken("to").ToString.Replace("""", "") & json.SelectToken("id").ToString.Replace("""", "")
            ' "~" and "||" become the same "ÿ" and "þ" separators that the import code uses inside
            ' values.
            Dim outMessage As String = json.ToString.Replace("~", "ÿ").Replace("||", "þ")
            outMessage = ReplacePropertyValue(outMessage, "to", json.SelectToken("to"), LedgerName)
            ' The key is renamed before the next call, because that call looks the property up
            ' under the name msgid.
            outMessage = outMessage.Replace("""id""", """msgid""")
            outMessage = ReplacePropertyValue(outMessage, "msgid", json.SelectToken("id"), msgid)
            ' The encrypted key text in the message is swapped for its decrypted form.
            outMessage = outMessage.Replace(json.SelectToken("apikey").ToString.Replace("""", ""), apiKey)

            Me.outMessage = outMessage

            If LocalPostType = False Then
                ' Only the copy sent over XMPP is encrypted with ShKey.
                Me.outMessage = ObjConMod.EncryptWithKey(Me.outMessage, ShKey)
                Dim localPost As Integer = 1
                If xmpp.Authenticated And ObjConMod.IsInternetOn() Then
                    ObjConMod.SendXmppMessage(Me.outMessage, xmpp, New agsXMPP.Jid(txtUserID.Text & UseSrvr), New agsXMPP.Jid(JidRecv), "Notification")
                    Bool = True
                    Label2.Text = "Posted Successfully."
                    Try
                        ' The list item is added on the UI thread. A failure here is swallowed and
                        ' leaves Bool True.
                        If LvVoucherDetail.InvokeRequired Then
                            Dim d As New ListViewVoucherOutboxAddItem_Delegate(AddressOf ListViewVoucherOutboxAddItem)
                            LvVoucherDetailInbox.BeginInvoke(d, New Object() {msgid, json.SelectToken("partyname").ToString.Replace("""", ""), json.SelectToken("vtype").ToString.Replace("""", ""), "Posted On " & Format(Date.Now, "dd-MMM-yyyy HH:mm:ss"), json.SelectToken("netamount").ToString.Replace("""", ""), "", "", json.SelectToken("vouchernumber").ToString.Replace("""", "") & "Posted On " & Format(Date.Now, "dd-MMM-yyyy HH:mm:ss") & " by API", "", "", "", "", "", localPost})
                        Else
                            ListViewVoucherOutboxAddItem(msgid, json.SelectToken("partyname").ToString.Replace("""", ""), json.SelectToken("vtype").ToString.Replace("""", ""), "Posted On " & Format(Date.Now, "dd-MMM-yyyy HH:mm:ss"), json.SelectToken("netamount").ToString.Replace("""", ""), "", "", json.SelectToken("vouchernumber").ToString.Replace("""", "") & "Posted On " & Format(Date.Now, "dd-MMM-yyyy HH:mm:ss") & " by API", "", "", "", "", "", localPost)
                        End If
                    Catch ex As Exception
                    End Try
                    Exit Sub
                End If
                ' When the client is not authenticated or there is no connection, nothing is sent
                ' and Bool stays False.
                Bool = False
            Else
                Exit Sub
            End If

        Catch ex As Exception
            ' Any failure, including a missing JSON token, reports False.
            Bool = False
            Exit Sub
        End Try
    End Sub
End Class
