Imports System.Windows.Forms
Imports agsXMPP
Imports agsXMPP.Collections


''' <summary>
''' Each running copy of this form acts as one peer in a chat exchange: one side builds an import
''' envelope and sends it as a "P~" message, and the other side posts it to its local accounting
''' server on port 9000 and answers with an "R~" message carrying the server's reply. Both sides use
''' the same key, "xml", for EncryptWithKey and DecryptWithKey.
''' </summary>
Public Class FrmTallyVoucher

    ''' <summary>
    ''' Environment.Exit ends the whole process. Without it, the keep-alive thread would keep
    ''' running after the window closes, because it is a foreground thread whose loop never ends.
    ''' </summary>
    Private Sub FrmTallyVoucher_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Environment.Exit(-1)
    End Sub


    ''' <summary>
    ''' The XMPP callbacks and the keep-alive thread write to controls directly from non-UI threads.
    ''' Turning the cross-thread check off lets those writes go through instead of raising
    ''' InvalidOperationException.
    ''' </summary>
    Private Sub FrmTallyVoucher_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Control.CheckForIllegalCrossThreadCalls = False
        Control.CheckForIllegalCrossThreadCalls = False
        txtFromUser.Focus()
    End Sub

    ''' <summary>
    ''' Connect flow: try the first password. On failure, jump to the Retry prompt. Yes tries the
    ''' alternate password, and if that fails too it returns to the prompt. No restores the button.
    ''' Only a first-password success starts the keep-alive thread.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim conn As Boolean
        Dim caption As String = Button2.Text
        Button2.Text = "Connecting..."
        Button2.Enabled = False
        System.Threading.Thread.Sleep(1000)
        conn = OpenConn(txtFromUser.Text, "<XMPP_PASSWORD>")
        If (conn) Then
            Button2.Text = "Conntected"
            Button1.Enabled = True
            ' The grabbers match on the bare JID, so presence and messages from any resource of
            ' the peer in txtToUser reach the callbacks.
            xmpp.PresenceGrabber.Add(New Jid(txtToUser.Text + UseSrvr), New BareJidComparer(), AddressOf PresenceCallback, Nothing)
            xmpp.MesagageGrabber.Add(New Jid(txtToUser.Text + UseSrvr), New BareJidComparer(), AddressOf MessageCallBack, Nothing)
            StartXmppKeepAlive()
        Else
GoTo p1
p0:
            conn = OpenConn(txtFromUser.Text, "<XMPP_ALT_PASSWORD>")
            If (conn) Then
                MsgBox("Conntected")
                Button1.Enabled = True
                xmpp.PresenceGrabber.Add(New Jid(txtToUser.Text + UseSrvr), New BareJidComparer(), AddressOf PresenceCallback, Nothing)
                xmpp.MesagageGrabber.Add(New Jid(txtToUser.Text + UseSrvr), New BareJidComparer(), AddressOf MessageCallBack, Nothing)
            Else
p1:
                If (MsgBox("Retry", vbYesNo) = vbYes) Then
                    GoTo p0
                End If
                Button2.Text = caption
                Button2.Enabled = True

            End If
        End If
    End Sub

    ''' <summary>
    ''' Message bodies use the form "tag~payload". For example, "R~abc" splits into {"R","abc"}.
    ''' Only index 1 is used as the payload, and messages with no body, such as typing
    ''' notifications, are skipped.
    ''' </summary>
    Private Sub MessageCallBack(ByVal sender As Object, ByVal Msg As agsXMPP.protocol.client.Message, ByVal data As Object)
        Dim Str As String
        Dim strarr As String()
        Dim i As Integer
        Dim msgg As String
        Dim msgreply As String
        If (Msg.Body Is Nothing = False) Then
            Str = (Msg.From.User)
            i = 0
            strarr = Msg.Body.Split("~"c)
            msgreply = ""
            If (strarr(0) = "P") Then
                ' The sender's user name appears in the prompt. If the user answers No, nothing is
                ' posted and no reply is sent.
                If (MsgBox("You Have Rcvd Voucher from " & Str, vbYesNo) = vbYes) Then
                    msgreply = PostVoucher(strarr(1))
                    txtOutput.Text = msgreply
                    ' The server's reply is shown locally in plain form, then encrypted and tagged
                    ' "R" so the sending peer's callback takes the ElseIf branch below.
                    msgreply = "R~" & EncryptWithKey(msgreply, "xml")
                    ' The reply is addressed to the JID built from txtToUser, not to Msg.From.
                    xmpp.Send(New agsXMPP.protocol.client.Message(New Jid(txtToUser.Text + UseSrvr), agsXMPP.protocol.client.MessageType.chat, msgreply))
                End If

            ElseIf (strarr(0) = "R") Then
                ' This branch runs on the side that sent the "P" message and shows the server's
                ' reply there.
                txtOutput.Text = DecryptWithKey(strarr(1), "xml")

            End If
        End If
    End Sub

    ''' <summary>
    ''' The title joins user, "is" and status with no spaces. A user "bob" who is offline with no
    ''' status shows as "bobis(Unavailable)", because concatenating a Nothing status with &amp;
    ''' yields an empty string.
    ''' </summary>
    Private Sub PresenceCallback(ByVal sender As Object, ByVal pres As agsXMPP.protocol.client.Presence, ByVal data As Object)
        ' do something if this user is present
        Dim msg As String = ((pres.Status & "(") & IIf(pres.Type = agsXMPP.protocol.client.PresenceType.available, "Available", "Unavailable")) & ")"
        Me.Text = pres.From.User + "is" + msg

    End Sub

    ''' <summary>
    ''' Decrypts the payload, posts it as UTF-8 bytes to the local server, and returns the response
    ''' body. Any exception in the request or response, such as a refused connection, turns into a
    ''' fixed hint to start the server instead of propagating.
    ''' </summary>
    Private Function PostVoucher(ByVal xmlstr As String) As String
        Dim xmlstring As String
        xmlstring = DecryptWithKey(xmlstr, "xml")
        Dim Rtnvoucher As String = ""
        Try
            Dim ds As New DataSet
            Dim i As Integer = 0
            Dim request As System.Net.WebRequest = System.Net.WebRequest.Create _
                ("http://localhost:9000")
            request.Method = "POST"
            Dim byteArray As Byte() = System.Text.Encoding.UTF8.GetBytes(xmlstring)
            request.ContentType = "application/x-www-form-urlencoded"
            ' ContentLength must be set before GetRequestStream, and it must equal the byte count,
            ' not the character count. This matters for multi-byte characters in the envelope.
            request.ContentLength = byteArray.Length
            Dim dataStream As System.IO.Stream = request.GetRequestStream()
            dataStream.Write(byteArray, 0, byteArray.Length)
            dataStream.Close()
            Dim response As System.Net.WebResponse = request.GetResponse()
            dataStream = response.GetResponseStream()
            Dim sr As New System.IO.StreamReader(dataStream)
            Rtnvoucher = sr.ReadToEnd()
            sr.Close()
            dataStream.Close()
            response.Close()
        Catch ex As Exception
            Rtnvoucher = "PLease Check Tally Server. If not running please start tally."

        End Try
        Return Rtnvoucher
    End Function


    ''' <summary>
    ''' Runs on the worker thread from StartXmppKeepAlive. Nothing in this method sets stopthread,
    ''' so the loop lasts until the process exits.
    ''' </summary>
    Sub KeepXmppConnectionAlive()
        Dim stopthread As Boolean = False
        Dim cli As System.Net.Sockets.TcpClient
        While stopthread = False
            ' Every 500 ms an authenticated session sends p.
            If xmpp.Authenticated Then
                xmpp.Send(p)
            End If
            System.Threading.Thread.Sleep(500)
            Try
                ' When authentication is lost, a TCP connect to a public web host on port 80
                ' serves as a network probe. If it throws, the catch shows "Disconnect" and no
                ' reconnect is attempted until the next pass.
                If xmpp.Authenticated = False Then
                    cli = New System.Net.Sockets.TcpClient("www.google.com", 80)
                    cli.Close()
                    Button1.Enabled = False
                    Button2.Text = "Connecting..."
                    ' Reconnection reuses only the first password and the account in txtFromUser.
                    If OpenConn(txtFromUser.Text, "<XMPP_PASSWORD>") Then
                        Button1.Enabled = True
                        Button2.Text = "Conntected"
                    End If
                End If
            Catch ex As Exception
                Button2.Text = "Disconnect"
            End Try
        End While

    End Sub

    Sub StartXmppKeepAlive()
        ' The thread is left as a foreground thread, which is why FormClosing ends the process
        ' explicitly.
        Dim workerThread As New System.Threading.Thread(AddressOf KeepXmppConnectionAlive)
        workerThread.Priority = System.Threading.ThreadPriority.Lowest
        workerThread.Start()
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim xmlstring = ""
        ' The envelope creates, in order, a unit, a stock group, a stock item, cash, party, sales
        ' and VAT ledgers, and then a purchase voucher. The masters come first because the voucher
        ' refers to them by name. Only the company name and narration pass through
        ' SecurityElement.Escape. REMOTEID and GUID are the from name plus the to name plus a
        ' 17-digit yyyyMMddHHmmssfff timestamp, so repeated sends within the same millisecond
        ' would share an ID. The voucher balances: the party entry is -100.00, the item is 96.15
        ' (rate 96.154 ≈ 100/1.04), and VAT is 3.85 (4% of 96.15 = 3.846). Since 96.15 + 3.85 =
        ' 100, the entries sum to zero.
        xmlstring = _
"<ENVELOPE>

<HEADER>
<TALLYREQUEST>Import Data</TALLYREQUEST>
</HEADER>
<BODY>
<IMPORTDATA>
<REQUESTDESC>
<REPORTNAME>All Masters</REPORTNAME>
<STATICVARIABLES>
     <SVCURRENTCOMPANY>" & System.Security.SecurityElement.Escape(txtPaidTo.Text) & "</SVCURRENTCOMPANY>
</STATICVARIABLES>
</REQUESTDESC>
<REQUESTDATA>

<!-- Create UNIT named ""Nos"" -->
<TALLYMESSAGE xmlns:UDF=""TallyUDF"">
 <UNIT NAME=""Nos"" ACTION=""CREATE"">
  <NAME>Nos</NAME>
  <ISSIMPLEUNIT>Yes</ISSIMPLEUNIT>
  <FORPAYROLL>No</FORPAYROLL>
 </UNIT>
</TALLYMESSAGE>

<!-- Create Stock Group named ""Spares"" -->
<TALLYMESSAGE xmlns:UDF=""TallyUDF"">
<STOCKGROUP NAME=""SPARES"" ACTION=""Create"">
<NAME.LIST>
<NAME>SPARES</NAME>
</NAME.LIST>
<PARENT/>
<ISADDABLE>Yes</ISADDABLE>
</STOCKGROUP>
</TALLYMESSAGE>

<!-- Create Stock Item named ""My Item1"" -->
<TALLYMESSAGE xmlns:UDF=""TallyUDF"">
<STOCKITEM NAME=""MY ITEM1"" ACTION=""Create"">
<NAME.LIST>
<NAME>MY ITEM1</NAME>
</NAME.LIST>
<ADDITIONALNAME.LIST>
<ADDITIONALNAME>0010817824</ADDITIONALNAME>
</ADDITIONALNAME.LIST>
<PARENT>SPARES</PARENT>
<BASEUNITS>NOS</BASEUNITS>
<OPENINGBALANCE>0.000 NOS</OPENINGBALANCE>
<OPENINGVALUE>0.000</OPENINGVALUE>
<OPENINGRATE>0.000/NOS</OPENINGRATE>
<BATCHALLOCATIONS.LIST>
<NAME>Primary Batch</NAME>
<BATCHNAME>Primary Batch</BATCHNAME>
<GODOWNNAME>Main Location</GODOWNNAME>
<MFDON>20070331</MFDON>
<OPENINGBALANCE>0.000 NOS</OPENINGBALANCE>
<OPENINGVALUE>0.000</OPENINGVALUE>
<OPENINGRATE>0.000/NOS</OPENINGRATE>
</BATCHALLOCATIONS.LIST>
<STANDARDPRICELIST.LIST>
<RATE>100.000</RATE>
<DATE>20070401</DATE>
</STANDARDPRICELIST.LIST>
<STANDARDCOSTLIST.LIST>
<RATE>80.000</RATE>
<DATE>20070401</DATE>
</STANDARDCOSTLIST.LIST>
<REORDERBASE>0.000</REORDERBASE>
<MINIMUMORDERBASE>0.000</MINIMUMORDERBASE>
</STOCKITEM>
</TALLYMESSAGE>

<!-- Create Ledger named ""Cash"" if it does not exist -->
<TALLYMESSAGE xmlns:UDF=""TallyUDF"">
<LEDGER NAME=""CASH"" ACTION=""Create"">
<NAME.LIST>
<NAME>CASH</NAME>
</NAME.LIST>
<PARENT>Cash-in-hand</PARENT>
<ISBILLWISEON>No</ISBILLWISEON>
<AFFECTSSTOCK>No</AFFECTSSTOCK>
<OPENINGBALANCE>0</OPENINGBALANCE>
<USEFORVAT>No </USEFORVAT>
<TAXCLASSIFICATIONNAME/>
<TAXTYPE/>
<RATEOFTAXCALCULATION/>
</LEDGER>
</TALLYMESSAGE>

<!-- Create Ledger named ""Sample Party"" if it does not exist -->
<TALLYMESSAGE xmlns:UDF=""TallyUDF"">
<LEDGER NAME=""" & txtFromUser.Text & """ ACTION=""Create"">
<NAME.LIST>
<NAME>" & txtFromUser.Text & "</NAME>
</NAME.LIST>
<PARENT>Sundry Creditors</PARENT>
<ISBILLWISEON>No</ISBILLWISEON>
<AFFECTSSTOCK>No</AFFECTSSTOCK>
<MOBILENO>910000000001</MOBILENO>
<ADDRESS>ANYTOWN</ADDRESS>
<OPENINGBALANCE>0</OPENINGBALANCE>
<USEFORVAT>No </USEFORVAT>
<TAXCLASSIFICATIONNAME/>
<TAXTYPE/>
<RATEOFTAXCALCULATION/>
</LEDGER>
</TALLYMESSAGE>



<!-- Create Ledger named ""Sale of Spares @4%"" -->
<TALLYMESSAGE xmlns:UDF=""TallyUDF"">
<LEDGER NAME=""SALE OF SPARES @4%"" ACTION=""Create"">
<NAME.LIST>
<NAME>SALE OF SPARES @4%</NAME>
</NAME.LIST>
<PARENT>Sales Accounts</PARENT>
<ISBILLWISEON>No</ISBILLWISEON>
<AFFECTSSTOCK>Yes</AFFECTSSTOCK>
<OPENINGBALANCE>0</OPENINGBALANCE>
<USEFORVAT>Yes</USEFORVAT>
<TAXCLASSIFICATIONNAME>Sales @ 4%</TAXCLASSIFICATIONNAME>
</LEDGER>
</TALLYMESSAGE>

<!-- Create Ledger named ""VAT Output @4%"" -->
<TALLYMESSAGE xmlns:UDF=""TallyUDF"">
<LEDGER NAME=""VAT OUTPUT 4%"" ACTION=""Create"">
<NAME.LIST>
<NAME>VAT OUTPUT 4%</NAME>
</NAME.LIST>
<PARENT>Duties &amp; Taxes</PARENT>
<ISBILLWISEON>No</ISBILLWISEON>
<AFFECTSSTOCK>No</AFFECTSSTOCK>
<OPENINGBALANCE>0</OPENINGBALANCE>
<USEFORVAT>Yes</USEFORVAT>
<TAXCLASSIFICATIONNAME>Output VAT @ 4%</TAXCLASSIFICATIONNAME>
<TAXTYPE>VAT</TAXTYPE>
<RATEOFTAXCALCULATION>4.00</RATEOFTAXCALCULATION>
</LEDGER>
</TALLYMESSAGE>

<!-- Create Sales Voucher -->
<TALLYMESSAGE xmlns:UDF=""TallyUDF"">
<VOUCHER REMOTEID=""" & txtFromUser.Text & txtToUser.Text & Date.Now.ToString("yyyyMMddHHmmssfff") & """ VCHTYPE=""Purchase"" ACTION=""Create"">
<ISOPTIONAL>No</ISOPTIONAL>
<USEFORGAINLOSS>No</USEFORGAINLOSS>
<USEFORCOMPOUND>No</USEFORCOMPOUND>
<VOUCHERTYPENAME>Purchase</VOUCHERTYPENAME>
<DATE>20140401</DATE>
<EFFECTIVEDATE>20140401</EFFECTIVEDATE>
<ISCANCELLED>No</ISCANCELLED>
<USETRACKINGNUMBER>No</USETRACKINGNUMBER>
<ISPOSTDATED>No</ISPOSTDATED>
<ISINVOICE>Yes</ISINVOICE>
<DIFFACTUALQTY>No</DIFFACTUALQTY>
<ASPAYSLIP>No</ASPAYSLIP>
<GUID>" & txtFromUser.Text & txtToUser.Text & Date.Now.ToString("yyyyMMddHHmmssfff") & "</GUID>
<REFERENCE>S100</REFERENCE>
<PARTYLEDGERNAME>" & txtFromUser.Text & "</PARTYLEDGERNAME>
<NARRATION>" & System.Security.SecurityElement.Escape(txtNarration.Text) & "</NARRATION>
<LEDGERENTRIES.LIST>
<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>
<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>
<LEDGERFROMITEM>No</LEDGERFROMITEM>
<LEDGERNAME>" & txtFromUser.Text & "</LEDGERNAME>
<AMOUNT>-100.00</AMOUNT>
</LEDGERENTRIES.LIST>
<ALLINVENTORYENTRIES.LIST>
<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>
<STOCKITEMNAME>MY ITEM1</STOCKITEMNAME>
<AMOUNT>96.150</AMOUNT>
<ACTUALQTY>1.000</ACTUALQTY>
<BILLEDQTY>1.000</BILLEDQTY>
<RATE>96.154</RATE>
<ACCOUNTINGALLOCATIONS.LIST>
<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>
<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>
<LEDGERFROMITEM>No</LEDGERFROMITEM>
<TAXCLASSIFICATIONNAME/>
<LEDGERNAME>SALE OF SPARES @4%</LEDGERNAME>
<AMOUNT>96.15</AMOUNT>
</ACCOUNTINGALLOCATIONS.LIST>
<BATCHALLOCATIONS.LIST>
<TRACKINGNUMBER/>
<BATCHNAME>Primary Batch</BATCHNAME>
<GODOWNNAME>Main Location</GODOWNNAME>
<MFDON>20140401</MFDON>
<EXPIRYPERIOD/>
<AMOUNT>96.150</AMOUNT>
<ACTUALQTY>1.000</ACTUALQTY>
<BILLEDQTY>1.000</BILLEDQTY>
<ORDERNO/>
</BATCHALLOCATIONS.LIST>
</ALLINVENTORYENTRIES.LIST>
<LEDGERENTRIES.LIST>
<REMOVEZEROENTRIES>No</REMOVEZEROENTRIES>
<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>
<LEDGERFROMITEM>No</LEDGERFROMITEM>
<LEDGERNAME>VAT OUTPUT 4%</LEDGERNAME>
<TAXCLASSIFICATIONNAME>Output VAT @ 4%</TAXCLASSIFICATIONNAME>
<UDF:RATEOFINVOICETAX.LIST DESC=""RATEOFINVOICETAX`"" ISLIST=""YES"">
<UDF:RATEOFINVOICETAX DESC=""`RATEOFINVOICETAX`"">4.000</UDF:RATEOFINVOICETAX>
</UDF:RATEOFINVOICETAX.LIST>
<AMOUNT>3.85</AMOUNT>
<VATASSESSABLEVALUE>96.15</VATASSESSABLEVALUE>
</LEDGERENTRIES.LIST>
<INVOICEDELNOTES.LIST/>
</VOUCHER>
</TALLYMESSAGE>
</REQUESTDATA>
</IMPORTDATA>
</BODY>
</ENVELOPE>"
        ' The "P" tag makes the receiving peer's MessageCallBack prompt the user and then post the
        ' envelope. Everything after "P~" must stay free of "~" for the split to recover it whole.
        xmlstring = "P~" & EncryptWithKey(xmlstring, "xml")
        xmpp.Send(New agsXMPP.protocol.client.Message(New Jid(txtToUser.Text + UseSrvr), agsXMPP.protocol.client.MessageType.chat, xmlstring))

        ' This only confirms that the message was handed to the connection. The server's result
        ' arrives later as an "R" message shown in txtOutput.
        MsgBox("Voucher Sent")

    End Sub

    ''' <summary>
    ''' Minimizing hides the form to the tray icon. Opacity 0 keeps it invisible even if it is shown
    ''' again before the icon's double-click restores it.
    ''' </summary>
    Private Sub FrmTallyVoucher_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If WindowState = FormWindowState.Minimized Then
            ShowInTaskbar = False
            Me.Hide()
            NotifyIcon1.Visible = True
            WindowState = FormWindowState.Minimized
            Me.Opacity = 0
        End If
    End Sub

    ''' <summary>
    ''' Restoring reverses every step of the minimize handler, including opacity, and hides the tray
    ''' icon again.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        ShowInTaskbar = True
        Me.Opacity = 1
        Me.Show()
        WindowState = FormWindowState.Normal
        NotifyIcon1.Visible = False
    End Sub

End Class
