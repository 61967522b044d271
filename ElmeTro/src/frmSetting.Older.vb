' Shows and edits one party's settings: its two outgoing-voucher preferences, its display name,
' and an API key request. On load, the party's ledger record is pulled and its comma-separated
' second field fills a two-row list. Double-clicking a row opens a panel of three options, and
' picking one writes that row's status back through UpdatePartyStatus. The name button and the key
' button each take a first click to unlock the name box, then send an encrypted JSON request to
' ObjConMod.ApiUrl and act only when the decrypted "response" token passes the OK check.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Windows.Forms
Public Class frmSetting

    Dim dt As DataTable
    Dim IpAdd As String = ""
    Private Sub frmSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim dt1 As New DataTable("dtSetting")
            Dim msg As String = ""
            ' The ledger ID label is copied before the pull, so the text box is filled even when
            ' the load stops early.
            txtLedgerID.Text = LedgerID.Text
            ' Requests the name and narration fields of the ledger matching the company label. A
            ' failed pull, an empty result or any exception leaves pnlSetting hidden, because it
            ' is only shown after the list is built.
            If ObjConMod.PullData(ObjConMod.ConverToEncode(Me.Text), "Ledger", lblIpAdd.Text, "$Name,$Narration", "$Parent=""Sundry Creditors"" or $Parent=""Sundry Debtors"" and $Name=""" & lblCompanyName.Text & """", dt1, msg, "", "", CInt(lblPortNo.Text)) = False Then
                Exit Sub
            End If
            If dt1.Rows.Count = 0 Then
                Exit Sub
            End If
            ' Item(1) is the second requested field. Its comma-separated slots carry the statuses:
            ' slot 0 for payment and slot 3 for sales. For example, "accept,,,reject" shows accept
            ' and reject.
            Dim d1 As String = dt1.Rows(0).Item(1).ToString
            Dim myArray() As String = d1.Split(","c)
            LvSetting.Items.Clear()
            LvSetting.Columns.Clear()
            ' Each column takes half the form width, so a 600-pixel form gives two 300-pixel
            ' columns.
            LvSetting.Columns.Add("Type", CInt(Me.Width * 50 / 100), HorizontalAlignment.Left)
            LvSetting.Columns.Add("Current Status", CInt(Me.Width * 50 / 100), HorizontalAlignment.Left)
            Dim lvitem(2) As ListViewItem
            ' Without a comma there are no slots, so both rows fall back to Ask Me; a missing slot
            ' 3 shows Ask Me for sales.
            If myArray.Length > 1 Then
                lvitem(0) = LvSetting.Items.Add("Outgoing Payment Voucher")
                lvitem(0).SubItems.Add(IIf(myArray(0).Trim = "", "Ask Me", myArray(0)))
                lvitem(0).ListView.Invalidate(lvitem(0).Bounds)
                lvitem(0).ListView.Update()

                lvitem(1) = LvSetting.Items.Add("Outgoing Sales Voucher")
                lvitem(1).SubItems.Add(If(myArray.Length < 4 OrElse myArray(3).Trim = "", "Ask Me", myArray(3)))
                lvitem(1).ListView.Invalidate(lvitem(1).Bounds)
                lvitem(1).ListView.Update()

                LvSetting.View = View.Details
            Else
                lvitem(0) = LvSetting.Items.Add("Outgoing Payment Voucher")
                lvitem(0).SubItems.Add("Ask Me")
                lvitem(0).ListView.Invalidate(lvitem(0).Bounds)
                lvitem(0).ListView.Update()

                lvitem(1) = LvSetting.Items.Add("Outgoing Sales Voucher")
                lvitem(1).SubItems.Add("Ask Me")
                lvitem(1).ListView.Invalidate(lvitem(1).Bounds)
                lvitem(1).ListView.Update()

                LvSetting.View = View.Details
            End If

            pnlSetting.Visible = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Disabling the list keeps the selected row fixed while the option panel is open. Whichever
    ''' option handler receives a pick enables the list again and writes to that row.
    ''' </summary>
    Private Sub LvSetting_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LvSetting.MouseDoubleClick
        If LvSetting.SelectedItems.Count > 0 Then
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
        ' The list shows the lower-cased option text, while a blank is stored for "ask me",
        ' matching how the load turns a blank slot into Ask Me.
        LvSetting.SelectedItems(0).SubItems.Item(1).Text = rbtStatus.Text.ToLower
        Dim tally_comp As String = ObjConMod.ConverToEncode(Me.Text)
        Dim comp As String = ObjConMod.ConverToEncode(lblCompanyName.Text)
        Dim status As String = IIf(rbtStatus.Text.ToLower = "ask me", "", rbtStatus.Text.ToLower)
        Dim Recipient_ipAdd As String = lblIpAdd.Text
        ' Row 0 maps to type 0 and row 1 to type 3, the same slots the load reads. Any other index
        ' also falls back to 0.
        Dim t_type As Integer = IIf(LvSetting.SelectedItems(0).Index = 0, 0, IIf(LvSetting.SelectedItems(0).Index = 1, 3, 0))
        ' The label is updated from the returned Boolean. Unlike rbtStatus2, this handler has no
        ' Try, so an exception here propagates.
        If ObjConMod.UpdatePartyStatus(tally_comp, comp, status, Recipient_ipAdd, t_type, lblPortNo.Text) = True Then
            lblStatus.Text = "Updated successfully."
        Else
            lblStatus.Text = "Failed. Try Again."
        End If
    End Sub

    ''' <summary>
    ''' Same flow as rbtStatus_CheckedChanged, using the second option's text.
    ''' </summary>
    Private Sub rbtStatus1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtStatus1.CheckedChanged
        If Not rbtStatus1.Checked Then Exit Sub
        pnlVStatus.Visible = False
        LvSetting.Enabled = True
        LvSetting.SelectedItems(0).SubItems.Item(1).Text = rbtStatus1.Text.ToLower
        Dim tally_comp As String = ObjConMod.ConverToEncode(Me.Text)
        Dim comp As String = ObjConMod.ConverToEncode(lblCompanyName.Text)
        Dim status As String = IIf(rbtStatus1.Text.ToLower = "ask me", "", rbtStatus1.Text.ToLower)
        Dim Recipient_ipAdd As String = lblIpAdd.Text
        Dim t_type As Integer = IIf(LvSetting.SelectedItems(0).Index = 0, 0, IIf(LvSetting.SelectedItems(0).Index = 1, 3, 0))
        If ObjConMod.UpdatePartyStatus(tally_comp, comp, status, Recipient_ipAdd, t_type, lblPortNo.Text) = True Then
            lblStatus.Text = "Updated successfully."
        Else
            lblStatus.Text = "Failed. Try Again."
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the first option handler, but wrapped in Try, so any exception also reports
    ''' failure in lblStatus.
    ''' </summary>
    Private Sub rbtStatus2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtStatus2.CheckedChanged
        Try
            If Not rbtStatus2.Checked Then Exit Sub
            pnlVStatus.Visible = False
            LvSetting.Enabled = True
            LvSetting.SelectedItems(0).SubItems.Item(1).Text = rbtStatus2.Text.ToLower
            Dim tally_comp As String = ObjConMod.ConverToEncode(Me.Text)
            Dim comp As String = ObjConMod.ConverToEncode(lblCompanyName.Text)
            Dim status As String = IIf(rbtStatus2.Text.ToLower = "ask me", "", rbtStatus2.Text.ToLower)
            Dim Recipient_ipAdd As String = lblIpAdd.Text
            Dim t_type As Integer = IIf(LvSetting.SelectedItems(0).Index = 0, 0, IIf(LvSetting.SelectedItems(0).Index = 1, 3, 0))
            If ObjConMod.UpdatePartyStatus(tally_comp, comp, status, Recipient_ipAdd, t_type, lblPortNo.Text) = True Then
                lblStatus.Text = "Updated successfully."
            Else
                lblStatus.Text = "Failed. Try Again."
            End If
        Catch ex As Exception
            lblStatus.Text = "Failed. Try Again."

        End Try
    End Sub

    ''' <summary>
    ''' The first click only unlocks the name box and disables the button. Typing in the box
    ''' re-enables the button as Save, and the second click sends the rename.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If lblCompanyName.Enabled = False Then
            lblCompanyName.Enabled = True
            Button1.Enabled = False
        Else
            If Button1.Text = "Save" Then
                ' The JSON is built by string concatenation, so every value, including the typed
                ' name, is inserted as is between quotes.
                jsonString = "{""reqtype"":""updatefriendname"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""requestid"":""" & lblCompanyID.Text & """,""friendid"":""" & LedgerID.Text & """,""friendname"":""" & lblCompanyName.Text & """" & "}"
                Dim responseString As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "ENCRYPTION_KEY_PLACEHOLDER"), ObjConMod.ApiUrl)
                Dim jsonVariable As JObject = JObject.Parse(ObjConMod.DecryptWithKey(responseString, "ENCRYPTION_KEY_PLACEHOLDER"))
                Dim output As String = jsonVariable.SelectToken("response").ToString
                ' The token's text is upper-cased and compared with OK wrapped in literal double
                ' quotes. If that fails, nothing local changes, and the name box stays unlocked
                ' for another try.
                If output.ToUpper = """OK""" Then
                    ' Tree nodes are keyed as CompanyID#LedgerID, for example "12#45". The match
                    ' is renamed by walking from the first root through its parent's index.
                    Dim _Key As String = lblCompanyID.Text & "#" & LedgerID.Text
                    Dim fNodes As TreeNode() = MainMDIForm.TvCompany.Nodes.Find(_Key, True)
                    If fNodes.Length > 0 Then
                        MainMDIForm.TvCompany.Nodes(0).Nodes(fNodes(0).Parent.Index).Nodes.Item(fNodes(0).Index).Text = lblCompanyName.Text
                    End If
                    Dim rowCollection() As DataRow
                    ' The cached roster row for the same company and ledger also gets the new
                    ' name, keeping it in step with the tree.
                    rowCollection = ObjConMod.dtRoaster.Select("CompanyID='" & lblCompanyID.Text & "' and LedgerID='" & LedgerID.Text & "'")
                    If rowCollection.Length > 0 Then
                        ObjConMod.dtRoaster.Rows.Item(ObjConMod.dtRoaster.Rows.IndexOf(rowCollection(0)))("LedgerName") = lblCompanyName.Text
                    End If
                    MsgBox("Updated Successfully")
                    ' Resetting the caption and relocking the box returns the button to its
                    ' first-click behaviour.
                    Button1.Text = "Edit Name"
                    lblCompanyName.Enabled = False
                End If
            End If
        End If
    End Sub

    Private Sub lblCompanyName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles lblCompanyName.KeyPress
        Button1.Enabled = True
        Button1.Text = "Save"
    End Sub

    ''' <summary>
    ''' The first click unlocks the name box and disables this button. Only the else branch asks for
    ''' confirmation and sends the key request.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If lblCompanyName.Enabled = False Then
            lblCompanyName.Enabled = True
            Button2.Enabled = False
        Else
            If MsgBox("Are you sure, you want to generate api key.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' The request carries the sender and recipient IDs plus the serial number returned
                ' by GetHDSno.
                jsonString = "{""reqtype"":""generateapikey"",""userid"":""" & ObjConMod.GlobleEMail & """,""passwd"":""" & ObjConMod.GloblePass & """,""fromuserid"":""" & lblCompanyID.Text & """,""touserid"":""" & LedgerID.Text & """,""serialno"":""" & ObjConMod.GetHDSno() & """" & "}"
                Dim responseString As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(jsonString, "ENCRYPTION_KEY_PLACEHOLDER"), ObjConMod.ApiUrl)
                Dim jsonVariable As JObject = JObject.Parse(ObjConMod.DecryptWithKey(responseString, "ENCRYPTION_KEY_PLACEHOLDER"))
                Dim output As String = jsonVariable.SelectToken("response").ToString
                ' On the same OK check as the rename, the button is disabled with a new caption,
                ' so this form instance cannot request another key.
                If output.ToUpper = """OK""" Then
                    MsgBox("We have sent api key to your mail id. Please check email.")
                    Button2.Text = "Api Key Sent"
                    Button2.Enabled = False
                End If
            End If
        End If
    End Sub
End Class
