' Drives several panels of the busy form: checking the IMEIs on fetched sales vouchers against the
' Zed service, sending a ledger statement on request over XMPP, asking a partner for a statement,
' saving checkbox settings and exporting grids to Excel. The IMEI check reads the columns of
' LvSalesOutBox into parallel arrays indexed by voucher row, sends the joined IMEIs to
' GetZedValidIMEI, and fills gvZedItemDetail from the JSON reply, using the arrays to find each
' IMEI's voucher and party. Statement sending builds a JSON message, encrypts it with ShKey and
' sends it only while the shared xmpp connection is authenticated. Settings go to the registry
' under _RegPath or through SetConfigValues, keyed by the user ID in txtUserID.
Imports System.Data.OleDb
Imports System.IO
Imports System.Xml
Imports Microsoft.Win32

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

#Region "Find IMEI Detail"

    ''' <summary>
    ''' Checks the IMEIs on every fetched sales voucher against the Zed service and lists each one
    ''' with its voucher, party and stock status. Any exception is shown to the user, and the label
    ''' then reports that loading failed.
    ''' </summary>
    Private Sub Button31_Click(sender As System.Object, e As System.EventArgs) Handles Button31.Click
        Try
            If LvSalesOutBox.Items.Count = 0 Then
                MsgBox("Please fetch voucher first then try again.")
                Exit Sub
            End If

            ' Each array has an upper bound of Count, so it holds Count+1 slots. The final slot
            ' stays Nothing, and the joining loop below stops at the first Nothing.
            Dim VoucherNo(LvSalesOutBox.Items.Count) As String
            Dim LedgerName(LvSalesOutBox.Items.Count) As String
            Dim LedgerCode(LvSalesOutBox.Items.Count) As String
            Dim ExactItemIMEIList(LvSalesOutBox.Items.Count) As String

            Dim ptro As Integer = 0

            For ptro = 0 To LvSalesOutBox.Items.Count - 1
                VoucherNo(ptro) = LvSalesOutBox.Items(ptro).SubItems(5).Text
                LedgerName(ptro) = LvSalesOutBox.Items(ptro).Text
                ' Maps the party name to the code shown under Sale To Code, using the ZedSaleCode
                ' mapping for the current user.
                LedgerCode(ptro) = GetMappedItems(LedgerName(ptro), txtUserID.Text, "ZedSaleCode")
                If ChkBatchIMEI.Checked = False Then
                    ' Without batch mode, column 21 already holds the voucher's IMEI text. Only
                    ' the þ marker is removed.
                    ExactItemIMEIList(ptro) = LvSalesOutBox.Items(ptro).SubItems(21).Text.Replace("þ", "")
                Else
                    ' In batch mode, column 18 holds comma-separated stock entries, and each IMEI
                    ' is the part before ÿ. For example, "A1ÿx,B2ÿy," splits into "A1ÿx", "B2ÿy"
                    ' and "", which gives "A1,B2,". Entries with a blank IMEI part are skipped.
                    Dim AllStockItem As String = LvSalesOutBox.Items(ptro).SubItems(18).Text.Replace("þ", "")
                    Dim Splits() As String = AllStockItem.Split(",")
                    Dim ptr As Integer = 0
                    For ptr = 0 To Splits.Length - 1
                        If Not Splits(ptr).ToString.Split("ÿ")(0).Trim = "" Then
                            ExactItemIMEIList(ptro) &= Splits(ptr).ToString.Split("ÿ")(0) & ","
                        End If
                    Next
                    ExactItemIMEIList(ptro).Remove(ExactItemIMEIList(ptro).Length - 1, 1)
                End If
            Next
            Dim IMEILst As String = "", Rslt As String

            ' Joins the lists of all vouchers in row order into the single string sent to the
            ' service.
            For ptr As Integer = 0 To ExactItemIMEIList.Length - 1
                If ExactItemIMEIList(ptr) Is Nothing Then Exit For
                IMEILst &= ExactItemIMEIList(ptr)
            Next
            Rslt = GetZedValidIMEI(AuthKey, ZedAccountID, IMEILst, ZedApiUrl)
            If Rslt = "FAILED" Then
                ' Exit Try skips parsing, so control still reaches the final "Load Complete"
                ' label.
                Exit Try
            End If
            Try


                Dim obj As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(Rslt)
                Dim I As Integer, j As Integer, Txt() As String, Str As String
                Dim RowIndx As Integer
                With gvZedItemDetail
                    ' Deleting row 1 Rows-1 times clears every data row and leaves only the
                    ' header. For example, a 5-row grid loses row 1 four times. Setting Rows to 2
                    ' then leaves a header plus one empty row for the first result.
                    For I = 1 To .Rows - 1
                        .Row(1).Delete()
                    Next
                    .Rows = 2
                    If Not IMEILst.Trim = "" Then

                        .Cols = 8
                        .Column(0).Width = Val(.Width * 5 / 100)
                        .Column(1).Width = Val(.Width * 18 / 100)
                        .Column(2).Width = Val(.Width * 18 / 100)
                        .Column(3).Width = Val(.Width * 18 / 100)
                        .Column(4).Width = Val(.Width * 18 / 100)
                        .Column(5).Width = Val(.Width * 18 / 100)
                        .Column(6).Width = Val(.Width * 18 / 100)
                        .Column(7).Width = Val(.Width * 18 / 100)


                        RowIndx = 0
                        .Cell(RowIndx, 0).Text = "Sno"
                        .Cell(RowIndx, 1).Text = "IMEI No"
                        .Cell(RowIndx, 2).Text = "SkuCode"
                        .Cell(RowIndx, 3).Text = "In Stock of"
                        .Cell(RowIndx, 4).Text = "Invoice No"
                        .Cell(RowIndx, 5).Text = "Sale To Code"
                        .Cell(RowIndx, 6).Text = "Party Name"
                        .Cell(RowIndx, 7).Text = "Status"
                        ' Row 0 is the header, so data rows start at 1 and the Sno column equals
                        ' RowIndx.
                        For I = 0 To obj.SelectToken("validIMEIList").Count - 1
                            ' validIMEI arrives as JSON array text. ValidImeis gives one grid
                            ' row per IMEI, and every row shares the entry's skuCode and
                            ' partyCode.
                            Txt = ValidImeis(obj.SelectToken("validIMEIList")(I))
                            For j = 0 To Txt.Length - 1
                                RowIndx += 1
                                .Cell(RowIndx, 0).Text = RowIndx
                                .Cell(RowIndx, 1).Text = Txt(j).Trim
                                ' Strips quotes and brackets, so a JSON value such as ["SKU1"]
                                ' shows as SKU1. The same stripping is applied to partyCode below.
                                .Cell(RowIndx, 2).Text = obj.SelectToken("validIMEIList")(I).SelectToken("skuCode").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                .Cell(RowIndx, 3).Text = obj.SelectToken("validIMEIList")(I).SelectToken("partyCode").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                Dim Index As Integer
                                ' Index is read as a position in the parallel arrays. A value of 0
                                ' or more picks that voucher's number, code and party. Anything
                                ' else leaves the three columns blank.
                                FindValueInArry(ExactItemIMEIList, Txt(j).Trim, Index)
                                If Index >= 0 Then
                                    .Cell(RowIndx, 4).Text = VoucherNo(Index)
                                    .Cell(RowIndx, 5).Text = LedgerCode(Index)
                                    .Cell(RowIndx, 6).Text = LedgerName(Index)
                                Else
                                    .Cell(RowIndx, 4).Text = ""
                                    .Cell(RowIndx, 5).Text = ""
                                    .Cell(RowIndx, 6).Text = ""
                                End If


                                ' An IMEI whose partyCode equals ZedSaleFromCode is in the user's
                                ' own stock and shown green as Pending. Every other valid IMEI is
                                ' shown orange.
                                If obj.SelectToken("validIMEIList")(I).SelectToken("partyCode").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim = ZedSaleFromCode Then
                                    .Cell(RowIndx, 1).ForeColor = Color.LightGreen
                                    .Cell(RowIndx, 7).Text = "Pending"
                                Else
                                    .Cell(RowIndx, 1).ForeColor = Color.Orange
                                    .Cell(RowIndx, 7).Text = "Not In your stock"
                                End If
                                ' Each written row adds one grid row, so an empty row always
                                ' follows the last one written. The label therefore reports the
                                ' grid's row count, which includes the header and that spare row.
                                .Rows += 1
                                UpdateLabelText(.Rows & " Items Loaded.")
                            Next
                        Next
                        ' Invalid IMEIs carry no SKU or stock owner, so those columns stay empty.
                        ' They are marked red but keep the Pending status.
                        For I = 0 To obj.SelectToken("invalidIMEIList").Count - 1
                            Str = obj.SelectToken("invalidIMEIList")(I).ToString.Replace("""", "")
                            RowIndx += 1
                            .Cell(RowIndx, 0).Text = RowIndx
                            .Cell(RowIndx, 1).Text = Str
                            .Cell(RowIndx, 2).Text = ""
                            .Cell(RowIndx, 3).Text = ""
                            Dim Index As Integer
                            FindValueInArry(ExactItemIMEIList, Str.Replace("""", ""), Index)
                            If Index >= 0 Then
                                .Cell(RowIndx, 4).Text = VoucherNo(Index)
                                .Cell(RowIndx, 5).Text = LedgerCode(Index)
                                .Cell(RowIndx, 6).Text = LedgerName(Index)
                            Else
                                .Cell(RowIndx, 4).Text = ""
                                .Cell(RowIndx, 5).Text = ""
                                .Cell(RowIndx, 6).Text = ""
                            End If
                            .Cell(RowIndx, 1).ForeColor = Color.Red
                            .Cell(RowIndx, 7).Text = "Pending"

                            .Rows += 1
                            UpdateLabelText(.Rows & " Items Loaded.")
                        Next
                        If obj.SelectToken("validIMEIList").Count = 0 Then
                            MsgBox("All IMEIs are invalid or not in Zed Sales system.")
                        End If
                    End If
                End With
            Catch ex As Exception
                ' A parse or grid error here only shows this message. Control still ends at "Load
                ' Complete", unlike the outer catch, which sets "Load Failed".
                MsgBox("Data not available.")
            End Try

        Catch ex As Exception
            MsgBox(ex.Message)
            UpdateLabelText("Load Failed")
            Exit Sub
        End Try
        UpdateLabelText("Load Complete")
    End Sub
    Private Sub ChkBatchIMEI_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChkBatchIMEI.CheckedChanged
        ' CreateSubKey opens the key under HKEY_CURRENT_USER or creates it. The value name is
        ' prefixed with the user ID, so each user keeps a separate batch-mode choice.
        regKey = Registry.CurrentUser.CreateSubKey(_RegPath)
        If ChkBatchIMEI.Checked = True Then
            regKey.SetValue(txtUserID.Text & "BatchIMEI", "True")
        Else
            regKey.SetValue(txtUserID.Text & "BatchIMEI", "False")
        End If
        regKey.Close()
    End Sub
#End Region

#Region "Ledger Outstanding Send on Request"

    Private Sub BtSendStatement_Click(sender As System.Object, e As System.EventArgs) Handles BtSendStatement.Click
        Try
            Dim CoName As String
            Dim DetailBusy As String = ""
            CoName = cmbLedgerName.Text
            ' A name handed on by the tree has no ledger code yet: it is looked up as Select does.
            If cmbLedgerName.SelectedValue Is Nothing Then btSelectLedger_Click(btSelectLedger, EventArgs.Empty)
            ' SelectedValue is read as the ledger code. Both dates are reformatted to yyyyMMdd,
            ' and CDate raises on unparsable text, which the outer catch shows as a message.
            DetailBusy = GetLedgerDetailBusy(txtIpAdd.Text, cmbLedgerName.SelectedValue.ToString, Format(CDate(txtFrmLedgerDate.Text.ToString), "yyyyMMdd"), Format(CDate(txtToLedgerDate.Text.ToString), "yyyyMMdd"), FIObj, "XML")
            ' Busy is taken as unusable when the result is FAILED or contains LINEERROR. In that
            ' case the request stays in the list for another try.
            If Not DetailBusy = "FAILED" And Not DetailBusy.Contains("LINEERROR") Then
                ' A timestamp down to milliseconds serves as the message id.
                Dim MsgId As String = Format(Date.Now, "yyyyMMddHHmmssfff")
                Dim PeriodinString As String = ""
                Try
                    ' Uses the period stored with the selected request. With no selection,
                    ' SelectedItems(0) throws and the period falls back to the from and to dates
                    ' joined by "->".
                    PeriodinString = LvNotification.SelectedItems(0).SubItems(4).Text
                Catch ex As Exception
                    PeriodinString = Format(CDate(txtFrmLedgerDate.Text.ToString), "yyyyMMdd") & "->" & Format(CDate(txtToLedgerDate.Text.ToString), "yyyyMMdd")
                End Try
                JidRecv = BtSendStatement.Tag & UseSrvr
                ' The Busy detail is URL-encoded before it is placed between JSON quotes. The
                ' whole JSON is then encrypted with ShKey before sending.
                outMessage = "{""msgid"":""" & MsgId & """,""vtype"":""statement"",""period"":""" & PeriodinString & """,""detail"":""" & System.Web.HttpUtility.UrlEncode(DetailBusy) & """,""fromuser"":""" & txtUserID.Text & """}"
                outMessage = EncryptWithKey(outMessage, ShKey)
                ' Nothing is sent and the request is kept unless the shared XMPP session is
                ' authenticated.
                If xmpp.Authenticated = True Then
                    SendXmppMessage(outMessage, xmpp, New agsXMPP.Jid(txtUserID.Text & UseSrvr), New agsXMPP.Jid(JidRecv), "Notification")
                    MsgBox("Sent Successfully")
                    ' The file entry is removed while the list item is still selected. The list
                    ' item itself is removed only afterwards.
                    RemoveSelectedNotificationFromFile()
                    If LvNotification.SelectedItems.Count > 0 Then LvNotification.Items.Remove(LvNotification.Items(LvNotification.SelectedItems(0).Index))
                    LvNotification.Enabled = True
                    pnlLedgerPeriod.Visible = False
                Else
                    MsgBox("Failed. Try again.")
                End If
            Else
                MsgBox("Please check Busy. Try again.")
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region

    Private Sub LvNotification_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles LvNotification.SelectedIndexChanged

    End Sub
    ''' <summary>
    ''' This handler and the one for ChkBatchToItemDesc keep the two boxes mutually exclusive.
    ''' Checking one saves "Y" and unchecks the other; unchecking saves "N" and touches nothing
    ''' else, so the handlers do not bounce back and forth.
    ''' </summary>
    Private Sub ChkItemDescConvertBatch_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChkItemDescConvertBatch.CheckedChanged
        Try
            ' Settings are stored per user and per the party held in lblPartyNameSalesInbox.Tag. A
            ' failed save is ignored, so the other box is still cleared below.
            SetConfigValues("ConvertItemIntoBatch", IIf(ChkItemDescConvertBatch.Checked, "Y", "N"), txtUserID.Text, lblPartyNameSalesInbox.Tag)
        Catch ex As Exception
        End Try
        ' Clearing the other box raises its handler, which stores "N" for its own key.
        If ChkItemDescConvertBatch.Checked Then ChkBatchToItemDesc.Checked = False
    End Sub

    Private Sub ChkBatchToItemDesc_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChkBatchToItemDesc.CheckedChanged
        Try
            SetConfigValues("ConvertBatchIntoItemDesc", IIf(ChkBatchToItemDesc.Checked, "Y", "N"), txtUserID.Text, lblPartyNameSalesInbox.Tag)
        Catch ex As Exception
        End Try
        If ChkBatchToItemDesc.Checked Then ChkItemDescConvertBatch.Checked = False
    End Sub

#Region "Ledger Statement"

    Private Sub BtSendStatmentRequest_Click(sender As System.Object, e As System.EventArgs) Handles BtSendStatmentRequest.Click
        Try
            ' The request goes to the address formed from pnlLedgerPeriod.Tag and UseSrvr, with
            ' the period as two yyyyMMdd dates. Any exception, including an unparsable date, is
            ' dropped by the empty catch without a message.
            If StatementRequest(xmpp, txtUserID.Text & UseSrvr, pnlLedgerPeriod.Tag & UseSrvr, Format(CDate(txtFrmLedgerDate.Text.ToString), "yyyyMMdd"), Format(CDate(txtToLedgerDate.Text.ToString), "yyyyMMdd"), ShKey) Then
                MsgBox("Statement request sent successfully.")
                pnlLedgerPeriod.Visible = False
            Else
                MsgBox("Sorry ! Unable to sent statement request. Please check internet and try again.")
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Button24_Click_4(sender As System.Object, e As System.EventArgs) Handles Button24.Click
        ' Only hides the statement panel; its grid keeps its rows.
        pnlAccountStatement.Visible = False
    End Sub
    Private Sub btExportStatementExcel_Click(sender As System.Object, e As System.EventArgs) Handles btExportStatementExcel.Click
        Try
GoExport:
            ' On failure, the user can retry: Retry jumps back to GoExport and repeats the export
            ' until it succeeds or the user cancels. Exceptions are dropped silently.
            If Not GridExportToExcel(gvAccountStatement, Label2) Then
                If MsgBox("Unable to export. Try again", MsgBoxStyle.RetryCancel, _Company) = MsgBoxResult.Retry Then
                    GoTo GoExport
                End If
            Else
                MsgBox("Exported successfully.")
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

    Private Sub btExportPendingIMEi_Click(sender As System.Object, e As System.EventArgs) Handles btExportPendingIMEi.Click
        Try
GoExport:
            ' Exports the IMEI grid filled by the Zed check, with the same retry loop as the
            ' statement export.
            If Not GridExportToExcel(gvZedItemDetail, Label2) Then
                If MsgBox("Unable to export. Try again", MsgBoxStyle.RetryCancel, _Company) = MsgBoxResult.Retry Then
                    GoTo GoExport
                End If
            Else
                MsgBox("Exported successfully.")
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button17_Click_1(sender As System.Object, e As System.EventArgs) Handles Button17.Click
        ' Only hides the sale report panel.
        pnlSaleReport.Visible = False
    End Sub
End Class
