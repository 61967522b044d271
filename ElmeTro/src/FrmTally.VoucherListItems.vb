' Fills and reads the form's voucher list views. One routine appends a voucher to the inbox list
' as a row of quote-stripped text cells and skips it when its transaction ID is already listed;
' another replaces the ledger detail list with a single line. The two show routines take the first
' selected row of a passed list view and copy fixed sub-item positions into the sales or inbox
' panel's controls. They then pass chosen sub-items to the detail-fill routines, through
' BeginInvoke when the control reports that another thread owns it. The outbound routine also
' resolves a mapped party code, reads a party name from JSON and queues an outbox row when an auth
' key is set; each show routine returns True only if no step threw.
Imports tally.tallyresponseenv
Imports tally.tallystatus_ns

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends one voucher as a row of LvVoucherInbox and builds the column header set only on the
    ''' first call, when no columns exist yet. Sub-items are added in the same order as the columns,
    ''' so column n holds the nth parameter after TransactionID. Any exception is swallowed, so a
    ''' failing row is simply not shown.
    ''' </summary>
    Private Sub ListViewVoucherInboxAddItem(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal VOUCHERTYPE As String, _
                                ByVal vDATE As String, ByVal AMOUNT As String, ByVal CURRENCY As String, ByVal PAYMENTTYPE As String, _
                                ByVal NARRATION As String, ByVal VOUCHERGROUP As String, ByVal PAYMENTMODE As String, _
                                ByVal CHQNO As String, ByVal CHQDATE As String, ByVal VOUCHERDATE As String, _
                                ByVal TAXRATE As String, ByVal TAXPARENT As String, _
                                ByVal ITEMAMOUNT As String, ByVal FROMUSER As String, _
                                ByVal BATCHNAME As String, ByVal GodownName As String, ByVal ITEMDESC As String, _
                                ByVal IMGURL As String, Optional ByVal VoucherNumber As String = "")

        Try
            With LvVoucherInbox
                If LvVoucherInbox.Columns.Count = 0 Then
                    ' Widths is 90% of ListViewWidth and each column takes a percentage of it. For
                    ' example, a ListViewWidth of 1000 gives Widths 900, so NAME OF ACCOUNT is 207
                    ' pixels and AMOUNT is 225. Columns given 0% keep their data in the row but
                    ' are hidden from view.
                    Dim Widths As Integer = CInt(ListViewWidth * 90 / 100)
                    .Columns.Clear()
                    .Items.Clear()
                    .Columns.Add("TransactionID", CInt(Widths * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("NAME OF ACCOUNT", CInt(Widths * 23 / 100), HorizontalAlignment.Left)
                    .Columns.Add("VOUCHER TYPE", CInt(Widths * 15 / 100), HorizontalAlignment.Left)
                    .Columns.Add("DATE", CInt(Widths * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("AMOUNT", CInt(Widths * 25 / 100), HorizontalAlignment.Right)
                    .Columns.Add("CURRENCY", CInt(Widths * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("PAYMENT TYPE", CInt(Widths * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("NARRATION", CInt(Widths * 20 / 100), HorizontalAlignment.Left)
                    .Columns.Add("VOUCHER GROUP", CInt(Widths * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("PAYMENT MODE", CInt(Widths * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("CHQ. NO", CInt(Widths * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("CHQ. DATE", CInt(Widths * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("VOUCHER DATE", CInt(Widths * 15 / 100), HorizontalAlignment.Left)
                    .Columns.Add("TAXRATE", Widths * 0, HorizontalAlignment.Left)
                    .Columns.Add("TAXPARENT", Widths * 0, HorizontalAlignment.Left)
                    .Columns.Add("ITEMAMOUNT", Widths * 0, HorizontalAlignment.Left)
                    .Columns.Add("FROMUSER", Widths * 0, HorizontalAlignment.Left)
                    .Columns.Add("BATCHNAME", Widths * 0, HorizontalAlignment.Left)
                    .Columns.Add("GODOWNNAME", Widths * 0, HorizontalAlignment.Left)
                    .Columns.Add("ITEMDESC", Widths * 0, HorizontalAlignment.Left)
                    .Columns.Add("IMGURL", Widths * 0, HorizontalAlignment.Left)
                    ' This column uses a decimal factor, so 900 * 0.15 gives 135 pixels and the
                    ' voucher number stays visible.
                    .Columns.Add("VOUCHERNUMBER", CInt(Widths * 0.15), HorizontalAlignment.Left)
                End If
                Dim strTransactionID As String = ""
                If .Items.Count > 0 Then
                    strTransactionID = TransactionID
                    ' The search text has quotes removed, as the stored row text does; no check
                    ' runs for the very first row.
                    strTransactionID = (strTransactionID & "").Replace("""", "")
                    ' Only a row whose whole transaction ID matches the searched text, ignoring
                    ' case, counts as a duplicate, and then the new row is skipped.
                    If LvVoucherInbox.FindItemWithText(strTransactionID, False, 0, False) IsNot Nothing Then Exit Sub
                End If

                Dim lItm(1) As ListViewItem

                ' Appending an empty string turns a Nothing argument into "" before Replace runs,
                ' so a null parameter yields an empty cell instead of an exception; every later
                ' cell follows the same pattern.
                lItm(0) = .Items.Add((TransactionID & "").Replace("""", ""))
                lItm(0).SubItems.Add((NAMEOFACCOUNT & "").Replace("""", ""))
                lItm(0).SubItems.Add((VOUCHERTYPE & "").Replace("""", ""))
                lItm(0).SubItems.Add((vDATE & "").Replace("""", ""))
                ' Val reads only the leading numeric part of the text, so "1250.5" shows as
                ' 1250.50 and text such as "abc" shows as 0.00.
                lItm(0).SubItems.Add(Format(Val((AMOUNT & "").Replace("""", "")), "0.00"))
                lItm(0).SubItems.Add((CURRENCY & "").Replace("""", ""))
                lItm(0).SubItems.Add((PAYMENTTYPE & "").Replace("""", ""))
                lItm(0).SubItems.Add((NARRATION & "").Replace("""", ""))
                lItm(0).SubItems.Add((VOUCHERGROUP & "").Replace("""", ""))
                lItm(0).SubItems.Add((PAYMENTMODE & "").Replace("""", ""))
                lItm(0).SubItems.Add((CHQNO & "").Replace("""", ""))
                lItm(0).SubItems.Add((CHQDATE & "").Replace("""", ""))
                lItm(0).SubItems.Add((VOUCHERDATE & "").Replace("""", ""))
                lItm(0).SubItems.Add((TAXRATE & "").Replace("""", ""))
                lItm(0).SubItems.Add((TAXPARENT & "").Replace("""", ""))

                lItm(0).SubItems.Add((ITEMAMOUNT & "").ToString().Replace("""", ""))
                lItm(0).SubItems.Add((FROMUSER & "").ToString().Replace("""", ""))
                lItm(0).SubItems.Add((BATCHNAME & "").ToString().Replace("""", ""))
                lItm(0).SubItems.Add((GodownName & "").ToString().Replace("""", ""))
                lItm(0).SubItems.Add((ITEMDESC & "").ToString().Replace("""", ""))
                lItm(0).SubItems.Add((IMGURL & "").ToString().Replace("""", ""))
                lItm(0).SubItems.Add((VoucherNumber & "").ToString().Replace("""", ""))
                ' Repaints only the new row's bounds at once instead of waiting for the next paint
                ' pass.
                lItm(0).ListView.Invalidate(lItm(0).Bounds)
                lItm(0).ListView.Update()
                ' Details view is what makes the column headers and sub-items appear, and it is
                ' set again on every call.
                .View = View.Details
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the first selected row of lvShowVoucher into the sales posting panel and returns True
    ''' if no step threw. Sub-items are read by fixed position (0 party, 1 date, 3 narration, 4
    ''' GUID, 5 master ID, 7 to 13 detail fields, 16 to 21 item fields), so the source list must use
    ''' that layout. With no selection, SelectedItems(0) throws and the result is False. DirectPost
    ''' chooses between posting at once and showing pnlSales.
    ''' </summary>
    Private Function ShowInvoice(ByRef lvShowVoucher As ListView, ByVal DirectPost As Boolean, Optional ByVal IsZedPost As Boolean = False) As Boolean
        Dim Flag As Boolean = False
        Try
            BtPostVoucherSales.Focus()

            lblPostTypeSales.Text = "Remote"
            ' Doubling each ampersand stops the label from treating & as a mnemonic prefix, so "A
            ' & B" is shown literally.
            lblPartyNameSales.Text = lvShowVoucher.SelectedItems(0).SubItems(0).Text.Replace("&", "&&")
            lblVoucherTypeSales.Text = lvShowVoucher.SelectedItems(0).SubItems(20).Text
            lblVDateSales.Text = "Date :"

            txtVDateSales.ValidatingType = GetType(System.DateTime)
            ' The date text is first normalised to eight digits, year, month, day. It is then
            ' rebuilt as the day, the month name from MonthName and the year, which CDate parses
            ' back into a date for the masked box. The eight-digit form is kept in Tag.
            Dim strDate As String = Format(CDate(lvShowVoucher.SelectedItems(0).SubItems(1).Text), "yyyyMMdd")
            txtVDateSales.Text = CDate(strDate.Substring(6, 2).ToString() & MonthName(strDate.Substring(4, 2)) & strDate.Substring(0, 4))
            txtVDateSales.Tag = strDate

            GUIDSales.Visible = False
            GUIDSales.Text = lvShowVoucher.SelectedItems(0).SubItems(4).Text
            lblmasteridsales.Text = lvShowVoucher.SelectedItems(0).SubItems(5).Text
            lblTaxParentOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(16).Text
            lblItemAmountSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(17).Text
            lblBatchNameSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(18).Text
            lblGodownNameSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(19).Text
            lblItemDescSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(21).Text

            ' Sub-item 5 supplies the master ID, the voucher number label and the editable voucher
            ' number box alike.
            lblVoucherNumberSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(5).Text
            txtVoucherNumberSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(5).Text

            lblmasteridsales.Visible = False
            chkAsk.Checked = DirectPost

            Dim Ledgername As String = lvShowVoucher.SelectedItems(0).SubItems(16).Text
            BtPostVoucherSales.Enabled = True
            ' When another thread owns the list, the fill call is queued with BeginInvoke, which
            ' returns at once; otherwise it runs inline. Both paths pass the same nine arguments
            ' in the same order.
            If LvVoucherDetail.InvokeRequired Then
                Dim d As New ListViewSalesDetailAddItem_Delegate(AddressOf ListViewSalesDetailAddItem)

                LvVoucherDetailSales.BeginInvoke(d, New Object() {lvShowVoucher.SelectedItems(0).SubItems(10).Text, lvShowVoucher.SelectedItems(0).SubItems(12).Text, _
                                lvShowVoucher.SelectedItems(0).SubItems(11).Text, lvShowVoucher.SelectedItems(0).SubItems(13).Text, lvShowVoucher.SelectedItems(0).SubItems(7).Text, _
                                lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text, lblNetAmount, lblItemAmountSalesOutbox.Text})
            Else
                ListViewSalesDetailAddItem(lvShowVoucher.SelectedItems(0).SubItems(10).Text, lvShowVoucher.SelectedItems(0).SubItems(12).Text, _
                            lvShowVoucher.SelectedItems(0).SubItems(11).Text, lvShowVoucher.SelectedItems(0).SubItems(13).Text, lvShowVoucher.SelectedItems(0).SubItems(7).Text, _
                            lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text, lblNetAmount, lblItemAmountSalesOutbox.Text)
            End If

            ' The mapped-code, party-name and outbox steps run only when AuthKey holds non-blank
            ' text; otherwise the detail list is simply made 250 high.
            If AuthKey.Trim <> "" Then
                Dim Zedcode As String = ""


                ' A code already stored for this party and user is used first. When none exists, a
                ' code typed into txtZedSaleToCode is saved as the new mapping. When that box is
                ' blank as well, the user is prompted and IsZedPost is cleared, so a later direct
                ' post receives False.
                Zedcode = ObjConMod.GetMappedItems(lblPartyNameSales.Text, txtUserID.Text, "ZedSaleCode")
                If Zedcode = "" Then
                    If txtZedSaleToCode.Text.Trim() = "" Then
                        MsgBox("Please enter Party Zed Sales Code.")
                        txtZedSaleToCode.Focus()
                        IsZedPost = False
                    Else
                        ObjConMod.SetMappedItems(lblPartyNameSales.Text, txtZedSaleToCode.Text, txtUserID.Text, "ZedSaleCode")
                        Zedcode = txtZedSaleToCode.Text
                    End If

                End If
                ' The box is overwritten with the resolved code, which stays empty when no mapping
                ' existed and nothing was typed.
                txtZedSaleToCode.Text = Zedcode

                Try
                    ' The name is taken from the rdsname field of the first RDSList entry. Any
                    ' lookup or parse failure, an empty list included, only blanks the label and
                    ' lets the method continue.
                    Dim Obj As JObject = JObject.Parse(ObjConMod.GetZedSalePartyNameJson(AuthKey, ZedAccountID, Zedcode, PnlZedSalesLogin.Tag))
                    lblZedSalePartyName.Text = Obj.SelectToken("RDSList")(0).SelectToken("rdsname").ToString().Replace("""", "")
                    lblZedSalePartyName.Visible = True

                Catch ex As Exception
                    lblZedSalePartyName.Text = ""
                End Try

                ' The outbox row gets the resolved code, a fixed "1" and the row's sub-item 5, and
                ' is queued on the owning thread when required.
                If LvZedSalesOutbox.InvokeRequired = True Then
                    Dim d As New ListViewSalesOutBoxZedSales_Delegate(AddressOf ListViewSalesOutBoxZedSales)
                    LvZedSalesOutbox.BeginInvoke(d, New Object() {lblItemOutbox.Text, "1", ZedLoginID, txtZedSaleToCode.Text, lblItemDescSalesOutbox.Text, lblBatchNameSalesOutbox.Text, lvShowVoucher.SelectedItems(0).SubItems(5).Text})
                Else
                    ListViewSalesOutBoxZedSales(lblItemOutbox.Text, "1", ZedLoginID, txtZedSaleToCode.Text, lblItemDescSalesOutbox.Text, lblBatchNameSalesOutbox.Text, lvShowVoucher.SelectedItems(0).SubItems(5).Text)
                End If

                lblZedSaleToCode.Visible = True
                txtZedSaleToCode.Visible = True
                lblZedSalePartyName.Visible = True
                ChkZedSalesPost.Visible = True
                ChkMatchQtyZed.Visible = True
                LvVoucherDetail.Height = 146
            Else
                LvVoucherDetail.Height = 250
            End If
            txtNarrationSales.Text = lvShowVoucher.SelectedItems(0).SubItems(3).Text

            If DirectPost = True Then
                ' PostSales receives the possibly cleared IsZedPost flag, then the calling thread
                ' is blocked for one second before the method returns.
                PostSales("Remote", IsZedPost, 0)
                System.Threading.Thread.Sleep(1000)
            Else
                pnlSales.Visible = True
            End If
            Flag = True
        Catch ex As Exception
            ' An exception from any step above, such as no selection or a row with too few
            ' sub-items, makes the result False. Controls already updated keep their new values.
            Flag = False
        End Try
        Return Flag
    End Function


    ''' <summary>
    ''' Inbox counterpart of ShowInvoice. It loads the first selected row into the inbox panel,
    ''' fixes the voucher type label to Purchase and fills the inbox detail list from sub-items 5,
    ''' 6, 8, 9, 10, 13 and 11 in that order. It has no mapped-code step, and when DirectPost is
    ''' True nothing further runs. Returns False if any step throws.
    ''' </summary>
    Private Function ShowInboxInvoice(ByRef lvShowVoucher As ListView, ByVal DirectPost As Boolean) As Boolean
        Dim Flag As Boolean = False
        Try
            BtPostVoucherSalesInbox.Focus()

            lblPostTypeSalesInbox.Text = "Remote"
            ' Doubled ampersands are collapsed back to one, the reverse of the escaping
            ' ShowInvoice applies to its label.
            lblPartyNameSalesInbox.Text = lvShowVoucher.SelectedItems(0).SubItems(0).Text.Replace("&&", "&")

            lblVoucherTypeSalesInbox.Text = "Purchase"
            lblVDateSalesInbox.Text = "Date :"

            txtVDateSalesInbox.ValidatingType = GetType(System.DateTime)
            ' This is the same eight-digit date rebuild as in ShowInvoice, but here the
            ' eight-digit text is not kept in a Tag.
            Dim strDate As String = Format(CDate(lvShowVoucher.SelectedItems(0).SubItems(1).Text), "yyyyMMdd")
            txtVDateSalesInbox.Text = CDate(strDate.Substring(6, 2).ToString() & MonthName(strDate.Substring(4, 2)) & strDate.Substring(0, 4))


            GUIDSalesInbox.Visible = False
            GUIDSalesInbox.Text = lvShowVoucher.SelectedItems(0).SubItems(4).Text
            lblmasteridsalesInbox.Text = lvShowVoucher.SelectedItems(0).SubItems(5).Text
            lblmasteridsalesInbox.Visible = False


            BtPostVoucherSalesInbox.Enabled = True
            ' The call goes through BeginInvoke when another thread owns the inbox detail list.
            ' The inline call passes three label controls plus a trailing 0.
            If LvVoucherDetailInbox.InvokeRequired Then
                Dim d As New ListViewSalesDetailInboxAddItem_Delegate(AddressOf ListViewSalesDetailInboxAddItem)
                LvVoucherDetailSalesInbox.BeginInvoke(d, New Object() {lvShowVoucher.SelectedItems(0).SubItems(5).Text, lvShowVoucher.SelectedItems(0).SubItems(6).Text, _
                                lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text, _
                                lvShowVoucher.SelectedItems(0).SubItems(10).Text, lvShowVoucher.SelectedItems(0).SubItems(13).Text, _
                                lvShowVoucher.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox, lblItemDescSalesInbox})
            Else
                ListViewSalesDetailInboxAddItem(lvShowVoucher.SelectedItems(0).SubItems(5).Text, lvShowVoucher.SelectedItems(0).SubItems(6).Text, _
                                lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text, _
                                lvShowVoucher.SelectedItems(0).SubItems(10).Text, lvShowVoucher.SelectedItems(0).SubItems(13).Text, _
                                lvShowVoucher.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox, lblItemDescSalesInbox, 0)
            End If


            ' The narration goes into txtNarrationSales, the same box ShowInvoice fills.
            txtNarrationSales.Text = lvShowVoucher.SelectedItems(0).SubItems(3).Text

            If DirectPost = True Then
            Else
                pnlSales.Visible = True
            End If
            Flag = True
        Catch ex As Exception
            Flag = False
        End Try
        Return Flag
    End Function


    ''' <summary>
    ''' Replaces the contents of LvVoucherDetail with a single ledger line. Existing rows are
    ''' cleared on every call, and the seven columns are created only when none exist, sized from
    ''' the list's current width. The amount's sign picks the cell: "-500" leaves Amount empty and
    ''' puts 500 under Credit.
    ''' </summary>
    Private Sub ListViewAddItem(ByVal Ledger As String, ByVal Amount As String, _
                                ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
        Try
            Dim ListViewWidth As Integer = LvVoucherDetail.Width
            If LvVoucherDetail.Items.Count > 0 Then LvVoucherDetail.Items.Clear()
            If LvVoucherDetail.Columns.Count = 0 Then
                LvVoucherDetail.Columns.Clear()
                LvVoucherDetail.Columns.Add("Name of Account", CInt(ListViewWidth * 20 / 100), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Amount", CInt(ListViewWidth * 10 / 100), HorizontalAlignment.Right)
                LvVoucherDetail.Columns.Add("Credit", CInt(ListViewWidth * 0 / 100), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Voucher Group", CInt(ListViewWidth * 20 / 100), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Payment Mode", CInt(ListViewWidth * 20 / 100), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Chq No.", CInt(ListViewWidth * 15 / 100), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Chq. Date", CInt(ListViewWidth * 15 / 100), HorizontalAlignment.Left)
            End If

            Dim lItm(1) As ListViewItem
            With LvVoucherDetail
                lItm(0) = .Items.Add(Ledger)
                ' Val yields 0 for text with no leading number, so such an amount lands in the
                ' Credit column as 0.
                If Val(Amount) > 0 Then
                    lItm(0).SubItems.Add(System.Math.Abs(Val(Amount)))
                    lItm(0).SubItems.Add("")
                Else
                    lItm(0).SubItems.Add((""))
                    lItm(0).SubItems.Add(System.Math.Abs(Val(Amount)))
                End If

                lItm(0).SubItems.Add(Parent)
                lItm(0).SubItems.Add(Transby)
                lItm(0).SubItems.Add(Chno)

                lItm(0).SubItems.Add(ChDate)
                lItm(0).ListView.Invalidate(lItm(0).Bounds)
                lItm(0).ListView.Update()
                .View = View.Details
            End With
        Catch ex As Exception
        End Try
    End Sub

    'Sales Invoice List View
    Private Sub ListViewSalesOutboxCount(ByVal ItmIdx As Integer, ByVal CntAdd As Integer)
    End Sub

End Class
