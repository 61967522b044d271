' Loads an inbox voucher chosen in a list view into one of two review panels, then shows the
' panel, posts the voucher or skips it. It also pulls company and bank data through ObjConMod
' before showing the form. ShowVoucherInbox reads the selected row's sub-items by fixed column
' position and copies them into labels and text boxes. It fills a detail list through a helper,
' using Invoke when required, and then dispatches on its Command argument to PostVoucher,
' PostSales, PostPurchase or SkipVoucher, so those calls run after the controls are set.
' LoadCompany loops until the company and bank pulls succeed and a company row exists, then binds
' the bank table to both bank combo boxes and shows the form. Errors in either method are appended
' to a per-user error log.
Imports RESTFUL_BUSINESS

Imports System.IO

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills the inbox review controls from the single selected row and then acts on Command.
    ''' "Post" posts the voucher, "Del" calls SkipVoucher(True, 0), and any other value, including
    ''' the default empty string, makes the matching panel visible. Sub-item positions are fixed (1
    ''' party, 2 type, 3 date, 7 narration, 8 account group), so reordering the list view's columns
    ''' changes every branch.
    ''' </summary>
    Private Sub ShowVoucherInbox(Optional Command As String = "")
        Try
            ' Only more than one selection is rejected here. With none selected, SelectedItems(0)
            ' below throws and the outer Catch writes it to the error log without showing a
            ' message box.
            If LvVoucherInbox.SelectedItems.Count > 1 Then
                MsgBox("Please select single voucher!")
                Exit Sub
            End If

            ' Runs before the type check, so it happens on every call, even when the type text
            ' matches none of the branches and nothing else is done.
            LoadVoucherType()

            ' "Receipt" and "Payment" are compared case-sensitively, while the later "EXP",
            ' "PURCHASE" and "SALES" checks upper-case the text first, so any casing of those
            ' three matches.
            If LvVoucherInbox.SelectedItems(0).SubItems(2).Text = "Receipt" Then
                BtPostVoucherInbox.Focus()
                lblPostTypeInbox.Text = "Local"
                ' Doubled ampersands in the list text become single ones, so "A && B" shows as "A
                ' & B".
                lblPartyNameInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(1).Text.Replace("&&", "&")
                GUIDInbox.Text = LvVoucherInbox.SelectedItems(0).Text
                lblVoucherTypeInbox.Text = "Receipt Voucher"
                lblVDateInbox.Text = "Date : "
                Dim dttemp1 As String = LvVoucherInbox.SelectedItems(0).SubItems(3).Text
                ' Sub-item 3 is read by position: characters 0-3 are the year, 4-5 the month and
                ' 6-7 the day. The month digits go through MonthName, so "03" becomes "March", and
                ' the string day + month name + year is parsed by CDate. A shorter string makes
                ' Substring throw into the outer Catch.
                txtVdateInbox.Text = CDate(dttemp1.Substring(6, 2).ToString + MonthName(CInt(dttemp1.Substring(4, 2))) + dttemp1.Substring(0, 4))

                ' Invoke waits for the call, so the detail rows are filled before PostVoucher or
                ' SkipVoucher runs below.
                If LvVoucherDetail.InvokeRequired Then
                    ' Val reads the leading number of sub-item 4 and Math.Abs drops its sign, so
                    ' "-250.50" is sent as 250.5 and non-numeric text as 0. The same seven
                    ' arguments go through either Invoke or the direct call below.
                    Dim d As New ListViewPostItem_Delegate(AddressOf ListViewPostItem)
                    Me.LvVoucherDetailInbox.Invoke(d, New Object() { _
                    LvVoucherInbox.SelectedItems(0).SubItems(6).Text, _
                    Math.Abs(Val(LvVoucherInbox.SelectedItems(0).SubItems(4).Text)), _
                    LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text, ""})
                Else
                    ListViewPostItem(LvVoucherInbox.SelectedItems(0).SubItems(6).Text, _
                                     Math.Abs(Val(LvVoucherInbox.SelectedItems(0).SubItems(4).Text)), _
                                     LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, _
                                     LvVoucherInbox.SelectedItems(0).SubItems(11).Text, "")
                End If

                txtNarrationInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(7).Text
                ' The bank combo and label appear only when sub-item 8 is exactly "Bank Accounts".
                ' Any other group hides them, so they never keep the visibility left by a
                ' previously shown voucher.
                If LvVoucherInbox.SelectedItems(0).SubItems(8).Text = "Bank Accounts" Then
                    cmbBankInbox.Visible = True
                    lblBankInbox.Visible = True
                Else
                    cmbBankInbox.Visible = False
                    lblBankInbox.Visible = False
                End If

                ' Posting happens only after every control above is set. Receipts pass an empty
                ' second argument, payments pass "Payment" and EXP rows pass "Journal".
                If Command = "Post" Then
                    PostVoucher("Local", "")


                ElseIf Command = "Del" Then
                    SkipVoucher(True, 0)
                Else
                    pnlVoucherInbox.Visible = True
                End If
            ElseIf LvVoucherInbox.SelectedItems(0).SubItems(2).Text = "Payment" Then
                BtPostVoucherInbox.Focus()
                lblPostTypeInbox.Text = "Local"
                lblPartyNameInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(1).Text.Replace("&&", "&")
                GUIDInbox.Text = LvVoucherInbox.SelectedItems(0).Text
                lblVoucherTypeInbox.Text = "Payment Voucher"
                lblVDateInbox.Text = "Date : "
                Dim dttemp1 As String = LvVoucherInbox.SelectedItems(0).SubItems(3).Text
                txtVdateInbox.Text = CDate(dttemp1.Substring(6, 2).ToString + MonthName(CInt(dttemp1.Substring(4, 2))) + dttemp1.Substring(0, 4))

                If LvVoucherDetail.InvokeRequired Then
                    Dim d As New ListViewPostItem_Delegate(AddressOf ListViewPostItem)
                    Me.LvVoucherDetailInbox.Invoke(d, New Object() { _
                    LvVoucherInbox.SelectedItems(0).SubItems(6).Text, _
                    Math.Abs(Val(LvVoucherInbox.SelectedItems(0).SubItems(4).Text)), _
                    LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text, ""})
                Else
                    ListViewPostItem(LvVoucherInbox.SelectedItems(0).SubItems(6).Text, _
                                     Math.Abs(Val(LvVoucherInbox.SelectedItems(0).SubItems(4).Text)), _
                                     LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, _
                                     LvVoucherInbox.SelectedItems(0).SubItems(11).Text, "")
                End If
                txtNarrationInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(7).Text
                If LvVoucherInbox.SelectedItems(0).SubItems(8).Text = "Bank Accounts" Then
                    cmbBankInbox.Visible = True
                    lblBankInbox.Visible = True
                Else
                    cmbBankInbox.Visible = False
                    lblBankInbox.Visible = False
                End If

                If Command = "Post" Then
                    PostVoucher("Local", "Payment")

                ElseIf Command = "Del" Then
                    SkipVoucher(True, 0)
                Else
                    pnlVoucherInbox.Visible = True
                End If

            ElseIf LvVoucherInbox.SelectedItems(0).SubItems(2).Text.ToUpper = "EXP" Then
                BtPostVoucherInbox.Focus()
                lblPostTypeInbox.Text = "Local"
                ' EXP rows pass sub-items 13 and 20 as the second and last helper arguments, where
                ' receipts and payments pass the absolute amount and an empty string.
                Dim strEmptxt As String = LvVoucherInbox.SelectedItems(0).SubItems(13).Text
                Dim strEmptxt1 As String = LvVoucherInbox.SelectedItems(0).SubItems(20).Text
                lblPartyNameInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(1).Text.Replace("&&", "&")
                GUIDInbox.Text = LvVoucherInbox.SelectedItems(0).Text
                lblVoucherTypeInbox.Text = "Journal Voucher"
                lblVDateInbox.Text = "Date : "
                Dim dttemp1 As String = LvVoucherInbox.SelectedItems(0).SubItems(3).Text
                txtVdateInbox.Text = CDate(dttemp1.Substring(6, 2).ToString + MonthName(CInt(dttemp1.Substring(4, 2))) + dttemp1.Substring(0, 4))

                If LvVoucherDetail.InvokeRequired Then
                    Dim d As New ListViewPostItem_Delegate(AddressOf ListViewPostItem)
                    Me.LvVoucherDetailInbox.Invoke(d, New Object() { _
                    LvVoucherInbox.SelectedItems(0).SubItems(6).Text, _
                    strEmptxt, _
                    LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text, strEmptxt1})
                Else
                    ListViewPostItem(LvVoucherInbox.SelectedItems(0).SubItems(6).Text, _
                                     strEmptxt, _
                                     LvVoucherInbox.SelectedItems(0).SubItems(8).Text, LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, _
                                     LvVoucherInbox.SelectedItems(0).SubItems(11).Text, strEmptxt1)
                End If


                txtNarrationInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(7).Text
                If LvVoucherInbox.SelectedItems(0).SubItems(8).Text = "Bank Accounts" Then
                    cmbBankInbox.Visible = True
                    lblBankInbox.Visible = True
                Else
                    cmbBankInbox.Visible = False
                    lblBankInbox.Visible = False
                End If
                If Command = "Post" Then
                    PostVoucher("Local", "Journal")

                ElseIf Command = "Del" Then
                    SkipVoucher(True, 0)
                Else
                    pnlVoucherInbox.Visible = True
                End If
            ElseIf LvVoucherInbox.SelectedItems(0).SubItems(2).Text.ToUpper = "PURCHASE" Then
                ' Purchase and sales rows fill the separate SalesInbox controls instead of the
                ' voucher panel. Tax parent, amount, batch, godown and item description come from
                ' sub-items 14, 15, 17, 18 and 19.
                BtPostVoucherSalesInbox.Focus()
                lblPostTypeSalesInbox.Text = "Local"
                lblPartyNameSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(1).Text.Replace("&&", "&")

                ' Sub-item 16 is kept in the label's Tag and used as the first key of the three
                ' GetConfigItems lookups below. The sales branch does not set it.
                lblPartyNameSalesInbox.Tag = LvVoucherInbox.SelectedItems(0).SubItems(16).Text
                GUIDSalesInbox.Text = LvVoucherInbox.SelectedItems(0).Text
                lblVoucherTypeSalesInbox.Text = "Purchase Voucher"
                lblTaxParentInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(14).Text
                lblItemAmountSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(15).Text
                lblBatchNameSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(17).Text
                lblGodownNameSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(18).Text
                lblItemDescSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(19).Text
                lblVDateSalesInbox.Text = "Date : "
                Dim dttemp11 As String = LvVoucherInbox.SelectedItems(0).SubItems(3).Text
                txtVDateSalesInbox.Text = CDate(dttemp11.Substring(6, 2).ToString + MonthName(CInt(dttemp11.Substring(4, 2))) + dttemp11.Substring(0, 4))

                ChkItemDescConvertBatch.Visible = True
                ChkBatchToItemDesc.Visible = True

                Try
                    ' Each option is checked only when the stored value equals "Y" exactly. Any
                    ' other value, or an exception from the lookup, leaves the box unchecked. Each
                    ' lookup has its own Try, so one failure does not affect the others.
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
                    ChkMultiplePurchaseLedger.Checked = IIf(ObjConMod.GetConfigItems(lblPartyNameSalesInbox.Tag, txtUserID.Text, "MultiPurchaseLedger") = "Y", True, False)
                Catch ex As Exception
                    ChkMultiplePurchaseLedger.Checked = False
                End Try
                ' Issued every time a purchase row is opened, before the detail rows are filled.
                ObjConMod.CreateTable("Create Table MapItem(ID numeric(18,0),ElmeTroID nvarchar(100),PartyName nvarchar(200),orgItemName nvarchar(200),MapItemName nvarchar(200))")
                ' Unlike the voucher branches, this helper also receives three label controls (net
                ' amount, item amount and item description). It gets them after sub-items 5, 6, 8,
                ' 9, 10, 13 and 11, passed in that order.
                If LvVoucherDetailSales.InvokeRequired Then
                    Dim d As New ListViewSalesDetailInboxAddItem_Delegate(AddressOf ListViewSalesDetailInboxAddItem)
                    Me.LvVoucherDetailInbox.Invoke(d, New Object() {LvVoucherInbox.SelectedItems(0).SubItems(5).Text, _
                        LvVoucherInbox.SelectedItems(0).SubItems(6).Text, LvVoucherInbox.SelectedItems(0).SubItems(8).Text, _
                        LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(13).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox, lblItemDescSalesInbox})
                Else
                    ListViewSalesDetailInboxAddItem(LvVoucherInbox.SelectedItems(0).SubItems(5).Text, _
                        LvVoucherInbox.SelectedItems(0).SubItems(6).Text, LvVoucherInbox.SelectedItems(0).SubItems(8).Text, _
                        LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(13).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox, lblItemDescSalesInbox)
                End If

                Dim Gdnarr As String = ""
                Try
                    Gdnarr = txtNarrationSalesInbox.Text().Split("ÿ")(1)
                Catch ex As Exception
                    Gdnarr = ""
                End Try

                Dim userNarr As String = LvVoucherInbox.SelectedItems(0).SubItems(7).Text
                Try
                    ' Keeps the user's narration only up to the first "Ÿ" and appends the
                    ' reference from sub-item 21. So "Paid cashŸold text" with reference "R7"
                    ' becomes "Paid cashŸREFERENCE NO:R7", and a narration without the separator
                    ' is kept whole. If sub-item 21 is missing, the lookup throws and the plain
                    ' narration is used.
                    txtNarrationSalesInbox.Text = userNarr.Split("Ÿ")(0) + "ŸREFERENCE NO:" + LvVoucherInbox.SelectedItems(0).SubItems(21).Text + ""
                Catch ex As Exception
                    txtNarrationSalesInbox.Text = userNarr
                End Try


                If Command = "Post" Then
                    PostSales("Local", False)
                ElseIf Command = "Del" Then
                    SkipVoucher(True, 0)
                Else
                    pnlSalesInbox.Visible = True
                End If
            ElseIf LvVoucherInbox.SelectedItems(0).SubItems(2).Text.ToUpper = "SALES" Then
                BtPostVoucherSalesInbox.Focus()
                lblPostTypeSalesInbox.Text = "Local"
                lblPartyNameSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(1).Text.Replace("&&", "&")
                GUIDSalesInbox.Text = LvVoucherInbox.SelectedItems(0).Text
                lblVoucherTypeSalesInbox.Text = "Sales Voucher"
                lblTaxParentInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(14).Text
                lblItemAmountSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(15).Text
                lblBatchNameSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(17).Text
                lblGodownNameSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(18).Text
                lblItemDescSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(19).Text
                lblVDateSalesInbox.Text = "Date : "
                Dim dttemp11 As String = LvVoucherInbox.SelectedItems(0).SubItems(3).Text
                txtVDateSalesInbox.Text = CDate(dttemp11.Substring(6, 2).ToString + MonthName(CInt(dttemp11.Substring(4, 2))) + dttemp11.Substring(0, 4))

                If LvVoucherDetailSales.InvokeRequired Then
                    Dim d As New ListViewSalesDetailInboxAddItem_Delegate(AddressOf ListViewSalesDetailInboxAddItem)
                    Me.LvVoucherDetailInbox.Invoke(d, New Object() {LvVoucherInbox.SelectedItems(0).SubItems(5).Text, _
                        LvVoucherInbox.SelectedItems(0).SubItems(6).Text, LvVoucherInbox.SelectedItems(0).SubItems(8).Text, _
                        LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(13).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox, lblItemDescSalesInbox})
                Else
                    ListViewSalesDetailInboxAddItem(LvVoucherInbox.SelectedItems(0).SubItems(5).Text, _
                        LvVoucherInbox.SelectedItems(0).SubItems(6).Text, LvVoucherInbox.SelectedItems(0).SubItems(8).Text, _
                        LvVoucherInbox.SelectedItems(0).SubItems(9).Text, LvVoucherInbox.SelectedItems(0).SubItems(10).Text, LvVoucherInbox.SelectedItems(0).SubItems(13).Text, LvVoucherInbox.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox, lblItemDescSalesInbox)
                End If
                ' Sales rows take the narration unchanged, with no reference appended and no
                ' configuration checkboxes read.
                txtNarrationSalesInbox.Text = LvVoucherInbox.SelectedItems(0).SubItems(7).Text

                If Command = "Post" Then
                    PostPurchase("Local")
                ElseIf Command = "Del" Then
                    SkipVoucher(True, 0)
                Else
                    pnlSalesInbox.Visible = True
                End If
            End If
        Catch ex As Exception
            ' Appends to a per-user log named from the encoded user ID plus "errorlog.txt" in the
            ' local folder. The method name is written directly before the exception message with
            ' no separator, one line per error.
            Dim objWriter As New System.IO.StreamWriter(ObjConMod.LocalFolder + "\" + ObjConMod.FileNameEncode(txtUserID.Text) + "errorlog.txt", True)
            objWriter.Write("VoucherInbox" + ex.Message + vbNewLine)
            objWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking opens the selected voucher for review only, because no Command is passed.
    ''' </summary>
    Private Sub LvVoucherInbox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LvVoucherInbox.DoubleClick
        ShowVoucherInbox()
    End Sub
    ''' <summary>
    ''' The return value of LoadCompany is ignored here, so errors show only in Label2 and the log.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        LoadCompany()

    End Sub
#Region "user defined Function"
    ''' <summary>
    ''' Blocks the calling thread in a loop until both pulls succeed and the company table has at
    ''' least one row. There is no retry limit, so a company name that never matches keeps it
    ''' looping, with Delay(5) between tries.
    ''' </summary>
    Private Function LoadCompany() As String
        Try
            ' ipadd holds the full text box value, separator included, and is passed as both the
            ' first and third argument of each pull.
            ipadd = Me.txtIpAdd.Text
            Do While True

                Dim strError As String = ""
                ' Both pulls always run because the condition uses Or, not OrElse. They share
                ' strError, so a failure in the second pull can overwrite the message from the
                ' first. The first part of txtIpAdd before the separator is passed as a string,
                ' and the part after it goes through CInt. If the separator is missing,
                ' Split(...)(1) throws, the Catch logs it, and the form is never shown.
                If ObjConMod.PullDataFromBusy(ipadd, "Company", ipadd, "Name", " where Name='" + ObjConMod.ConverToEncodeBusy(CmbCompany.Text) + "'", dtCompany, strError, "", "", CInt(txtIpAdd.Text.Split("þ")(1)), txtIpAdd.Text.Split("þ")(0), "", FIObj) = False Or ObjConMod.PullDataFromBusy(ipadd, "Master1", ipadd, "Code as [$GUID],Name as [$Name]", " where MasterType=2 and ParentGrp=112", dtBank, strError, "", "", CInt(txtIpAdd.Text.Split("þ")(1)), txtIpAdd.Text.Split("þ")(0), "", FIObj) = False Then
                    ' A failed pull waits Delay(60), twelve times the Delay(5) used when the pulls
                    ' succeed but no company row came back.
                    Label2.Text = strError + "! Retrying.."
                    Delay(60)
                    Continue Do
                End If
                ' Rows here mean the encoded name from CmbCompany matched the Name filter of the
                ' company pull.
                If dtCompany.Rows.Count > 0 Then
                    ' Both combo boxes bind the same dtBank table. DisplayMember and ValueMember
                    ' use the "$Name" and "$GUID" aliases from the bank query's column list, so
                    ' renaming those aliases breaks the binding.
                    cmbBank.DataSource = dtBank
                    cmbBank.DisplayMember = "$Name"
                    cmbBank.ValueMember = "$GUID"
                    cmbBankInbox.DataSource = dtBank
                    cmbBankInbox.DisplayMember = "$Name"
                    cmbBankInbox.ValueMember = "$GUID"

                    ' The form is shown only on this path. After an exception it is not shown, and
                    ' the message goes to Label2 and the log.
                    Me.Show()
                    Exit Do
                Else
                    Delay(5)
                    Continue Do
                End If
            Loop
        Catch ex As Exception
            Dim objWriter As New System.IO.StreamWriter(ObjConMod.LocalFolder + "\" + ObjConMod.FileNameEncode(txtUserID.Text) + "errorlog.txt", True)
            objWriter.Write("LoadCompany" + ex.Message + vbNewLine)
            objWriter.Close()
            Label2.Text = ex.Message
            Return ex.Message
        End Try
        ' The return value is the empty string when the load succeeded or is still retrying; after
        ' an exception it is the error message.
        Return ""
    End Function
#End Region
End Class
