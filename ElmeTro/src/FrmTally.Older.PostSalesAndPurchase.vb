' Sends and records trading vouchers between companies over XMPP. A voucher goes out in one of two
' ways. An incoming JSON voucher can be rewritten for its counterpart and forwarded. Otherwise
' PostSales builds the JSON from the sales panel labels, sends it, updates the voucher status and
' logs it in the outbox list. The "Local" branches of PostSales and PostPurchase post the inbox
' voucher through ObjConMod, then drop its line from the per-user VoucherInbox.txt and from
' LvVoucherInbox. All paths share form-level state (JidRecv, outMessage, xmpp, ShKey, Srvr and the
' panel labels) and read roster rows from ObjConMod.dtRoaster, whose filter strings go through
' FilterLiteral; the labels and list selections must be filled before a post is started.
Option Explicit On
Imports System
Imports ElmeTro.SQLite
Imports System.IO
Imports System.Data
Imports System.Data.SQLite
Imports Interop.MSXML2
Imports Microsoft.Office.Interop
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.Xml.Dom
Imports agsXMPP.protocol.iq.roster
Imports System.Security.Cryptography
Imports System.Web
Imports System.Text.RegularExpressions
Imports System.Configuration.Install
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Rewrites an incoming voucher for the party named in "to" and sends it encrypted over XMPP;
    ''' Bool is the only result, True once the message has been handed to XMPP.Send and False on
    ''' every early exit or exception.
    ''' </summary>
    Sub PostVoucherFromSocket(ByRef json As Newtonsoft.Json.Linq.JObject, ByRef Bool As Boolean)
        Bool = False
        Try
            ' Quotes are stripped from each token's text before use, so a string token and its
            ' bare value compare and concatenate alike.
            JidRecv = json.SelectToken("to").ToString.Replace("""", "") & "@" & Srvr
            Dim AESD = ObjConMod.DecryptWithKey(json.SelectToken("apikey").ToString.Replace("""", ""), "YOUR_SHARED_KEY")
            ' The number of "#"-separated fields in the decrypted apikey decides where the party
            ' name comes from below.
            Dim FF As String() = AESD.Split("#")
            ' The roster is filtered on this company's user ID plus the "to" ledger; FilterLiteral
            ' doubles quotes so a quote in either value cannot end the filter literal early.
            Dim drcheckBName = ObjConMod.dtRoaster.Select("CompanyID='" & FilterLiteral(txtUserID.Text) & "' and LedgerID='" & FilterLiteral(json.SelectToken("to").ToString.Replace("""", "")) & "'")
            Dim Party As String = ""
            ' More than three fields means the payload's own partyname is used; otherwise the
            ' party must exist in the roster, or the method stops with Bool still False and
            ' nothing is sent.
            If FF.Length > 3 Then
                Party = json.SelectToken("partyname").ToString.Replace("""", "")
            Else
                If drcheckBName.Length = 0 Then
                    Bool = False
                    Exit Sub
                Else
                    Party = drcheckBName(0)("LedgerName")
                End If
            End If
            Dim Guid = txtUserID.Text & json.SelectToken("to").ToString.Replace("""", "") & json.SelectToken("id").ToString.Replace("""", "")
            ' JToken.Replace swaps the value inside the JObject itself, so the caller's json also
            ' ends up with this company's name in "from".
            json.SelectToken("from").Replace(CmbCompany.Text)
            Dim outMsg = json.ToString
            ' This is a plain text replace over the whole serialized message, so every occurrence
            ' of the "to" text, not only the "to" field, becomes the party name.
            outMsg = outMsg.Replace(json.SelectToken("to").ToString.Replace("""", ""), Party)
            ' Only the quoted key text "id" matches, so keys such as "vid" are untouched; the
            ' JObject keeps its "id" key, which is why the id can still be read below.
            outMsg = outMsg.Replace("""id""", """msgid""")
            ' The msgid value is replaced with Guid. With user U1, to ABC and id 17, Guid
            ' is "U1ABC17".
            outMsg = Regex.Replace(outMsg, "(""msgid""\s*:\s*""?)" & Regex.Escape(json.SelectToken("id").ToString.Replace("""", "")) & "(?=[""\s,}]|$)", "${1}" & Guid.Replace("$", "$$"))
            ' The type is mirrored for the receiving side: SALES goes out as Purchase, PURCHASE as
            ' Sales, PAYMENT as Receipt and RECEIPT as Payment. Any other type passes unchanged.
            ' The replace uses the original casing and hits every occurrence of that text.
            If json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "SALES" Then
                outMsg = outMsg.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Purchase")
            ElseIf json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "PURCHASE" Then
                outMsg = outMsg.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Sales")
            ElseIf json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "PAYMENT" Then
                outMsg = outMsg.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Receipt")
            ElseIf json.SelectToken("vtype").ToString.Replace("""", "").ToUpper = "RECEIPT" Then
                outMsg = outMsg.Replace(json.SelectToken("vtype").ToString.Replace("""", ""), "Payment")
            End If
            ' The encrypted apikey text in the message is swapped for its decrypted form; the
            ' whole message is then encrypted with ShKey just below.
            outMsg = outMsg.Replace(json.SelectToken("apikey").ToString.Replace("""", ""), AESD)
            outMessage = outMsg
            outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
            Dim Post As Integer = 1
            If xmpp.Authenticated = True And ObjConMod.IsInternetOn Then
                XMPP.Send(New Message(New Jid(JidRecv), MessageType.chat, outMessage))
                Label2.Text = "Posted Successfully."
                Bool = True
            Else
                Bool = False
            End If
        Catch ex As Exception
            Bool = False
        End Try

    End Sub
 
    ''' <summary>
    ''' Posts the voucher shown in the sales panels. "Remote" sends it to the party over XMPP and
    ''' records its status. "Local" records an inbox voucher as a purchase through ObjConMod and
    ''' removes it from the inbox file and list. Any exception is appended to the user's
    ''' errorlog.txt.
    ''' </summary>
    Private Function PostSales(ByVal VchType As String) As Boolean
        Try
            Dim OldG As String = ""
            Dim msgHtml = ""
            Dim MsgHtmlP = ""
            If VchType = "Remote" Then
                BtPostVoucherSales.Enabled = True
                ' The panel date is normalized to yyyyMMdd; the outbox entry below slices this
                ' exact layout, and a text CDate cannot read throws into the error log.
                lblVDateSales.Text = Format(CDate(txtVDateSales.Text.ToString), "yyyyMMdd")
                Dim VDate = lblVDateSales.Text
                If lblPostTypeSales.Text = "Remote" Then
                    Dim GUID As String
                    Dim drcheckB() As DataRow
                    Dim userId As String
                    GUID = GUIDSales.Text
                    ' "&&" is turned back into "&" because the label stores ampersands doubled for
                    ' display; the roster lookup needs the real party name.
                    userId = ObjConMod.GetRoasterUserID(lblPartyNameSales.Text.Replace("&&", "&"), txtUserID.Text, ObjConMod.dtRoaster)

                    JidRecv = userId & "@" & Srvr
                    Dim NoID As String = ""
                    drcheckB = ObjConMod.dtRoaster.Select("CompanyID='" & FilterLiteral(txtUserID.Text) & "' and LedgerID='" & FilterLiteral(userId) & "'")
                    ' A non-numeric roster user ID gets the full voucher JSON, encrypted. A
                    ' numeric ID gets only a readable "message" payload that carries the party
                    ' balance.
                    If Not IsNumeric(userId) Then
                        ' The "to" value comes from the selected outbox row, so a row must be
                        ' selected; with none, SelectedItems(0) throws and the post ends in the
                        ' error log.
                        outMessage = "{""msgid"":""" & GUID & """,""from"":""" & CmbCompany.Text & """,""to"":""" & LvSalesOutBox.SelectedItems(0).Text & """,""vtype"":""Sales"",""vdate"":""" & lblVDateSales.Text & """,""item"":""" & lblItemOutbox.Text.ToString & """,""qty"":""" & lblQtyOutbox.Text.ToString & """,""unit"":""" & lblUnitOutbox.Text.ToString & """,""rate"":""" & lblRateOutbox.Text.ToString & """,""taxname"":""" & lblTaxNameOutBox.Text.ToString & """,""taxrate"":""" & lblTaxRateOutbox.Text.ToString & """,""taxamount"":""" & lblTaxAmountOutbox.Text.ToString & """,""narration"":""" & IIf(txtNarrationSales.Text = "", "-", txtNarrationSales.Text) & """,""netamount"":""" & lblNetAmount.Text & """,""taxparent"":""" & lblTaxParentOutbox.Text & """,""itemamount"":""" & lblItemAmountSalesOutbox.Text & """,""batchname"":""" & lblBatchNameSalesOutbox.Text & """,""godownname"":""" & lblGodownNameSalesOutbox.Text & """,""fromuser"":""" & txtUserID.Text & """}"
                        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                        If drcheckB.Length > 0 Then
                            ' The extra message to a phone number is built only when the roster
                            ' row exists and its MobileNo reads as a number above zero.
                            If Val(drcheckB(0)("MobileNo").ToString) > 0 Then
                                ' Val is positive here, and a positive Double's ToString carries
                                ' no sign, so "+" is always added: MobileNo "12345" gives
                                ' "+12345@" & Srvr.
                                MsgHtmlP = IIf(Not CDbl(Val(drcheckB(0)("MobileNo").ToString)).ToString.StartsWith("+"), "+", "") & Val(drcheckB(0)("MobileNo").ToString) & "@" & Srvr
                                Dim Narr As String = ""
                                Try

                                    ' The narration text after the first "ÿ" is sent; with no
                                    ' separator, index 1 does not exist and the caught exception
                                    ' leaves Narr empty.
                                    Narr = txtNarrationSales.Text.Split("ÿ")(1)
                                Catch ex As Exception
                                    Narr = ""
                                End Try
                                msgHtml = "{""msgid"":""" & GUID & """,""from"":""" & CmbCompany.Text & """,""to"":""" & userId & """,""vtype"":""message"",""message"":""" & HttpUtility.UrlEncode(ObjConMod.GetSalesMessage(CmbCompany.Text, txtIpAdd.Text, txtPort.Text, lblPartyNameSales.Text.Replace("&&", "&"), Narr, lblVDateSales.Text, "", "", "", "", "", "", "", "", "", "", "", lblItemOutbox.Text, lblRateOutbox.Text, lblBatchNameSalesOutbox.Text, lblQtyOutbox.Text, lblUnitOutbox.Text, lblItemAmountSalesOutbox.Text, lblTaxNameOutBox.Text, lblTaxRateOutbox.Text, lblTaxAmountOutbox.Text, lblNetAmount.Text)) & """,""balance"":"""",""fromuser"":""" & txtUserID.Text & """}"
                            End If
                        End If

                    Else
                        outMessage = "{""msgid"":""" & GUID & """,""from"":""" & CmbCompany.Text & """,""to"":""" & userId & """,""vtype"":""message"",""message"":""" & HttpUtility.UrlEncode(ObjConMod.GetSalesMessage(CmbCompany.Text, txtIpAdd.Text, txtPort.Text, lblPartyNameSales.Text.Replace("&&", "&"), "", lblVDateSales.Text, "", "", "", "", "", "", "", "", "", "", "", lblItemOutbox.Text, lblRateOutbox.Text, lblBatchNameSalesOutbox.Text, lblQtyOutbox.Text, lblUnitOutbox.Text, lblItemAmountSalesOutbox.Text, lblTaxNameOutBox.Text, lblTaxRateOutbox.Text, lblTaxAmountOutbox.Text, lblNetAmount.Text)) & """,""balance"":""" & GetBalance(lblPartyNameSales.Text.Replace("&&", "&")) & """,""fromuser"":""" & txtUserID.Text & """}"

                    End If
                    Dim Post As Integer = 1
                    ' Nothing is sent while offline. The else branch leaves through Exit Function,
                    ' so no status update and no outbox entry happen.
                    If xmpp.Authenticated = True And ObjConMod.IsInternetOn Then
                        ' The voucher goes to the party's JID; the phone message goes out only if
                        ' one was built above.
                        ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv))
                        If Not msgHtml = "" Then
                            ObjConMod.SendXmppMessage(msgHtml, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(MsgHtmlP))
                        End If
                        ' The ticked ask box stores "always" for this party with status code 3.
                        If chkAskSales.Checked = True Then
                            ObjConMod.UpdatePartyStatus(ObjConMod.ConverToEncode(CmbCompany.Text.Replace("&&", "&")), ObjConMod.ConverToEncode(lblPartyNameSales.Text.Replace("&&", "&")), "always", ipadd, 3, txtPort.Text)
                        End If
                        ' Post becomes 2 only when the status update succeeds; the outbox list
                        ' entry added below carries 1 or 2 to show whether it was recorded.
                        If ObjConMod.UpdateSalesVchStatus(ObjConMod.ConverToEncode(CmbCompany.Text.Replace("&&", "&")), lblVDateSales.Text, lblmasteridsales.Text, txtNarrationSales.Text, ipadd, OldG, txtNarrationSales.Text, GUIDSales.Text, ObjConMod.ConverToEncode(lblPartyNameSales.Text.Replace("&&", "&")), ObjConMod.ConverToEncode(lblVoucherTypeSales.Text.Replace("&&", "&"))) = True Then
                            Post = 2
                            Label2.Text = "Posted Successfully. "
                            Label2.Text = Label2.Text & OldG
                            ' The posted row is removed by the index of the current selection, so
                            ' the selection must still be the voucher that was just sent.
                            LvSalesOutBox.Items.Remove(LvSalesOutBox.Items(LvSalesOutBox.SelectedItems(0).Index))
                            pnlSales.Visible = False
                            LvSalesOutBox.Focus()
                        Else
                            Label2.Text = "Kindly Check and Retry."
                            pnlSales.Visible = False
                        End If
                    Else
                        Label2.Text = "Please Check Internet. "
                        Label2.Text = Label2.Text & OldG
                        pnlSales.Visible = False
                        Exit Function
                    End If
                    Dim c As String = lblVDateSales.Text
                    ' The yyyyMMdd text is rebuilt as day-MonthName-year; month digits "03" go
                    ' through Val to MonthName(3), "March".
                    Dim s As String = c.Substring(6, 2) & "-" & MonthName(Val(c.Substring(4, 2))) & "-" & c.Substring(0, 4)
                    ' When called off the UI thread, the list update is marshalled with
                    ' BeginInvoke, since WinForms controls must be touched only from their own
                    ' thread.
                    If LvVoucherOutbox.InvokeRequired Then
                        Dim LvVoucherOutbox_Del As New LvVoucherOutbox_Delegate(AddressOf LvVoucherOutbox_Load)
                        LvVoucherOutbox.BeginInvoke(LvVoucherOutbox_Del, New Object() {GUID, lblPartyNameSales.Text, lblVoucherTypeSales.Text, lblVDateSales.Text, lblNetAmount.Text, "", "", "", "", "", "", "", s, Post})
                    Else
                        LvVoucherOutbox_Load(GUID, lblPartyNameSales.Text, lblVoucherTypeSales.Text, lblVDateSales.Text, lblNetAmount.Text, "", "", "", "", "", "", "", s, Post)
                    End If
                    BtPostVoucherSales.Enabled = True
                End If
            ElseIf VchType = "Local" Then
                BtPostVoucherSalesInbox.Enabled = True
                lblVDateSalesInbox.Text = Format(CDate(txtVDateSalesInbox.Text.ToString), "yyyyMMdd")
                Dim item = String.Empty
                Dim qty = lblQtyInbox.Text
                Dim unit = lblUnitInbox.Text
                Dim rate = lblRateInbox.Text
                Dim netamt = lblNetAmount.Text
                Dim taxname = lblTaxNameInbox.Text
                Dim taxrate = lblTaxRateInbox.Text
                Dim taxamount = lblTaxAmountInbox.Text
                Dim taxparent = lblTaxParentInbox.Text
                Dim itamount = lblItemAmountSalesInbox.Text
                Dim Batch = lblBatchNameSalesInbox.Text
                Dim Godown = lblGodownNameSalesInbox.Text
                Dim i = 0

                With LvVoucherDetailSalesInbox
                    ' Item names are gathered from column 1 of the grid, from row 1 until the
                    ' first blank cell. Rows "A" and "B" give "A,B,", with a trailing comma.
                    For i = 1 To LvVoucherDetailSalesInbox.Rows
                        If LvVoucherDetailSalesInbox.Cell(i, 1).Text = "" Then Exit For
                        item = String.Concat(item, LvVoucherDetailSalesInbox.Cell(i, 1).Text, ",")
                    Next
                End With
                ' An inbox sales voucher is posted through PostPurchaseVch. Text fields are
                ' wrapped in ConverToEncode, numbers and dates are passed as they stand, and the
                ' net amount comes from the inbox label.
                Dim SalePost = ObjConMod.PostPurchaseVch(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameSalesInbox.Text.Replace("&&", "&")), ObjConMod.ConverToEncode(item), qty, unit, rate, ObjConMod.ConverToEncode(taxname), taxrate, taxamount, lblNetAmountInbox.Text, ipadd, txtPort.Text, ObjConMod.ConverToEncode(txtNarrationSalesInbox.Text), lblVDateSalesInbox.Text, GUIDSalesInbox.Text, ObjConMod.ConverToEncode(taxparent), itamount, Batch, Godown)
                If SalePost = False Then

                    Label2.Text = OldG
                Else
                    Label2.Text = "Posted Successfully."
                    Dim VoucherFileInbox As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
                    ' The inbox file is rebuilt without the selected voucher. Each line's first
                    ' comma field is decrypted and compared to the selected row's text, ignoring
                    ' case and quotes; every other line is re-encrypted and kept.
                    If File.Exists(VoucherFileInbox) Then
                        Dim FileReaderInbox As New StreamReader(VoucherFileInbox)
                        Dim DataInbox As String = ""
                        Try
                        While FileReaderInbox.Peek <> -1
                            Dim messageInbox As String = FileReaderInbox.ReadLine()
                            Dim CDealIdxDetailInbox() As String = messageInbox.Split(",")
                            ' Lines whose first field is empty are dropped from the rebuilt file.
                            If Not CDealIdxDetailInbox(0).ToString = "" Then
                                CDealIdxDetailInbox(0) = ObjConMod.DecryptWithKey(CDealIdxDetailInbox(0), ShKey)
                                If Not Replace(CDealIdxDetailInbox(0).ToUpper, """", "").ToUpper = LvVoucherInbox.SelectedItems(0).Text.Replace("""", "").ToUpper Then
                                    ' Only the first two comma fields of each kept line survive,
                                    ' and lines are joined with newlines without a trailing one.
                                    DataInbox = String.Concat(DataInbox, IIf(Not DataInbox.ToString = "", vbNewLine & ObjConMod.EncryptWithKey(CDealIdxDetailInbox(0), ShKey) & "," & CDealIdxDetailInbox(1), ObjConMod.EncryptWithKey(CDealIdxDetailInbox(0), ShKey) & "," & CDealIdxDetailInbox(1)))
                                End If
                            End If
                        End While
                        Finally
                            ' The reader is closed in Finally so the file is released before the
                            ' StreamWriter reopens it for writing.
                            FileReaderInbox.Close()
                        End Try
                        ' The StreamWriter overwrites the file; if no line was kept, the file is
                        ' left empty.
                        Dim FileWriterInbox As New StreamWriter(VoucherFileInbox)
                        FileWriterInbox.Write(DataInbox)
                        FileWriterInbox.Close()
                    End If
                    LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(LvVoucherInbox.SelectedItems(0).Index))
                    If chkAsk.Checked = True Then
                        ' Unlike the remote branch, the names go to UpdatePartyStatus unencoded,
                        ' with status code 4.
                        ObjConMod.UpdatePartyStatus(CmbCompany.Text, lblPartyNameInbox.Text, "always", ipadd, 4, txtPort.Text)
                    End If

                    pnlSalesInbox.Visible = False
                    LvVoucherInbox.Focus()

                End If
            End If
        Catch ex As Exception
            ' The True argument appends, so errors build up in one log per user ID; every entry is
            ' prefixed "PostVoucher".
            Dim filewriters As New StreamWriter(ObjConMod.LocalFolder & "\" & txtUserID.Text & "errorlog.txt", True)
            filewriters.Write("PostVoucher" & ex.Message & vbNewLine)
            filewriters.Close()
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the "Local" branch of PostSales but records the inbox voucher through PostSalesVch.
    ''' Any VchType other than "Local" does nothing.
    ''' </summary>
    Private Function PostPurchase(ByVal VchType As String) As Boolean
        Try
            Dim OldG As String = ""
            Dim msgHtml = ""
            If VchType = "Local" Then
                BtPostVoucherSalesInbox.Enabled = True
                lblVDateSalesInbox.Text = Format(CDate(txtVDateSalesInbox.Text.ToString), "yyyyMMdd")
                Dim item = String.Empty
                Dim qty = lblQtyInbox.Text
                Dim unit = lblUnitInbox.Text
                Dim rate = lblRateInbox.Text
                Dim netamt = lblNetAmount.Text
                Dim taxname = lblTaxNameInbox.Text
                Dim taxrate = lblTaxRateInbox.Text
                Dim taxamount = lblTaxAmountInbox.Text
                Dim taxparent = lblTaxParentInbox.Text
                Dim itamount = lblItemAmountSalesInbox.Text
                Dim Batch = lblBatchNameSalesInbox.Text
                Dim Godown = lblGodownNameSalesInbox.Text
                Dim i = 0

                With LvVoucherDetailSalesInbox
                    For i = 1 To LvVoucherDetailSalesInbox.Rows
                        If LvVoucherDetailSalesInbox.Cell(i, 1).Text = "" Then Exit For
                        item = String.Concat(item, LvVoucherDetailSalesInbox.Cell(i, 1).Text, ",")
                    Next
                End With
                ' It reads the same inbox sales labels and grid as PostSales, so those panels hold
                ' the purchase voucher being posted.
                Dim SalePost = ObjConMod.PostSalesVch(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameSalesInbox.Text.Replace("&&", "&")), ObjConMod.ConverToEncode(item), qty, unit, rate, ObjConMod.ConverToEncode(taxname), taxrate, taxamount, lblNetAmountInbox.Text, ipadd, txtPort.Text, ObjConMod.ConverToEncode(txtNarrationSalesInbox.Text), lblVDateSalesInbox.Text, GUIDSalesInbox.Text, ObjConMod.ConverToEncode(taxparent), itamount, Batch, Godown)
                If SalePost = False Then

                    Label2.Text = OldG
                Else
                    Label2.Text = "Posted Successfully."
                    Dim VoucherFileInbox As String = ObjConMod.LocalFolder & "\" & txtUserID.Text & "VoucherInbox.txt"
                    ' The same inbox-file pruning as in PostSales: the selected voucher's line is
                    ' removed and the others are re-encrypted.
                    If File.Exists(VoucherFileInbox) Then
                        Dim FileReaderInbox As New StreamReader(VoucherFileInbox)
                        Dim DataInbox As String = ""
                        Try
                        While FileReaderInbox.Peek <> -1
                            Dim messageInbox As String = FileReaderInbox.ReadLine()
                            Dim CDealIdxDetailInbox() As String = messageInbox.Split(",")
                            If Not CDealIdxDetailInbox(0).ToString = "" Then
                                CDealIdxDetailInbox(0) = ObjConMod.DecryptWithKey(CDealIdxDetailInbox(0), ShKey)
                                If Not Replace(CDealIdxDetailInbox(0).ToUpper, """", "").ToUpper = LvVoucherInbox.SelectedItems(0).Text.Replace("""", "").ToUpper Then
                                    DataInbox = String.Concat(DataInbox, IIf(Not DataInbox.ToString = "", vbNewLine & ObjConMod.EncryptWithKey(CDealIdxDetailInbox(0), ShKey) & "," & CDealIdxDetailInbox(1), ObjConMod.EncryptWithKey(CDealIdxDetailInbox(0), ShKey) & "," & CDealIdxDetailInbox(1)))
                                End If
                            End If
                        End While
                        Finally
                            FileReaderInbox.Close()
                        End Try
                        Dim FileWriterInbox As New StreamWriter(VoucherFileInbox)
                        FileWriterInbox.Write(DataInbox)
                        FileWriterInbox.Close()
                    End If
                    LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(LvVoucherInbox.SelectedItems(0).Index))
                    If chkAsk.Checked = True Then
                        ObjConMod.UpdatePartyStatus(CmbCompany.Text, lblPartyNameInbox.Text, "always", ipadd, 4, txtPort.Text)
                    End If

                    pnlSalesInbox.Visible = False
                    LvVoucherInbox.Focus()

                End If
            End If
        Catch ex As Exception
            Dim filewriters As New StreamWriter(ObjConMod.LocalFolder & "\" & txtUserID.Text & "errorlog.txt", True)
            filewriters.Write("PostVoucher" & ex.Message & vbNewLine)
            filewriters.Close()
        End Try
    End Function


    ''' <summary>
    ''' Escapes a value for a single-quoted DataTable.Select filter literal; Nothing becomes an
    ''' empty literal.
    ''' </summary>
    Private Shared Function FilterLiteral(ByVal value As String) As String
        If value Is Nothing Then Return ""
        ' Doubling the quote is how a filter literal holds one: "A'B" becomes "A''B".
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Clicking the port text box starts a remote post through PostVoucher, with "Remote" and an
    ''' empty second argument.
    ''' </summary>
    Private Sub txtPost_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPort.Click
        PostVoucher("Remote", "")
    End Sub


End Class
