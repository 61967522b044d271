' This code shows one selected inbox voucher in an edit panel and can then post it or skip it, and
' it also loads the company and bank ledgers the bank combos need. ShowVoucherInbox reads the
' chosen row of LvVoucherInbox by fixed column index and branches on the type text in column 2.
' Receipt, Payment and EXP rows fill the voucher panel through ListViewPostItem. Purchase and
' Sales rows fill the sales panel through ListViewSalesDetailInboxAddItem. LoadCompany pulls the
' company and its "Bank Accounts" ledgers, binds them to cmbBank and cmbBankInbox, and retries
' until both pulls succeed and the company is found; cmbBankInbox is what the voucher panel shows
' for bank rows.
Imports vb = Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports excel = Microsoft.Office.Interop.Excel
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports System.IO
Imports RTSLib
Imports System.Data.OleDb
Imports FlexCell

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Command "Post" posts the voucher at once, "Del" passes it to SkipVoucher(True), and any
    ''' other value only opens the matching panel. ItemNo indexes SelectedItems, not the full list.
    ''' Because the check below lets at most one row through, only ItemNo 0 can succeed; any other
    ''' value, or an empty selection, throws and ends in the error log with no message to the user.
    ''' </summary>
    Private Sub ShowVoucherInbox(Optional ByVal Command As String = "", Optional ByVal ItemNo As Integer = 0)
        Try
            ' Selecting several rows is refused outright, so the column reads below always come
            ' from a single row.
            If LvVoucherInbox.SelectedItems.Count > 1 Then
                MsgBox("Please select single voucher!")
                Exit Sub
            End If

            ' LoadVoucherType runs before any branch, so it has run whether the voucher is shown,
            ' posted or skipped.
            LoadVoucherType()

            ' Receipt and Payment are matched case-sensitively, while EXP, PURCHASE and SALES are
            ' compared after ToUpper. A type text matching none of them leaves every panel
            ' unchanged and does nothing.
            If LvVoucherInbox.SelectedItems(ItemNo).SubItems(2).Text = "Receipt" Then
                BtPostVoucherInbox.Focus()
                lblPostTypeInbox.Text = "Local"
                ' Each doubled ampersand in the list text becomes a single one before it is shown
                ' as the party name.
                lblPartyNameInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(1).Text.Replace("&&", "&")
                ' The row's own Text (column 0) is the voucher's GUID, kept in GUIDInbox for the
                ' posting and skipping code.
                GUIDInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).Text
                lblVoucherTypeInbox.Text = "Receipt Voucher"
                lblVDateInbox.Text = "Date : "

                Dim dt As String = LvVoucherInbox.SelectedItems(ItemNo).SubItems(3).Text
                ' Column 3 holds the date as yyyyMMdd. Characters 6-7 are the day, characters 4-5
                ' become a month name through MonthName, and characters 0-3 are the year. They are
                ' joined as day, month name, year with no separators and then parsed by CDate.
                ' Text shorter than eight characters throws in Substring and is logged.
                txtVdateInbox.Text = CDate(dt.Substring(6, 2).ToString() + MonthName(CInt(dt.Substring(4, 2))) + dt.Substring(0, 4))

                If LvVoucherDetail.InvokeRequired Then
                    Dim d As New ListViewPostItem_Delegate(AddressOf ListViewPostItem)
                    ' Invoke waits for ListViewPostItem to finish, so when this path is taken the
                    ' detail rows are added before the narration, bank visibility and any
                    ' PostVoucher or SkipVoucher call below. The check is on LvVoucherDetail
                    ' but the call goes through LvVoucherDetailInbox; both live on this form, so
                    ' either marshals to the same UI thread.
                    LvVoucherDetailInbox.Invoke(d, New Object() {LvVoucherInbox.SelectedItems(ItemNo).SubItems(6).Text, _
                                                            Math.Abs(Val(LvVoucherInbox.SelectedItems(ItemNo).SubItems(4).Text)), _
                                                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(8).Text, _
                                                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(9).Text, _
                                                             LvVoucherInbox.SelectedItems(ItemNo).SubItems(10).Text, _
                                                              LvVoucherInbox.SelectedItems(ItemNo).SubItems(11).Text, ""})
                Else
                    ' The amount goes through Val and then Math.Abs, so the sign is dropped:
                    ' "-12.5" becomes 12.5, and text that isn't numeric becomes 0. The empty last
                    ' argument marks a row with no expense GUID.
                    ListViewPostItem(LvVoucherInbox.SelectedItems(ItemNo).SubItems(6).Text, _
                                    Math.Abs(Val(LvVoucherInbox.SelectedItems(ItemNo).SubItems(4).Text)), _
                                    LvVoucherInbox.SelectedItems(ItemNo).SubItems(8).Text, _
                                    LvVoucherInbox.SelectedItems(ItemNo).SubItems(9).Text, _
                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(10).Text, _
                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(11).Text, "")
                End If

                txtNarrationInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(7).Text
                ' The bank picker appears only when the ledger group in column 8 is exactly "Bank
                ' Accounts". It is bound to dtBank by LoadCompany.
                If LvVoucherInbox.SelectedItems(ItemNo).SubItems(8).Text = "Bank Accounts" Then
                    cmbBankInbox.Visible = True
                    lblBankInbox.Visible = True
                Else
                    cmbBankInbox.Visible = False
                    lblBankInbox.Visible = False
                End If
                ' Post and Del act on the values just put into the panel, so every field above
                ' must be filled before this point.
                If Command = "Post" Then
                    PostVoucher("Local")
                ElseIf Command = "Del" Then
                    SkipVoucher(True)
                Else
                    pnlVoucherInbox.Visible = True
                End If
            ElseIf LvVoucherInbox.SelectedItems(ItemNo).SubItems(2).Text = "Payment" Then
                BtPostVoucherInbox.Focus()
                lblPostTypeInbox.Text = "Local"
                lblPartyNameInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(1).Text.Replace("&&", "&")
                GUIDInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).Text
                lblVoucherTypeInbox.Text = "Payment Voucher"

                lblVDateInbox.Text = "Date : "
                Dim dt As String = LvVoucherInbox.SelectedItems(ItemNo).SubItems(3).Text
                txtVdateInbox.Text = CDate(dt.Substring(6, 2).ToString() + MonthName(CInt(dt.Substring(4, 2))) + dt.Substring(0, 4))

                If LvVoucherDetail.InvokeRequired Then
                    Dim d As New ListViewPostItem_Delegate(AddressOf ListViewPostItem)
                    ' This is the same marshalled call as in the Receipt branch, with the same
                    ' arguments.
                    LvVoucherDetailInbox.Invoke(d, New Object() {LvVoucherInbox.SelectedItems(ItemNo).SubItems(6).Text, _
                                                            Math.Abs(Val(LvVoucherInbox.SelectedItems(ItemNo).SubItems(4).Text)), _
                                                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(8).Text, _
                                                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(9).Text, _
                                                             LvVoucherInbox.SelectedItems(ItemNo).SubItems(10).Text, _
                                                              LvVoucherInbox.SelectedItems(ItemNo).SubItems(11).Text, ""})
                Else
                    ListViewPostItem(LvVoucherInbox.SelectedItems(ItemNo).SubItems(6).Text, _
                                    Math.Abs(Val(LvVoucherInbox.SelectedItems(ItemNo).SubItems(4).Text)), _
                                    LvVoucherInbox.SelectedItems(ItemNo).SubItems(8).Text, _
                                    LvVoucherInbox.SelectedItems(ItemNo).SubItems(9).Text, _
                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(10).Text, _
                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(11).Text, "")
                End If

                txtNarrationInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(7).Text
                If LvVoucherInbox.SelectedItems(ItemNo).SubItems(8).Text = "Bank Accounts" Then
                    cmbBankInbox.Visible = True
                    lblBankInbox.Visible = True
                Else
                    cmbBankInbox.Visible = False
                    lblBankInbox.Visible = False
                End If
                If Command = "Post" Then
                    ' The extra "Payment" argument is the only thing that separates posting this
                    ' from posting a Receipt.
                    PostVoucher("Local", "Payment")
                ElseIf Command = "Del" Then
                    SkipVoucher(True)
                Else
                    pnlVoucherInbox.Visible = True
                End If
            ElseIf LvVoucherInbox.SelectedItems(ItemNo).SubItems(2).Text.ToUpper = "EXP" Then
                BtPostVoucherInbox.Focus()
                lblPostTypeInbox.Text = "Local"
                ' Unlike Receipt and Payment, the amount comes from column 13 and is passed as raw
                ' text, with no Val or Abs. A negative or non-numeric value reaches
                ' ListViewPostItem unchanged.
                Dim strExpAmount As String = LvVoucherInbox.SelectedItems(ItemNo).SubItems(13).Text
                ' Column 20 holds the expense's own GUID. It is passed as ListViewPostItem's last
                ' argument, where the other voucher branches pass an empty string.
                Dim strExpGuid As String = LvVoucherInbox.SelectedItems(ItemNo).SubItems(20).Text
                lblPartyNameInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(1).Text.Replace("&&", "&")
                GUIDInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).Text
                lblVoucherTypeInbox.Text = "Journal Voucher"

                lblVDateInbox.Text = "Date : "
                Dim dt As String = LvVoucherInbox.SelectedItems(ItemNo).SubItems(3).Text
                txtVdateInbox.Text = CDate(dt.Substring(6, 2).ToString() + MonthName(CInt(dt.Substring(4, 2))) + dt.Substring(0, 4))

                If LvVoucherDetail.InvokeRequired Then
                    Dim d As New ListViewPostItem_Delegate(AddressOf ListViewPostItem)
                    LvVoucherDetailInbox.Invoke(d, New Object() {LvVoucherInbox.SelectedItems(ItemNo).SubItems(6).Text, _
                                                            strExpAmount, _
                                                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(8).Text, _
                                                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(9).Text, _
                                                             LvVoucherInbox.SelectedItems(ItemNo).SubItems(10).Text, _
                                                              LvVoucherInbox.SelectedItems(ItemNo).SubItems(11).Text, strExpGuid})
                Else
                    ListViewPostItem(LvVoucherInbox.SelectedItems(ItemNo).SubItems(6).Text, _
                                    strExpAmount, _
                                    LvVoucherInbox.SelectedItems(ItemNo).SubItems(8).Text, _
                                    LvVoucherInbox.SelectedItems(ItemNo).SubItems(9).Text, _
                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(10).Text, _
                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(11).Text, strExpGuid)
                End If

                txtNarrationInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(7).Text
                If LvVoucherInbox.SelectedItems(ItemNo).SubItems(8).Text = "Bank Accounts" Then
                    cmbBankInbox.Visible = True
                    lblBankInbox.Visible = True
                Else
                    cmbBankInbox.Visible = False
                    lblBankInbox.Visible = False
                End If
                If Command = "Post" Then
                    ' Posted with "Journal" as the second argument, matching the Journal Voucher
                    ' label set above.
                    PostVoucher("Local", "Journal")
                ElseIf Command = "Del" Then
                    SkipVoucher(True)
                Else
                    pnlVoucherInbox.Visible = True
                End If
            ElseIf LvVoucherInbox.SelectedItems(ItemNo).SubItems(2).Text.ToUpper = "PURCHASE" Then
                BtPostVoucherSalesInbox.Focus()
                lblPostTypeSalesInbox.Text = "Local"
                lblPartyNameSalesInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(1).Text.Replace("&&", "&")
                ' The Tag holds the party key from column 16, and each of the three config lookups
                ' below is keyed on that key and txtUserID.
                lblPartyNameSalesInbox.Tag = LvVoucherInbox.SelectedItems(ItemNo).SubItems(16).Text
                GUIDSalesInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).Text
                lblVoucherTypeSalesInbox.Text = "Purchase Voucher"
                lblTaxParentInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(14).Text
                lblItemAmountSalesInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(15).Text
                lblBatchNameSalesInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(17).Text
                lblGodownNameSalesInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(18).Text
                lblItemDescSalesInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(19).Text
                lblVDateSalesInbox.Text = "Date : "
                Dim dt As String = LvVoucherInbox.SelectedItems(ItemNo).SubItems(3).Text
                txtVDateSalesInbox.Text = CDate(dt.Substring(6, 2).ToString() + MonthName(CInt(dt.Substring(4, 2))) + dt.Substring(0, 4))
                ' Both conversion checkboxes become visible here, and nothing in this file hides
                ' them again.
                ChkItemDescConvertBatch.Visible = True
                ChkBatchToItemDesc.Visible = True

                Try
                    ' A check box is ticked only when the stored setting is exactly "Y". Any other
                    ' value, or an exception during the lookup, leaves it unticked.
                    ChkItemDescConvertBatch.Checked = IIf(ObjConMod.GetConfigItems(lblPartyNameSalesInbox.Tag, txtUserID.Text, "ConvertItemIntoBatch") = "Y", True, False)
                Catch ex As Exception
                    ChkItemDescConvertBatch.Checked = False
                End Try

                Try
                    ChkBatchToItemDesc.Checked = IIf(ObjConMod.GetConfigItems(lblPartyNameSalesInbox.Tag, txtUserID.Text, "ConvertBatchIntoItemDesc") = "Y", True, False)
                Catch ex As Exception
                    ChkBatchToItemDesc.Checked = False
                End Try

                Try
                    ' This box is set from config but not made visible in this branch.
                    ChkMultiplePurchaseLedger.Checked = IIf(ObjConMod.GetConfigItems(lblPartyNameSalesInbox.Tag, txtUserID.Text, "MultiPurchaseLedger") = "Y", True, False)
                Catch ex As Exception
                    ChkMultiplePurchaseLedger.Checked = False
                End Try

                ' This runs on every Purchase display and asks for the MapItem table (ID,
                ' ElmeTroID, PartyName, orgItemName, MapItemName), so the detail fill that follows
                ' runs after it.
                ObjConMod.CreateTable("Create Table MapItem(ID numeric(18,0),ElmeTroID nvarchar(100),PartyName nvarchar(200),orgItemName nvarchar(200),MapItemName nvarchar(200))")
                ' The check is on LvVoucherDetailSales while the call goes through
                ' LvVoucherDetailInbox; both belong to this form, so they share its UI thread.
                ' Invoke is synchronous, so the labels passed in are filled before the narration
                ' is built.
                If LvVoucherDetailSales.InvokeRequired Then
                    Dim d As New ListViewSalesDetailInboxAddItem_Delegate(AddressOf ListViewSalesDetailInboxAddItem)
                    LvVoucherDetailInbox.Invoke(d, New Object() {LvVoucherInbox.SelectedItems(ItemNo).SubItems(5).Text, _
                           LvVoucherInbox.SelectedItems(ItemNo).SubItems(6).Text, _
                           LvVoucherInbox.SelectedItems(ItemNo).SubItems(8).Text, _
                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(9).Text, _
                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(10).Text,
                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(13).Text, _
                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(11).Text, _
                            lblNetAmountInbox, _
                            lblItemAmountSalesInbox, _
                            lblItemDescSalesInbox})

                Else
                    ' The column order matters: 5, 6, 8, 9, 10, then 13 before 11. The three
                    ' labels are passed so the detail method can work with the net amount, item
                    ' amount and item description it was given.
                    ListViewSalesDetailInboxAddItem(LvVoucherInbox.SelectedItems(ItemNo).SubItems(5).Text, _
                                                    LvVoucherInbox.SelectedItems(ItemNo).SubItems(6).Text, _
                                                    LvVoucherInbox.SelectedItems(ItemNo).SubItems(8).Text, _
                                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(9).Text, _
                                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(10).Text,
                                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(13).Text, _
                                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(11).Text, _
                                                     lblNetAmountInbox, _
                                                     lblItemAmountSalesInbox, _
                                                     lblItemDescSalesInbox)

                End If

                ' This is read from the narration box before the box is overwritten below, so it
                ' reflects the previous voucher's narration.
                Dim strSalesDeatiledNarration As String = ""

                Try
                    ' This takes the text after the first ChrW(255). When that separator is
                    ' absent, index 1 doesn't exist, and the catch gives an empty string.
                    strSalesDeatiledNarration = txtNarrationSalesInbox.Text.Split(ChrW(255))(1)
                Catch ex As Exception
                    strSalesDeatiledNarration = ""
                End Try

                Dim strSalesNarration As String = LvVoucherInbox.SelectedItems(ItemNo).SubItems(7).Text
                Try
                    ' This keeps only the part of the column-7 narration before the first
                    ' ChrW(159), then adds ChrW(159), "REFERENCE NO:" and column 21. For example,
                    ' narration "A"+ChrW(159)+"B" with reference "R1" gives
                    ' "A"+ChrW(159)+"REFERENCE NO:R1". If column 21 doesn't exist, the catch keeps
                    ' the full narration.
                    txtNarrationSalesInbox.Text = strSalesNarration.Split(ChrW(159))(0) + ChrW(159) + "REFERENCE NO:" + LvVoucherInbox.SelectedItems(ItemNo).SubItems(21).Text
                Catch ex As Exception
                    txtNarrationSalesInbox.Text = strSalesNarration
                End Try

                If Command = "Post" Then
                    ' In this branch, Post goes to PostSales.
                    PostSales("Local")
                ElseIf Command = "Del" Then
                    SkipVoucher(True)
                Else
                    pnlSalesInbox.Visible = True
                End If
            ElseIf LvVoucherInbox.SelectedItems(ItemNo).SubItems(2).Text.ToUpper = "SALES" Then
                BtPostVoucherSalesInbox.Focus()
                lblPostTypeSalesInbox.Text = "Local"
                lblPartyNameSalesInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(1).Text.Replace("&&", "&")
                GUIDSalesInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).Text
                lblVoucherTypeSalesInbox.Text = "Sales Voucher"
                lblTaxParentInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(14).Text
                lblItemAmountSalesInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(15).Text
                lblBatchNameSalesInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(17).Text
                lblGodownNameSalesInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(18).Text
                lblItemDescSalesInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(19).Text
                lblVDateSalesInbox.Text = "Date : "
                Dim dt As String = LvVoucherInbox.SelectedItems(ItemNo).SubItems(3).Text
                txtVDateSalesInbox.Text = CDate(dt.Substring(6, 2).ToString() + MonthName(CInt(dt.Substring(4, 2))) + dt.Substring(0, 4))


                If LvVoucherDetailSales.InvokeRequired Then
                    Dim d As New ListViewSalesDetailInboxAddItem_Delegate(AddressOf ListViewSalesDetailInboxAddItem)
                    LvVoucherDetailInbox.Invoke(d, New Object() {LvVoucherInbox.SelectedItems(ItemNo).SubItems(5).Text, _
                           LvVoucherInbox.SelectedItems(ItemNo).SubItems(6).Text, _
                           LvVoucherInbox.SelectedItems(ItemNo).SubItems(8).Text, _
                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(9).Text, _
                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(10).Text,
                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(13).Text, _
                            LvVoucherInbox.SelectedItems(ItemNo).SubItems(11).Text, _
                            lblNetAmountInbox, _
                            lblItemAmountSalesInbox, _
                            lblItemDescSalesInbox})

                Else
                    ListViewSalesDetailInboxAddItem(LvVoucherInbox.SelectedItems(ItemNo).SubItems(5).Text, _
                                                    LvVoucherInbox.SelectedItems(ItemNo).SubItems(6).Text, _
                                                    LvVoucherInbox.SelectedItems(ItemNo).SubItems(8).Text, _
                                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(9).Text, _
                                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(10).Text,
                                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(13).Text, _
                                                     LvVoucherInbox.SelectedItems(ItemNo).SubItems(11).Text, _
                                                     lblNetAmountInbox, _
                                                     lblItemAmountSalesInbox, _
                                                     lblItemDescSalesInbox)

                End If

                ' The narration is used as it stands, with no reference suffix added, unlike
                ' Purchase.
                txtNarrationSalesInbox.Text = LvVoucherInbox.SelectedItems(ItemNo).SubItems(7).Text

                If Command = "Post" Then
                    ' In this branch, Post goes to PostPurchase.
                    PostPurchase("Local")
                ElseIf Command = "Del" Then
                    SkipVoucher(True)
                Else
                    pnlSalesInbox.Visible = True
                End If
            End If

        Catch ex As Exception
            ' Any failure, including a bad column index or date, is appended to the user's error
            ' log. That log is named from the encoded user ID inside LocalFolder. Nothing is shown
            ' on screen, and a panel may be left partly filled.
            Dim objWrite As New System.IO.StreamWriter(ObjConMod.LocalFolder + "\" + ObjConMod.FileNameEncode(txtUserID.Text) + "errorlog.txt", True)
            ' The tag and the message are joined with no separator, one line per failure.
            objWrite.Write("VoucherInbox" + ex.Message + vbNewLine)
            objWrite.Close()

        End Try
    End Sub
    ''' <summary>
    ''' With an empty command, a double click only opens the panel; nothing is posted or skipped.
    ''' </summary>
    Private Sub LvVoucherInbox_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LvVoucherInbox.DoubleClick
        ShowVoucherInbox("")
    End Sub
    ''' <summary>
    ''' LoadCompany's returned error text is discarded here; the user sees any failure only in
    ''' Label2.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        LoadCompany()
    End Sub
    ''' <summary>
    ''' Fills dtCompany and dtBank from the server at txtIpAdd and txtPort and binds the bank
    ''' combos. The form is shown only after both load and the company exists. An exception is
    ''' written to the error log and shown in Label2, leaves the form unshown, and its message
    ''' is returned;
    ''' otherwise the return value is an empty string.
    ''' </summary>
    Private Function LoadCompany() As String
        ' ipadd is set once before the loop, so a change to txtIpAdd during retries has no effect
        ' until LoadCompany is called again.
        Try
            ipadd = txtIpAdd.Text
            Dim errorStr As String
' The loop has no retry limit: control leaves it only by success or by an exception.
Retry:
            ' errorStr is cleared before each round, so Label2 does not show a message left from
            ' an earlier round.
            errorStr = ""
            ' Or, not OrElse, is used, so the bank ledger pull runs even when the company pull has
            ' already failed, and both write to the same errorStr. The company name is encoded
            ' with ConverToEncode both for the call and inside the $Name filter.
            If ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Company", ipadd, "$Guid,$Name", "$Name=""" + ObjConMod.ConverToEncode(CmbCompany.Text) + """", dtCompany, errorStr, "", "", txtPort.Text, "") = False Or ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", ipadd, "$Guid,$Name", "$Parent='Bank Accounts'", dtBank, errorStr, "", "", txtPort.Text, "") = False Then
                Label2.Text = errorStr + "! Retrying.."
                ' Delay(60) paces retries after a failed pull, and the longer wait here is used
                ' only when a pull fails.
                Delay(60)
                GoTo Retry
            End If
            ' Both pulls can succeed with no matching company row, and that case goes to the
            ' shorter retry below.
            If dtCompany.Rows.Count > 0 Then
                ' cmbBank and cmbBankInbox are bound to the same dtBank on the same form, so they
                ' share one binding position: picking a bank in one moves the other. $Name is
                ' displayed and $Guid is the value.
                cmbBank.DataSource = dtBank
                cmbBank.DisplayMember = "$Name"
                cmbBank.ValueMember = "$Guid"

                cmbBankInbox.DataSource = dtBank
                cmbBankInbox.DisplayMember = "$Name"
                cmbBankInbox.ValueMember = "$Guid"
                ' The form is shown only here, after the bank combos are bound.
                Me.Show()
            Else
                ' An empty company result is retried after Delay(5), a shorter wait than after a
                ' failed pull.
                Delay(5)
                GoTo Retry
            End If
        Catch ex As Exception
            ' The error is logged the same way as in ShowVoucherInbox, but under the "LoadCompany"
            ' tag.
            Dim objWrite As New System.IO.StreamWriter(ObjConMod.LocalFolder + "\" + ObjConMod.FileNameEncode(txtUserID.Text) + "errorlog.txt", True)
            objWrite.Write("LoadCompany" + ex.Message + vbNewLine)
            objWrite.Close()
            Label2.Text = ex.Message
            Return ex.Message
        End Try
        ' This is reached only after the form has been shown, and the empty string is the success
        ' result.
        Return ""
    End Function


End Class
