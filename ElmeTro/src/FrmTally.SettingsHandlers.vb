' Handles settings and report actions for the tally form. It sends server-address and
' mobile-number changes to the web API, stores per-user voucher-stop flags in the registry,
' validates the ledger date range and opens the ledger report, and fills item details in the
' sales-inbox grid. Both API handlers follow the same path: build a JSON request in the form-level
' jsonString, encrypt it through ObjConMod, post it, decrypt the reply and treat a "response"
' token of OK as success. The ledger report reads the two date fields that the
' TypeValidationCompleted handlers check.
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.Data.SQLite
Imports FlexCell
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Linq

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    Private Sub btTallyServerUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btTallyServerUpdate.Click
        Try

            ' The port is normalised through Val and Format, so "8080abc" is sent as "8080" and an
            ' empty box as "0".
            jsonString = "{""reqtype"":""updateserverip"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requestid"":""" & txtUserID.Text & """,""ipadd"":""" & Trim(txtNewIp.Text) & """,""portno"":""" & Format(Val(txtNewPort.Text), "0") & """}"
            ' The reply is decrypted with the same key used to encrypt the request. A network
            ' error, unparseable JSON or a missing "response" token throws, and the Catch shows
            ' the same message as a non-OK reply.
            Dim apiresponse As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
            Dim jsontokendata As JObject = JObject.Parse(ObjConMod.DecryptWithKey(apiresponse, "YOUR_ENCRYPTION_KEY"))
            Dim resval As String = jsontokendata.SelectToken("response").ToString

            ' Surrounding quotes are trimmed and the text is upper-cased, so both "ok" and
            ' "\"OK\"" count as success.
            If resval.Trim(""""c).ToUpper = "OK" Then
                ' Keeps the cached company row for this user in step with the server. If no row
                ' matches, only the success message and panel hiding happen.
                Dim dt As DataRow() = ObjConMod.DtOnlineCompany.Select("UserID='" & EscapeFilterValue(txtUserID.Text) & "'")
                If dt.Length > 0 Then
                    ObjConMod.DtOnlineCompany.Rows(ObjConMod.DtOnlineCompany.Rows.IndexOf(dt(0)))("IpAdd") = txtNewIp.Text
                    ' The table gets the normalised port, while txtPort gets the raw text the user
                    ' typed.
                    ObjConMod.DtOnlineCompany.Rows(ObjConMod.DtOnlineCompany.Rows.IndexOf(dt(0)))("PortNo") = Format(Val(txtNewPort.Text), "0")
                    txtIpAdd.Text = txtNewIp.Text
                    txtPort.Text = txtNewPort.Text
                End If
                MsgBox("Updated Successfully.")
                ' The panel closes only on success, so the entered values stay in place for a
                ' retry after a failure.
                PnlUpdateServer.Visible = False
            Else
                MsgBox("Sorry! Failed to update. Please check input or check internet.")
            End If
        Catch ex As Exception
            MsgBox("Sorry! Failed to update. Please check input or check internet.")
        End Try
    End Sub
    Private Sub ChkStopPaymentVoucher_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkStopPaymentVoucher.CheckedChanged
        ' Opens the current-user key for writing on every change. The value name is the user ID
        ' followed by "fpv", and the flag is stored as the string "True" or "False".
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
        If ChkStopPaymentVoucher.Checked = True Then
            regKey.SetValue(txtUserID.Text & "fpv", "True")
        Else
            regKey.SetValue(txtUserID.Text & "fpv", "False")
        End If
        regKey.Close()
    End Sub

    Private Sub chkStopSalesVoucher_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStopSalesVoucher.CheckedChanged
        ' Works the same way as the payment flag, but with the "fsv" suffix.
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
        If chkStopSalesVoucher.Checked = True Then
            regKey.SetValue(txtUserID.Text & "fsv", "True")
        Else
            regKey.SetValue(txtUserID.Text & "fsv", "False")
        End If
        regKey.Close()
    End Sub
    Private Sub LvSetting_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    End Sub
    Private Sub Button7_Click_2(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        StartPartyBalanceRefresh()
    End Sub
    Private Sub ListView1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListView1.KeyDown
        ' The check needs Control alone, so Ctrl+Shift+E does not export.
        If e.KeyCode = Keys.E AndAlso e.Modifiers = Keys.Control Then
            ' Repeats the export until ExportToExcel returns True. Retry tries again and Cancel
            ' leaves the loop.
            Do Until ObjConMod.ExportToExcel(ListView1, Label2) = True
                If MsgBox("Unable to export. Try again", MsgBoxStyle.RetryCancel, _Company) = MsgBoxResult.Retry Then
                Else
                    Exit Do
                End If
            Loop
        ElseIf e.KeyCode = Keys.Enter Then
            ' Passes the KeyEventArgs straight through as OpenLedger's event argument.
            OpenLedger(sender, e)
        End If
    End Sub

    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button16.Click
        Try
            ' Leaves silently when the number is zero or non-numeric, starts with 0, or the ISD
            ' code is empty. Val reads leading digits, so "98x" passes as 98.
            If Val(TxtMobileNo.Text) = 0 Or cmbISDCode.Text = "" Or TxtMobileNo.Text.Trim.StartsWith("0") Then
                Exit Sub
            Else
                If MsgBox("Are you sure, you want to change Mobile No?", vbYesNo) = vbNo Then
                    Exit Sub
                End If
            End If
            ' The ISD code and number are joined with no separator, for example "+91" and
            ' "9876543210" become "+919876543210".
            jsonString = "{""reqtype"":""updatemobileno"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requserid"":""" & txtUserID.Text & """,""mobileno"":""" & cmbISDCode.Text & TxtMobileNo.Text & """}"
            Dim apiresponse As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
            Dim jsontokendata As JObject = JObject.Parse(ObjConMod.DecryptWithKey(apiresponse, "YOUR_ENCRYPTION_KEY"))
            Dim resval As String = jsontokendata.SelectToken("response").ToString

            If resval.Trim(""""c).ToUpper = "OK" Then
                MsgBox("Updated Successfully.")
            Else
                MsgBox("Sorry! Failed to update. Please check input or check internet.")
            End If
        Catch ex As Exception
            MsgBox("Sorry! Failed to update. Please check input or check internet.")
        End Try
    End Sub
    Private Sub txtFrmLedgerDate_TypeValidationCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TypeValidationEventArgs) Handles txtFrmLedgerDate.TypeValidationCompleted
        Try
            ' An empty field cancels validation with no message, so focus stays in the box.
            If txtFrmLedgerDate.Text = "" Then
                e.Cancel = True
                Exit Sub
            End If

            If e.IsValidInput = False Then
                MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                e.Cancel = True
                txtFrmLedgerDate.Focus()
                txtFrmLedgerDate.SelectAll()
            Else
                ' ReturnValue holds the parsed Date. Dates outside 1 Jan 2001 to 1 Jan 2099
                ' inclusive are refused.
                Dim tempDate As Date = e.ReturnValue
                If tempDate < CDate("01/01/2001") Or tempDate > CDate("01/01/2099") Then
                    MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                    e.Cancel = True
                    txtFrmLedgerDate.Focus()
                    txtFrmLedgerDate.SelectAll()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub txtToLedgerDate_TypeValidationCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TypeValidationEventArgs) Handles txtToLedgerDate.TypeValidationCompleted
        Try
            If txtToLedgerDate.Text = "" Then
                e.Cancel = True
                Exit Sub
            End If

            If e.IsValidInput = False Then
                MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                e.Cancel = True
                txtToLedgerDate.Focus()
                txtToLedgerDate.SelectAll()
            Else
                ' Applies the same accepted range to the end date.
                Dim tempDate As Date = e.ReturnValue
                If tempDate < CDate("01/01/2001") Or tempDate > CDate("01/01/2099") Then
                    MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                    e.Cancel = True
                    txtToLedgerDate.Focus()
                    txtToLedgerDate.SelectAll()
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BtLedgerDisplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtLedgerDisplay.Click
        Try
            Dim accname As String = cmbLedgerName.Text.Trim
            ' Company and ledger names go through ConverToEncode, and both dates are formatted as
            ' yyyyMMdd, so 5 April 2023 becomes "20230405". A non-numeric port or unreadable date
            ' throws, and the Catch leaves the panel open with nothing shown.
            Dim xmlLedOut As String = ObjConMod.GetLedgerDetail(ObjConMod.ConverToEncode(Me.CmbCompany.Text), ObjConMod.ConverToEncode(accname), Me.txtIpAdd.Text, CInt(Me.txtPort.Text), Format(CDate(txtFrmLedgerDate.Text.ToString), "yyyyMMdd"), Format(CDate(txtToLedgerDate.Text.ToString), "yyyyMMdd"))

            ' An empty result opens no report and leaves the period panel visible.
            If xmlLedOut <> "" Then

                ' Each click creates a new borderless report form as a child of this form's MDI
                ' parent. The returned HTML is loaded into its browser control.
                Dim MdiChildForm2 As New frmHTMLReport
                MdiChildForm2.MdiParent = Me.MdiParent
                MdiChildForm2.FormBorderStyle = FormBorderStyle.None
                MdiChildForm2.Name = "wbMainHTML"
                MdiChildForm2.Dock = DockStyle.Fill
                MdiChildForm2.wbElmeTro.DocumentText = xmlLedOut
                MdiChildForm2.Show()
                Me.pnlLedgerPeriod.Visible = False
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button18.Click
        Me.pnlLedgerPeriod.Visible = False
    End Sub
    Private Sub LvVoucherDetailSalesInbox_CellChange(ByVal Sender As Object, ByVal e As FlexCell.Grid.CellChangeEventArgs) Handles LvVoucherDetailSalesInbox.CellChange
        ' The branch depends on the active cell's column, not on e. When column 3 of the row is
        ' empty, column 2 is cleared and locked.
        If LvVoucherDetailSalesInbox.ActiveCell.Col = 2 Then
            If LvVoucherDetailSalesInbox.Cell(e.Row, 3).Text = "" Then
                LvVoucherDetailSalesInbox.Cell(e.Row, 2).Text = ""
                LvVoucherDetailSalesInbox.Cell(e.Row, 2).Locked = True
            Else
                ' Looks up the item by its $Name column, doubling single quotes for the filter,
                ' and copies the row's third column into grid column 4. With no match, dr(0)
                ' throws, the error is swallowed and column 4 keeps its text.
                Dim dr As DataRow() = dtItems.Select("$Name='" & LvVoucherDetailSalesInbox.Cell(e.Row, 2).Text.Replace("'", "''") & "'")

                Try
                    LvVoucherDetailSalesInbox.Cell(e.Row, 4).Text = dr(0)(2).ToString

                Catch ex As Exception

                End Try

            End If
        End If
    End Sub
    Private Sub LvVoucherDetailSalesInbox_LeaveCell(ByVal Sender As Object, ByVal e As FlexCell.Grid.LeaveCellEventArgs) Handles LvVoucherDetailSalesInbox.LeaveCell
        ' Repeats the CellChange logic when the user leaves a column-2 cell, so the lookup and
        ' locking also run when no change event fired.
        If LvVoucherDetailSalesInbox.ActiveCell.Col = 2 Then
            If LvVoucherDetailSalesInbox.Cell(e.Row, 3).Text = "" Then
                LvVoucherDetailSalesInbox.Cell(e.Row, 2).Text = ""
                LvVoucherDetailSalesInbox.Cell(e.Row, 2).Locked = True
            Else
                Dim dr As DataRow() = dtItems.Select("$Name='" & LvVoucherDetailSalesInbox.Cell(e.Row, 2).Text.Replace("'", "''") & "'")

                Try
                    LvVoucherDetailSalesInbox.Cell(e.Row, 4).Text = dr(0)(2).ToString

                Catch ex As Exception

                End Try

            End If
        End If
    End Sub

    Private Sub BtnSalesExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSalesExcel.Click
        ' Hands the import off to SalesImportSub.
        SalesImportSub()
    End Sub
End Class
