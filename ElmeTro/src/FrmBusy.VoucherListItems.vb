' Fills the voucher inbox list and moves the selected voucher row of a given list into the sales
' and inbox posting controls on the busy form. ListViewVoucherInboxAddItem adds one row per
' transaction ID. ShowInvoice and ShowInboxInvoice read the selected row by fixed sub-item
' positions, fill labels and text boxes, and add detail rows. ShowInvoice then either posts at
' once or shows the sales panel, while ShowInboxInvoice only decides whether to show that panel.
' These methods share the form's controls, and a row must be selected in the passed list before
' either Show method is called. Detail and outbox rows are marshalled to the list's thread with
' BeginInvoke when called off the UI thread.
Imports System.Threading
Imports Newtonsoft.Json.Linq

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    'If in Same PC then both To and From will be same

    Private Sub ListViewVoucherInboxAddItem(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal VOUCHERTYPE As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal CURRENCY As String, ByVal PAYMENTTYPE As String, ByVal NARRATION As String, ByVal VOUCHERGROUP As String, ByVal PAYMENTMODE As String, ByVal CHQNO As String, ByVal CHQDATE As String, ByVal VOUCHERDATE As String, ByVal TAXRATE As String, ByVal TAXPARENT As String, ByVal ITEMAMOUNT As String, ByVal FROMUSER As String, ByVal BATCHNAME As String, ByVal GodownName As String, ByVal ITEMDESC As String, ByVal IMGURL As String, Optional ByVal VoucherNumber As String = "")
        ' Adds the values as one row of LvVoucherInbox in parameter order, with double quotes
        ' stripped from each. Any exception is swallowed, so a failure adds no row and reports
        ' nothing.
        Try
            Dim lvitm As ListViewItem
            With LvVoucherInbox
                ' The columns are built only while the list has none, so the first call sets the
                ' layout and every later call reuses it; the Clear calls therefore act only on an
                ' empty list.
                If .Columns.Count = 0 Then
                    Dim ColWid As Integer
                    ' The widths come from ListViewWidth at first-call time. For example, 1000
                    ' gives ColWid 900, so NAME OF ACCOUNT gets 207, AMOUNT 225 and NARRATION 180.
                    ' Zero-width columns keep their values on each row but hide them, and later
                    ' resizes of the list never recompute these widths.
                    ColWid = CInt(ListViewWidth * 90 / 100)
                    .Columns.Clear()
                    .Items.Clear()
                    .Columns.Add("TransactionID", CInt(ColWid * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("NAME OF ACCOUNT", CInt(ColWid * 23 / 100), HorizontalAlignment.Left)
                    .Columns.Add("VOUCHER TYPE", CInt(ColWid * 15 / 100), HorizontalAlignment.Left)
                    .Columns.Add("DATE", CInt(ColWid * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("AMOUNT", CInt(ColWid * 25 / 100), HorizontalAlignment.Right)
                    .Columns.Add("CURRENCY", CInt(ColWid * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("PAYMENT TYPE", CInt(ColWid * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("NARRATION", CInt(ColWid * 20 / 100), HorizontalAlignment.Left)
                    .Columns.Add("VOUCHER GROUP", CInt(ColWid * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("PAYMENT MODE", CInt(ColWid * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("CHQ. NO", CInt(ColWid * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("CHQ. DATE", CInt(ColWid * 0 / 100), HorizontalAlignment.Left)
                    .Columns.Add("VOUCHER DATE", CInt(ColWid * 15 / 100), HorizontalAlignment.Left)
                    .Columns.Add("TAXRATE", ColWid * 0, HorizontalAlignment.Left)
                    .Columns.Add("TAXPARENT", ColWid * 0, HorizontalAlignment.Left)
                    .Columns.Add("ITEMAMOUNT", ColWid * 0, HorizontalAlignment.Left)
                    .Columns.Add("FROMUSER", ColWid * 0, HorizontalAlignment.Left)
                    .Columns.Add("BATCHNAME", ColWid * 0, HorizontalAlignment.Left)
                    .Columns.Add("GODOWNNAME", ColWid * 0, HorizontalAlignment.Left)
                    .Columns.Add("ITEMDESC", ColWid * 0, HorizontalAlignment.Left)
                    .Columns.Add("IMGURL", ColWid * 0, HorizontalAlignment.Left)
                    .Columns.Add("VOUCHERNUMBER", CInt(ColWid * 0.15), HorizontalAlignment.Left)
                End If

                Dim ListViewItems As String
                ListViewItems = ""
                ' An empty list skips the duplicate check. The search key has double quotes
                ' stripped, the same as the stored first column, and commas turned into "$".
                If .Items.Count > 0 Then
                    ListViewItems = TransactionID
                    ListViewItems = Replace(Replace(ListViewItems, """", ""), ",", "$")
                    ' FindItemWithText runs a whole-text search on the first column only, so only
                    ' an existing row with this same TransactionID counts as a match and ends the
                    ' call.
                    lvitm = LvVoucherInbox.FindItemWithText(ListViewItems, False, 0, False)

                    If Not lvitm Is Nothing Then Exit Sub
                    lvitm = Nothing
                End If

                Dim lvItms(1) As ListViewItem

                ' Appending "" turns a Nothing argument into an empty string, so Replace is never
                ' called on null. The sub-items follow the column order above, and readers of this
                ' list index by these positions.
                lvItms(0) = .Items.Add((TransactionID & "").Replace("""", ""))
                lvItms(0).SubItems.Add((NAMEOFACCOUNT & "").Replace("""", ""))
                lvItms(0).SubItems.Add((VOUCHERTYPE & "").Replace("""", ""))
                lvItms(0).SubItems.Add((vDATE & "").Replace("""", ""))
                ' Val reads the leading number and Format adds two decimals. For example, "1234.5"
                ' becomes "1234.50", and text with no leading digits becomes "0.00".
                lvItms(0).SubItems.Add(Format(Val((AMOUNT & "").Replace("""", "")), "0.00"))
                lvItms(0).SubItems.Add((CURRENCY & "").Replace("""", ""))
                lvItms(0).SubItems.Add((PAYMENTTYPE & "").Replace("""", ""))
                lvItms(0).SubItems.Add((NARRATION & "").Replace("""", ""))
                lvItms(0).SubItems.Add((VOUCHERGROUP & "").Replace("""", ""))
                lvItms(0).SubItems.Add((PAYMENTMODE & "").Replace("""", ""))
                lvItms(0).SubItems.Add((CHQNO & "").Replace("""", ""))
                lvItms(0).SubItems.Add((CHQDATE & "").Replace("""", ""))
                lvItms(0).SubItems.Add((VOUCHERDATE & "").Replace("""", ""))
                lvItms(0).SubItems.Add((TAXRATE & "").Replace("""", ""))
                lvItms(0).SubItems.Add((TAXPARENT & "").Replace("""", ""))
                lvItms(0).SubItems.Add((ITEMAMOUNT & "").Replace("""", ""))
                lvItms(0).SubItems.Add((FROMUSER & "").Replace("""", ""))
                lvItms(0).SubItems.Add((BATCHNAME & "").Replace("""", ""))
                lvItms(0).SubItems.Add((GodownName & "").Replace("""", ""))
                lvItms(0).SubItems.Add((ITEMDESC & "").Replace("""", ""))
                lvItms(0).SubItems.Add((IMGURL & "").Replace("""", ""))
                lvItms(0).SubItems.Add((VoucherNumber & "").Replace("""", ""))
                ' Repaints just the new row's area right away instead of waiting for the next
                ' paint cycle.
                lvItms(0).ListView.Invalidate(lvItms(0).Bounds)
                lvItms(0).ListView.Update()

                ' Details view is set on every add so the rows show as columns whatever view the
                ' list had before.
                .View = View.Details

            End With

        Catch ex As Exception
        End Try

    End Sub

    Private Function ShowInvoice(ByRef lvShowVoucher As ListView, ByVal DirectPost As Boolean, Optional ByVal IsZedPost As Boolean = False) As Boolean

        Dim PartyName As String

        Try
            ' The result starts as False. Any exception jumps to the Catch and leaves it False,
            ' including the one SelectedItems(0) throws when nothing is selected. True is set only
            ' after every step below succeeds.
            ShowInvoice = False
            BtPostVoucherSales.Focus()

            lblPostTypeSales.Text = "Remote"

            ' Doubling each ampersand makes the label show it literally instead of treating it as
            ' a mnemonic prefix. ShowInboxInvoice reverses this.
            lblPartyNameSales.Text = lvShowVoucher.SelectedItems(0).SubItems(0).Text.Replace("&", "&&")
            lblVoucherTypeSales.Text = lvShowVoucher.SelectedItems(0).SubItems(20).Text

            'without Time of Vdate and Date format as chnaged to Busy
            lblVDateSales.Text = "Date :"
            txtVDateSales.ValidatingType = GetType(System.DateTime)
            Dim vDate1 As String
            ' The date round trip drops any time part. The yyyyMMdd text is split into day digits,
            ' full month name and year digits, run together, and parsed by CDate. Because the
            ' result has no time, CStr gives only the date in the current culture's format.
            vDate1 = Format(CDate(lvShowVoucher.SelectedItems(0).SubItems(1).Text), "yyyyMMdd")
            txtVDateSales.Text = CStr(CDate(vDate1.Substring(6, 2).ToString & MonthName(CInt(vDate1.Substring(4, 2)), False) & vDate1.Substring(0, 4)))

            GUIDSales.Visible = False
            ' The positions read here (4 GUID, 5 voucher number, 16 to 19, 21) follow the layout
            ' of the list passed in, not the inbox columns built above.
            GUIDSales.Text = lvShowVoucher.SelectedItems(0).SubItems(4).Text       'GUID of the voucher
            lblmasteridsales.Text = lvShowVoucher.SelectedItems(0).SubItems(5).Text       'Voucher Number
            lblTaxParentOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(16).Text      'Tax Parent Code
            lblItemAmountSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(17).Text 'Item Amount
            lblBatchNameSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(18).Text 'Batch Name
            lblGodownNameSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(19).Text 'GodownName
            lblItemDescSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(21).Text  'Narration

            lblVoucherNumberSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(5).Text
            txtVoucherNumberSalesOutbox.Text = lvShowVoucher.SelectedItems(0).SubItems(5).Text
            lblmasteridsales.Visible = False

            ' chkAsk mirrors whether this call posts directly.
            chkAsk.Checked = DirectPost
            PartyName = lvShowVoucher.SelectedItems(0).SubItems(16).Text
            BtPostVoucherSales.Enabled = True

            ' Off the UI thread, BeginInvoke queues the add and returns at once, so the detail
            ' rows may appear after this function has moved on. On the UI thread the call is
            ' direct. Both branches pass sub-items 10, 12, 11, 13, 7, 8 and 9, then the net amount
            ' label itself and the item amount text.
            If LvVoucherDetail.InvokeRequired Then
                Dim d As New ListViewSalesDetailAddItem_Delegate(AddressOf ListViewSalesDetailAddItem)
                Me.LvVoucherDetailSales.BeginInvoke(d, New Object() {lvShowVoucher.SelectedItems(0).SubItems(10).Text, lvShowVoucher.SelectedItems(0).SubItems(12).Text, lvShowVoucher.SelectedItems(0).SubItems(11).Text, lvShowVoucher.SelectedItems(0).SubItems(13).Text, lvShowVoucher.SelectedItems(0).SubItems(7).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text, lblNetAmount, lblItemAmountSalesOutbox.Text})
            Else
                ListViewSalesDetailAddItem(lvShowVoucher.SelectedItems(0).SubItems(10).Text, lvShowVoucher.SelectedItems(0).SubItems(12).Text, lvShowVoucher.SelectedItems(0).SubItems(11).Text, lvShowVoucher.SelectedItems(0).SubItems(13).Text, lvShowVoucher.SelectedItems(0).SubItems(7).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text, lblNetAmount, lblItemAmountSalesOutbox.Text)
            End If

            ' The Zed steps run only when AuthKey is not blank. Otherwise only the detail list
            ' height changes.
            If AuthKey.Trim() <> "" Then
                Dim partyZedCode As String
                partyZedCode = ""
                ' The lookup key is the label text, which already has doubled ampersands, plus the
                ' user ID and the kind "ZedSaleCode".
                partyZedCode = ObjConMod.GetMappedItems(lblPartyNameSales.Text, txtUserID.Text, "ZedSaleCode")
                If partyZedCode = "" Then
                    If txtZedSaleToCode.Text.Trim = "" Then
                        MsgBox("Please enter Party Zed Sales Code.")
                        txtZedSaleToCode.Focus()
                        ' Clearing the ByVal flag leaves the caller's value unchanged. It means a
                        ' direct post below skips the Zed step when no code is known.
                        IsZedPost = False
                    Else
                        ' A typed code is stored as this party's mapping so the next lookup finds
                        ' it. partyZedCode stays empty here, so the typed text is picked up just
                        ' below.
                        ObjConMod.SetMappedItems(lblPartyNameSales.Text, txtZedSaleToCode.Text, txtUserID.Text, "ZedSaleCode")
                    End If
                End If
                ' After this line the box holds the mapped code, or the typed code when no
                ' mapping was found.
                If partyZedCode <> "" Then
                    txtZedSaleToCode.Text = partyZedCode
                Else
                    partyZedCode = txtZedSaleToCode.Text
                End If

                Try
                    ' The party name is read from the first RDSList entry's rdsname. Any failure
                    ' clears the label instead of ending the function, whether the response is not
                    ' JSON, the list is empty or the token is missing.
                    Dim Json As JObject = JObject.Parse(ObjConMod.GetZedSalePartyNameJson(AuthKey, CStr(ZedAccountID), partyZedCode, CStr(Me.PnlZedSalesLogin.Tag)))
                    lblZedSalePartyName.Text = Json.SelectToken("RDSList")(0).SelectToken("rdsname").ToString.Replace("""", "")
                    lblZedSalePartyName.Visible = True
                Catch ex As Exception
                    lblZedSalePartyName.Text = ""
                End Try

                With Me.LvZedSalesOutbox
                    If .InvokeRequired Then
                        Dim d As New ListViewSalesOutBoxZedSales_Delegate(AddressOf ListViewSalesOutBoxZedSales)
                        ' This uses the same marshalling as the detail add. It queues one Zed
                        ' outbox row built from the item label, the literal "1", the login, the
                        ' party code, the item description, the batch and the voucher number.
                        Me.LvZedSalesOutbox.BeginInvoke(d, New Object() {lblItemOutbox.Text, "1", ZedLoginID, txtZedSaleToCode.Text, Me.lblItemDescSalesOutbox.Text, Me.lblBatchNameSalesOutbox.Text, lvShowVoucher.SelectedItems(0).SubItems(5).Text})
                    Else
                        ListViewSalesOutBoxZedSales(lblItemOutbox.Text, "1", ZedLoginID, txtZedSaleToCode.Text, Me.lblItemDescSalesOutbox.Text, Me.lblBatchNameSalesOutbox.Text, lvShowVoucher.SelectedItems(0).SubItems(5).Text)
                    End If
                End With

                ' The Zed controls are shown and the detail list shrinks to 146 to make room for
                ' them. The non-Zed path sets 250, so the height always matches the path taken
                ' last.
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
            ' A direct post passes IsZedPost, which may have been cleared above, and then blocks
            ' the calling thread for one second before returning True. Otherwise the sales panel
            ' is shown so the user can review and post.
            If DirectPost Then
                PostSales("Remote", IsZedPost)
                Thread.Sleep(1000)
            Else
                pnlSales.Visible = True
            End If
            ShowInvoice = True
        Catch ex As Exception
            ShowInvoice = False
        End Try
    End Function
    Private Function ShowInboxInvoice(ByRef lvShowVoucher As ListView, ByVal DirectPost As Boolean) As Boolean

        ' Works like ShowInvoice for inbox vouchers, but always labels the type "Purchase" and has
        ' no Zed steps. It returns False on any exception, including when no row is selected.
        Try
            ShowInboxInvoice = False
            BtPostVoucherSalesInbox.Focus()

            lblPostTypeSalesInbox.Text = "Remote"

            ' Undoes ampersand doubling, turning each "&&" back into "&".
            lblPartyNameSalesInbox.Text = lvShowVoucher.SelectedItems(0).SubItems(0).Text.Replace("&&", "&")
            lblVoucherTypeSalesInbox.Text = "Purchase"

            'without Time of Vdate and Date format as chnaged to Busy
            lblVDateSalesInbox.Text = "Date :"
            txtVDateSalesInbox.ValidatingType = GetType(System.DateTime)
            Dim vDate1 As String
            vDate1 = Format(CDate(lvShowVoucher.SelectedItems(0).SubItems(1).Text), "yyyyMMdd")
            txtVDateSalesInbox.Text = CStr(CDate(vDate1.Substring(6, 2).ToString & MonthName(CInt(vDate1.Substring(4, 2)), False) & vDate1.Substring(0, 4)))

            GUIDSalesInbox.Visible = False
            GUIDSalesInbox.Text = lvShowVoucher.SelectedItems(0).SubItems(4).Text       'GUID of the voucher
            lblmasteridsalesInbox.Text = lvShowVoucher.SelectedItems(0).SubItems(5).Text       'Voucher Number
            lblmasteridsalesInbox.Visible = False
            BtPostVoucherSalesInbox.Enabled = True
            ' Unlike ShowInvoice, this passes three label controls rather than their text, after
            ' seven sub-items taken from positions 5, 6, 8, 9, 10, 13 and 11.
            If LvVoucherDetailInbox.InvokeRequired Then
                Dim d As New ListViewSalesDetailInboxAddItem_Delegate(AddressOf ListViewSalesDetailInboxAddItem)
                Me.LvVoucherDetailSalesInbox.BeginInvoke(d, New Object() {lvShowVoucher.SelectedItems(0).SubItems(5).Text, lvShowVoucher.SelectedItems(0).SubItems(6).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text, lvShowVoucher.SelectedItems(0).SubItems(10).Text, lvShowVoucher.SelectedItems(0).SubItems(13).Text, lvShowVoucher.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox, lblItemDescSalesInbox})
            Else
                ListViewSalesDetailInboxAddItem(lvShowVoucher.SelectedItems(0).SubItems(5).Text, lvShowVoucher.SelectedItems(0).SubItems(6).Text, lvShowVoucher.SelectedItems(0).SubItems(8).Text, lvShowVoucher.SelectedItems(0).SubItems(9).Text, lvShowVoucher.SelectedItems(0).SubItems(10).Text, lvShowVoucher.SelectedItems(0).SubItems(13).Text, lvShowVoucher.SelectedItems(0).SubItems(11).Text, lblNetAmountInbox, lblItemAmountSalesInbox, lblItemDescSalesInbox)
            End If

            ' The narration box and panel written here are the sales ones that ShowInvoice uses,
            ' not inbox-named controls.
            txtNarrationSales.Text = lvShowVoucher.SelectedItems(0).SubItems(3).Text
            ' With DirectPost set, nothing is posted here. The only effect is that the panel stays
            ' hidden.
            If DirectPost Then
            Else
                pnlSales.Visible = True
            End If
            ShowInboxInvoice = True

        Catch ex As Exception
            ShowInboxInvoice = False
        End Try
    End Function
    Private Sub ListViewAddItem(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)

        ' Writes one ledger line into LvVoucherDetail and swallows any exception.
        Try
            Dim ColWid As Integer
            ColWid = LvVoucherDetail.Width
            ' Existing rows are removed on every call, so the list only ever holds the latest
            ' ledger line.
            If LvVoucherDetail.Items.Count > 0 Then
                LvVoucherDetail.Items.Clear()
            End If
            ' The columns are built once, sized from the list's width at that moment. For example,
            ' a width of 500 gives 100 for the name column and 50 for the amount column.
            If LvVoucherDetail.Columns.Count = 0 Then
                LvVoucherDetail.Columns.Clear()
                LvVoucherDetail.Columns.Add("Name of Account", CInt(ColWid * 20 / 100), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Amount", CInt(ColWid * 10 / 100), HorizontalAlignment.Right)
                LvVoucherDetail.Columns.Add("Credit", CInt(ColWid * 0 / 100), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Voucher Group", CInt(ColWid * 20 / 100), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Payment Mode", CInt(ColWid * 20 / 100), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Chq No.", CInt(ColWid * 15 / 100), HorizontalAlignment.Left)
                LvVoucherDetail.Columns.Add("Chq. Date", CInt(ColWid * 15 / 100), HorizontalAlignment.Left)
            End If

            Dim lvItms(1) As ListViewItem
            With LvVoucherDetail
                lvItms(0) = .Items.Add(Ledger)
                ' The sign picks the column. "250" puts 250 under Amount and leaves Credit blank.
                ' "-250" or "0" leaves Amount blank and puts 250 or 0 under Credit, which has zero
                ' width and so stays hidden.
                If Val(Amount) > 0 Then
                    lvItms(0).SubItems.Add(CStr(Math.Abs(Val(Amount))))
                    lvItms(0).SubItems.Add("")
                Else
                    lvItms(0).SubItems.Add("")
                    lvItms(0).SubItems.Add(CStr(Math.Abs(Val(Amount))))
                End If
                lvItms(0).SubItems.Add(Parent)
                lvItms(0).SubItems.Add(Transby)
                lvItms(0).SubItems.Add(Chno)
                lvItms(0).SubItems.Add(ChDate)
                lvItms(0).ListView.Invalidate(lvItms(0).Bounds)
                lvItms(0).ListView.Update()
                .View = View.Details
            End With
        Catch ex As Exception
        End Try
    End Sub
    Private Sub ListViewSalesOutboxCount(ByVal ItmIdx As Integer, ByVal CntAdd As Integer)
    End Sub

End Class
