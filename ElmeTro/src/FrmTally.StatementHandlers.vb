' Checks the IMEIs of fetched sales vouchers against the Zed service, sends ledger statements and
' statement requests over XMPP, saves a few per-user options, and exports result grids to Excel.
' Button31 reads the sales list view into parallel arrays indexed by row and sends all IMEIs in
' one call. It then fills gvZedItemDetail from the JSON reply, using those arrays to link each
' IMEI back to its voucher and party. BtSendStatement fetches a ledger from Tally, sends it to the
' JID held in its Tag, then removes the answered notification from both the notification file and
' LvNotification. Most errors fall into empty Catch blocks and show no message.
Imports agsXMPP
Imports System.IO
Imports Microsoft.Win32
Imports System.Web.HttpUtility
Imports Newtonsoft.Json.Linq

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every voucher row adds its IMEIs to one validation request; sVchnos, sPartys, sPartysCode
    ''' and sImeis share the row index, so a returned IMEI can be traced back to its invoice and
    ''' party.
    ''' </summary>
    Private Sub Button31_Click(sender As Object, e As EventArgs) Handles Button31.Click
        Try

            If LvSalesOutBox.Items.Count = 0 Then
                MsgBox("Please fetch voucher first then try again.")
                Exit Sub
            End If
            ' Declared with upper bound Count, so each array has one more slot than there are
            ' rows; that last slot stays Nothing and the join loop below stops on it.
            Dim sVchnos(LvSalesOutBox.Items.Count) As String
            Dim sPartys(LvSalesOutBox.Items.Count) As String
            Dim sPartysCode(LvSalesOutBox.Items.Count) As String
            Dim sImeis(LvSalesOutBox.Items.Count) As String
            Dim i As Integer = 0
            For i = 0 To LvSalesOutBox.Items.Count - 1
                sVchnos(i) = LvSalesOutBox.Items(i).SubItems(5).Text
                sPartys(i) = LvSalesOutBox.Items(i).Text
                sPartysCode(i) = GetMappedItems(sPartys(i), txtUserID.Text, "ZedSaleCode")
                ' Without batch mode the IMEIs are read as they stand from column 21. In batch
                ' mode, column 18 holds comma-separated entries whose IMEI is the text before "ÿ".
                ' "þ" markers are stripped in both cases.
                If ChkBatchIMEI.Checked = False Then
                    sImeis(i) = LvSalesOutBox.Items(i).SubItems(21).Text.Replace("þ", "")
                Else
                    Dim arrTempImei() As String = LvSalesOutBox.Items(i).SubItems(18).Text.Replace("þ", "").Split(",")
                    Dim j As Integer = 0
                    For j = 0 To arrTempImei.Length - 1
                        ' Blank pieces, such as the empty one after a trailing comma, are skipped;
                        ' each kept IMEI is followed by a comma.
                        If arrTempImei(j).ToString.Split("ÿ")(0).Trim <> "" Then
                            sImeis(i) = sImeis(i) + arrTempImei(j).ToString.Split("ÿ")(0) + ","
                        End If
                    Next
                    sImeis(i).Remove(sImeis(i).Length - 1, 1)
                End If
            Next
            Try
                Dim sImeisAll As String = ""
                ' Rows are joined as they stand, with no separator added here; batch-mode rows
                ' already end with a comma.
                For i = 0 To sImeis.Length - 1
                    If sImeis(i) Is Nothing Then Exit For
                    sImeisAll = sImeisAll + sImeis(i)

                Next
                ' On "FAILED" the grid is left as it was and only "Load Complete" is shown.
                Dim MessageAll As String = GetZedValidIMEI(AuthKey, ZedAccountID, sImeisAll, ZedApiUrl)
                If MessageAll = "FAILED" Then Exit Try

                Try
                    Dim objJson As JObject = JObject.Parse(MessageAll)
                    With gvZedItemDetail
                        Dim K As Integer = 0
                        ' Deleting row 1 repeatedly clears the old data rows but keeps header row
                        ' 0; Rows = 2 then leaves the header plus one empty row to write into.
                        For K = 1 To .Rows - 1 : .Row(1).Delete() : Next
                        .Rows = 2
                        If sImeisAll.Trim <> "" Then

                            .Cols = 8
                            .Column(0).Width = Val(.Width * 5 / 100)
                            .Column(1).Width = Val(.Width * 18 / 100)
                            .Column(2).Width = Val(.Width * 18 / 100)
                            .Column(3).Width = Val(.Width * 18 / 100)
                            .Column(4).Width = Val(.Width * 18 / 100)
                            .Column(5).Width = Val(.Width * 18 / 100)
                            .Column(6).Width = Val(.Width * 18 / 100)
                            .Column(7).Width = Val(.Width * 18 / 100)
                            Dim m As Integer = 0
                            .Cell(m, 0).Text = "Sno"
                            .Cell(m, 1).Text = "IMEI No"
                            .Cell(m, 2).Text = "SkuCode"
                            .Cell(m, 3).Text = "In Stock of"
                            .Cell(m, 4).Text = "Invoice No"
                            .Cell(m, 5).Text = "Sale To Code"
                            .Cell(m, 6).Text = "Party Name"
                            .Cell(m, 7).Text = "Status"
                            ' Each valid entry holds a validIMEI array with its skuCode and
                            ' partyCode. ValidImeis turns ["a","b"] into the IMEIs a and b.
                            For i = 0 To objJson.SelectToken("validIMEIList").Count - 1
                                Dim arrImeis() As String = ValidImeis(objJson.SelectToken("validIMEIList")(i))
                                For j As Integer = 0 To arrImeis.Length - 1
                                    m = m + 1
                                    .Cell(m, 0).Text = m
                                    .Cell(m, 1).Text = arrImeis(j).Trim
                                    ' skuCode and partyCode may arrive as JSON arrays; ToString
                                    ' then gives text like ["X"], and removing quotes and brackets
                                    ' leaves X.
                                    .Cell(m, 2).Text = objJson.SelectToken("validIMEIList")(i).SelectToken("skuCode").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                    .Cell(m, 3).Text = objJson.SelectToken("validIMEIList")(i).SelectToken("partyCode").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                    Dim inndex As Integer
                                    ' FindValueInArry reports through inndex the voucher row whose
                                    ' IMEI text matches; a negative value leaves the invoice and
                                    ' party cells blank.
                                    FindValueInArry(sImeis, arrImeis(j).Trim, inndex)
                                    If inndex >= 0 Then
                                        .Cell(m, 4).Text = sVchnos(inndex)
                                        .Cell(m, 5).Text = sPartysCode(inndex)
                                        .Cell(m, 6).Text = sPartys(inndex)
                                    Else
                                        .Cell(m, 4).Text = ""
                                        .Cell(m, 5).Text = ""
                                        .Cell(m, 6).Text = ""
                                    End If
                                    ' The row is marked green "Pending" only when the current
                                    ' holder code equals ZedSaleFromCode; any other holder is
                                    ' marked orange as not in the user's stock.
                                    If objJson.SelectToken("validIMEIList")(i).SelectToken("partyCode").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim = ZedSaleFromCode Then
                                        .Cell(m, 1).ForeColor = Color.LightGreen
                                        .Cell(m, 7).Text = "Pending"
                                    Else
                                        .Cell(m, 1).ForeColor = Color.Orange
                                        .Cell(m, 7).Text = "Not In your stock"
                                    End If
                                    With gvZedItemDetail
                                        ' A row is added after each entry, so one blank row always
                                        ' trails the data. The label count therefore includes the
                                        ' header and that blank row: after 3 IMEIs, Rows is 5 and
                                        ' the label reads "5 Items Loaded.".
                                        .Rows = .Rows + 1
                                    End With
                                    UpdateLabelText(CStr(.Rows) & " Items Loaded.")
                                Next
                            Next
                            Dim iCts As Integer
                            ' Invalid IMEIs carry no SKU or holder, so only the voucher link is
                            ' filled and the IMEI is shown in red.
                            For i = 0 To objJson.SelectToken("invalidIMEIList").Count - 1
                                Dim arrText As String = objJson.SelectToken("invalidIMEIList")(i).ToString.Replace("""", "")
                                m = m + 1
                                .Cell(m, 0).Text = m
                                .Cell(m, 1).Text = arrText
                                .Cell(m, 2).Text = ""
                                .Cell(m, 3).Text = ""
                                FindValueInArry(sImeis, arrText.Replace("""", ""), iCts)
                                If iCts >= 0 Then
                                    .Cell(m, 4).Text = sVchnos(iCts)
                                    .Cell(m, 5).Text = sPartysCode(iCts)
                                    .Cell(m, 6).Text = sPartys(iCts)
                                Else
                                    .Cell(m, 4).Text = ""
                                    .Cell(m, 5).Text = ""
                                    .Cell(m, 6).Text = ""
                                End If
                                .Cell(m, 1).ForeColor = Color.Red
                                .Cell(m, 7).Text = "Pending"
                                With gvZedItemDetail
                                    .Rows = .Rows + 1
                                End With
                                UpdateLabelText(CStr(.Rows) & " Items Loaded.")
                            Next
                            If objJson.SelectToken("validIMEIList").Count = 0 Then
                                MsgBox("All IMEIs are invalid or not in Zed Sales system.")


                            End If
                        End If

                    End With
                Catch ex As Exception
                    ' Parse and grid errors end here; errors in earlier stages fall into the outer
                    ' empty Catch blocks with no message.
                    MsgBox("Data not available.")
                End Try
            Catch ex As Exception

            End Try
        Catch ex As Exception

        End Try

        ' Runs on every path past the empty-list check, including after silent failures.
        UpdateLabelText("Load Complete")

    End Sub
    Private Sub ChkBatchIMEI_CheckedChanged(sender As Object, e As EventArgs) Handles ChkBatchIMEI.CheckedChanged
        ' The option is stored per user, under a value name made of the user ID followed by
        ' "BatchIMEI", as the text "True" or "False".
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)

        If ChkBatchIMEI.Checked = True Then
            regKey.SetValue(txtUserID.Text & "BatchIMEI", "True")
        Else
            regKey.SetValue(txtUserID.Text & "BatchIMEI", "False")
        End If

    End Sub

    ''' <summary>
    ''' The Tag holds the recipient. A numeric Tag selects the HTML ledger format and a plain
    ''' "message" payload; any other Tag selects the XML format and the encrypted "statement"
    ''' payload.
    ''' </summary>
    Private Sub BtSendStatement_Click(sender As Object, e As EventArgs) Handles BtSendStatement.Click
        Try
            Dim sVchNo As String = ""

            Dim sCompany As String = cmbLedgerName.Text
            Dim sStatmXmpp As String = ""
            If IsNumeric(BtSendStatement.Tag) Then
                sStatmXmpp = GetLedgerDetailHTML(ConverToEncode(CmbCompany.Text), ConverToEncode(sCompany), txtIpAdd.Text, txtPort.Text, Format(CDate(txtFrmLedgerDate.Text.ToString), "yyyyMMdd"), Format(CDate(txtToLedgerDate.Text.ToString), "yyyyMMdd"), sVchNo)
            Else
                sStatmXmpp = GetLedgerDetailXML(ConverToEncode(CmbCompany.Text), ConverToEncode(sCompany), txtIpAdd.Text, txtPort.Text, Format(CDate(txtFrmLedgerDate.Text.ToString), "yyyyMMdd"), Format(CDate(txtToLedgerDate.Text.ToString), "yyyyMMdd"), sVchNo)
            End If
            ' Tally output containing LINEERROR is treated the same as a failed fetch.
            If (sStatmXmpp <> "FAILED") And (sStatmXmpp.Contains("LINEERROR") = False) Then
                ' The message ID is the current time down to milliseconds, a 17-digit string.
                Dim msgid As String = Format(DateTime.Now, "yyyyMMddHHmmssfff")
                Dim sPeriod As String = ""
                Try
                    ' With no notification selected, SelectedItems(0) throws and the period falls
                    ' back to the typed range, written as From->To in yyyyMMdd form.
                    sPeriod = LvNotification.SelectedItems(0).SubItems(4).Text
                Catch ex As Exception
                    sPeriod = Format(CDate(txtFrmLedgerDate.Text.ToString), "yyyyMMdd") & "->" & Format(CDate(txtToLedgerDate.Text.ToString), "yyyyMMdd")
                End Try
                JidRecv = BtSendStatement.Tag & UseSrvr
                ' The statement is URL-encoded so its quotes and line breaks cannot break the
                ' hand-built JSON text.
                outMessage = "{""msgid"":""" & msgid & """,""vtype"":""statement"",""period"":""" & sPeriod & """,""detail"":""" & UrlEncode(sStatmXmpp) & """,""fromuser"":""" & txtUserID.Text & """}"
                Dim sStatm As String = ""
                If IsNumeric(BtSendStatement.Tag) Then
                    sStatm = "{""msgid"":""" & msgid & """,""vtype"":""message"",""period"":""" & sPeriod & """,""message"":""" & UrlEncode(sStatmXmpp) & """,""fromuser"":""" & txtUserID.Text & """,""balance"":""" & txtUserID.Text & """,""to"":""" & BtSendStatement.Tag & """}"
                End If
                ' Only outMessage is encrypted with ShKey; sStatm is sent as built.
                outMessage = EncryptWithKey(outMessage, ShKey)

                If xmpp.Authenticated = True Then
                    If sStatm <> "" = True Then
                        ' Messages longer than 10000 characters are not sent, and the user is
                        ' asked to narrow the date range.
                        If sStatm.Length <= 10000 Then

                            SendXmppMessage(sStatm, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                            ' Only the first 10 characters of the company name are used: a
                            ' 14-character name keeps 10, followed by "... Posted ".
                            SendNotification(lblCmpName.Text.Substring(0, IIf(lblCmpName.Text.Length > 10, 10, lblCmpName.Text.Length)) & "... Posted " & lblVoucherTypeSales.Text & " Voucher.", txtUserID.Text, BtSendStatement.Tag, txtPwd.Text)
                            MsgBox("Sent Successfully")
                        Else
                            MsgBox("Sorry ! Statement cant send on mobile. Data is too long. Please reduce date range.")
                        End If
                    Else
                        SendXmppMessage(outMessage, xmpp, New Jid(txtUserID.Text & UseSrvr), New Jid(JidRecv), "Notification")
                        MsgBox("Sent Successfully")

                    End If
                    ' Rewrites the user's notification file without the entry just answered. Each
                    ' non-blank line is decrypted, and a line is dropped when its first
                    ' "ø"-separated field matches the selected notification text, ignoring case
                    ' and quotes.
                    Dim sFilePath As String = LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "notification.txt"
                    If File.Exists(sFilePath) Then
                        Dim objReader As New StreamReader(sFilePath)
                        Dim Line As String
                        Dim AllFileContant As String = ""
                        Do While objReader.Peek() <> -1
                            Line = objReader.ReadLine()
                            If Line.Trim <> "" Then
                                Dim sMsgGet As String = DecryptWithKey(Line, ShKey)
                                Dim arrMsgNew() As String = sMsgGet.Split("ø")
                                If arrMsgNew(0).ToString.ToLower.Replace("""", "") <> LvNotification.SelectedItems(0).Text.ToLower.Replace("""", "") Then
                                    ' Each kept line is preceded by a line break, so the file
                                    ' starts with a blank line, which the blank-line check skips
                                    ' on the next read.
                                    AllFileContant = AllFileContant & vbNewLine & Line
                                End If
                            End If
                        Loop
                        objReader.Close()
                        Dim FileWrite As New StreamWriter(sFilePath)
                        FileWrite.Write(AllFileContant)
                        FileWrite.Close()
                    End If
                    ' This step and the file step read SelectedItems(0), so they rely on a
                    ' notification being selected.
                    LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems(0).Index))
                    LvNotification.Enabled = True
                    pnlLedgerPeriod.Visible = False
                Else
                    MsgBox("Failed. Try again.")
                End If
            Else
                MsgBox("Please check Tally. Try again.")
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LvNotification_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LvNotification.SelectedIndexChanged

    End Sub

    Private Sub ChkItemDescConvertBatch_CheckedChanged(sender As Object, e As EventArgs) Handles ChkItemDescConvertBatch.CheckedChanged
        Try
            ' Only checking the box saves anything. It stores "Y", then unchecks
            ' ChkBatchToItemDesc, whose own handler exits early when unchecked. Unchecking exits
            ' before any save or toggle, so the stored value stays as it was.
            If ChkItemDescConvertBatch.Checked = True Then
                SetConfigValues("ConvertItemIntoBatch", IIf(ChkItemDescConvertBatch.Checked = True, "Y", "N"), txtUserID.Text, lblPartyNameSalesInbox.Tag)
            Else
                Exit Sub
            End If
        Catch ex As Exception

        End Try
        ' Keeps the two conversion options mutually exclusive whenever one is switched on.
        ChkBatchToItemDesc.Checked = IIf(ChkItemDescConvertBatch.Checked = True, False, True)
    End Sub
    Private Sub ChkBatchToItemDesc_CheckedChanged(sender As Object, e As EventArgs) Handles ChkBatchToItemDesc.CheckedChanged
        Try
            ' Works like ChkItemDescConvertBatch_CheckedChanged, but for the
            ' ConvertBatchIntoItemDesc option.
            If ChkBatchToItemDesc.Checked = True Then
                SetConfigValues("ConvertBatchIntoItemDesc", IIf(ChkBatchToItemDesc.Checked = True, "Y", "N"), txtUserID.Text, lblPartyNameSalesInbox.Tag)
            Else
                Exit Sub
            End If
        Catch ex As Exception

        End Try
        ChkItemDescConvertBatch.Checked = IIf(ChkBatchToItemDesc.Checked = True, False, True)
    End Sub

    Private Sub BtSendStatmentRequest_Click(sender As Object, e As EventArgs) Handles BtSendStatmentRequest.Click
        Try
            ' pnlLedgerPeriod.Tag gives the recipient of the request; the chosen range is sent in
            ' yyyyMMdd form along with ShKey.
            If StatementRequest(xmpp, txtUserID.Text & UseSrvr, pnlLedgerPeriod.Tag & UseSrvr, Format(CDate(txtFrmLedgerDate.Text.ToString), "yyyyMMdd"), Format(CDate(txtToLedgerDate.Text.ToString), "yyyyMMdd"), ShKey) = True Then
                MsgBox("Statement request sent successfully.")
                pnlLedgerPeriod.Visible = False
            Else
                MsgBox("Sorry ! Unable to sent statement request. Please check internet and try again.")
            End If
        Catch ex As Exception

        End Try

    End Sub


    Private Sub Button24_Click_4(sender As Object, e As EventArgs) Handles Button24.Click
        pnlAccountStatement.Visible = False
    End Sub

    Private Sub btExportStatementExcel_Click(sender As Object, e As EventArgs) Handles btExportStatementExcel.Click
        Try
Retry:
            ' On failure, Retry jumps back to try again until the export succeeds or the user
            ' picks Cancel.
            If GridExportToExcel(gvAccountStatement, Label2) = False Then
                If MsgBox("Unable to export. Try again", MsgBoxStyle.RetryCancel, _Company) = MsgBoxResult.Retry Then
                    GoTo Retry
                End If
            Else
                MsgBox("Exported successfully.")
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btExportPendingIMEi_Click(sender As Object, e As EventArgs) Handles btExportPendingIMEi.Click
        Try
Retry:
            ' The same retry loop as the account statement export, applied to the IMEI grid filled
            ' by Button31.
            If GridExportToExcel(gvZedItemDetail, Label2) = False Then
                If MsgBox("Unable to export. Try again", MsgBoxStyle.RetryCancel, _Company) = MsgBoxResult.Retry Then
                    GoTo Retry
                End If
            Else
                MsgBox("Exported successfully.")
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button17_Click_1(sender As Object, e As EventArgs) Handles Button17.Click
        pnlSaleReport.Visible = False
    End Sub
End Class
