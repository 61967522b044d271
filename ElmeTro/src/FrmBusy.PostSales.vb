' Posts a sales voucher shown on the FrmBusy form, either outward to a connected party or inward
' into the local books. In the "Remote" path it can first report the voucher's IMEI rows to the
' Zed sales service. It then sends the voucher over XMPP and marks the voucher's Narration1 with
' "$$" or "***" so a posted voucher is not sent again. The "Local" path records item and ledger
' name mappings from the inbox grid and posts the voucher as a purchase through ObjConMod. Both
' paths read a selected row in LvSalesOutBox or LvVoucherInbox, and both finish at the endline
' label.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Linq
Imports Microsoft.Win32
Imports System.Web

Imports System.Xml.XPath
Imports agsXMPP
Imports agsXMPP.protocol
Imports agsXMPP.protocol.client
Imports agsXMPP.Collections
Imports agsXMPP.protocol.iq.disco
Imports agsXMPP.protocol.iq.agent
Imports agsXMPP.Xml
Imports agsXMPP.util
Imports agsXMPP.Xml.Dom
Imports agsXMPP.protocol.iq.register
Imports agsXMPP.protocol.extensions.bytestreams
Imports agsXMPP.protocol.iq.vcard
Imports System.Data.Odbc
Imports Newtonsoft.Json.Linq

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

#Region "Sales"

    ''' <summary>
    ''' Every exit, including success, goes through endline, so BtPostVoucherSales ends disabled.
    ''' Any exception is only appended to the user's errorlog.txt. With no row selected, the
    ''' SelectedItems(0) accesses throw and end up in that log.
    ''' </summary>
    Private Function PostSales(ByVal VchType As String, Optional ByVal IsZedSaleDirectPost As Boolean = False) As Boolean
        BtPostVoucherSales.Enabled = False
        Try
            Dim ChkVch As String = ""
            Dim Errmsg As String = ""
            If VchType = "Remote" Then
                Dim json As String = ""
                Dim JSONSms As String = ""
                BtPostVoucherSales.Enabled = True
                ' Rewrites the entered date as yyyyMMdd, for example 15/03/2024 becomes
                ' "20240315". Later code reads this label as that fixed-width form.
                lblVDateSales.Text = Format(CDate(txtVDateSales.Text.ToString), "yyyyMMdd")
                Dim lvSdate As String = lblVDateSales.Text
                Dim lvRemark As String = txtNarrationSales.Text.Trim
                If lblPostTypeSales.Text = "Remote" Then
                    Dim RstrNarr As String = ""
                    ' A "$$" prefix in the narration means the Zed post already succeeded, so a
                    ' retry skips straight to the party message.
                    If lvRemark.Contains("$$") = False Then
                        ' Zed posting runs only when it is enabled and the selected outbox row
                        ' still has the default "Window" background, meaning it has not been
                        ' coloured by an earlier post.
                        If ChkZedSalesPost.Checked = True And LvSalesOutBox.Items(LvSalesOutBox.SelectedItems(0).Index).BackColor.Name = "Window" Then
                            Dim lvSumItemQty As Integer = 0
                            Dim ExactQty As Integer = 0

                            ' Sums the voucher quantities, stopping at the first row with empty
                            ' text. Non-numeric text counts as 0 through Val, and a fractional
                            ' total is rounded when stored back into the Integer.
                            For i As Integer = 0 To LvVoucherDetailSales.Items.Count - 1
                                If LvVoucherDetailSales.Items(i).Text = "" Then
                                    Exit For
                                Else
                                    lvSumItemQty = lvSumItemQty + Val(LvVoucherDetailSales.Items(i).SubItems(1).Text)
                                End If
                            Next
                            Dim ItemCodesWithMalQty As String = ""
                            Const jsonStruct As String = "{""saleItemList"":[{""skuCode"": """",""skuQty"": """",""imei"": []}]}"
                            Dim j As JObject = JObject.Parse(jsonStruct)
                            Dim ZedSkuCode As String = "", SkuCodeOld As String = "", ValidImeiCollection As String = ""
                            Dim ValidImeiWithSkuCode As String = ""
                            Dim SkuQtyCollection As String = ""
                            Dim Lvcnt As Integer = 0
                            Dim lvZedPurchase As ListView = LvZedSalesOutbox
                            ' Rows are grouped below by comparing each SKU with the previous one.
                            ' A SKU that reappears after a different SKU therefore starts a new
                            ' group rather than joining the first.
                            lvZedPurchase.Columns(0).ListView.Sorting = SortOrder.Ascending
                            For k As Integer = 0 To lvZedPurchase.Items.Count - 1
                                ' Only LightGreen rows count as valid IMEIs. Column 6 holds the
                                ' SKU code and column 4 the IMEI.
                                If lvZedPurchase.Items(k).BackColor = Color.LightGreen Then
                                    ExactQty = ExactQty + 1
                                    ZedSkuCode = lvZedPurchase.Items(k).SubItems(6).Text
                                    ' On a new SKU the code adds the SKU to the SKU list and a
                                    ' group separator to the IMEI list. It also closes the
                                    ' previous group's count, unless this is the first group.
                                    If ZedSkuCode <> SkuCodeOld Then
                                        ValidImeiWithSkuCode = ValidImeiWithSkuCode & ZedSkuCode & "|"

                                        ValidImeiCollection = ValidImeiCollection & "|"
                                        If SkuCodeOld <> "" Then
                                            SkuQtyCollection = SkuQtyCollection & Lvcnt & "|"
                                            Lvcnt = 0
                                        End If
                                        SkuCodeOld = ZedSkuCode
                                    End If

                                    ' The first group must not begin with a separator, so a lone
                                    ' "|" written by the first SKU change is discarded.
                                    If ValidImeiCollection = "|" Then
                                        ValidImeiCollection = ""
                                    End If
                                    ValidImeiCollection = ValidImeiCollection & lvZedPurchase.Items(k).SubItems(4).Text & ","
                                    Lvcnt = Lvcnt + 1
                                End If
                            Next
                            ' Every valid IMEI row adds one to ExactQty, so the voucher's total
                            ' quantity must equal the number of LightGreen rows.
                            If lvSumItemQty <> ExactQty Then
                                Errmsg = "Item Quantity (" & lvSumItemQty & ") Mismatch with Valid IMEI(" & ExactQty & ") Posting . Please check voucher again."
                                If LvSalesOutBox.InvokeRequired Then
                                    Dim d As New ListViewAddSalesRemark_Delegate(AddressOf ListViewAddSalesRemark)
                                    LvSalesOutBox.BeginInvoke(d, New Object() {22, Errmsg})
                                Else
                                    Call ListViewAddSalesRemark(22, Errmsg)
                                End If
                                ' The mismatch stops posting only for these logins or when
                                ' ChkMatchQtyZed is checked. Otherwise the remark is written to
                                ' column 22 and posting continues.
                                If ZedLoginID.ToUpper = "DEMOTRADE" Or ZedLoginID.ToUpper.Contains("SAMPLEDIST") Or ChkMatchQtyZed.Checked = True Then
                                    pnlSales.Visible = False
                                    GoTo endline
                                End If
                            End If

                            ' Closes the count of the last SKU group.
                            SkuQtyCollection = SkuQtyCollection & Lvcnt & "|"
                            SkuQtyCollection.Remove(SkuQtyCollection.Length - 1, 1)
                            If ValidImeiCollection <> "" Then
                                Dim ZedSaleTypeIMEI As String = ObjConMod.GetMappedItems(lblVoucherTypeSales.Text, txtUserID.Text, "ZedSaleType")
                                Dim AddMsg1 As String = ""
                                Dim TmpValue As String = ""
                                ' Example trace for rows A/i1, A/i2, B/i3. The IMEI list is
                                ' "i1,i2,|i3," and is sent as "i1,i2|i3,". The SKU list "A|B|"
                                ' becomes "A|B", and the counts "2|1|" become "2|1". TmpValue and
                                ' AddMsg1 come back filled for logging and messages.
                                If ObjConMod.ZedSalesPostSales(AuthKey, ZedAccountID, ValidImeiCollection.Replace(",|", "|"), ValidImeiWithSkuCode.Remove(ValidImeiWithSkuCode.Length - 1, 1), SkuQtyCollection.Remove(SkuQtyCollection.Length - 1, 1), txtZedSaleToCode.Text.Trim, lblVoucherNumberSalesOutbox.Text.Replace("\", "\\"), Format(CDate(txtVDateSales.Text), "yyyyMMdd"), ZedSaleTypeIMEI, AddMsg1, CStr(PnlZedSalesLogin.Tag), TmpValue) = True Then
                                    RstrNarr = "$$"
                                    UpdateLabelText("Posted in Zed Sales Successfully. ")
                                    Dim ErrZedSale As String = "Posted in Zed Sales Successfully. "
                                    If LvSalesOutBox.InvokeRequired Then
                                        Dim d As New ListViewAddSalesRemark_Delegate(AddressOf ListViewAddSalesRemark)
                                        LvSalesOutBox.BeginInvoke(d, New Object() {22, ErrZedSale})
                                    Else
                                        Call ListViewAddSalesRemark(22, ErrZedSale)
                                    End If
                                    Label2.Text = "Posted in Zed Sales Successfully. "
                                    ' LightGreen lets the row pass the colour check before the
                                    ' party message is sent further down.
                                    LvSalesOutBox.Items(LvSalesOutBox.SelectedItems(0).Index).BackColor = Color.LightGreen
                                    Try
                                        ' Writes "$$" plus the narration into Narration1 so a
                                        ' later retry skips the Zed post. Single quotes are
                                        ' doubled for the SQL text. Any exception from this update
                                        ' is swallowed.
                                        If ObjConMod.ExecuteQueryInBusy(txtIpAdd.Text, "VchOtherInfo", txtIpAdd.Text, "", " Set Narration1='$$" & lvRemark.Replace("'", "''") & "' where VchCode=" & GUIDSales.Text, ChkVch, "", "", txtIpAdd.Text.Split("þ")(1), txtIpAdd.Text.Split("þ")(0), "", FIObj) = True Then
                                            ' Carrying the "$$" prefix in lvRemark keeps it when
                                            ' the later update writes "***" in front, giving
                                            ' "***$$narration".
                                            lvRemark = RstrNarr & txtNarrationSales.Text.Trim
                                        Else
                                            UpdateLabelText(AddMsg1 & "Kindly Check and Retry.")
                                            Label2.Text = "Kindly Check and Retry."
                                            pnlSales.Visible = False
                                        End If
                                    Catch ex As Exception

                                    End Try
                                Else
                                    RstrNarr = ""
                                    ' On a Zed failure the request payload is logged encrypted and
                                    ' the response in plain text, with an hh (12-hour) timestamp.
                                    ' The user is told, and the voucher is not sent to the party.
                                    Dim readLogLedger As New StreamWriter(ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "errorlog.txt", True)
                                    readLogLedger.Write("ZedSalePostRequest" & ObjConMod.EncryptWithKey(TmpValue, "YOUR_LOG_KEY") & " <Response>" & AddMsg1 & "</Response> on " & Format(DateTime.Now, "yyyyMMddhhmmssfff") & vbCrLf)
                                    readLogLedger.Close()
                                    MsgBox(AddMsg1 & " In Zed sales posting.")
                                    GoTo endline
                                End If

                            End If
                        End If
                    End If
                    ' A "***" prefix means the voucher was already sent. Rows with any colour
                    ' other than the default or LightGreen are not posted either, and the panel
                    ' just closes.
                    If lvRemark.Contains("***") = False And (LvSalesOutBox.Items(LvSalesOutBox.SelectedItems(0).Index).BackColor.Name = "Window" Or LvSalesOutBox.Items(LvSalesOutBox.SelectedItems(0).Index).BackColor = Color.LightGreen) Then
                        Dim msgid As String = GUIDSales.Text
                        Dim ToUserID As String
                        ' Labels store an ampersand as "&&" so it displays, so the real party name
                        ' is restored before the roster lookup. The returned ID forms the
                        ' recipient JID.
                        ToUserID = ObjConMod.GetRoasterUserID(lblPartyNameSales.Text.Replace("&&", "&"), txtUserID.Text, ObjConMod.dtRoaster)
                        JidRecv = ToUserID & "@" & Srvr
                        Dim VchNo As String = ""
                        Dim data1() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & ToUserID & "'")
                        ' A party with no roster ID cannot receive the voucher, so the post stops
                        ' without marking anything.
                        If ToUserID = "" Then
                            UpdateLabelText("Party not in your connection in ElmeTro.")
                            pnlSales.Visible = False
                            GoTo endline
                        End If
                        ' For a non-numeric roster ID the full voucher goes out as encrypted JSON.
                        ' A numeric ID instead gets a readable text message.
                        If Not IsNumeric(ToUserID) Then
                            Dim strVchNo As String = ""
                            Try
                                ' SubItems(5) holds the voucher number. Backslashes are doubled
                                ' for the JSON string, and a missing subitem falls back to an
                                ' empty number.
                                strVchNo = LvSalesOutBox.SelectedItems(0).SubItems(5).Text.Replace("\", "\\")
                            Catch ex As Exception
                                strVchNo = ""
                            End Try

                            outMessage = "{""msgid"":""" & msgid & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & LvSalesOutBox.SelectedItems(0).Text & """,""vtype"":""Sales"",""vdate"":""" & lblVDateSales.Text & """,""item"":""" & lblItemOutbox.Text.ToString & """,""qty"":""" & lblQtyOutbox.Text.ToString & """,""unit"":""" & lblUnitOutbox.Text.ToString & """,""rate"":""" & lblRateOutbox.Text.ToString & """,""taxname"":""" & lblTaxNameOutBox.Text.ToString & """,""taxrate"":""" & lblTaxRateOutbox.Text.ToString & """,""taxamount"":""" & lblTaxAmountOutbox.Text.ToString & """,""narration"":""" & JsonText(CStr(IIf(txtNarrationSales.Text = "", "-", txtNarrationSales.Text))) & """,""netamount"":""" & lblNetAmount.Text & """,""taxparent"":""" & lblTaxParentOutbox.Text & """,""itemamount"":""" & lblItemAmountSalesOutbox.Text & """,""batchname"":""" & lblBatchNameSalesOutbox.Text & """,""godownname"":""" & lblGodownNameSalesOutbox.Text & """,""itemdesc"":""" & lblItemDescSalesOutbox.Text & """,""fromuser"":""" & txtUserID.Text & """,""vouchernumber"":""" & strVchNo & """}"
                            ' The voucher JSON is encrypted with ShKey. The mobile message in json
                            ' is left unencrypted.
                            outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
                            If data1.Length > 0 Then
                                ' A second, URL-encoded text message goes to the party's mobile
                                ' number only when the roster row has a positive MobileNo.
                                If Val(data1(0)("MobileNo").ToString) > 0 Then
                                    Dim ToUser As Double = Val(data1(0)("MobileNo").ToString)
                                    ' The number is a positive Double whose text never starts with
                                    ' "+", so "+" is always prepended. For example, 919812345678
                                    ' gives "+919812345678@" followed by Srvr.
                                    JSONSms = IIf(Not ToUser.ToString.StartsWith("+"), "+", "") & Val(data1(0)("MobileNo").ToString) & "@" & Srvr
                                    json = "{""msgid"":""" & msgid & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & ToUserID & """,""vtype"":""message"",""message"":""" & HttpUtility.UrlEncode(ObjConMod.GetSalesMessageBusy(CmbCompany.Text, txtIpAdd.Text, txtPort.Text, lblPartyNameSales.Text.Replace("&&", "&"), strVchNo, lblVDateSales.Text, "", "", "", "", "", "", "", "", "", "", "", lblItemOutbox.Text, lblRateOutbox.Text, lblBatchNameSalesOutbox.Text, lblQtyOutbox.Text, lblUnitOutbox.Text, lblItemAmountSalesOutbox.Text, lblTaxNameOutBox.Text, lblTaxRateOutbox.Text, lblTaxAmountOutbox.Text, lblNetAmount.Text, FIObj)) & """,""balance"":"""",""fromuser"":""" & txtUserID.Text & """,""vouchernumber"":""" & strVchNo & """}"
                                End If
                            End If
                        Else
                            Dim strVchNo As String = ""
                            Try
                                strVchNo = LvSalesOutBox.SelectedItems(0).SubItems(5).Text.Replace("\", "\\")
                            Catch ex As Exception
                                strVchNo = ""
                            End Try

                            ' The readable message text is URL-encoded inside the JSON so its
                            ' characters do not break the hand-built string.
                            outMessage = "{""msgid"":""" & msgid & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & ToUserID & """,""vtype"":""message"",""message"":""" & HttpUtility.UrlEncode(ObjConMod.GetSalesMessageBusy(CmbCompany.Text, txtIpAdd.Text, txtPort.Text, lblPartyNameSales.Text.Replace("&&", "&"), strVchNo, lblVDateSales.Text, "", "", "", "", "", "", "", "", "", "", "", lblItemOutbox.Text, lblRateOutbox.Text, lblBatchNameSalesOutbox.Text, lblQtyOutbox.Text, lblUnitOutbox.Text, lblItemAmountSalesOutbox.Text, lblTaxNameOutBox.Text, lblTaxRateOutbox.Text, lblTaxAmountOutbox.Text, lblNetAmount.Text, FIObj)) & """,""balance"":"""",""fromuser"":""" & txtUserID.Text & """,""vouchernumber"":""" & strVchNo & """}"
                        End If
                        ' ackMsg is passed to the outbox row. It is 1 when sent but not marked,
                        ' and 2 when Narration1 was also updated.
                        Dim ackMsg As Integer = 1
                        ' Without an authenticated XMPP session and internet access nothing is
                        ' sent or marked. The user is told to check the connection.
                        If xmpp.Authenticated = True And ObjConMod.IsInternetOn() = True Then
                            ' JSONSms is empty when there is no mobile number. This Jid is then
                            ' used only inside the json check, which stays skipped because json is
                            ' empty too.
                            Dim newjid = New Jid(JSONSms)
                            ObjConMod.SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                            If json <> "" Then
                                ' A mobile message longer than 8000 characters is skipped
                                ' silently, together with its push notification.
                                If json.Length <= 8000 Then
                                    ObjConMod.SendXmppMessage(json, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JSONSms), "Notification")
                                    ' The company name is cut to at most 10 characters. For
                                    ' example, "Sunrise Traders" gives "Sunrise Tr... Posted Sales
                                    ' Voucher.".
                                    ObjConMod.SendNotification(lblCmpName.Text.Substring(0, IIf(lblCmpName.Text.Length > 10, 10, lblCmpName.Text.Length)) & "... Posted " & lblVoucherTypeSales.Text & " Voucher.", txtUserID.Text, newjid.User, txtPwd.Text)
                                End If
                            End If
                            If chkAskSales.Checked Then
                                ' When the ask option is checked, the party status is set to
                                ' "always" with code 3. Code 4 is added when Zed posting is also
                                ' on.
                                ObjConMod.UpdatePartyStatusBusy(ObjConMod.ConverToEncode(CmbCompany.Text.Replace("&&", "&")), ObjConMod.ConverToEncode(lblPartyNameSales.Text.Replace("&&", "&")), "always", txtIpAdd.Text, 3, txtPort.Text, FIObj)
                                If ChkZedSalesPost.Checked Then
                                    ObjConMod.UpdatePartyStatusBusy(ObjConMod.ConverToEncode(CmbCompany.Text.Replace("&&", "&")), ObjConMod.ConverToEncode(lblPartyNameSales.Text.Replace("&&", "&")), "always", txtIpAdd.Text, 4, txtPort.Text, FIObj)
                                End If
                            End If
                            ' The messages are already sent before this update. If it fails, the
                            ' voucher stays unmarked while its messages have gone out, and ackMsg
                            ' stays 1.
                            If ObjConMod.ExecuteQueryInBusy(txtIpAdd.Text, "VchOtherInfo", txtIpAdd.Text, "", " Set Narration1='***" & lvRemark.Replace("'", "''") & "' where VchCode=" & GUIDSales.Text, ChkVch, "", "", txtIpAdd.Text.Split("þ")(1), txtIpAdd.Text.Split("þ")(0), "", FIObj) = True Then
                                ackMsg = 2
                                Label2.Text = "Posted Successfully. "
                                Label2.Text &= (ChkVch)
                                ' Recolours the posted row, turning Green into LightSkyBlue and
                                ' any other colour into LimeGreen.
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
                            Label2.Text &= (ChkVch)
                            pnlSales.Visible = False
                            GoTo endline
                        End If

                        LvsDate = lblVDateSales.Text
                        ' Turns the yyyyMMdd label into day-MonthName-year for the outbox. For
                        ' example, "20240315" becomes "15-March-2024", with the month name in the
                        ' current culture.
                        LvsDate = LvsDate.Substring(6, 2) & "-" & MonthName(Val(LvsDate.Substring(4, 2))) & "-" & LvsDate.Substring(0, 4)
                        ' The outbox row is added through BeginInvoke when called off the UI
                        ' thread, so the list control is only touched on its own thread.
                        If LvVoucherOutbox.InvokeRequired Then
                            Dim d As New ListViewVoucherOutboxAddItem_Delegate(AddressOf ListViewVoucherOutboxAddItem)

                            LvVoucherOutbox.BeginInvoke(d, New Object() {msgid, lblPartyNameSales.Text, lblVoucherTypeSales.Text, lblVDateSales.Text, lblNetAmount.Text, "", "", "", "", "", "", "", LvsDate, ackMsg})
                        Else
                            Call ListViewVoucherOutboxAddItem(msgid, lblPartyNameSales.Text, lblVoucherTypeSales.Text, lblVDateSales.Text, lblNetAmount.Text, "", "", "", "", "", "", "", LvsDate, ackMsg)
                        End If
                        ' Endline runs right after this and disables the button again.
                        BtPostVoucherSales.Enabled = True
                    Else
                        pnlSales.Visible = False
                    End If
                End If
            ElseIf VchType = "Local" Then
                ' The Local path posts the selected inbox voucher into the local books as a
                ' purchase.
                BtPostVoucherSalesInbox.Enabled = True
                lblVDateSalesInbox.Text = Format(CDate(txtVDateSalesInbox.Text.ToString), "yyyyMMdd")
                Dim lItemName As String = ""
                Dim lItemQty As String = lblQtyInbox.Text
                Dim lItrmUnit As String = lblUnitInbox.Text
                Dim lItemRate As String = lblRateInbox.Text
                Dim lItemNetAamount As String = lblNetAmount.Text
                Dim lLedgerName As String = ""
                Dim lTCSRate As String = lblTaxRateInbox.Text
                Dim lTCSAmt As String = lblTaxAmountInbox.Text
                Dim lTaxParent As String = lblTaxParentInbox.Text
                Dim lItemAmount As String = lblItemAmountSalesInbox.Text
                Dim lItemBatch As String = lblBatchNameSalesInbox.Text
                Dim lItemGodownName As String = lblGodownNameSalesInbox.Text
                Dim lDesc As String = lblItemDescSalesInbox.Text
                Dim lItemUnit As String = ""
                Dim i As Integer = 0
                ' lItrmUnit starts from the label value but is cleared here, so it ends up holding
                ' only the column 4 values built below.
                lItrmUnit = ""
                With LvVoucherDetailSalesInbox
                    ' Walks the grid from row 1, skipping blank rows and stopping at the "Total
                    ' Amount" row.
                    For i = 1 To .Rows - 1
                        If .Cell(i, 1).Text <> "" Then
                            If .Cell(i, 1).Text = "Total Amount" Then
                                Exit For
                            End If
                            ' Rows marked "Taxes and Expenses" in column 3 add to the ledger list.
                            ' All other rows add to the item lists. Each list ends with a trailing
                            ' comma, for example "A,B,".
                            If .Cell(i, 3).Text <> "Taxes and Expenses" Then
                                lItemName = lItemName & .Cell(i, 2).Text & ","
                                lItrmUnit = lItrmUnit & .Cell(i, 4).Text & ","
                                lItemUnit = lItemUnit & .Cell(i, 8).Text & ","
                            Else
                                lLedgerName = lLedgerName & .Cell(i, 2).Text & ","
                            End If


                            ' When a user renames an item (column 2 differs from the received name
                            ' in column 1), the pair is saved in MapItem for this user and party.
                            ' It is updated if a mapping already exists.
                            If .Cell(i, 2).Text <> .Cell(i, 1).Text And .Cell(i, 3).Text <> "Taxes and Expenses" Then
                                If ObjConMod.GetItemName(.Cell(i, 1).Text, txtUserID.Text, lblPartyNameSalesInbox.Text.Replace("&&", "&")) = "" Then
                                    ' The ID is the current time to the millisecond. Every text
                                    ' value has its single quotes doubled for the SQL text.
                                    ObjConMod.ExecuteNonQuery("Insert Into MapItem(ID,ElmeTroID,PartyName,orgItemName,MapItemName) Values('" & Format(DateTime.Now, "yyyyMMddHHmmssfff") & "','" & txtUserID.Text.Replace("'", "''") & "','" & lblPartyNameSalesInbox.Text.Replace("&&", "&").Replace("'", "''") & "','" & .Cell(i, 1).Text.Replace("'", "''") & "','" & .Cell(i, 2).Text.Replace("'", "''") & "')")
                                Else
                                    ObjConMod.ExecuteNonQuery("Update MapItem Set MapItemName='" & .Cell(i, 2).Text.Replace("'", "''") & "' where ElmeTroID='" & txtUserID.Text.Replace("'", "''") & "' and PartyName='" & lblPartyNameSalesInbox.Text.Replace("&&", "&").Replace("'", "''") & "' and orgItemName='" & .Cell(i, 1).Text.Replace("'", "''") & "'")
                                End If
                                ' With multiple purchase ledgers, the column 8 value is also saved
                                ' for the received item name with a "*Ledger*" marker.
                                If ChkMultiplePurchaseLedger.Checked = True Then
                                    If ObjConMod.GetItemName(.Cell(i, 1).Text, txtUserID.Text, lblPartyNameSalesInbox.Text.Replace("&&", "&")) = "" Then
                                        ObjConMod.ExecuteNonQuery("Insert Into MapItem(ID,ElmeTroID,PartyName,orgItemName,MapItemName) Values('" & Format(DateTime.Now, "yyyyMMddHHmmssfff") & "','" & txtUserID.Text.Replace("'", "''") & "','" & lblPartyNameSalesInbox.Text.Replace("&&", "&").Replace("'", "''") & "','*Ledger*" & .Cell(i, 1).Text.Replace("'", "''") & "','" & .Cell(i, 8).Text.Replace("'", "''") & "')")
                                    Else
                                        ObjConMod.ExecuteNonQuery("Update MapItem Set MapItemName='*Ledger*" & .Cell(i, 8).Text.Replace("'", "''") & "' where ElmeTroID='" & txtUserID.Text.Replace("'", "''") & "' and PartyName='" & lblPartyNameSalesInbox.Text.Replace("&&", "&").Replace("'", "''") & "' and orgItemName='" & .Cell(i, 1).Text.Replace("'", "''") & "'")
                                    End If
                                End If
                            ' Renamed tax or expense rows are remembered through SetMappedItems as
                            ' "Ledger" mappings.
                            ElseIf .Cell(i, 2).Text <> .Cell(i, 1).Text And .Cell(i, 3).Text = "Taxes and Expenses" Then
                                ObjConMod.SetMappedItems(.Cell(i, 1).Text, .Cell(i, 2).Text, txtUserID.Text, "Ledger")
                            End If
                        End If
                    Next
                End With
                ' Names are encoded before posting, using ConverToEncodeBusy for the company,
                ' party, purchase ledger and voucher type and ConverToEncode for the rest. The
                ' quantity, rate and amounts pass as raw label text.
                If ObjConMod.PostPurchaseVchBusy(ObjConMod.ConverToEncodeBusy(CmbCompany.Text), ObjConMod.ConverToEncodeBusy(lblPartyNameSalesInbox.Text.Replace("&&", "&")), ObjConMod.ConverToEncode(lItemName), lItemQty, lItrmUnit, lItemRate, ObjConMod.ConverToEncode(lLedgerName), lTCSRate, lTCSAmt, lblNetAmountInbox.Text, ipadd, txtPort.Text, ObjConMod.ConverToEncode(txtNarrationSalesInbox.Text), lblVDateSalesInbox.Text, GUIDSalesInbox.Text, ObjConMod.ConverToEncode(lTaxParent), lItemAmount, lItemBatch, lItemGodownName, "", "", "", "", "", lDesc, ObjConMod.ConverToEncodeBusy(CmbPurchaseLedger.Text), ObjConMod.ConverToEncodeBusy(cmbVoucherTypePurchase.Text), ObjConMod.ConverToEncode(cmbGodownNameInbox.Text), ChkItemDescConvertBatch.Checked, lItemUnit, ChkBatchToItemDesc.Checked, FIObj) = False Then
                    Label2.Text = ChkVch
                Else
                    Label2.Text = "Posted Successfully."
                    ' After a successful post, the voucher is removed from the local inbox file.
                    ObjConMod.RemoveFromVoucherInbox(txtUserID.Text, ShKey, LvVoucherInbox.SelectedItems(0).Text)

                    ' Removes the posted voucher's row from the inbox list, which also depends on
                    ' the row still being selected.
                    LvVoucherInbox.Items.Remove(LvVoucherInbox.Items.Item(LvVoucherInbox.SelectedItems(0).Index))
                    If chkAsk.Checked = True Then
                        ' With chkAsk checked, the party's status is set to "always" with code 4.
                        ObjConMod.UpdatePartyStatusBusy(CmbCompany.Text, lblPartyNameInbox.Text, "always", ipadd, 4, txtPort.Text, FIObj)

                    End If
                    pnlSalesInbox.Visible = False
                    LvVoucherInbox.Focus()
                End If
            End If
        Catch ex As Exception
            ' Only the exception message is logged, under a "PostVoucher" prefix. No dialog is
            ' shown, and control continues to endline.
            Dim readLog As New StreamWriter(ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "errorlog.txt", True)
            readLog.Write("PostVoucher" & ex.Message & vbCrLf)
            readLog.Close()
        End Try
endline:
        ' Runs on every path, success included, so BtPostVoucherSales is always left disabled when
        ' the function returns.
        BtPostVoucherSales.Enabled = False
    End Function


#End Region
End Class
