' Posts a locally typed voucher from the sales inbox panel and runs a background loop that
' refreshes the loading label. PostPurchase reads the voucher fields from the inbox labels and the
' item grid, then sends them through PostSalesVch. On success it removes the entry from the remote
' inbox and from the list view. The loading loop runs on its own thread and passes each label
' update to the UI thread until pnlLoading is hidden. Posting errors are appended to a per-user
' error log in LocalFolder.
Imports System.IO
Imports FlexCell
Imports agsXMPP
Imports agsXMPP.Xml.Dom
Imports System.Data.SQLite
Imports System.Threading
Imports System.Net.Sockets
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

#Region "Variable Declaration"

#End Region

#Region "Multi Threding Function"
    ''' <summary>
    ''' Lowest priority keeps the refresh loop from competing with other work. The thread ends once
    ''' pnlLoading is hidden, and a failure to start it is swallowed so the caller carries on.
    ''' </summary>
    Sub Loading_Thred()
        Try
            Dim t1 As New System.Threading.Thread(AddressOf UpdateLoadingLabel)
            t1.Priority = ThreadPriority.Lowest
            t1.Start()
        Catch e As Exception
        End Try
    End Sub
    Private Sub UpdateLoadingLabel()
        While pnlLoading.Visible = True
            Dim del As New UpdateLabelText_Delegate(AddressOf UpdateLabelText)
            ' Invoke runs the update on the thread that owns the label and waits for it, because
            ' this code runs on a worker thread.
            lblLoading.Invoke(del, New Object() {lblLoading.Text})
            System.Threading.Thread.Sleep(500)
        End While
    End Sub
    ''' <summary>
    ''' Pumps pending messages first so the label can repaint, then writes the text.
    ''' UpdateLoadingLabel passes the label's own current text, so the content stays the same and
    ''' only the repaint changes anything.
    ''' </summary>
    Private Sub UpdateLabelText(ByRef lblText As String)
        Application.DoEvents()
        lblLoading.Text = lblText
    End Sub

#End Region
    Private Function PostPurchase(ByVal VchType As String, Optional ByVal ItemNo As Integer = 0) As Boolean
        Try
            Dim PLedName, PMailingName As String
            Dim RetRes As String = ""
            Dim VoucherNo As String = ""
            ' Only the "Local" type is handled; any other value skips posting entirely.
            If VchType = "Local" Then
                BtPostVoucherSalesInbox.Enabled = True
                lblVDateSalesInbox.Text = Format(CDate(txtVDateSalesInbox.Text.ToString), "yyyyMMdd")
                Dim ItemName As String = ""
                Dim QtyInbox As String = lblQtyInbox.Text
                Dim UnitInbox As String = lblUnitInbox.Text
                Dim RateInbox As String = lblRateInbox.Text
                Dim AmountInbox As String = lblNetAmount.Text
                Dim TaxNameInbox As String = lblTaxNameInbox.Text
                Dim TaxRateInbox As String = lblTaxRateInbox.Text
                Dim TaxAmountInbox As String = lblTaxAmountInbox.Text
                Dim TaxParentInbox As String = lblTaxParentInbox.Text
                Dim ItemAmount As String = lblItemAmountSalesInbox.Text
                Dim BatchNameInbox As String = lblBatchNameSalesInbox.Text
                Dim GodownNameInbox As String = lblGodownNameSalesInbox.Text
                Dim row As Integer = 0
                With LvVoucherDetailSalesInbox
                    ' Collects item names from column 1 and stops at the first blank cell; names
                    ' "A" and "B" followed by an empty row give "A,B," with a trailing comma.
                    For row = 1 To .Rows
                        If .Cell(row, 1).Text = "" Then
                            Exit For
                        Else
                            ItemName = ItemName & .Cell(row, 1).Text & ","
                        End If
                    Next
                End With

                ' Text values go through ConverToEncode while quantities, rates and amounts are
                ' passed raw. Any "&&" in the party name is turned back into "&" first.
                If PostSalesVch(ConverToEncode(CmbCompany.Text), ConverToEncode(lblPartyNameSalesInbox.Text.Replace("&&", "&")), ConverToEncode(ItemName), QtyInbox, UnitInbox, RateInbox, ConverToEncode(TaxNameInbox), TaxRateInbox, TaxAmountInbox, lblNetAmountInbox.Text, ipadd, txtPort.Text, ConverToEncode(txtNarrationSalesInbox.Text), lblVDateSalesInbox.Text, GUIDSalesInbox.Text, ConverToEncode(TaxParentInbox), ItemAmount, BatchNameInbox, GodownNameInbox, "", "", "", "", "", "", "Sales", "", "", "INDIA", "", "") = False Then
                    ' RetRes is still "" here, so a failed post clears Label2.
                    Label2.Text = RetRes
                Else
                    Label2.Text = "Posted Successfully."
                    ' The server inbox entry is removed before the list item because the list
                    ' removal below still reads SelectedItems(ItemNo).
                    RemoveFromVoucherInbox(txtUserID.Text, ShKey, LvVoucherInbox.SelectedItems(ItemNo).Text)

                    LvVoucherInbox.Items.Remove(LvVoucherInbox.Items.Item(LvVoucherInbox.SelectedItems(ItemNo).Index))
                    If chkAsk.Checked = True Then
                        ' With chkAsk ticked, the party's status is set to "always".
                        UpdatePartyStatus(CmbCompany.Text, lblPartyNameInbox.Text, "always", ipadd, 4, txtPort.Text)
                    End If
                    pnlSalesInbox.Visible = False
                    LvVoucherInbox.Focus()
                End If
            End If
        Catch ex As Exception
            ' The file name is built from the encoded user ID, and opening with append keeps
            ' earlier entries; errors are logged instead of raised.
            Dim logWriter As StreamWriter = New StreamWriter(LocalFolder & "\" & FileNameEncode(txtUserID.Text) & "errorlog.txt", True)
            logWriter.Write("PostVoucher" & ex.Message & vbNewLine)
            logWriter.Close()
        End Try
    End Function
    ''' <summary>
    ''' Clicking the port box starts a remote post through PostVoucher.
    ''' </summary>
    Private Sub txtPort_Click(sender As Object, e As System.EventArgs) Handles txtPort.Click
        PostVoucher("Remote", "", 0)
    End Sub

End Class
