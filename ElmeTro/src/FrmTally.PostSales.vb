' Posts the selected sales voucher in one of two directions, chosen by the VchType argument.
' "Remote" sends an outgoing sale to the party over XMPP. Before that it can post the sale's IMEIs
' to the Zed sales service. The narration text and the outbox row colour record each finished
' step, so a retry skips steps already done. "Local" reads a received voucher from the inbox grid
' and saves any item or ledger renames in the MapItem table. It then books the voucher as a
' purchase and removes it from the inbox. Errors anywhere are appended to a per-user error log and
' not rethrown.
Imports System.Data.OleDb
Imports System.Environment
Imports System.IO
Imports RTS
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Drawing
Imports FlexCell
Imports System.Data.SQLite

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

#Region "Post Sales"

    ''' <summary>
    ''' ItemNo is only used on the "Local" path, as the index into LvVoucherInbox.SelectedItems of
    ''' the voucher being posted. Any VchType other than "Remote" or "Local" posts nothing and only
    ''' toggles the post button.
    ''' </summary>
    Private Function PostSales(ByVal VchType As String, Optional ByVal IsZedSaleDirectPost As Boolean = False, Optional ByVal ItemNo As Integer = 0) As Boolean
        ' The button is disabled while work runs. The Remote path re-enables it, and the final
        ' statement after the Try disables it again whichever path ran.
        BtPostVoucherSales.Enabled = False
        Try
            Dim NewMasterIDSales As String = ""
            Dim OutMsgSales As String = ""
            If VchType = "Remote" Then
                Dim VDateSales As String
                Dim PartyGUID As String
                Dim PartyMobileMessage As String
                Dim JidSend As String
                Dim outmessageSales As String
                Dim ZedSaleMessage As String
                PartyMobileMessage = ""
                JidSend = ""
                BtPostVoucherSales.Enabled = True
                ' CDate parses the on-screen date and Format rewrites it as eight digits: year,
                ' month, day. Text that CDate cannot parse throws, and the outer handler logs it.
                lblVDateSales.Text = Format(CDate(txtVDateSales.Text.ToString), "yyyyMMdd")
                VDateSales = lblVDateSales.Text
                ' The narration doubles as a progress record. A leading "$$" means the Zed sales
                ' step already succeeded, and "***" means the party was already notified. Each
                ' marker gates its stage below.
                outmessageSales = txtNarrationSales.Text.Trim
                If lblPostTypeSales.Text = "Remote" Then
                    ZedSaleMessage = ""
                    If Not outmessageSales.Contains("$$") Then
                        ' The Zed stage also needs the Zed checkbox ticked and the selected outbox
                        ' row still in the default "Window" colour. SelectedItems(0) throws when
                        ' no row is selected, which ends in the outer handler.
                        If ChkZedSalesPost.Checked = True And LvSalesOutBox.Items(LvSalesOutBox.SelectedItems(0).Index).BackColor.Name = "Window" Then
                            Dim ItemQty As Integer = 0
                            Dim ItemSrNo As Integer = 0
                            ' Sums the quantity column of the detail list, stopping at the first
                            ' row with blank text. Val turns non-numeric text into 0.
                            For index = 0 To LvVoucherDetailSales.Items.Count - 1
                                If LvVoucherDetailSales.Items(index).Text = "" Then
                                    Exit For
                                Else
                                    ItemQty = ItemQty + Val(LvVoucherDetailSales.Items(index).SubItems(1).Text)
                                End If
                            Next
                            Dim JsonForZedsalesIMEI As JObject
                            Dim ItemIMEIjson As String = ""
                            Dim itemskucode As String = ""
                            Dim outletlistzed As ListView
                            Dim ZedIMEI As String = ""
                            Dim ZedIMEIQty As String = ""
                            Dim ZedIMEIcode As String = ""
                            Dim Lastitemcode As String = ""
                            Dim MethodString As String
                            Dim ItemImeiCount As Integer = 0
                            JsonForZedsalesIMEI = JObject.Parse("{""saleItemList"":[{""skuCode"": """",""skuQty"": """",""imei"": []}]}")
                            outletlistzed = LvZedSalesOutbox
                            ' The outbox is sorted by item text. The loop below starts a new SKU
                            ' group whenever column 6 differs from the previous counted row, so
                            ' rows of one SKU are merged only when they sit next to each other.
                            outletlistzed.Columns(0).ListView.Sorting = Windows.Forms.SortOrder.Ascending
                            ' Only LightGreen rows count as valid IMEIs. Rows (A, 1), (A, 2), (B,
                            ' 3) give ZedIMEIcode "A|B|", ZedIMEI "1,2,|3," and, after the closing
                            ' append, ZedIMEIQty "2|1|".
                            For index As Integer = 0 To outletlistzed.Items.Count - 1
                                If outletlistzed.Items(index).BackColor = Color.LightGreen Then
                                    ItemSrNo = ItemSrNo + 1
                                    itemskucode = outletlistzed.Items(index).SubItems(6).Text
                                    If (itemskucode <> Lastitemcode) Then
                                        ZedIMEIcode = ZedIMEIcode & itemskucode & "|"
                                        ZedIMEI = ZedIMEI & "|"
                                        ' A group's count is written only when the next SKU
                                        ' starts, so the first group writes nothing here. The
                                        ' final group's count is appended after the loop.
                                        If Not Lastitemcode = "" Then
                                            ZedIMEIQty = ZedIMEIQty & (ItemImeiCount) & "|"
                                            ItemImeiCount = 0
                                        End If
                                        Lastitemcode = itemskucode
                                    End If
                                    ' The separator added for the very first group would lead the
                                    ' string, so it is dropped.
                                    If ZedIMEI = "|" Then
                                        ZedIMEI = ""
                                    End If
                                    ZedIMEI = ZedIMEI & outletlistzed.Items(index).SubItems(4).Text & ","
                                    ItemImeiCount = ItemImeiCount + 1
                                End If
                            Next
                            ' Compares the summed voucher quantity with the number of valid IMEI
                            ' rows. A mismatch always adds a remark. It stops posting only for the
                            ' two listed login IDs or when ChkMatchQtyZed is ticked; otherwise
                            ' posting continues.
                            If Not ItemQty = ItemSrNo Then
                                Dim msg = "Item Quantity (" & ItemQty & ") Mismatch with Valid IMEI(" & ItemSrNo & ") Posting . Please check voucher again."
                                ' The remark must be added on the list's UI thread, so it is
                                ' marshalled with BeginInvoke when called from another thread.
                                If LvSalesOutBox.InvokeRequired Then
                                    Dim amethod As New ListViewAddSalesRemark_Delegate(AddressOf ListViewAddSalesRemark)
                                    LvSalesOutBox.BeginInvoke(amethod, New Object() {22, msg})
                                Else
                                    ListViewAddSalesRemark(22, msg)
                                End If
                                If ZedLoginID.ToUpper = "WELNENIX" Or ZedLoginID.ToUpper.Contains("GARTATIA") Or ChkMatchQtyZed.Checked Then
                                    pnlSales.Visible = False
                                    ' Exit Try skips every later stage, including the party
                                    ' message.
                                    Exit Try
                                End If
                            End If
                            ZedIMEIQty = ZedIMEIQty & (ItemImeiCount) & "|"
                            ZedIMEIQty.Remove(ZedIMEIQty.Length - 1, 1)
                            ' The service is called only when at least one LightGreen row was
                            ' found.
                            If Not ZedIMEI = "" Then
                                ' The sale type sent to the service comes from the item mapping
                                ' stored for this voucher type under the "ZedSaleType" key.
                                MethodString = ObjConMod.GetMappedItems(lblVoucherTypeSales.Text, txtUserID.Text, "ZedSaleType")
                                Dim returnResponse As String = ""
                                Dim errorresp As String = ""
                                ' The string arguments are trimmed before sending. ",|" becomes
                                ' "|", so the example sends IMEIs "1,2|3,", codes "A|B" and
                                ' quantities "2|1". Backslashes in the voucher number are doubled.
                                If ObjConMod.ZedSalesPostSales(AuthKey, ZedAccountID, ZedIMEI.Replace(",|", "|"), ZedIMEIcode.Remove(ZedIMEIcode.Length - 1, 1), ZedIMEIQty.Remove(ZedIMEIQty.Length - 1, 1), txtZedSaleToCode.Text.Trim, lblVoucherNumberSalesOutbox.Text.Replace("\", "\\"), Format(CDate(txtVDateSales.Text), "yyyyMMdd"), MethodString, returnResponse, PnlZedSalesLogin.Tag, errorresp) = True Then
                                    ' "$$" is saved as the voucher's status. It is then prefixed
                                    ' to the narration, which the later "***" status update
                                    ' stores, so a retry skips this stage.
                                    ZedSaleMessage = "$$"
                                    Me.UpdateLabelText("Posted in Zed Sales Successfully. ")
                                    Dim msg = "Posted in Zed Sales Successfully. "
                                    If LvSalesOutBox.InvokeRequired Then
                                        Dim amethod As New ListViewAddSalesRemark_Delegate(AddressOf ListViewAddSalesRemark)
                                        LvSalesOutBox.BeginInvoke(amethod, New Object() {22, msg})
                                    Else
                                        ListViewAddSalesRemark(22, msg)
                                    End If
                                    Label2.Text = "Posted in Zed Sales Successfully. "
                                    ' LightGreen marks the row as posted to Zed. The party stage
                                    ' below still accepts that colour.
                                    LvSalesOutBox.Items(LvSalesOutBox.SelectedItems(0).Index).BackColor = Color.LightGreen
                                    If ObjConMod.UpdateSalesVchStatus(ConverToEncode(CmbCompany.Text.Replace("&&", "&")), txtVDateSales.Tag, lblmasteridsales.Text, ZedSaleMessage, ipadd + ":" + txtPort.Text, NewMasterIDSales, txtNarrationSales.Text, GUIDSales.Text, ConverToEncode(lblPartyNameSales.Text.Replace("&&", "&")), ConverToEncode(lblVoucherTypeSales.Text.Replace("&&", "&"))) = True Then
                                        outmessageSales = ZedSaleMessage & txtNarrationSales.Text.Trim
                                    Else
                                        Me.UpdateLabelText(returnResponse & "Kindly Check and Retry.")
                                        Label2.Text = "Kindly Check and Retry."
                                        pnlSales.Visible = False
                                    End If
                                Else
                                    ' On failure the error and the response are appended with a
                                    ' timestamp to the user's error log, and a message box is
                                    ' shown. Exit Try then stops before the party is notified.
                                    ZedSaleMessage = ""
                                    Dim objWriter As New System.IO.StreamWriter(ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "errorlog.txt", True)
                                    objWriter.Write("ZedSalePostRequest" & ObjConMod.EncryptWithKey(errorresp, "YOUR_LOG_ENCRYPTION_KEY") & " <Response>" + returnResponse + "</Response> on " + Format(DateTime.Now, "yyyyMMddhhmmssfff") + vbCrLf)
                                    objWriter.Close()
                                    MsgBox(returnResponse & " In Zed sales posting.")
                                    Exit Try
                                End If
                            End If
                            outletlistzed = Nothing
                        End If

                    End If

                    ' The party stage runs when the narration lacks "***" and the row is either
                    ' untouched ("Window") or LightGreen after a Zed post in this call.
                    If Not outmessageSales.Contains("***") And (LvSalesOutBox.Items(LvSalesOutBox.SelectedItems(0).Index).BackColor.Name = "Window" Or LvSalesOutBox.Items(LvSalesOutBox.SelectedItems(0).Index).BackColor = Color.LightGreen) Then
                        PartyGUID = GUIDSales.Text
                        ' The party's roster user ID is looked up in dtRoaster. JidRecv is set
                        ' before the empty check, but an empty ID stops posting.
                        Dim strPartyledger As String = GetRoasterUserID(lblPartyNameSales.Text.Replace("&&", "&"), txtUserID.Text, dtRoaster)
                        JidRecv = strPartyledger & "@" & Srvr
                        Dim objDR() As DataRow
                        Dim strPartyIMGFILENAME As String = ""
                        ' The matching roster rows are used only to find the party's mobile
                        ' number.
                        objDR = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & strPartyledger & "'")
                        If strPartyledger = "" Then
                            UpdateLabelText("Party not in your connection in ElmeTro.")
                            pnlSales.Visible = False
                            Exit Try
                        End If
                        ' A non-numeric roster ID receives the full voucher as encrypted JSON,
                        ' plus a text message when a mobile number exists. A numeric ID receives
                        ' only a text message that includes the party's balance.
                        If Not IsNumeric(strPartyledger) Then

                            Dim VoucherNumber As String = ""
                            Try
                                ' The voucher number comes from column 5 of the selected row. A
                                ' missing column leaves it empty instead of failing.
                                VoucherNumber = LvSalesOutBox.SelectedItems(0).SubItems(5).Text.Replace("\", "\\")
                            Catch ex As Exception
                                VoucherNumber = ""
                            End Try
                            ' The JSON is built by concatenation. Only the company name and the
                            ' narration pass through JsonText, and an empty narration is sent as
                            ' "-".
                            outMessage = "{""msgid"":""" & PartyGUID & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & LvSalesOutBox.SelectedItems(0).Text & """,""vtype"":""Sales"",""vdate"":""" & lblVDateSales.Text & """,""item"":""" & lblItemOutbox.Text.ToString & """,""qty"":""" & lblQtyOutbox.Text.ToString & """,""unit"":""" & lblUnitOutbox.Text.ToString & """,""rate"":""" & lblRateOutbox.Text.ToString & """,""taxname"":""" & lblTaxNameOutBox.Text.ToString & """,""taxrate"":""" & lblTaxRateOutbox.Text.ToString & """,""taxamount"":""" & lblTaxAmountOutbox.Text.ToString & """,""narration"":""" & JsonText(CStr(IIf(txtNarrationSales.Text = "", "-", txtNarrationSales.Text))) & """,""netamount"":""" & lblNetAmount.Text & """,""taxparent"":""" & lblTaxParentOutbox.Text & """,""itemamount"":""" & lblItemAmountSalesOutbox.Text & """,""batchname"":""" & lblBatchNameSalesOutbox.Text & """,""godownname"":""" & lblGodownNameSalesOutbox.Text & """,""itemdesc"":""" & lblItemDescSalesOutbox.Text & """,""fromuser"":""" & txtUserID.Text & """,""vouchernumber"":""" & VoucherNumber & """}"
                            ' The voucher JSON is encrypted with ShKey before sending. The mobile
                            ' message is sent unencrypted.
                            outMessage = EncryptWithKey(outMessage, ShKey)
                            If objDR.Length > 0 Then
                                If Val(objDR(0)("MobileNo").ToString) > 0 Then
                                    Dim MobileNo As Double = Val(objDR(0)("MobileNo").ToString)
                                    ' MobileNo is a Double, so its text never starts with "+".
                                    ' Every mobile JID therefore gets a leading "+": "12345"
                                    ' becomes "+12345@" followed by Srvr.
                                    JidSend = IIf(Not MobileNo.ToString.StartsWith("+"), "+", "") & Val(objDR(0)("MobileNo").ToString) & "@" & Srvr
                                    ' The sales text is URL-encoded so it fits inside the JSON
                                    ' string. The balance field is left empty here.
                                    PartyMobileMessage = "{""msgid"":""" & PartyGUID & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & strPartyledger & """,""vtype"":""message"",""message"":""" & HttpUtility.UrlEncode(ObjConMod.GetSalesMessage(CmbCompany.Text, txtIpAdd.Text, txtPort.Text, lblPartyNameSales.Text.Replace("&&", "&"), VoucherNumber, lblVDateSales.Text, "", "", "", "", "", "", "", "", "", "", "", lblItemOutbox.Text, lblRateOutbox.Text, lblBatchNameSalesOutbox.Text, lblQtyOutbox.Text, lblUnitOutbox.Text, lblItemAmountSalesOutbox.Text, lblTaxNameOutBox.Text, lblTaxRateOutbox.Text, lblTaxAmountOutbox.Text, lblNetAmount.Text)) & """,""balance"":""" & """,""fromuser"":""" & txtUserID.Text & """,""vouchernumber"":""" & VoucherNumber & """}"
                                End If
                            End If
                        Else
                            Dim VoucherNumber As String = ""
                            Try
                                VoucherNumber = LvSalesOutBox.SelectedItems(0).SubItems(5).Text.Replace("\", "\\")
                            Catch ex As Exception
                                VoucherNumber = ""
                            End Try
                            ' In this branch JidSend stays empty and PartyMobileMessage is never
                            ' set. Only this message, carrying GetBalance for the party, is sent.
                            outMessage = "{""msgid"":""" & PartyGUID & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & strPartyledger & """,""vtype"":""message"",""message"":""" & HttpUtility.UrlEncode(ObjConMod.GetSalesMessage(CmbCompany.Text, txtIpAdd.Text, txtPort.Text, lblPartyNameSales.Text.Replace("&&", "&"), VoucherNumber, lblVDateSales.Text, "", "", "", "", "", "", "", "", "", "", "", lblItemOutbox.Text, lblRateOutbox.Text, lblBatchNameSalesOutbox.Text, lblQtyOutbox.Text, lblUnitOutbox.Text, lblItemAmountSalesOutbox.Text, lblTaxNameOutBox.Text, lblTaxRateOutbox.Text, lblTaxAmountOutbox.Text, lblNetAmount.Text)) & """,""balance"":""" & GetBalance(lblPartyNameSales.Text.Replace("&&", "&")) & """,""fromuser"":""" & txtUserID.Text & """}"

                        End If
                        Dim OperationID As Integer = 1
                        ' Nothing is sent or recorded unless the XMPP session is authenticated and
                        ' the internet check passes. Otherwise the panel closes with "Please Check
                        ' Internet".
                        If xmpp.Authenticated And ObjConMod.IsInternetOn = True Then
                            Dim JidTo As New Jid(JidSend)
                            ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                            ' The mobile message and its push notification go out only when the
                            ' message is non-empty and at most 8000 characters long. The
                            ' notification shows at most the first 10 characters of the company
                            ' label.
                            If Not PartyMobileMessage = "" And PartyMobileMessage.Length <= 8000 Then
                                ObjConMod.SendXmppMessage(PartyMobileMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidSend), "Notification")
                                ObjConMod.SendNotification(lblCmpName.Text.Substring(0, IIf(lblCmpName.Text.Length > 10, 10, lblCmpName.Text.Length)) & "... Posted " & lblVoucherTypeSales.Text & " Voucher.", txtUserID.Text, JidTo.User, txtPwd.Text)
                            End If
                            ' When "ask" is ticked, the party status is saved as "always" with
                            ' code 3, and also with code 4 when Zed posting is ticked.
                            If chkAskSales.Checked Then
                                ObjConMod.UpdatePartyStatus(ConverToEncode(CmbCompany.Text.Replace("&&", "&")), ConverToEncode(lblPartyNameSales.Text.Replace("&&", "&")), "always", ipadd, 3, txtPort.Text)
                                If ChkZedSalesPost.Checked Then
                                    ObjConMod.UpdatePartyStatus(ConverToEncode(CmbCompany.Text.Replace("&&", "&")), ConverToEncode(lblPartyNameSales.Text.Replace("&&", "&")), "always", ipadd, 4, txtPort.Text)
                                End If
                            End If
                            ' Saves "***" as the status together with the narration, which already
                            ' carries "$$" if Zed succeeded in this call. OperationID becomes 2
                            ' only when this save succeeds, and it is passed to the outbox entry.
                            If ObjConMod.UpdateSalesVchStatus(ConverToEncode(CmbCompany.Text.Replace("&&", "&")), txtVDateSales.Tag, lblmasteridsales.Text, "***", ipadd + ":" + txtPort.Text, NewMasterIDSales, outmessageSales, GUIDSales.Text, ConverToEncode(lblPartyNameSales.Text.Replace("&&", "&")), ConverToEncode(lblVoucherTypeSales.Text.Replace("&&", "&"))) = True Then
                                OperationID = 2
                                Label2.Text = "Posted Successfully. "
                                Label2.Text = Label2.Text & NewMasterIDSales
                                ' A Green row turns LightSkyBlue and any other row turns
                                ' LimeGreen. Neither colour passes the colour check above, so the
                                ' voucher is not re-sent.
                                If LvSalesOutBox.Items(LvSalesOutBox.SelectedItems(0).Index).BackColor = Color.Green Then
                                    LvSalesOutBox.Items(LvSalesOutBox.SelectedItems(0).Index).BackColor = Color.LightSkyBlue
                                Else
                                    LvSalesOutBox.Items(LvSalesOutBox.SelectedItems(0).Index).BackColor = Color.LimeGreen
                                End If
                                pnlSales.Visible = False
                                LvSalesOutBox.Focus()
                            Else
                                Label2.Text = "Kindly Check and Retry."
                                pnlSales.Visible = False
                            End If
                        Else
                            Label2.Text = "Please Check Internet. "
                            Label2.Text = Label2.Text & NewMasterIDSales
                            pnlSales.Visible = False
                            Exit Try
                        End If

                        Dim vDate As String = lblVDateSales.Text
                        ' The date is rebuilt from its digit positions: the day digits, then
                        ' MonthName of the month number, then the year, joined by dashes.
                        vDate = vDate.Substring(6, 2) & "-" & MonthName(Val(vDate.Substring(4, 2)), False) & "-" & vDate.Substring(0, 4)
                        ' The outbox entry is added on the list's UI thread, marshalled when
                        ' needed.
                        If LvVoucherOutbox.InvokeRequired Then
                            Dim d As New ListViewVoucherOutboxAddItem_Delegate(AddressOf ListViewVoucherOutboxAddItem)
                            LvVoucherOutbox.BeginInvoke(d, New Object() {PartyGUID, lblPartyNameSales.Text, lblVoucherTypeSales.Text, lblVDateSales.Text, lblNetAmount.Text, "", "", "", "", "", "", "", vDate, OperationID})
                        Else
                            ListViewVoucherOutboxAddItem(PartyGUID, lblPartyNameSales.Text, lblVoucherTypeSales.Text, lblVDateSales.Text, lblNetAmount.Text, "", "", "", "", "", "", "", vDate, OperationID)
                        End If
                        BtPostVoucherSales.Enabled = True
                    Else
                        ' The panel is hidden when the voucher is already marked "***" or the row
                        ' colour shows it was already handled.
                        pnlSales.Visible = False
                    End If
                End If

            ElseIf VchType = "Local" Then
                ' The quantities, rates, taxes and amounts come from the inbox labels as they are.
                ' Unit is reset below and rebuilt from the grid.
                Dim Qty, Rate, NetAmount, IgnoredNames, TaxRates, TaxAmounts, TaxParent, ItemAmount, BatchName, GodownName, ItemDesc, TaxCal, Unit As String
                Dim itemline As Integer
                Dim LocalItem As String
                BtPostVoucherSalesInbox.Enabled = True
                lblVDateSalesInbox.Text = Format(CDate(txtVDateSalesInbox.Text.ToString), "yyyyMMdd")
                LocalItem = ""
                Qty = lblQtyInbox.Text
                Unit = lblUnitInbox.Text
                Rate = lblRateInbox.Text
                NetAmount = lblNetAmount.Text
                IgnoredNames = ""
                TaxRates = lblTaxRateInbox.Text
                TaxAmounts = lblTaxAmountInbox.Text
                TaxParent = lblTaxParentInbox.Text
                ItemAmount = lblItemAmountSalesInbox.Text
                BatchName = lblBatchNameSalesInbox.Text
                GodownName = lblGodownNameSalesInbox.Text
                ItemDesc = lblItemDescSalesInbox.Text
                TaxCal = ""
                itemline = 0
                Unit = ""
                With LvVoucherDetailSalesInbox
                    ' Grid rows are read from 1 up to the last row, stopping at the "Total Amount"
                    ' row. Rows with an empty column 1 are skipped.
                    For itemline = 1 To .Rows - 1
                        If .Cell(itemline, 1).Text <> "" Then
                            If .Cell(itemline, 1).Text = "Total Amount" Then
                                Exit For
                            End If
                            ' Item rows add column 2 (the possibly renamed item), the column 4
                            ' unit and the column 8 value to comma lists that end in a comma:
                            ' items X and Y give "X,Y,". "Taxes and Expenses" rows go to
                            ' IgnoredNames.
                            If .Cell(itemline, 3).Text <> "Taxes and Expenses" Then
                                LocalItem = LocalItem & .Cell(itemline, 2).Text & ","
                                Unit = Unit & .Cell(itemline, 4).Text & ","
                                TaxCal = TaxCal & .Cell(itemline, 8).Text & ","
                            Else
                                IgnoredNames = IgnoredNames & .Cell(itemline, 2).Text & ","
                            End If
                            ' When an item row's column 2 differs from its column 1, the rename is
                            ' saved. A new MapItem row is inserted if GetItemName finds no
                            ' mapping, otherwise the existing row is updated. Single quotes are
                            ' doubled to keep the SQL literals intact.
                            If .Cell(itemline, 2).Text <> .Cell(itemline, 1).Text And .Cell(itemline, 3).Text <> "Taxes and Expenses" Then
                                If ObjConMod.GetItemName(.Cell(itemline, 1).Text, txtUserID.Text, lblPartyNameSalesInbox.Text.Replace("&&", "&")) = "" Then
                                    ' The new row's ID is the current time to the millisecond.
                                    ObjConMod.ExecuteNonQuery("Insert Into MapItem(ID,ElmeTroID,PartyName,orgItemName,MapItemName) Values('" & Format(DateTime.Now, "yyyyMMddHHmmssfff") & "','" & Replace(txtUserID.Text, "'", "''") & "','" & Replace(lblPartyNameSalesInbox.Text.Replace("&&", "&"), "'", "''") & "','" & Replace(.Cell(itemline, 1).Text, "'", "''") & "','" & Replace(.Cell(itemline, 2).Text, "'", "''") & "')")
                                Else
                                    ObjConMod.ExecuteNonQuery("Update MapItem Set MapItemName='" & Replace(.Cell(itemline, 2).Text, "'", "''") & "' where ElmeTroID='" & Replace(txtUserID.Text, "'", "''") & "' and PartyName='" & Replace(lblPartyNameSalesInbox.Text.Replace("&&", "&"), "'", "''") & "' and orgItemName='" & Replace(.Cell(itemline, 1).Text, "'", "''") & "'")
                                End If

                                ' With multiple purchase ledgers, the row's column 8 value is also
                                ' recorded in MapItem, marked with a "*Ledger*" prefix.
                                If ChkMultiplePurchaseLedger.Checked Then
                                    If ObjConMod.GetItemName(.Cell(itemline, 1).Text, txtUserID.Text, lblPartyNameSalesInbox.Text.Replace("&&", "&")) = "" Then
                                        ObjConMod.ExecuteNonQuery("Insert Into MapItem(ID,ElmeTroID,PartyName,orgItemName,MapItemName) Values('" & Format(DateTime.Now, "yyyyMMddHHmmssfff") & "','" & Replace(txtUserID.Text, "'", "''") & "','" & Replace(lblPartyNameSalesInbox.Text.Replace("&&", "&"), "'", "''") & "','*Ledger*" & Replace(.Cell(itemline, 1).Text, "'", "''") & "','" & Replace(.Cell(itemline, 8).Text, "'", "''") & "')")
                                    Else
                                        ObjConMod.ExecuteNonQuery("Update MapItem Set MapItemName='*Ledger*" & Replace(.Cell(itemline, 8).Text, "'", "''") & "' where ElmeTroID='" & Replace(txtUserID.Text, "'", "''") & "' and PartyName='" & Replace(lblPartyNameSalesInbox.Text.Replace("&&", "&"), "'", "''") & "' and orgItemName='" & Replace(.Cell(itemline, 1).Text, "'", "''") & "'")
                                    End If
                                End If
                            Else
                                ' A renamed tax or expense row is saved as a "Ledger" mapping
                                ' instead.
                                If .Cell(itemline, 2).Text <> .Cell(itemline, 1).Text And .Cell(itemline, 3).Text = "Taxes and Expenses" Then
                                    ObjConMod.SetMappedItems(.Cell(itemline, 1).Text, .Cell(itemline, 2).Text, txtUserID.Text, "Ledger")
                                End If
                            End If
                        End If
                    Next
                End With
                ' The received sale is booked as a purchase, using the chosen purchase ledger,
                ' voucher type and godown. Name lists are encoded before sending.
                If ObjConMod.PostPurchaseVch(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameSalesInbox.Text.Replace("&&", "&")), ObjConMod.ConverToEncode(LocalItem), Qty, Unit, Rate, ObjConMod.ConverToEncode(IgnoredNames), TaxRates, TaxAmounts, lblNetAmountInbox.Text, ipadd, txtPort.Text, ObjConMod.ConverToEncode(txtNarrationSalesInbox.Text), lblVDateSalesInbox.Text, GUIDSalesInbox.Text, ObjConMod.ConverToEncode(TaxParent), ItemAmount, BatchName, GodownName, "", "", "", "", "", ItemDesc, ObjConMod.ConverToEncode(CmbPurchaseLedger.Text), ObjConMod.ConverToEncode(cmbVoucherTypePurchase.Text), (ObjConMod.ConverToEncode(cmbGodownNameInbox.Text)), ChkItemDescConvertBatch.Checked, TaxCal, ChkBatchToItemDesc.Checked) = False Then
                    ' NewMasterIDSales is still empty on this path, so a failed post clears the
                    ' label.
                    Label2.Text = NewMasterIDSales
                Else
                    Label2.Text = "Posted Successfully."
                    ' After a successful post, the inbox file is rewritten without this voucher.
                    RemoveFromVoucherInbox(txtUserID.Text, ShKey, LvVoucherInbox.SelectedItems(ItemNo).Text)
                    ' Runs after RemoveFromVoucherInbox because both read the same selected item.
                    ' Removing the row first would change SelectedItems.
                    LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(LvVoucherInbox.SelectedItems(ItemNo).Index))
                    If chkAsk.Checked Then
                        ' Saves the party status as "always" with code 4, passing the names
                        ' unencoded.
                        ObjConMod.UpdatePartyStatus(CmbCompany.Text, lblPartyNameInbox.Text, "always", ipadd, 4, txtPort.Text)
                    End If
                    pnlSalesInbox.Visible = False
                    LvVoucherInbox.Focus()
                End If
            End If
        Catch ex As Exception
            ' Any exception is appended as "PostVoucher" plus its message to the user's error log
            ' and is not rethrown.
            Dim objWriter As New System.IO.StreamWriter(ObjConMod.LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "errorlog.txt", True)
            objWriter.Write("PostVoucher" & ex.Message & vbCrLf)
            objWriter.Close()
        End Try
        ' The post button ends up disabled after every path, including after errors.
        BtPostVoucherSales.Enabled = False
    End Function


#End Region
End Class
