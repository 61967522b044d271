' Loads the current user's stored vouchers and notifications into the form's list views, and opens
' or closes the chat-server connection. LoadVoucher and LoadNotifications each read a per-user
' text file from ObjConMod.LocalFolder line by line and pass chosen fields to the list-adding
' methods. When called off the UI thread they queue those calls with BeginInvoke; otherwise they
' call them directly. Button1 closes the connection or calls Connect, which checks the company
' selection and calls the PhraseBuilder methods. OpenConn builds a new XmppClientConnection, polls
' for authentication, and attaches the message handlers only after login succeeds.
Imports agsXMPP
Imports System.IO
Imports agsXMPP.protocol.client
Imports Newtonsoft.Json.Linq

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each line must hold at least two comma-separated fields: field 1 is decrypted with ShKey and
    ''' parsed as JSON, and its "vtype" chooses one of four branches. Any other type is skipped
    ''' without a row.
    ''' </summary>
    Private Sub LoadVoucher()
        Try

            ' The file name is the user ID followed by the fixed suffix, so user ABC reads
            ' LocalFolder\ABCVoucherInbox.txt.
            Dim TargetFile As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
            Dim rowcount As Integer = 0
            If File.Exists(TargetFile) Then
                Dim re As StreamReader = New StreamReader(TargetFile)
                ' Peek returns -1 at end of stream, so the loop stops after the last line.
                While re.Peek <> -1
                    rowcount = rowcount + 1
                    Dim tmpStr As String = re.ReadLine

                    Dim arrChat() As String = tmpStr.Split(",")
                    ' A line whose first field is empty, including a blank line, is skipped before
                    ' any decryption.
                    If arrChat(0).ToString = "" Then
                        Continue While
                    End If
                    arrChat(0) = ObjConMod.DecryptWithKey(arrChat(0), ShKey)
                    Dim joChat As JObject = JObject.Parse(ObjConMod.DecryptWithKey(arrChat(1), ShKey))

                    Dim VoucherType As String = joChat.SelectToken("vtype").ToString
                    VoucherType = Replace(VoucherType, """", "")
                    Dim MsgID1 As String = ""
                    MsgID1 = joChat.SelectToken("msgid").ToString
                    ' Commas in the message ID become "$", so msgid 12,34 is passed on as 12$34.
                    MsgID1 = Replace(Replace(MsgID1, """", ""), ",", "$")

                    ' Folding "Payment Voucher" into "Payment" sends both spellings through the
                    ' Payment branch.
                    If VoucherType = "Payment Voucher" Then VoucherType = "Payment"
                    Dim BatchName As String = ""
                    Dim godownName As String = ""
                    ' Both fields are optional. A missing token makes ToString fail, and the empty
                    ' Catch keeps "" for it. If batchname is missing, godownname is never read and
                    ' stays "" even when present.
                    Try
                        BatchName = joChat.SelectToken("batchname").ToString
                        godownName = joChat.SelectToken("godownname").ToString
                    Catch ex As Exception

                    End Try

                    ' An incoming payment is listed as a receipt, and only when eledger is not
                    ' blank. "Payment" becomes "Receipt" in type and narration, then the
                    ' upper-cased narration has "PAID" turned into "RECEIVED", so "Payment paid
                    ' for rent" shows as "RECEIPT RECEIVED FOR RENT".
                    If VoucherType = "Payment" Then
                        If Trim(joChat.SelectToken("eledger").ToString.Replace("""", "")) <> "" Then
                            Dim lv11 As System.Windows.Forms.ListView
                            lv11 = LvVoucherInbox
                            Dim vdate As String = joChat.SelectToken("vdate").ToString.Replace("""", "")

                            ' vdate must be an eight-digit year-month-day string: characters 6-7
                            ' give the day, 4-5 the month name, 0-3 the year. A shorter value, or
                            ' month 00, throws and ends the load.
                            vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                            ' Off the UI thread the row is added later by BeginInvoke rather than
                            ' before the next line is read. The 19 arguments are positional and
                            ' must match ListViewVoucherInboxAddItem's order.
                            If LvVoucherDetail.InvokeRequired Then
                                Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                Me.LvVoucherDetailSales.BeginInvoke(d, New Object() {MsgID1, joChat.SelectToken("from"), Replace(joChat.SelectToken("vtype"), "Payment", "Receipt"), joChat.SelectToken("vdate"), joChat.SelectToken("amount"), joChat.SelectToken("currency"), joChat.SelectToken("eledger"), Replace(Replace(joChat.SelectToken("narration"), "Payment", "Receipt").ToUpper, "PAID", "RECEIVED"), joChat.SelectToken("parent"), joChat.SelectToken("transby"), joChat.SelectToken("chno"), joChat.SelectToken("chdate"), vdate, "", "", "", joChat.SelectToken("fromparty"), BatchName, godownName})
                            Else
                                ListViewVoucherInboxAddItem(MsgID1, joChat.SelectToken("from"), Replace(joChat.SelectToken("vtype"), "Payment", "Receipt"), joChat.SelectToken("vdate"), joChat.SelectToken("amount"), joChat.SelectToken("currency"), joChat.SelectToken("eledger"), Replace(Replace(joChat.SelectToken("narration"), "Payment", "Receipt").ToUpper, "PAID", "RECEIVED"), joChat.SelectToken("parent"), joChat.SelectToken("transby"), joChat.SelectToken("chno"), joChat.SelectToken("chdate"), vdate, "", "", "", joChat.SelectToken("fromparty"), BatchName, godownName)
                            End If
                            lv11 = Nothing
                        End If
                    ElseIf VoucherType.ToUpper = "EXP" Then
                        If Trim(joChat.SelectToken("eledger").ToString.Replace("""", "")) <> "" Then
                            Dim lv11 As System.Windows.Forms.ListView

                            lv11 = LvVoucherInbox
                            ' The sender is looked up in the roster table by company and ledger ID
                            ' to get its display name. With no match, Exit Sub ends the whole
                            ' load, so later lines in the file are not shown.
                            Dim row() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & joChat.SelectToken("from").ToString.Replace("""", "") & "'")
                            If row.Length = 0 Then Exit Sub
                            Dim TtlAmt As Double = 0
                            ' The amount token may be a comma-separated list, which is summed.
                            ' "100, 250.50" gives 350.5, formatted as "350.50". Val yields 0 for a
                            ' non-numeric part.
                            Dim str() As String = joChat.SelectToken("amount").ToString.Replace("""", "").Split(",")
                            Try
                                For i As Integer = 0 To str.Length - 1
                                    TtlAmt = TtlAmt + Val(str(i).Trim)
                                Next
                            Catch ex As Exception

                            End Try
                            Dim vdate As String = joChat.SelectToken("vdate").ToString.Replace("""", "")

                            vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                            If LvVoucherDetail.InvokeRequired Then
                                Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                ' Unlike payments, the row shows the roster ledger name and a
                                ' fixed "Exp" type. The raw amount list goes in slot 14, and
                                ' "from" in the slot where payments pass "fromparty".
                                Me.LvVoucherDetailSales.BeginInvoke(d, New Object() {joChat.SelectToken("msgid").ToString, row(0).Item("LedgerName"), "Exp", joChat.SelectToken("vdate").ToString, Format(TtlAmt, "0.00"), joChat.SelectToken("currency").ToString, joChat.SelectToken("eledger").ToString, joChat.SelectToken("narration").ToString, joChat.SelectToken("parent").ToString, joChat.SelectToken("transby").ToString, joChat.SelectToken("chno").ToString, joChat.SelectToken("chdate").ToString, vdate, joChat.SelectToken("amount").ToString, "", "", joChat.SelectToken("from"), BatchName, godownName})
                            Else
                                ListViewVoucherInboxAddItem(joChat.SelectToken("msgid").ToString, row(0).Item("LedgerName"), "Exp", joChat.SelectToken("vdate").ToString, Format(TtlAmt, "0.00"), joChat.SelectToken("currency").ToString, joChat.SelectToken("eledger").ToString, joChat.SelectToken("narration").ToString, joChat.SelectToken("parent").ToString, joChat.SelectToken("transby").ToString, joChat.SelectToken("chno").ToString, joChat.SelectToken("chdate").ToString, vdate, joChat.SelectToken("amount").ToString, "", "", joChat.SelectToken("from"), BatchName, godownName)
                            End If
                            lv11 = Nothing
                        End If
                    ElseIf VoucherType = "Sales" Then
                        Dim vdate As String = joChat.SelectToken("vdate").ToString.Replace("""", "")
                        vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                        If LvVoucherInbox.InvokeRequired Then
                            Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                            Me.LvVoucherInbox.BeginInvoke(d, New Object() {joChat.SelectToken("msgid"), joChat.SelectToken("from"), Replace(joChat.SelectToken("vtype"), "Sales", "Purchase"), joChat.SelectToken("vdate"), joChat.SelectToken("netamount"), joChat.SelectToken("item"), joChat.SelectToken("qty"), Replace(Replace(joChat.SelectToken("narration"), "Sales", "Purchase").ToUpper, "SOLD", "PURCHASED"), joChat.SelectToken("unit"), joChat.SelectToken("rate"), joChat.SelectToken("taxname"), joChat.SelectToken("taxamount"), vdate, joChat.SelectToken("taxrate"), joChat.SelectToken("taxparent"), joChat.SelectToken("itemamount"), joChat.SelectToken("fromparty"), BatchName, godownName})
                        Else
                            ListViewVoucherInboxAddItem(joChat.SelectToken("msgid"), joChat.SelectToken("from"), Replace(joChat.SelectToken("vtype"), "Sales", "Purchase"), joChat.SelectToken("vdate"), joChat.SelectToken("netamount"), joChat.SelectToken("item"), joChat.SelectToken("qty"), Replace(Replace(joChat.SelectToken("narration"), "Sales", "Purchase").ToUpper, "SOLD", "PURCHASED"), joChat.SelectToken("unit"), joChat.SelectToken("rate"), joChat.SelectToken("taxname"), joChat.SelectToken("taxamount"), vdate, joChat.SelectToken("taxrate"), joChat.SelectToken("taxparent"), joChat.SelectToken("itemamount"), joChat.SelectToken("fromparty"), BatchName, godownName)
                        End If
                    ElseIf VoucherType = "Purchase" Then
                        ' The narration swap runs the other way here, Purchase to Sales and
                        ' PURCHASED to SOLD. The type replacement of "Sales" leaves "Purchase" as
                        ' it is.
                        Dim vdate As String = joChat.SelectToken("vdate").ToString.Replace("""", "")
                        vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                        If LvVoucherInbox.InvokeRequired Then
                            Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                            Me.LvVoucherInbox.BeginInvoke(d, New Object() {joChat.SelectToken("msgid"), joChat.SelectToken("from"), Replace(joChat.SelectToken("vtype"), "Sales", "Purchase"), joChat.SelectToken("vdate"), joChat.SelectToken("netamount"), joChat.SelectToken("item"), joChat.SelectToken("qty"), Replace(Replace(joChat.SelectToken("narration"), "Purchase", "Sales").ToUpper, "PURCHASED", "SOLD"), joChat.SelectToken("unit"), joChat.SelectToken("rate"), joChat.SelectToken("taxname"), joChat.SelectToken("taxamount"), vdate, joChat.SelectToken("taxrate"), joChat.SelectToken("taxparent"), joChat.SelectToken("itemamount"), joChat.SelectToken("fromparty"), BatchName, godownName})
                        Else
                            ListViewVoucherInboxAddItem(joChat.SelectToken("msgid"), joChat.SelectToken("from"), Replace(joChat.SelectToken("vtype"), "Sales", "Purchase"), joChat.SelectToken("vdate"), joChat.SelectToken("netamount"), joChat.SelectToken("item"), joChat.SelectToken("qty"), Replace(Replace(joChat.SelectToken("narration"), "Purchase", "Sales").ToUpper, "PURCHASED", "SOLD"), joChat.SelectToken("unit"), joChat.SelectToken("rate"), joChat.SelectToken("taxname"), joChat.SelectToken("taxamount"), vdate, joChat.SelectToken("taxrate"), joChat.SelectToken("taxparent"), joChat.SelectToken("itemamount"), joChat.SelectToken("fromparty"), BatchName, godownName)
                        End If
                    End If


                End While
                re.Close()
            End If
        Catch ex As Exception
            ' Any failure shows its message and abandons the rest of the file, for example a line
            ' with no comma, a failed decryption or invalid JSON.
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Reads the user's notification file, one record per line with fields separated by "ø". Only
    ''' records whose field 1 is "frndrequest" become rows, and errors are swallowed without a
    ''' message, ending the load.
    ''' </summary>
    Private Sub LoadNotifications()
        Try

            ' With user ABC the file is LocalFolder\ABCnotification.txt.
            Dim TargetFile As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & "notification.txt"
            Dim rowcount As Integer = 0
            If File.Exists(TargetFile) Then
                Dim re As StreamReader = New StreamReader(TargetFile)
                While re.Peek <> -1
                    rowcount = rowcount + 1
                    Dim tmpStr As String = re.ReadLine

                    Dim arrChat() As String = tmpStr.Split("ø")
                    ' A line with no separator yields one field and is skipped.
                    If arrChat.Length <= 1 Then
                        Continue While
                    End If
                    ' The key is field 1 with its double quotes removed, while body keeps the raw
                    ' field 1.
                    Dim key As String = arrChat(1)
                    key = Replace(key, """", "")
                    Dim body As String = ""
                    body = arrChat(1)

                    If key = "frndrequest" Then
                        Dim lv11 As System.Windows.Forms.ListView
                        lv11 = LvNotification
                        Dim tmpDate As String = body
                        ' The same eight-character year-month-day slicing as in LoadVoucher is
                        ' applied to body.
                        tmpDate = tmpDate.Substring(6, 2) & "-" & MonthName(Val(tmpDate.Substring(4, 2))) & "-" & tmpDate.Substring(0, 4)
                        If LvNotification.InvokeRequired Then
                            Dim d As New ListViewNotification_Delegate(AddressOf ListViewNotification)
                            ' A matching record needs at least five fields. The row takes field 0,
                            ' field 3, an empty slot, the formatted date, field 4 and field 2 in
                            ' that order.
                            Me.LvNotification.BeginInvoke(d, New Object() {arrChat(0), arrChat(3), "", tmpDate, arrChat(4), arrChat(2)})
                        Else
                            ListViewNotification(arrChat(0), arrChat(3), "", tmpDate, arrChat(4), arrChat(2))

                        End If

                        lv11 = Nothing
                    End If
                End While
                re.Close()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The button caption doubles as the connection flag: "Connected" means close, and anything
    ''' else means connect if not already authenticated. Errors are swallowed.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            If Button1.Text = "Connected" Then
                xmpp.Close()
                Button1.Text = "Disconnected"
                lblConnectionState.Text = "Connection Status : Disconnected"
            Else
                If xmpp.Authenticated = False Then Me.Connect()

            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Every path returns "", so callers get no result from the return value. Only an empty company
    ''' selection stops the PhraseBuilder calls.
    ''' </summary>
    Private Function Connect() As String

        Try
            If CmbCompany.Text.ToString = "" Then
                Label2.Text = "Please select company. Check tally open or not."
                Return ""
            End If

            PhraseBuilder_Thread_CheckLd()
            PhraseBuilder_Thread()


            PhraseBuilder_Thread_xmpp()

            ' These checks run after the three PhraseBuilder calls, so they only change the label
            ' and do not stop those calls.
            If Button1.Text = "Connected" Then Return ""
            If txtUserID.Text = "" Or txtPwd.Text = "" Then
                Label2.Text = "Please Enter UserID and Password" & txtUserID.Text
                Return ""
            End If
        Catch ex As Exception

        End Try
        Return ""

    End Function
    ''' <summary>
    ''' Each call replaces xmpp with a new connection to Srvr on PortNo. The button stays disabled
    ''' while the attempt runs.
    ''' </summary>
    Private Function OpenConn() As Boolean
        Dim isLogin As Boolean = False
        Dim i As Integer
        Try
            i = 0
            xmpp = New XmppClientConnection(Srvr, PortNo) ' this is your xmpp server eg. jabber.org
            Button1.Enabled = False
            Button1.Text = "Connecting..."
            lblConnectionState.Text = "Connection Status : Connecting..."
            ' Presence settings are set before Open so they apply when the session starts.
            ' RegisterAccount False means the account must already exist on the server.
            With xmpp
                .Status = "Online"
                .Priority = 5
                .AutoResolveConnectServer = True
                .AutoRoster = True
                .RegisterAccount = False

                .Show = ShowType.chat
            End With
            xmpp.Open(txtUserID.Text, txtPwd.Text)  ' this will be your username to connect to your server
            ' The loop runs 21 times with a 500 ms sleep, so the calling thread blocks for up to
            ' about 10.5 seconds waiting for authentication.
            For i = 0 To 20 Step 1
                Threading.Thread.Sleep(500)
                If xmpp.Authenticated Then Exit For

            Next
            ' On timeout the function exits before OpenConn is assigned, so it returns the default
            ' False.
            If xmpp.Authenticated = False Then
                isLogin = False
                Label1.Text = "Please Retry."
                Exit Function
            End If
            Button1.Text = "Connected"
            lblConnectionState.Text = "Connection Status : Connected"
            Button1.Enabled = False
            cmbStatus.Text = xmpp.Status
            ' Presence, roster and message handlers are attached only after authentication, and to
            ' the new connection object.
            AddHandler xmpp.OnPresence, AddressOf xmpp_Onpresence
            AddHandler xmpp.OnRosterItem, AddressOf xmpp_roaster
            AddHandler xmpp.OnMessage, AddressOf xmpp_Message
            ' The voucher panel becomes usable only after a successful login.
            pnlVoucher.Enabled = True
            isLogin = True

        Catch ex As Exception
            isLogin = False
        End Try
        ' An exception anywhere above leaves isLogin False, so the result is True only after
        ' authentication and handler setup both complete.
        OpenConn = isLogin
    End Function

End Class
