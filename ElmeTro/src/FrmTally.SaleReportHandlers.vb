' Builds a sale report grid from the sales outbox list and wires up several smaller form handlers.
' The report handler reads each outbox row's IMEI column, which holds one group per item, and
' writes one grid row per barcode. The export handler then sends that grid to Excel. Other
' handlers save per-user checkbox settings to the registry, pull ledgers and groups from Tally to
' fill combo boxes, edit the selected expense line, cache proof images, and rename the company
' through the web API. Most handlers swallow exceptions, so a failure simply leaves the screen as
' it was.
Imports System.IO
Imports System.Threading.Thread
Imports System.Runtime.InteropServices
Imports System.Data.SQLite
Imports System.ComponentModel
Imports Newtonsoft.Json.JsonConvert
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Web
Imports Microsoft.Win32

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form


    Private Delegate Sub ListViewLedgerBalance_Delegate(ByRef Lv As ListView, ByRef dt As DataTable)


    Private Delegate Sub ListViewAddItem_Delegate(Ledger As String, Amount As String, Parent As String, Transby As String, Chno As String, ChDate As String)
    Private Delegate Sub ListViewAddPaymentItem_Delegate(ByRef LvOutbox As ListView, ByRef dt1 As DataTable, ByRef dtBank As DataTable, ByRef dtPayLedger As DataTable)

    Private Delegate Sub ApiAccess_Delegate()
    Private Delegate Sub ListViewNotification_Delegate(TransactionID As String, SUBJECT As String, DETAIL As String, vDATE As String, from As String, UserID As String)

    Private Delegate Sub ListViewPostItem_Delegate(Ledger As String, Amount As String, Parent As String, Transby As String, Chno As String, ChDate As String, ImgUrl As String)

    Private Delegate Sub ListViewAddSalesItem_Delegate(LEDGERNAME As String, vDATE As String, AMOUNT As String, NARRATION As String, GUID As String, VOUCHERNUMBER As String, PARENT As String, TAXNAME As String, TAXRATE As String, TAXAMOUNT As String, ITEM As String, UNIT As String, QTY As String, RATE As String, TAX As String, TAXPARENT As String, ITEMAMOUNT As String, BATCHNAME As String, GODOWNNAME As String, VOUCHERTYPE As String, ITEMDESC As String, REMARK As String)

    Private Delegate Sub ListViewAddSalesRemark_Delegate(ColumnNo As String, REMARK As String)

    Private Sub btSaleReport_Click(sender As Object, e As EventArgs) Handles btSaleReport.Click
        Try

            With gvSaleReport
                ' The upper bound is evaluated once, so deleting row 1 that many times strips
                ' every data row and leaves only the header.
                For R = 1 To .Rows - 1
                    .Row(1).Delete()
                Next
                ' The grid starts as a header plus one blank row; the loops below add one row
                ' after each one they fill, so a blank row always trails.
                .Rows = 2
                .Cols = 6
                ' Column 0 gets 5% of the grid width and the five data columns get 18% each, so
                ' 95% is used in total.
                .Column(0).Width = Val(gvSaleReport.Width * 5 / 100)
                .Column(1).Width = Val(gvSaleReport.Width * 18 / 100)
                .Column(2).Width = Val(gvSaleReport.Width * 18 / 100)
                .Column(3).Width = Val(gvSaleReport.Width * 18 / 100)
                .Column(4).Width = Val(gvSaleReport.Width * 18 / 100)
                .Column(5).Width = Val(gvSaleReport.Width * 18 / 100)

                Dim I As Integer = 0
                .Cell(I, 0).Text = "Sno"
                .Cell(I, 1).Text = "IMEI No"
                .Cell(I, 2).Text = "Item Name"
                .Cell(I, 3).Text = "Invoice No"
                .Cell(I, 4).Text = "Invoice Date"
                .Cell(I, 5).Text = "Sale To Party"
                ' The two branches differ only in the source column and in how a barcode is read.
                ' Non-batch mode reads subitem 21 and takes plain barcodes; batch mode reads
                ' subitem 18 and keeps the part of each barcode before the ÿ separator.
                If Not (ChkBatchIMEI.Checked) Then
                    For G = 0 To LvSalesOutBox.Items.Count - 1
                        ' The þ separator splits the column into per-item groups. Group index d
                        ' must line up with the d-th comma-separated name in subitem 10, which is
                        ' used below.
                        Dim IMeiArr() As String = LvSalesOutBox.Items(G).SubItems(21).Text.Split("þ"c)

                        Dim Invdate As String = LvSalesOutBox.Items(G).SubItems(15).Text
                        For d = 0 To IMeiArr.Length - 1

                            ' Empty groups and groups that hold only a comma are skipped, but
                            ' index d still advances so item names stay aligned.
                            If Not (IMeiArr(d).ToString = "" Or IMeiArr(d).Trim.ToString = ",") Then

                                Dim BarCode() As String = IMeiArr(d).Split(",")
                                For C = 0 To BarCode.Length - 1
                                    If Not (BarCode(C) = "" Or BarCode(C) = ",") Then
                                        I = I + 1
                                        .Cell(I, 0).Text = I
                                        .Cell(I, 1).Text = BarCode(C)
                                        ' If subitem 10 has fewer names than there are IMEI
                                        ' groups, this raises an exception. The empty Catch then
                                        ' ends the fill, and the panel is never shown.
                                        .Cell(I, 2).Text = LvSalesOutBox.Items(G).SubItems(10).Text.Split(",")(d)
                                        .Cell(I, 3).Text = LvSalesOutBox.Items(G).SubItems(5).Text
                                        ' Invdate is read as yyyymmdd. Characters 7–8, 5–6 and 1–4
                                        ' are rearranged into dd-mm-yyyy.
                                        .Cell(I, 4).Text = Mid(Invdate, 7, 2) & "-" & Mid(Invdate, 5, 2) & "-" & Mid(Invdate, 1, 4)
                                        .Cell(I, 5).Text = LvSalesOutBox.Items(G).SubItems(0).Text

                                        .Rows = .Rows + 1
                                    End If
                                Next
                            End If
                        Next
                    Next
                Else

                    For G = 0 To LvSalesOutBox.Items.Count - 1
                        Dim IMeiArr() As String = LvSalesOutBox.Items(G).SubItems(18).Text.Split("þ"c)

                        Dim Invdate As String = LvSalesOutBox.Items(G).SubItems(15).Text
                        For d = 0 To IMeiArr.Length - 1

                            If Not (IMeiArr(d).ToString = "" Or IMeiArr(d).Trim.ToString = ",") Then

                                Dim BarCode() As String = IMeiArr(d).Split(",")
                                For C = 0 To BarCode.Length - 1

                                    ' A batch entry may carry extra fields after ÿ; only the first
                                    ' field is treated as the IMEI, and an entry whose first field
                                    ' is empty is skipped.
                                    If Not (BarCode(C).Split("ÿ"c)(0) = "" Or BarCode(C).Split("ÿ"c)(0) = ",") Then
                                        I = I + 1
                                        .Cell(I, 0).Text = I
                                        .Cell(I, 1).Text = BarCode(C).Split("ÿ"c)(0)
                                        .Cell(I, 2).Text = LvSalesOutBox.Items(G).SubItems(10).Text.Split(",")(d)
                                        .Cell(I, 3).Text = LvSalesOutBox.Items(G).SubItems(5).Text
                                        .Cell(I, 4).Text = Mid(Invdate, 7, 2) & "-" & Mid(Invdate, 5, 2) & "-" & Mid(Invdate, 1, 4)
                                        .Cell(I, 5).Text = LvSalesOutBox.Items(G).SubItems(0).Text

                                        .Rows = .Rows + 1
                                    End If
                                Next
                            End If
                        Next
                    Next

                End If
            End With
            ' The panel is shown only when the whole fill completes without an exception.
            pnlSaleReport.Visible = True
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button20_Click_1(sender As Object, e As EventArgs) Handles Button20.Click
        Try
Aa:
            ' GridExportToExcel reports failure by returning False. Choosing Retry jumps back to
            ' the label and repeats the export until it succeeds or the user cancels.
            If Not ObjConMod.GridExportToExcel(gvSaleReport, Label2) Then
                If MsgBox("Unable to export. Try again", vbRetryCancel, _Company) = MsgBoxResult.Retry Then
                    GoTo Aa
                End If
            Else
                MsgBox("Exported successfully.")
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtVoucherNumberSalesOutbox_TextChanged(sender As Object, e As EventArgs) Handles txtVoucherNumberSalesOutbox.TextChanged

        ' Mirrors the trimmed voucher number into the label on every keystroke.
        lblVoucherNumberSalesOutbox.Text = txtVoucherNumberSalesOutbox.Text.Trim()
    End Sub

    Private Sub Button19_Click_2(sender As Object, e As EventArgs) Handles Button19.Click
        Try
            Dim dtTempRoaster As New DataTable("dtTempRoaster")

            dtTempRoaster.Columns.Add("ToParty", GetType(String))
            dtTempRoaster.Columns.Add("FromParty", GetType(String))
            dtTempRoaster.Columns.Add("PartyName", GetType(String))
            dtTempRoaster.Columns.Add("APIKey", GetType(String))

            Dim DR() As DataRow
            ' Roaster rows are filtered by the current user ID as CompanyID. Single quotes are
            ' doubled so the value stays a valid DataTable.Select string literal.
            DR = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text.Replace("'", "''") & "'")
            Dim I As Integer
            If DR.Length > 0 Then
                I = 0
                For Each ROW As DataRow In DR


                    Dim nRow As DataRow = dtTempRoaster.NewRow()
                    nRow("ToParty") = ROW("LedgerID")
                    nRow("FromParty") = ROW("CompanyID")
                    nRow("PartyName") = ROW("LedgerName")
                    ' The API key is the encrypted string CompanyID#LedgerID#<GetHDSno result>, so
                    ' each key is tied to one company, one ledger and the value GetHDSno returns.
                    nRow("APIKey") = ObjConMod.EncryptWithKey(ROW("CompanyID") & "#" & ROW("LedgerID") & "#" & ObjConMod.GetHDSno(), "YOUR_ENCRYPTION_KEY")
                    dtTempRoaster.Rows.Add(nRow)
                    I = I + 1
                Next
            End If


            ' The grid is refilled even when no roaster rows match, so it then shows only the four
            ' empty columns.
            ObjConMod.FillGrid(dtTempRoaster, gvZedItemDetail)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ChkZedSalesPost_CheckedChanged(sender As Object, e As EventArgs) Handles ChkZedSalesPost.CheckedChanged
        ' The key is opened writable on each change. The value name is prefixed with the user ID,
        ' so each user keeps a separate True/False setting.
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
        If ChkZedSalesPost.Checked Then
            regKey.SetValue(txtUserID.Text & "chkZedPost", "True")
        Else
            regKey.SetValue(txtUserID.Text & "chkZedPost", "False")

        End If
    End Sub

    Private Sub ChkMatchQtyZed_CheckedChanged(sender As Object, e As EventArgs) Handles ChkMatchQtyZed.CheckedChanged
        ' Same per-user registry pattern as the Zed post checkbox, stored under the user ID plus
        ' chkMatchQty.
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
        If ChkMatchQtyZed.Checked Then
            regKey.SetValue(txtUserID.Text & "chkMatchQty", "True")
        Else
            regKey.SetValue(txtUserID.Text & "chkMatchQty", "False")

        End If
    End Sub

    Private Sub btSelectLedger_Click(sender As Object, e As EventArgs) Handles btSelectLedger.Click
        Try
            Dim I As Integer = 0
            Dim BasicCnt As Integer = 0
            Dim msg As String = ""
            Dim mess As String = ""
            Dim Com As String = ""
            Com = CmbCompany.Text

            ' Asks Tally for at most 25 ledgers whose encoded name begins with the typed text,
            ' ordered by name. The result lands in the shared dt table, and msg carries the
            ' failure text.
            If Not ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", txtIpAdd.Text, "$Name,$Masterid", IIf(cmbLedgerName.Text.Trim = " order by $Name", "", "($Name like '" & ObjConMod.ConverToEncode(cmbLedgerName.Text.Trim) & "%' ) order by $Name"), dt, msg, "", "", CInt(txtPort.Text), " Top 25 ") Then
                Label2.Text = msg
            Else
                cmbLedgerName.DataSource = dt
                cmbLedgerName.DisplayMember = "$Name"
                ' The combo shows ledger names but yields $Masterid as its value.
                cmbLedgerName.ValueMember = "$Masterid"
            End If
        Catch ex As Exception
            Label2.Text = "Please check Tally."
        End Try
    End Sub

    Private Sub cmbLedgerName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cmbLedgerName.KeyPress
    End Sub

    Private Sub ChkMultiplePurchaseLedger_CheckedChanged(sender As Object, e As EventArgs) Handles ChkMultiplePurchaseLedger.CheckedChanged
        Try
            ' The Y/N flag is stored per user ID and per the party held in the sales inbox label's
            ' Tag.
            Call ObjConMod.SetConfigValues("MultiPurchaseLedger", IIf(ChkMultiplePurchaseLedger.Checked, "Y", "N"), txtUserID.Text, lblPartyNameSalesInbox.Tag)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub Button32_Click(sender As Object, e As EventArgs) Handles Button32.Click
        Try
            PnlRejectStatus.Visible = True
            ' Opens the reject panel and puts the cursor in the reason box so a reason can be
            ' typed straight away.
            txtRejectReason.Focus()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub Button33_Click(sender As Object, e As EventArgs) Handles Button33.Click
        Try
            PnlRejectStatus.Visible = False
            ' Hiding the panel also clears the reason, so a later reject starts empty.
            txtRejectReason.Text = ""
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lblLoadImg_Click(sender As Object, e As EventArgs) Handles lblLoadImg.Click

    End Sub

    Private Sub Button35_Click(sender As Object, e As EventArgs) Handles Button35.Click
        Try
            ' With nothing selected, SelectedItems(0) throws, and the Catch shows the same prompt
            ' as a False result.
            If Not UpdateExpEditItem(LvVoucherDetailInbox.SelectedItems(0)) Then

                Label2.Text = "Please select an item."
            End If
        Catch ex As Exception
            Label2.Text = "Please select an item."
        End Try
    End Sub
    ''' <summary>
    ''' Copies the expense editor fields into the given list item: ledger into column 0, amount into
    ''' column 1, group head into column 3. These are the same columns LoadExpGroup reads back. It
    ''' returns True only if all three assignments succeed; a failure partway leaves the earlier
    ''' columns already changed.
    ''' </summary>
    Private Function UpdateExpEditItem(ByRef Lv As ListViewItem) As Boolean
        UpdateExpEditItem = False
        Try
            Lv.Text = cmbExpInboxLedgerName.Text
            Lv.SubItems(1).Text = txtExpInboxAmount.Text
            Lv.SubItems(3).Text = cmbExpInboxGroupHead.Text
            UpdateExpEditItem = True

        Catch ex As Exception

        End Try

    End Function
    Private Sub Button34_Click(sender As Object, e As EventArgs) Handles Button34.Click
        pnlImg.Visible = False
    End Sub

    Private Sub picProof_LoadCompleted(sender As Object, e As AsyncCompletedEventArgs) Handles picProof.LoadCompleted
        Try
            ' The image is cached under the local folder's ExpImages subfolder, named by the
            ' picture box Tag. Backslashes are swapped for the platform's directory separator.
            Dim fl As String = Path.Combine(ObjConMod.LocalFolder, "ExpImages", picProof.Tag).Replace("\"c, Path.DirectorySeparatorChar)
            ' An image is saved only once. On later loads of an already cached file, the picture
            ' box is not resized to the image.
            If Not System.IO.File.Exists(fl) Then
                picProof.Image.Save(fl)
                picProof.Width = picProof.Image.Width
                picProof.Height = picProof.Image.Height
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button21_Click_2(sender As Object, e As EventArgs) Handles Button21.Click
        LoadExpGroup()
    End Sub
    ''' <summary>
    ''' Fills both expense combos from Tally and then selects the values of the chosen inbox line.
    ''' An empty result still rebinds the combo after warning the user.
    ''' </summary>
    Private Sub LoadExpGroup()
        Try
            Dim msg As String = ""
            ' Only ledgers whose parent group contains "expense" are pulled, ordered by name.
            If Not ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), "Ledger", txtIpAdd.Text, "$Name,$Parent", " $Parent like '%expense%' order by $Name", dtExpLedger, msg, "", "", CInt(txtPort.Text), "") Then
                MsgBox("Please Check Tally.")
            Else
                ' Binding a new DataSource resets the combo text, so the typed text is saved first
                ' and put back afterwards.
                Dim s As String = cmbExpInboxLedgerName.Text
                If dtExpLedger.Rows.Count = 0 Then
                    MsgBox("Please Check Tally.")

                End If
                cmbExpInboxLedgerName.DataSource = dtExpLedger
                cmbExpInboxLedgerName.DisplayMember = "$Name"
                cmbExpInboxLedgerName.ValueMember = "$Name"
                cmbExpInboxLedgerName.Text = s
            End If

            ' All Tally groups are pulled, without a filter, into dtExpGroup.
            If Not ObjConMod.PullData(ObjConMod.ConverToEncode(CmbCompany.Text), " Groups ", txtIpAdd.Text, "$Name", "", dtExpGroup, msg, "", "", CInt(txtPort.Text), "") Then
                MsgBox("Please Check Tally.")
            Else
                Dim s2 As String = cmbExpInboxGroupHead.Text
                If dtExpGroup.Rows.Count = 0 Then
                    MsgBox("Please Check Tally.")

                End If
                ' Clearing DataSource first forces the combo to rebind even when dtExpGroup is the
                ' same table object as before.
                cmbExpInboxGroupHead.DataSource = Nothing
                cmbExpInboxGroupHead.DataSource = dtExpGroup
                cmbExpInboxGroupHead.DisplayMember = "$Name"
                cmbExpInboxGroupHead.ValueMember = "$Name"
                cmbExpInboxGroupHead.Text = s2
            End If


            ' These lines overwrite the restored text with columns 0 and 3 of the selected inbox
            ' line. With no selection they throw after both combos are already filled.
            cmbExpInboxLedgerName.Text = LvVoucherDetailInbox.SelectedItems(0).SubItems(0).Text
            cmbExpInboxGroupHead.Text = LvVoucherDetailInbox.SelectedItems(0).SubItems(3).Text

        Catch ex As Exception

        End Try
    End Sub
    Private Sub btUpdateCompName_Click(sender As Object, e As EventArgs) Handles btUpdateCompName.Click
        Try
            If txtCompName.Text.Trim = "" Then
                Exit Sub
            End If
            If MsgBox("Are you sure, you want to change company name?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Exit Sub
            End If

            ' The request is assembled by string concatenation, using the global login
            ' credentials, the target user ID and the new name.
            jsonString = "{""reqtype"":""updatecompname"",""userid"":""" + ObjConMod.GlobleEMail + """,""passwd"":""" + ObjConMod.GloblePass + """,""requserid"":""" + txtUserID.Text + """,""newcompname"":""" + txtCompName.Text + """}"

            Dim strJson As String = _
             ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
            ' The reply is decrypted with the same key and parsed. Its "response" token, with
            ' surrounding quotes trimmed and compared case-insensitively, must equal OK.
            Dim JsonObject As JObject = JObject.Parse(ObjConMod.DecryptWithKey(strJson, "YOUR_ENCRYPTION_KEY"))
            Dim newStatus As String = JsonObject.SelectToken("response").ToString
            If newStatus.Trim(""""c).ToUpper = "OK" Then
                lblCmpName.Text = txtCompName.Text
                CmbCompany.Text = txtCompName.Text
                ' This final assignment replaces the one two lines above; doubling & stops the
                ' label from treating it as a mnemonic prefix.
                lblCmpName.Text = CmbCompany.Text.Replace("&", "&&")

                MsgBox("Updated Successfully.")
            Else
                MsgBox("Sorry! Failed to update. Please check input or check internet.")
            End If

        Catch ex As Exception
            ' Network, decryption and parse errors all end here with the same message as a non-OK
            ' reply.
            MsgBox("Sorry! Failed to update. Please check input or check internet.")
        End Try
    End Sub

    Private Sub Button36_Click(sender As Object, e As EventArgs) Handles Button36.Click
        ' Toggles the sales inbox panel between filling the form and its own fixed size.
        If pnlSalesInbox.Dock = DockStyle.None Then
            pnlSalesInbox.Dock = DockStyle.Fill
        Else
            pnlSalesInbox.Dock = DockStyle.None
        End If
    End Sub


End Class
