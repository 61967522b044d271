' Handles form events for a sales-reporting screen and adds a ListView comparer. The report button
' flattens each row of LvSalesOutBox into one grid row per barcode and shows the grid, and a
' second button exports that grid with a retry prompt. Several checkbox handlers save per-user
' settings, keyed by txtUserID, either to the registry through the shared regKey field or through
' ObjConMod.SetConfigValues. Other handlers fill the ledger combo from the shared dt field, build
' a key table from ObjConMod.dtRoaster, and send an encrypted company-rename request whose
' response updates the company labels.
Imports Microsoft.Win32

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each delegate fixes a Sub signature with no return value; those that take ListView,
    ''' DataTable or Label ByRef let a target replace the caller's reference.
    ''' </summary>
    Private Delegate Sub ApiAccess_Delegate()
    Private Delegate Sub ListViewLedgerBalance_Delegate(ByRef Lv As ListView, ByRef dt As DataTable)
    Private Delegate Sub ListViewAddItem_Delegate(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
    Private Delegate Sub ListViewPostItem_Delegate(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String, ByVal ImgUrl As String)
    Private Delegate Sub ListViewNotification_Delegate(ByVal TransactionID As String, ByVal SUBJECT As String, ByVal DETAIL As String, ByVal vDATE As String, ByVal from As String, ByVal UserID As String)
    Private Delegate Sub ListViewAddSalesItem_Delegate(ByVal LEDGERNAME As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal NARRATION As String, ByVal GUID As String, ByVal VOUCHERNUMBER As String, ByVal PARENT As String, ByVal TAXNAME As String, ByVal TAXRATE As String, ByVal TAXAMOUNT As String, ByVal ITEM As String, ByVal UNIT As String, ByVal QTY As String, ByVal RATE As String, ByVal TAX As String, ByVal TAXPARENT As String, ByVal ITEMAMOUNT As String, ByVal BATCHNAME As String, ByVal GODOWNNAME As String, ByVal VOUCHERTYPE As String, ByVal ITEMDESC As String, ByVal REMARK As String)
    Private Delegate Sub ListViewSalesOutBoxZedSales_Delegate(ByVal Item As String, ByVal Qty As String, ByVal SaleFromCode As String, ByVal SalesToCode As String, ByVal ItemDesc As String, ByVal BatchDetail As String, ByVal VoucherNumber As String)
    Private Delegate Sub ListViewAddSalesRemark_Delegate(ByVal ColumnNo As String, ByVal REMARK As String)
    Private Delegate Sub ListViewSalesDetailAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As Label, ByVal ItemAmount As String)
    Private Delegate Sub ListViewSalesDetailInboxAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As Label, ByRef lblItemAmount As Label, ByRef lblItemDesc As Label)
    Private Delegate Sub ListViewVoucherInboxAddItem_Delegate(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal VOUCHERTYPE As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal CURRENCY As String, ByVal PAYMENTTYPE As String, ByVal NARRATION As String, ByVal VOUCHERGROUP As String, ByVal PAYMENTMODE As String, ByVal CHQNO As String, ByVal CHQDATE As String, ByVal VOUCHERDATE As String, ByVal TAXRATE As String, ByVal TAXPARENT As String, ByVal ITEMAMOUNT As String, ByVal FROMUSER As String, ByVal BATCHNAME As String, ByVal GODOWNNAME As String, ByVal ItemDesc As String, ByVal IMGURL As String, ByVal VoucherNumber As String)
    Private Delegate Sub ListViewVoucherOutboxAddItem_Delegate(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String, ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String, ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)
    Private Delegate Sub UpdateLabelText_Delegate(ByRef lblStatus As String)
    Private Delegate Sub ListViewSalesOutboxCount_Delegate(ByVal ItmIdx As Int32, ByVal CntAdd As Int32)
    Private Delegate Sub pnlSales_Delegate()
    Private Delegate Sub SetSelectedNotificationName_Delegate(ByVal StrStatus As String)
    Private Delegate Sub pnlLoading_Delegate()
    Private Delegate Sub ListViewAddPaymentItem_Delegate(ByRef LvOutbox As ListView, ByRef dt1 As DataTable, ByRef dtBank As DataTable, ByRef dtPayLedger As DataTable)
    Private Delegate Sub del()
    Private Delegate Sub LoadInvoiceThread_Delegate(ByVal LedgerName As String, ByVal vDate As String, ByVal vToDate As String)
    Private Delegate Sub LvFriendListLoad_Delegate(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String)

    ''' <summary>
    ''' Rebuilds gvSaleReport from scratch with one row per barcode found in LvSalesOutBox, then
    ''' shows the report panel; any exception abandons the build silently, leaving the rows written
    ''' so far and the panel hidden.
    ''' </summary>
    Private Sub btSaleReport_Click(sender As System.Object, e As System.EventArgs) Handles btSaleReport.Click
        Try
            With gvSaleReport
                Dim i As Integer = 0
                ' Row 1 is deleted on every pass because the rows below shift up after each
                ' delete, so a grid of 5 rows needs 4 deletes to leave only the header.
                For r As Integer = 1 To .Rows - 1
                    .Row(1).Delete()
                Next
                ' Two rows are kept: header row 0 and one blank row ready for the first entry;
                ' each entry later adds a row, so a blank trailing row always remains.
                .Rows = 2
                .Cols = 6
                ' Widths are percentages of the grid width; at a width of 1000, column 0 gets 50
                ' and the others 180 each.
                .Column(0).Width = Val(.Width * 5 / 100)
                .Column(1).Width = Val(.Width * 18 / 100)
                .Column(2).Width = Val(.Width * 18 / 100)
                .Column(3).Width = Val(.Width * 18 / 100)
                .Column(4).Width = Val(.Width * 18 / 100)
                .Column(4).Width = Val(.Width * 18 / 100)
                ' i starts at 0, so the header goes to row 0; afterwards i is both the serial
                ' number and the grid row index.
                .Cell(i, 0).Text = "Sno"
                .Cell(i, 1).Text = "IMEI No"
                .Cell(i, 2).Text = "Item Name"
                .Cell(i, 3).Text = "Invoice No"
                .Cell(i, 4).Text = "Invoice Date"
                .Cell(i, 5).Text = "Sale To Party"

                ' Unchecked reads barcodes from subitem 21; checked reads subitem 18, where each
                ' barcode entry carries extra fields after a ChrW(&HFF) separator.
                If ChkBatchIMEI.Checked = False Then
                    For l As Integer = 0 To LvSalesOutBox.Items.Count - 1
                        ' ChrW(&HFE) separates one barcode group per item, and the group index p
                        ' is matched to the p-th comma-separated item name in subitem 10.
                        Dim ObjBatchdetail() As String = LvSalesOutBox.Items(l).SubItems(21).Text.Split(ChrW(&HFE))
                        Dim Vdate As String = LvSalesOutBox.Items(l).SubItems(15).Text
                        For p As Integer = 0 To ObjBatchdetail.Length - 1
                            ' Empty groups and groups holding only a comma have no barcodes and
                            ' are skipped.
                            If Not (ObjBatchdetail(p).ToString = "" Or ObjBatchdetail(p).Trim.ToString = ",") Then

                                ' A group such as "A1,A2" yields two report rows that share the
                                ' same item, invoice and party.
                                Dim strBarcode() As String = ObjBatchdetail(p).Split(",")

                                For my As Integer = 0 To strBarcode.Length - 1
                                    ' Empty pieces produced by doubled or trailing commas are
                                    ' skipped, so they neither use up a serial number nor add a
                                    ' row.
                                    If Not (strBarcode(my) = "" Or strBarcode(my) = ",") Then
                                        i = i + 1
                                        .Cell(i, 0).Text = i
                                        .Cell(i, 1).Text = strBarcode(my)
                                        ' There must be at least as many item names as barcode
                                        ' groups; otherwise the index throws and the empty Catch
                                        ' ends the build.
                                        .Cell(i, 2).Text = LvSalesOutBox.Items(l).SubItems(10).Text.Split(",")(p)
                                        .Cell(i, 3).Text = LvSalesOutBox.Items(l).SubItems(5).Text
                                        ' The voucher date is read as YYYYMMDD and shown as
                                        ' DD-MM-YYYY; for example, "abcdefgh" becomes
                                        ' "gh-ef-abcd".
                                        .Cell(i, 4).Text = Mid(Vdate, 7, 2) & "-" & Mid(Vdate, 5, 2) & "-" & Mid(Vdate, 1, 4)
                                        .Cell(i, 5).Text = LvSalesOutBox.Items(l).SubItems(0).Text
                                        ' The row is added after writing, so the next i always
                                        ' points at an existing blank row.
                                        .Rows += 1
                                    End If
                                Next

                            End If
                        Next
                    Next
                Else
                    For l As Integer = 0 To LvSalesOutBox.Items.Count - 1
                        ' Same flow as the unchecked branch, but it reads subitem 18 instead of
                        ' subitem 21.
                        Dim ObjBatchdetail() As String = LvSalesOutBox.Items(l).SubItems(18).Text.Split(ChrW(&HFE))
                        Dim Vdate As String = LvSalesOutBox.Items(l).SubItems(15).Text
                        For p As Integer = 0 To ObjBatchdetail.Length - 1
                            If Not (ObjBatchdetail(p).ToString = "" Or ObjBatchdetail(p).Trim.ToString = ",") Then

                                Dim strBarcode() As String = ObjBatchdetail(p).Split(",")

                                For my As Integer = 0 To strBarcode.Length - 1
                                    ' Only the segment before ChrW(&HFF) is tested and shown; for
                                    ' "X1" & ChrW(&HFF) & "rest", the report shows X1.
                                    If Not (strBarcode(my).Split(ChrW(&HFF))(0) = "" Or strBarcode(my).Split(ChrW(&HFF))(0) = ",") Then
                                        i = i + 1
                                        .Cell(i, 0).Text = i
                                        .Cell(i, 1).Text = strBarcode(my).Split(ChrW(&HFF))(0)
                                        .Cell(i, 2).Text = LvSalesOutBox.Items(l).SubItems(10).Text.Split(",")(p)
                                        .Cell(i, 3).Text = LvSalesOutBox.Items(l).SubItems(5).Text
                                        .Cell(i, 4).Text = Mid(Vdate, 7, 2) & "-" & Mid(Vdate, 5, 2) & "-" & Mid(Vdate, 1, 4)
                                        .Cell(i, 5).Text = LvSalesOutBox.Items(l).SubItems(0).Text
                                        .Rows += 1
                                    End If
                                Next

                            End If
                        Next
                    Next

                End If

            End With
            ' Reached only when the whole build finishes without an exception.
            pnlSaleReport.Visible = True
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Repeats the export until it returns True or the user picks Cancel; the success message
    ''' appears only after a True result.
    ''' </summary>
    Private Sub Button20_Click_1(sender As System.Object, e As System.EventArgs) Handles Button20.Click
        Try
            Do While (ObjConMod.GridExportToExcel(gvSaleReport, Label2) = False)
                If MsgBox("Unable to export. Try again", MsgBoxStyle.RetryCancel, _Company) = MsgBoxResult.Retry Then
                Else
                    ' Cancel returns here and skips the success message.
                    Return
                End If
            Loop
            MsgBox("Exported successfully.")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Mirrors the trimmed voucher number into the label on every text change.
    ''' </summary>
    Private Sub txtVoucherNumberSalesOutbox_TextChanged(sender As System.Object, e As System.EventArgs) Handles txtVoucherNumberSalesOutbox.TextChanged
        lblVoucherNumberSalesOutbox.Text = txtVoucherNumberSalesOutbox.Text.Trim
    End Sub

    ''' <summary>
    ''' Lists the dtRoaster rows whose CompanyID equals the entered user ID, each paired with an
    ''' encrypted key, in gvZedItemDetail.
    ''' </summary>
    Private Sub Button19_Click_2(sender As System.Object, e As System.EventArgs) Handles Button19.Click
        Try
            Dim dtReg As New DataTable("dtTempRoaster")
            dtReg.Columns.Add("ToParty", GetType(String))
            dtReg.Columns.Add("FromParty", GetType(String))
            dtReg.Columns.Add("PartyName", GetType(String))
            dtReg.Columns.Add("APIKey", GetType(String))

            Dim dr As DataRow
            Dim drFnd() As DataRow
            ' Single quotes are doubled because DataTable.Select treats the quote as a string
            ' delimiter in its filter expression.
            drFnd = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "'")

            If drFnd.Length > 0 Then
                Dim Tcnt As Integer = 0
                For Each dr1 As DataRow In drFnd
                    dr = dtReg.NewRow
                    dr("ToParty") = dr1("LedgerID")
                    dr("FromParty") = dr1("CompanyID")
                    dr("PartyName") = dr1("LedgerName")
                    ' The key encrypts CompanyID, LedgerID and the GetHDSno result, joined by "#".
                    dr("APIKey") = ObjConMod.EncryptWithKey(dr1("CompanyID") & "#" & dr1("LedgerID") & "#" & ObjConMod.GetHDSno(), "YOUR_ENCRYPTION_KEY")
                    dtReg.Rows.Add(dr)
                Next

            End If
            ' The grid is filled even when nothing matched, so an empty table replaces the
            ' previous listing.
            ObjConMod.FillGrid(dtReg, gvZedItemDetail)

        Catch ex As Exception

        End Try
    End Sub
    Private Sub ChkZedSalesPost_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChkZedSalesPost.CheckedChanged
        ' The key at _RegPath must already exist under the current user's hive, because OpenSubKey
        ' does not create it; the value name is prefixed with the user ID, so each user keeps
        ' their own setting.
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
        If ChkZedSalesPost.Checked Then
            regKey.SetValue(txtUserID.Text & "chkZedPost", "True")
        Else
            regKey.SetValue(txtUserID.Text & "chkZedPost", "False")
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the posting checkbox, stored under the value name suffix "chkMatchQty".
    ''' </summary>
    Private Sub ChkMatchQtyZed_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChkMatchQtyZed.CheckedChanged
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
        If ChkMatchQtyZed.Checked Then
            regKey.SetValue(txtUserID.Text & "chkMatchQty", "True")
        Else
            regKey.SetValue(txtUserID.Text & "chkMatchQty", "False")
        End If
    End Sub

    ''' <summary>
    ''' Fills the ledger combo with at most 25 MasterType 2 records, narrowed to names that start
    ''' with the typed text when the combo is not blank.
    ''' </summary>
    Private Sub btSelectLedger_Click(sender As System.Object, e As System.EventArgs) Handles btSelectLedger.Click
        Try
            Dim cnt As Integer = 0
            Dim iCount As Integer = 0
            Dim strError As String = ""
            Dim SelectedCmpName As String = ""
            SelectedCmpName = CmbCompany.Text

            ' The typed text is encoded, has its quotes doubled and gets "*" appended as the
            ' wildcard for a prefix match; ipadd is split on ChrW(&HFE), and its second part is
            ' passed before its first.
            If ObjConMod.PullDataFromBusy(txtIpAdd.Text, "Master1", txtIpAdd.Text, _
                                          "Name as [$Name],Code as [$Masterid]", _
                                          IIf(cmbLedgerName.Text.Trim = "", " where MasterType=2 order by Name", _
                                          " where MasterType=2 and (Name like '" & ObjConMod.ConverToEncodeBusy(cmbLedgerName.Text.Trim).Replace("'", "''") & "*' ) order by Name"), _
                                          dt, strError, "", "", ipadd.Split(ChrW(&HFE))(1), ipadd.Split(ChrW(&HFE))(0), " Top 25 ", FIObj) = False Then
                ' On a False result the error text is shown, and the combo keeps its previous data
                ' source.
                Label2.Text = strError
                Exit Sub
            Else
                ' Display and value members use the "$Name" and "$Masterid" aliases from the
                ' select list.
                cmbLedgerName.DataSource = dt
                cmbLedgerName.DisplayMember = "$Name"
                cmbLedgerName.ValueMember = "$Masterid"
            End If
        Catch
            Label2.Text = "Please check Busy."
        End Try
    End Sub

    Private Sub cmbLedgerName_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles cmbLedgerName.KeyPress
    End Sub

    Private Sub ChkMultiplePurchaseLedger_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChkMultiplePurchaseLedger.CheckedChanged
        Try
            ' Saves "Y" or "N" keyed by user ID and the party label's Tag; a failure leaves the
            ' checkbox changed but unsaved, with no message.
            ObjConMod.SetConfigValues("MultiPurchaseLedger", IIf(ChkMultiplePurchaseLedger.Checked, "Y", "N"), txtUserID.Text, lblPartyNameSalesInbox.Tag)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btUpdateCompName_Click(sender As System.Object, e As System.EventArgs) Handles btUpdateCompName.Click
        Try

            ' A blank name ends the handler before any prompt or request.
            If txtCompName.Text.Trim = "" Then Exit Sub

            If MsgBox("Are you sure, you want to change company name?", MsgBoxStyle.YesNo, ) = MsgBoxResult.No Then
                Exit Sub
            End If

            ' The request carries the stored login pair, the target user ID and the new name, and
            ' reqtype selects the rename action.
            jsonString = "{""reqtype"":""updatecompname"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requserid"":""" & txtUserID.Text & """,""newcompname"":""" & txtCompName.Text & """}"

            ' The request is encrypted before sending, and the response is decrypted before
            ' parsing, with the same key.
            Dim resjson = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
            Dim jresult As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(ObjConMod.DecryptWithKey(resjson, "YOUR_ENCRYPTION_KEY"))
            Dim strResponse As String = jresult.SelectToken("response").ToString()

            ' Surrounding quotes are trimmed and the comparison ignores case, so "ok" and "\"OK\""
            ' both count as success.
            If strResponse.Trim(""""c).ToUpper = "OK" Then
                lblCmpName.Text = txtCompName.Text
                CmbCompany.Text = txtCompName.Text
                ' Each "&" is doubled so the label shows a literal ampersand instead of treating
                ' it as a mnemonic marker.
                lblCmpName.Text = CmbCompany.Text.Replace("&", "&&")
                MsgBox("Updated Successfully.")
            Else
                MsgBox("Sorry! Failed to update. Please check input or check internet.")
            End If

        Catch ex As Exception
            ' Parse, network and missing-token errors all end in the same failure message as an
            ' explicit non-OK response.
            MsgBox("Sorry! Failed to update. Please check input or check internet.")
        End Try
    End Sub

    Private Sub Button36_Click(sender As System.Object, e As System.EventArgs) Handles Button36.Click
        ' Toggles the sales inbox panel between filling its container and its designed bounds.
        If pnlSalesInbox.Dock = DockStyle.None Then
            pnlSalesInbox.Dock = DockStyle.Fill
        Else
            pnlSalesInbox.Dock = DockStyle.None
        End If
    End Sub


End Class
''' <summary>
''' Orders ListView items by the text of one subitem, for use as a ListView sort comparer.
''' </summary>
Friend Class ListViewItemDateComparerBusy
    Implements System.Collections.IComparer
    Private col As Integer
    ''' <summary>
    ''' The constructor always overwrites this default.
    ''' </summary>
    Private _sort As SortOrder = SortOrder.Ascending
    Public Sub New(ByVal column As Integer, ByVal sort As SortOrder)
        col = column
        _sort = sort
    End Sub
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim returnVal As Integer = -1
        Dim d1 As String = CType(x, ListViewItem).SubItems(col).Text
        Dim d2 As String = CType(y, ListViewItem).SubItems(col).Text
        ' Compares as strings rather than dates, so dates sort in time order only when their text
        ' does, as YYYYMMDD does; DD-MM-YYYY would sort by day first.
        returnVal = String.Compare(d1, d2)
        If _sort = SortOrder.Descending Then
            ' Negating the result reverses the order for descending sorts, and an equal pair stays
            ' at 0.
            returnVal *= -1
        End If
        Return returnVal
    End Function
End Class
