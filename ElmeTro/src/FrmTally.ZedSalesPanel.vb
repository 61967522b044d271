' Handles the panels in this part of the form that deal with the Zed sales service. These cover
' the login panel, the mapping of Tally voucher types to sale types, and the inbox and outbox
' grids for sales vouchers. The config button first runs LoadVoucherType, which pulls master lists
' from Tally into form-level DataTables. It then runs LoadVoucherTypeList, which reads the saved
' MapMaster mappings for the current user. The update button writes those mappings under MapType
' "ZedSaleType", the same type that both loaders read back. The grid's RowColChange handler later
' binds its column combos to the DataTables loaded here, and the three pnlSales mouse handlers
' share the Drag_me, mousex and mousey fields.
Imports FlexCell
Imports System.Data.SQLite
Imports Newtonsoft.Json.Linq
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

#Region "Handling Events"
    Private Sub BtZedZenbenor_Click(sender As System.Object, e As System.EventArgs) Handles BtZedZenbenor.Click
        ' All three fields must be non-empty before the login call, but there is no Trim, so a
        ' field holding only spaces counts as filled.
        If txtZedSalesUerID.Text = "" Or txtZedSalesPWD.Text = "" Or txtZedSaleCode.Text = "" Then
            MsgBox("All fields are mandatory. Please fill.")
            Exit Sub
        End If
        ZedSalesLogin(txtZedSalesUerID.Text, txtZedSalesPWD.Text, txtZedSaleCode.Text)
    End Sub
    Private Sub PicLogoZenbenor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PicLogoZenbenor.Click
        Try
            PnlZedSalesLogin.Visible = True
            ' Fills the panel from the form-level values kept from an earlier login. Any exception
            ' is swallowed, so a failed fill still leaves the panel shown.
            txtZedSalesUerID.Text = ZedLoginID
            txtZedSaleCode.Text = ZedSaleFromCode
            txtZedSalesPWD.Text = AuthPWD
            txtZedSalesUerID.Focus()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub PicLogoZenbenor_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PicLogoZenbenor.MouseHover
        ' The hand cursor appears only while the logo's Tag equals "Register". MouseDown always
        ' resets the cursor to the default.
        If PicLogoZenbenor.Tag = "Register" Then
            Cursor = Cursors.Hand
        Else
            Cursor = Cursors.Default
        End If

    End Sub
    Private Sub PicLogoZenbenor_MouseDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PicLogoZenbenor.MouseDown
        Cursor = Cursors.Default
    End Sub
    Private Sub BtZedZenbenorClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtZedZenbenorClose.Click
        PnlZedSalesLogin.Visible = False
    End Sub

    Private Sub btFetchVoucher_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btFetchVoucher.Click
        ' The flag is true only for the length of the LoadInvoice call, so any code that checks it
        ' during that call sees a manual fetch. It is cleared on both paths because the Catch
        ' handles every exception.
        IsManualFetch = True
        Try
            btFetchVoucher.Enabled = False
            ' CDate parses the date box using the current culture and yyyyMMdd gives an
            ' eight-digit stamp. Text that cannot be parsed throws here, and the Catch then
            ' re-enables the button.
            LoadInvoice("", Format(CDate(txtVoucherDate.Text), "yyyyMMdd"), "")
        Catch ex As Exception
            btFetchVoucher.Enabled = True
        End Try
        IsManualFetch = False
    End Sub
    Private Sub txtZedSaleToCode_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZedSaleToCode.Leave
        Try
            ' A code that is blank or only spaces skips both the mapping save and the remote
            ' lookup. Focus still moves on to the narration box.
            If txtZedSaleToCode.Text.Trim <> "" Then
                ' Stores the party name shown on the form against the entered code under MapType
                ' "ZedSaleCode". The Boolean result is ignored here.
                ObjConMod.SetMappedItems(lblPartyNameSales.Text, txtZedSaleToCode.Text, txtUserID.Text, "ZedSaleCode")
                Try
                    ' The response must be JSON with an "RDSList" array whose first element has
                    ' "rdsname". A missing token, an empty array or unparseable text all land in
                    ' the inner Catch, which blanks the label.
                    Dim PartyNameJson As JObject = JObject.Parse(ObjConMod.GetZedSalePartyNameJson(AuthKey, ZedAccountID, txtZedSaleToCode.Text, PnlZedSalesLogin.Tag))
                    ' Double quotes are stripped from the name before display. On failure the
                    ' label's Visible state is left as it was.
                    lblZedSalePartyName.Text = PartyNameJson.SelectToken("RDSList")(0).SelectToken("rdsname").ToString.Replace("""", "")
                    lblZedSalePartyName.Visible = True
                Catch ex As Exception
                    lblZedSalePartyName.Text = ""
                End Try
            End If
            txtNarrationSales.Focus()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub Button26_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button26.Click
        PnlVoucherTypeUpdate.Visible = False
    End Sub
    Private Sub btConfigVouchersZedSales_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btConfigVouchersZedSales.Click
        LoadVoucherType()
        LoadVoucherTypeList()
        PnlVoucherTypeUpdate.Visible = True
    End Sub
#End Region
#Region "Voucher Type Mapping"

    ''' <summary>
    ''' Lists the active "ZedSaleType" mappings of the current user ID, one row per mapping, with
    ''' the Tally name first and the mapped sale type second. Errors are reported in a message box.
    ''' </summary>
    Private Sub LoadVoucherTypeList()
        Try
            Dim dsList As New DataSet
            Dim cmd As New SQLiteCommand("SELECT MapFinalName as Name,OrgMapName FROM MapMaster WHERE ElmeTroID=@UserID and MapType='ZedSaleType' and ActiveStatus='Y'", ObjConMod.SqlConn)
            cmd.Parameters.AddWithValue("@UserID", txtUserID.Text)
            Dim da = New SQLiteDataAdapter(cmd)
            da.Fill(dsList)
            cmd.Dispose()

            With LvVoucherTypeList
                Dim myWidth As Integer = lvVoucherType.Width
                Dim myHeight As Integer = lvVoucherType.Height
                If .Items.Count > 0 Then .Items.Clear()
                ' Columns are created only on the first load and later calls just clear the items.
                ' Each column gets half the width of lvVoucherType, the other list, so a width of
                ' 400 gives two columns of 200.
                If .Columns.Count = 0 Then
                    .Columns.Clear()
                    .Columns.Add("Original", CInt(myWidth * 50 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Mapped Name", CInt(myWidth * 50 / 100), HorizontalAlignment.Right)
                End If

                ' A VB array bound is its upper index, so this array has Count+1 slots; only
                ' indexes 0 to Count-1 are filled.
                Dim lvItem(dsList.Tables(0).Rows.Count) As ListViewItem
                For i = 0 To dsList.Tables(0).Rows.Count - 1
                    lvItem(i) = .Items.Add(dsList.Tables(0).Rows(i)("OrgMapName").ToString)
                    lvItem(i).SubItems.Add(dsList.Tables(0).Rows(i)("Name").ToString)
                    ' Each new row is repainted at once rather than after the whole loop.
                    lvItem(i).ListView.Invalidate(lvItem(i).Bounds)
                    lvItem(i).ListView.Update()
                Next
                .View = View.Details
            End With
        Catch ex As Exception
            MsgBox("Unable to load voucher type mappings." & vbCrLf & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a comma-joined list of the mapped Tally voucher type names, each followed by a comma.
    ''' For example, rows "Sales" and "Credit Note" give "Sales,Credit Note,", and no rows gives an
    ''' empty label.
    ''' </summary>
    Private Sub LoadVoucherTypeString()
        Try
            Dim dsList As New DataSet
            Dim cmd As New SQLiteCommand("SELECT MapFinalName as Name,OrgMapName FROM MapMaster WHERE ElmeTroID=@UserID and MapType='ZedSaleType' and ActiveStatus='Y'", ObjConMod.SqlConn)
            cmd.Parameters.AddWithValue("@UserID", txtUserID.Text)
            Dim da = New SQLiteDataAdapter(cmd)
            da.Fill(dsList)
            cmd.Dispose()
            lblVoucherTypeString.Text = ""
            For i = 0 To dsList.Tables(0).Rows.Count - 1
                lblVoucherTypeString.Text = lblVoucherTypeString.Text & dsList.Tables(0).Rows(i)("OrgMapName").ToString & ","
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Pulls the sales and purchase voucher types, purchase ledgers, godowns, expense ledgers,
    ''' groups and tax/expense ledgers from Tally. Each pull runs in its own Try, so an exception in
    ''' one still lets the later ones run.
    ''' </summary>
    Private Sub LoadVoucherType()
        ' The update button is enabled before the guard below, so it is enabled even when the
        ' cached data is reused.
        btUpdateVtype.Enabled = True
        Try
            ' Once the sales voucher types have rows, the whole pull is skipped. Tally is queried
            ' again only while that table is still empty.
            If dtVoucherType.Rows.Count > 0 Then Exit Sub
            Dim errmsg As String = ""
            Try
                ' The filter keeps vouchers whose parent is Sales or whose name starts with
                ' "Sales" or "Credit Note". A False result ends the whole method, so none of the
                ' later lists are loaded.
                If Not ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "VoucherType", txtIpAdd.Text, "$Name,$NumberingMethod,$Parent", " ($Parent='Sales' or $Name Like 'Sales%' or $Name like 'Credit Note%') ", dtVoucherType, errmsg, "", "", txtPort.Text, "") Then
                    Label2.Text = "Please Check Tally." : Exit Sub
                End If
                If dtVoucherType.Rows.Count = 0 Then
                    ' Exit Try only skips binding the sales list, so the purchase pull below still
                    ' runs.
                    MsgBox("Please Check Tally.") : Exit Try
                End If
                lvVoucherType.DataSource = dtVoucherType
                lvVoucherType.DisplayMember = "$Name"
                lvVoucherType.ValueMember = "$NumberingMethod"
                'Voucher Type Purchase
            Catch ex As Exception

            End Try

            Try
                ' As with sales, a False result here ends the method before the ledger, godown and
                ' expense pulls.
                If Not ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "VoucherType", txtIpAdd.Text, "$Name,$NumberingMethod,$Parent", " ($Parent='Purchase' or $Name Like 'Purchase%') ", dtVoucherTypePurchase, errmsg, "", "", txtPort.Text, "") Then
                    Label2.Text = "Please Check Tally." : Exit Sub
                End If
                If dtVoucherTypePurchase.Rows.Count = 0 Then
                    Label2.Text = "Please Check Tally."
                    Exit Try
                End If
                cmbVoucherTypePurchase.DataSource = dtVoucherTypePurchase
                cmbVoucherTypePurchase.DisplayMember = "$Name"
                cmbVoucherTypePurchase.ValueMember = "$NumberingMethod"
            Catch ex As Exception

            End Try
            'Ledger for Purchase Selection
            Try

                If Not ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", txtIpAdd.Text, "$Name", " ($Parent='Purchase Accounts') ", dtPurchaseLedger, errmsg, "", "", txtPort.Text, "") Then
                    Label2.Text = "Please Check Tally."
                Else
                    ' When the pull succeeds with zero rows, the warning is shown but the combo is
                    ' still bound, so it ends up empty rather than keeping old data.
                    If dtPurchaseLedger.Rows.Count = 0 Then
                        Label2.Text = "Please Check Tally."
                    End If
                    CmbPurchaseLedger.DataSource = dtPurchaseLedger
                    CmbPurchaseLedger.DisplayMember = "$Name"
                    CmbPurchaseLedger.ValueMember = "$Name"

                End If
            Catch ex As Exception
            End Try

            Try
                If Not ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Godown", txtIpAdd.Text, "$Name", "", dtGodown, errmsg, "", "", txtPort.Text, "") Then
                    Label2.Text = "Please Check Tally."
                Else
                    If dtGodown.Rows.Count = 0 Then
                        Label2.Text = "Please Check Tally."
                    End If
                    cmbGodownNameInbox.DataSource = dtGodown
                    cmbGodownNameInbox.DisplayMember = "$Name"
                    cmbGodownNameInbox.ValueMember = "$Name"
                End If
            Catch ex As Exception
            End Try
            '----------------------
            Try
                If Not ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", txtIpAdd.Text, "$Name,$Parent", " $Parent like '%expense%' order by $Name", dtExpLedger, errmsg, "", "", txtPort.Text, "") Then
                    Label2.Text = "Please Check Tally."
                Else
                    If dtExpLedger.Rows.Count = 0 Then
                        Label2.Text = "Please Check Tally."
                    End If
                    cmbExpInboxLedgerName.DataSource = dtExpLedger
                    cmbExpInboxLedgerName.DisplayMember = "$Name"
                    cmbExpInboxLedgerName.ValueMember = "$Name"
                End If
            Catch ex As Exception
            End Try
            '----------------------
            Try
                Dim dtExpGroupNew As New DataTable("dtExpNew")
                ' A new table is built on every call. Setting DataSource to Nothing first makes
                ' the combo drop its old binding before taking the new table, and the Catch leaves
                ' it unbound.
                If Not ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), " Groups ", txtIpAdd.Text, " $Name ", "", dtExpGroupNew, errmsg, "", "", txtPort.Text, "") Then
                    Label2.Text = "Please Check Tally."
                Else
                    If dtExpGroupNew.Rows.Count = 0 Then
                        Label2.Text = "Please Check Tally."
                    End If
                    cmbExpInboxGroupHead.DataSource = Nothing
                    cmbExpInboxGroupHead.DataSource = dtExpGroupNew
                    cmbExpInboxGroupHead.DisplayMember = "$Name"
                    cmbExpInboxGroupHead.ValueMember = "$Name"
                End If
            Catch ex As Exception
                cmbExpInboxGroupHead.DataSource = Nothing
            End Try
            '----------------------
            Try
                ' This table is not bound here. It supplies the grid's item combo for "Taxes and
                ' Expenses" rows. The ampersand in the group name is written as &amp;; keep that
                ' form when editing the filter.
                If Not ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", txtIpAdd.Text, "$Name,$Parent,$RateofTaxCalculation", " ($Parent='Duties &amp; Taxes' or $Parent like '%Expense%') order by $Name ", dtTaxesExpenceLedger, errmsg, "", "", txtPort.Text, "") Then
                    Label2.Text = "Please Check Tally."
                End If
            Catch ex As Exception
            End Try
            '----------------------
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Maps each voucher type selected in lvVoucherType to the chosen sale type.
    ''' </summary>
    Private Sub btUpdateVtype_Click(sender As System.Object, e As System.EventArgs) Handles btUpdateVtype.Click
        Try
            'Mapping in Database
            If cmbSaleType.Text = "" Or lvVoucherType.SelectedItems.Count = 0 Then
                MsgBox("Please Select SaleType and Voucher Type.")
                Exit Sub
            End If
            For i = 0 To lvVoucherType.SelectedItems.Count - 1
              Try
                ' Each selected entry is a DataRowView from the bound dtVoucherType, and its first
                ' column is taken as the voucher type name.
                Dim VoucherTypeName As String = DirectCast(lvVoucherType.SelectedItems(i), System.Data.DataRowView)(0).ToString
                ' Each item shows its own message box. An exception on one item is reported and
                ' the loop goes on to the next.
                If ObjConMod.SetMappedItems(VoucherTypeName, cmbSaleType.Text, txtUserID.Text, "ZedSaleType") Then
                    MsgBox(VoucherTypeName & " voucher type mapped with Zed Sales successfully.")
                Else
                    MsgBox("Sorry ! Unable to updated " & VoucherTypeName & ". Try Again.")
                End If
              Catch ex As Exception
                MsgBox("Sorry ! Unable to update voucher type. Try Again." & vbCrLf & ex.Message)
              End Try
            Next
        Catch ex As Exception

        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Each grid column has a single combo, so the combo's source is rebound every time the active
    ''' row changes.
    ''' </summary>
    Private Sub LvVoucherDetailSalesInbox_RowColChange(ByVal Sender As Object, ByVal e As FlexCell.Grid.RowColChangeEventArgs) Handles LvVoucherDetailSalesInbox.RowColChange
        Try
            With LvVoucherDetailSalesInbox
                ' Rows whose column 1 is empty keep whatever combo sources were bound before.
                If .Cell(.ActiveCell.Row, 1).Text = "" Then Exit Sub
                ' A "Taxes and Expenses" row offers tax and expense ledgers in column 2. Other
                ' rows offer items in column 2, units in column 4 and purchase ledgers in column
                ' 8.
                If .Cell(.ActiveCell.Row, 3).Text = "Taxes and Expenses" Then
                    LvVoucherDetailSalesInbox.ComboBox(2).DataSource = dtTaxesExpenceLedger
                    LvVoucherDetailSalesInbox.ComboBox(2).DisplayMember = "$Name"
                    LvVoucherDetailSalesInbox.ComboBox(2).ValueMember = "$Name"
                Else
                    LvVoucherDetailSalesInbox.ComboBox(2).DataSource = dtItems
                    LvVoucherDetailSalesInbox.ComboBox(2).DisplayMember = "$Name"
                    LvVoucherDetailSalesInbox.ComboBox(2).ValueMember = "$Name"
                    LvVoucherDetailSalesInbox.ComboBox(4).DataSource = dtUnits
                    LvVoucherDetailSalesInbox.ComboBox(4).DisplayMember = "$Name"
                    LvVoucherDetailSalesInbox.ComboBox(4).ValueMember = "$Name"
                    LvVoucherDetailSalesInbox.ComboBox(8).DataSource = dtPurchaseLedger
                    LvVoucherDetailSalesInbox.ComboBox(8).DisplayMember = "$Name"
                    LvVoucherDetailSalesInbox.ComboBox(8).ValueMember = "$Name"
                End If
            End With
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LvSalesOutBox_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles LvSalesOutBox.KeyDown
        Try
            Dim attachment As Integer
            ' Only Ctrl+E with no other modifier starts the export. The Integer is then tested as
            ' a Boolean, where 1 is true.
            If e.KeyCode = Keys.E AndAlso e.Modifiers = (Keys.Control) Then
                attachment = 1
            Else
                attachment = 0
            End If
            If attachment Then
                Do
                    ' Retry repeats the export after a failure. Cancel, or a successful export,
                    ' leaves the loop through Exit Do.
                    If ObjConMod.ExportToExcel(LvSalesOutBox, Label2) = False Then
                        If MsgBox("Unable to export. Try again", vbRetryCancel, _Company) = vbRetry Then
                            Continue Do
                        End If
                    End If
                    Exit Do
                Loop
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LvSalesOutBox_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles LvSalesOutBox.KeyPress
        Try
            ' Character 13 is the Enter key, which opens the invoice for the current outbox row
            ' with both ShowInvoice flags False.
            If e.KeyChar = Convert.ToChar(13) Then
                ShowInvoice(LvSalesOutBox, False, False)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub pnlSales_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlSales.MouseDown
        Drag_me = True
        ' Records the cursor's offset from the panel's top-left corner when the button is pressed.
        ' For example, a cursor at X 500 over a panel with Left 300 gives mousex 200.
        mousex = System.Windows.Forms.Cursor.Position.X - sender.left
        mousey = System.Windows.Forms.Cursor.Position.Y - sender.top
    End Sub
    Private Sub pnlSales_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlSales.MouseMove
        If Drag_me = True Then
            ' Keeping that offset makes the panel follow the cursor, so with the example above,
            ' moving the cursor to X 550 sets Left to 350.
            pnlSales.Top = System.Windows.Forms.Cursor.Position.Y - mousey
            pnlSales.Left = System.Windows.Forms.Cursor.Position.X - mousex
        End If
    End Sub
    Private Sub pnlSales_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlSales.MouseUp
        Drag_me = False
    End Sub

    Private Sub pnlSales_VisibleChanged(sender As Object, e As EventArgs) Handles pnlSales.VisibleChanged
        ' When the event is raised off the UI thread, UpdateSalesPanel is queued on the panel's
        ' thread with BeginInvoke and the handler returns without waiting.
        If pnlSales.InvokeRequired Then
            Dim d As New pnlSales_Delegate(AddressOf UpdateSalesPanel)
            pnlSales.BeginInvoke(d)
            Exit Sub
        End If
        UpdateSalesPanel()
    End Sub
    Private Sub UpdateSalesPanel()
        ' Processes pending window messages so that the panel's change in visibility is painted
        ' straight away.
        Application.DoEvents()
    End Sub
End Class
