' Shows and edits two voucher settings for one party ledger, and can rename that ledger or request
' an api key. On load it looks up the ledger and splits its narration by commas into a two-row
' list. Double-clicking a row opens a panel of three options, and picking one writes that choice
' back through UpdatePartyStatus. Button1 and Button2 each send an encrypted JSON request to
' ApiUrl and act only when the decrypted "response" is OK. After a rename, the new name is copied
' into the company tree and into dtRoaster.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO.IsolatedStorage

Public Class frmSetting
    Dim dt As DataTable
    Dim IpAdd As String = ""
    Private Sub frmSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim dt As New DataTable("dtSetting")
            Dim ErrMsg As String = ""
            txtLedgerID.Text = LedgerID.Text
            ' The filter matches a ledger whose parent is either Sundry Creditors or Sundry
            ' Debtors and whose name equals the label text exactly, with Chr(34) wrapping each
            ' value in double quotes; a False result or no rows leaves the settings panel hidden.
            If PullData(ConverToEncode(Me.Text), "Ledger", lblIpAdd.Text, "$Name,$Narration", "($Parent=" & Chr(34) & "Sundry Creditors" & Chr(34) & " or $Parent=" & Chr(34) & "Sundry Debtors" & Chr(34) & ") and $Name=" & Chr(34) & lblCompanyName.Text & Chr(34) & "", dt, ErrMsg, "", "", lblPortNo.Text, "") = False Then
                Exit Sub
            End If
            If dt.Rows.Count = 0 Then Exit Sub
            ' Column 1 is the second requested field, $Narration, and its comma-separated parts
            ' hold the settings; for example "A,B,C,D" gives SplArr(0) = "A" and SplArr(3) = "D".
            Dim strSett As String = dt.Rows(0)(1).ToString
            Dim SplArr() As String = strSett.Split(",")

            LvSetting.Items.Clear()
            LvSetting.Columns.Clear()
            ' Each column gets half the form width by integer division, so a 600-pixel form gives
            ' two 300-pixel columns.
            LvSetting.Columns.Add("Type", (Me.Width * 50) \ 100, HorizontalAlignment.Left)
            LvSetting.Columns.Add("Current Status", (Me.Width * 50) \ 100, HorizontalAlignment.Left)
            Dim lvItem(2) As ListViewItem

            ' Field 0 is the payment setting and field 3 is the sales setting. With one field,
            ' both rows default to "Ask Me"; a missing field 3 shows "Ask Me" for sales.
            If SplArr.Length > 1 Then
                lvItem(0) = LvSetting.Items.Add("Outgoing Payment Voucher")
                lvItem(0).SubItems.Add(IIf(SplArr(0).Trim = "", "Ask Me", SplArr(0)))
                ' Invalidating the row's bounds and then calling Update repaints that row at once
                ' instead of at the next paint cycle.
                lvItem(0).ListView.Invalidate(lvItem(0).Bounds)
                lvItem(0).ListView.Update()

                lvItem(1) = LvSetting.Items.Add("Outgoing Sales Voucher")
                ' OrElse stops evaluation before SplArr(3) is read, so "x,y" (length 2) shows Ask
                ' Me without indexing past the array.
                lvItem(1).SubItems.Add(If(SplArr.Length < 4 OrElse SplArr(3).Trim = "", "Ask Me", SplArr(3)))
                lvItem(1).ListView.Invalidate(lvItem(1).Bounds)
                lvItem(1).ListView.Update()
                LvSetting.View = View.Details
            Else
                lvItem(0) = LvSetting.Items.Add("Outgoing Payment Voucher")
                lvItem(0).SubItems.Add("Ask Me")
                lvItem(0).ListView.Invalidate(lvItem(0).Bounds)
                lvItem(0).ListView.Update()

                lvItem(1) = LvSetting.Items.Add("Outgoing Sales Voucher")
                lvItem(1).SubItems.Add("Ask Me")
                lvItem(1).ListView.Invalidate(lvItem(1).Bounds)
                lvItem(1).ListView.Update()
                LvSetting.View = View.Details
            End If
            ' The panel is shown only once both rows exist, so an early exit or a caught exception
            ' leaves it hidden.
            pnlSetting.Visible = True
        Catch ex As Exception

        End Try
    End Sub
    Private Sub LvSetting_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LvSetting.MouseDoubleClick
        If LvSetting.SelectedItems.Count > 0 Then
            ' The list is disabled while the panel is open so the selection cannot change before a
            ' handler reads SelectedItems(0); clearing all three options lets even the previously
            ' chosen one raise CheckedChanged again.
            LvSetting.Enabled = False
            rbtStatus.Checked = False
            rbtStatus1.Checked = False
            rbtStatus2.Checked = False
            pnlVStatus.Visible = True
        End If
    End Sub

    Private Sub rbtStatus_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtStatus.CheckedChanged
        ' Clearing the option when the panel opens raises this too; only a pick is written.
        If Not rbtStatus.Checked Then Exit Sub
        pnlVStatus.Visible = False
        LvSetting.Enabled = True
        ' The row text changes before the update is attempted, so it keeps the new value even when
        ' UpdatePartyStatus returns False.
        LvSetting.SelectedItems(0).SubItems(1).Text = rbtStatus.Text.ToLower
        Dim company As String = ConverToEncode(Me.Text)
        Dim ledgerNm As String = ConverToEncode(lblCompanyName.Text)
        ' An "ask me" choice is stored as an empty field, which the load step displays as Ask Me.
        Dim AutoVou As String = IIf(rbtStatus.Text.ToLower = "ask me", "", rbtStatus.Text.ToLower)
        Dim ipAddress As String = lblIpAdd.Text
        ' Row 0 writes field 0 and row 1 writes field 3, the same positions the load step reads;
        ' any other index falls back to 0.
        Dim type As Integer = IIf(LvSetting.SelectedItems(0).Index = 0, 0, IIf(LvSetting.SelectedItems(0).Index = 1, 3, 0))
        If UpdatePartyStatus(company, ledgerNm, AutoVou, ipAddress, type, lblPortNo.Text) Then
            lblStatus.Text = "Updated successfully."
        Else
            lblStatus.Text = "Failed. Try Again."
        End If
    End Sub
    ''' <summary>
    ''' Same steps as the first option, driven by the second option's text.
    ''' </summary>
    Private Sub rbtStatus1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtStatus1.CheckedChanged
        If Not rbtStatus1.Checked Then Exit Sub
        pnlVStatus.Visible = False
        LvSetting.Enabled = True
        LvSetting.SelectedItems(0).SubItems(1).Text = rbtStatus1.Text.ToLower
        Dim company As String = ConverToEncode(Me.Text)
        Dim ledgerNm As String = ConverToEncode(lblCompanyName.Text)
        Dim AutoVou As String = IIf(rbtStatus1.Text.ToLower = "ask me", "", rbtStatus1.Text.ToLower)
        Dim ipAddress As String = lblIpAdd.Text
        Dim type As Integer = IIf(LvSetting.SelectedItems(0).Index = 0, 0, IIf(LvSetting.SelectedItems(0).Index = 1, 3, 0))
        If UpdatePartyStatus(company, ledgerNm, AutoVou, ipAddress, type, lblPortNo.Text) Then
            lblStatus.Text = "Updated successfully."
        Else
            lblStatus.Text = "Failed. Try Again."
        End If
    End Sub
    ''' <summary>
    ''' Same steps for the third option, but inside Try, so an exception also ends in the failure
    ''' message.
    ''' </summary>
    Private Sub rbtStatus2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtStatus2.CheckedChanged
        Try
            If Not rbtStatus2.Checked Then Exit Sub
            pnlVStatus.Visible = False
            LvSetting.Enabled = True
            LvSetting.SelectedItems(0).SubItems(1).Text = rbtStatus2.Text.ToLower
            Dim company As String = ConverToEncode(Me.Text)
            Dim ledgerNm As String = ConverToEncode(lblCompanyName.Text)
            Dim AutoVou As String = IIf(rbtStatus2.Text.ToLower = "ask me", "", rbtStatus2.Text.ToLower)
            Dim ipAddress As String = lblIpAdd.Text
            Dim type As Integer = IIf(LvSetting.SelectedItems(0).Index = 0, 0, IIf(LvSetting.SelectedItems(0).Index = 1, 3, 0))
            If UpdatePartyStatus(company, ledgerNm, AutoVou, ipAddress, type, lblPortNo.Text) Then
                lblStatus.Text = "Updated successfully."
            Else
                lblStatus.Text = "Failed. Try Again."
            End If
        Catch ex As Exception
            lblStatus.Text = "Failed. Try Again."
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' While the name box is disabled, the first click only unlocks it and disables this
        ' button; a keypress in the box re-enables the button as Save.
        If lblCompanyName.Enabled = False Then
            lblCompanyName.Enabled = True
            Button1.Enabled = False
            Exit Sub
        End If
        If Button1.Text = "Save" Then
            ' The rename request carries the global credentials, the company ID as requestid, the
            ' ledger ID as friendid and the edited name as friendname.
            jsonString = "{" & Chr(34) & "reqtype" & Chr(34) & ":" & Chr(34) & "updatefriendname" & Chr(34) & "," & _
                       Chr(34) & "userid" & Chr(34) & ":" & Chr(34) & GlobleEMail & Chr(34) & "," & _
                       Chr(34) & "passwd" & Chr(34) & ":" & Chr(34) & GloblePass & Chr(34) & "," & _
                       Chr(34) & "requestid" & Chr(34) & ":" & Chr(34) & lblCompanyID.Text & Chr(34) & "," & _
                       Chr(34) & "friendid" & Chr(34) & ":" & Chr(34) & LedgerID.Text & Chr(34) & "," & _
                       Chr(34) & "friendname" & Chr(34) & ":" & Chr(34) & lblCompanyName.Text & Chr(34) & _
                       "}"

            ' The request is encrypted before it is posted, and the reply is decrypted with the
            ' same key and parsed; the "response" token is compared to OK after stripping quotes
            ' and ignoring case.
            Dim Encrypted As String = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)
            Dim ActValue As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(Encrypted, "YOUR_ENCRYPTION_KEY"))
            Dim ResponseData As String = ActValue.SelectToken("response").ToString

            If ResponseData.Trim(""""c).ToUpper = "OK" Then
                ' Tree nodes are keyed as company ID, "#" and ledger ID (for example "12#45"), and
                ' the match is reached through its parent's index under the first root node.
                Dim searchID As String = lblCompanyID.Text & "#" & LedgerID.Text
                Dim searchnode As TreeNode() = MainMDIForm.TvCompany.Nodes.Find(searchID, True)
                If searchnode.Length > 0 Then
                    MainMDIForm.TvCompany.Nodes(0).Nodes(searchnode(0).Parent.Index).Nodes(searchnode(0).Index).Text = lblCompanyName.Text
                End If
                Dim rowsArr As DataRow() = dtRoaster.Select("CompanyID='" & lblCompanyID.Text & "' and LedgerID='" & LedgerID.Text & "'")
                ' Only the first roster row that matches the company and ledger gets the new
                ' LedgerName.
                If rowsArr.Length > 0 Then dtRoaster.Rows(dtRoaster.Rows.IndexOf(rowsArr(0)))("LedgerName") = lblCompanyName.Text
                MsgBox("Updated Successfully")
                ' These two lines return the form to its starting state, whereas a non-OK reply
                ' leaves the box editable and the button labelled Save.
                Button1.Text = "Edit Name"
                lblCompanyName.Enabled = False
            End If
        End If
    End Sub

    Private Sub lblCompanyName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lblCompanyName.KeyPress
        ' Any key typed into the name box arms Button1 to save.
        Button1.Enabled = True
        Button1.Text = "Save"
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If lblCompanyName.Enabled = False Then
            lblCompanyName.Enabled = True
            Button2.Enabled = False
            Exit Sub
        End If
        ' The key request sends the company ID as fromuserid, the ledger ID as touserid and the
        ' value from GetHDSno as serialno.
        If MsgBox("Are you sure, you want to generate api key.", vbYesNo) = vbYes Then
            jsonString = "{" & Chr(34) & "reqtype" & Chr(34) & ":" & Chr(34) & "generateapikey" & Chr(34) & "," & _
                       Chr(34) & "userid" & Chr(34) & ":" & Chr(34) & GlobleEMail & Chr(34) & "," & _
                       Chr(34) & "passwd" & Chr(34) & ":" & Chr(34) & GloblePass & Chr(34) & "," & _
                       Chr(34) & "fromuserid" & Chr(34) & ":" & Chr(34) & lblCompanyID.Text & Chr(34) & "," & _
                       Chr(34) & "touserid" & Chr(34) & ":" & Chr(34) & LedgerID.Text & Chr(34) & "," & _
                       Chr(34) & "serialno" & Chr(34) & ":" & Chr(34) & GetHDSno() & Chr(34) & _
                       "}"

            ' The request and reply are encrypted, decrypted and checked the same way as the
            ' rename request.
            Dim Encrypted As String = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)
            Dim ActValue As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(Encrypted, "YOUR_ENCRYPTION_KEY"))
            Dim ResponseData As String = ActValue.SelectToken("response").ToString

            If ResponseData.Trim(""""c).ToUpper = "OK" Then
                MsgBox("We have sent api key to your mail id. Please check email.")
                ' On OK the button is relabelled and disabled, and nothing in this form enables it
                ' again.
                Button2.Text = "Api Key Sent"
                Button2.Enabled = False
            End If
        End If
    End Sub
End Class
