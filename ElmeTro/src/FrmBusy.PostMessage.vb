' Shows the parts of a received voucher as rows of the inbox detail list, checks the two masked
' date boxes for valid dates in range, and flips the inbox sort order when a column header is
' clicked. It also builds an outgoing voucher as JSON, encrypts it, and sends it as an XMPP chat
' message. PostMessage reads the selected row of ListView2 and the first row of LvVoucherDetail.
' Both lists must be filled, with a row selected in ListView2, before it is called.
Imports agsXMPP
Imports System.Data.SQLite

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Ledger, Amount and ImgUrl are comma-separated lists matched by position, and one row is
    ''' added for each amount. For example, Ledger "Cash,Bank" with Amount "100,25.5" gives "Cash
    ''' 100.00" and "Bank 25.50". If Ledger has fewer entries than Amount, the index error is caught
    ''' by the outer Catch, which ends the loop and keeps the rows already added.
    ''' </summary>
    Private Sub ListViewPostItem(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String, ByVal ImgUrl As String)
        Try
            Dim wdall As Integer = LvVoucherDetailInbox.Width
            LvVoucherDetailInbox.Columns.Clear()
            LvVoucherDetailInbox.Items.Clear()
            ' Widths are percentages of the list's current width. Credit and ImageUrl get zero
            ' width, so they are hidden but still hold values at sub-item positions 2 and 8.
            LvVoucherDetailInbox.Columns.Add("Name of Account", Convert.ToInt32(wdall * 35 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Amount", Convert.ToInt32(wdall * 15 / 100), HorizontalAlignment.Right)
            LvVoucherDetailInbox.Columns.Add("Credit", Convert.ToInt32(wdall * 0 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Voucher Group", Convert.ToInt32(wdall * 10 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Payment Mode", Convert.ToInt32(wdall * 10 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Chq No.", Convert.ToInt32(wdall * 10 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Chq. Date", Convert.ToInt32(wdall * 10 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("Image", Convert.ToInt32(wdall * 20 / 100), HorizontalAlignment.Left)
            LvVoucherDetailInbox.Columns.Add("ImageUrl", Convert.ToInt32(wdall * 0 / 100), HorizontalAlignment.Left)

            Dim i As Integer = 0
            Dim stSplit() As String = Amount.Split(","c)
            Dim stSplitLedger() As String = Ledger.Split(","c)
            Dim imgSplit() As String = ImgUrl.Split(","c)
            Dim lvItem(stSplit.Length) As ListViewItem
            For i = 0 To stSplit.Length - 1
                With LvVoucherDetailInbox
                    lvItem(i) = .Items.Add(stSplitLedger(i).Trim)
                End With
                ' Val reads only the leading number, so text that is not numeric becomes 0 and is
                ' shown as "0.00".
                lvItem(i).SubItems.Add(Format(Val(stSplit(i).Trim), "0.00"))
                lvItem(i).SubItems.Add("")
                lvItem(i).SubItems.Add(Parent)
                lvItem(i).SubItems.Add(Transby)
                lvItem(i).SubItems.Add(Chno)
                lvItem(i).SubItems.Add(ChDate)
                Try
                    ' The visible Image column shows Yes or No, and the URL goes into the hidden
                    ' ImageUrl column. If ImgUrl has fewer entries than Amount, the inner Catch
                    ' adds "No" and "", so every row still gets nine columns.
                    If ImgUrl.Trim() <> "" Then
                        If imgSplit(i).Trim() = "" Then
                            lvItem(i).SubItems.Add("No")
                        Else
                            lvItem(i).SubItems.Add("Yes")
                        End If
                        lvItem(i).SubItems.Add(imgSplit(i))
                    Else
                        lvItem(i).SubItems.Add("No")
                        lvItem(i).SubItems.Add("")
                    End If
                Catch ex As Exception
                    lvItem(i).SubItems.Add("No")
                    lvItem(i).SubItems.Add("")
                End Try
                ' Invalidating and updating the row's bounds repaints each row as it is added,
                ' rather than once after the loop.
                lvItem(i).ListView.Invalidate(lvItem(i).Bounds())
                lvItem(i).ListView.Update()
                With LvVoucherDetailInbox
                    .View = View.Details
                End With
            Next
        Catch ex As Exception
        End Try
    End Sub



#Region "Inbox"

    ''' <summary>
    ''' Selecting everything on click and on focus lets typing replace the whole date instead of
    ''' inserting into it.
    ''' </summary>
    Private Sub txtVdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVdate.Click
        Try
            txtVdate.SelectAll()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub txtVdate_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVdate.GotFocus
        Try
            txtVdate.SelectAll()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' An empty box cancels without a message, so focus stays in the box until a date is entered.
    ''' The bounds are strings that VB converts to dates, and the boundaries themselves pass. For
    ''' example, 01/01/2099 is accepted but 02/01/2099 is rejected. Both bounds read the same as
    ''' dd/mm or mm/dd.
    ''' </summary>
    Private Sub txtVDate_TypeValidationCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TypeValidationEventArgs) Handles txtVdate.TypeValidationCompleted
        Try
            If txtVdate.Text = "" Then
                e.Cancel = True
                Exit Sub
            End If
            If e.IsValidInput = False Then
                MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                e.Cancel = True
                txtVdate.Focus()
                txtVdate.SelectAll()
            Else
                Dim dt As Date = CDate(e.ReturnValue)
                If dt < "01/01/2001" Or dt > "01/01/2099" Then
                    MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                    e.Cancel = True
                    txtVdate.Focus()
                    txtVdate.SelectAll()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same empty, mask and 2001–2099 rules to the inbox date box.
    ''' </summary>
    Private Sub txtVDateInbox_TypeValidationCompleted(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TypeValidationEventArgs) Handles txtVdateInbox.TypeValidationCompleted
        Try
            If txtVdateInbox.Text = "" Then
                e.Cancel = True
                Exit Sub
            End If
            If e.IsValidInput = False Then
                MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                e.Cancel = True
                txtVdateInbox.Focus()
                txtVdateInbox.SelectAll()
            Else
                Dim dt As Date = CDate(e.ReturnValue)
                If dt < "01/01/2001" Or dt > "01/01/2099" Then
                    MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                    e.Cancel = True
                    txtVdateInbox.Focus()
                    txtVdateInbox.SelectAll()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking a voucher row passes the whole list to ShowVoucher with False.
    ''' </summary>
    Private Sub ListView2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView2.DoubleClick
        ShowVoucher(ListView2, False)
    End Sub

    ''' <summary>
    ''' Sorting is a property of the whole list, so the clicked column index does not pick a sort
    ''' key here. A list that is sorted ascending switches to descending, and any other state,
    ''' including None, becomes ascending.
    ''' </summary>
    Private Sub LvVoucherInbox_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LvVoucherInbox.ColumnClick
        Try
            If LvVoucherInbox.Columns(e.Column).ListView.Sorting = System.Windows.Forms.SortOrder.Ascending Then
                LvVoucherInbox.Columns(e.Column).ListView.Sorting = System.Windows.Forms.SortOrder.Descending
            Else
                LvVoucherInbox.Columns.Item(0).ListView.Sorting = System.Windows.Forms.SortOrder.Ascending
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Closes the voucher detail panel by hiding it.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        pnlVoucher.Visible = False
    End Sub

#End Region

#Region "Outbox"
    ''' <summary>
    ''' Returns True once the message is handed to the XMPP connection and False when it is not
    ''' signed in. An empty selection in ListView2 or an empty LvVoucherDetail raises an error here,
    ''' because this function has no Catch.
    ''' </summary>
    Private Function PostMessage() As Boolean
        ' The id is 17 digits of local time, with the 24-hour hour.
        Dim msgId As String = DateTime.Now.ToString("yyyyMMddHHmmssfff")

        ' Every value goes through JsonText before being placed between quotes. The recipient
        ' comes from sub-item 10 of the selected ListView2 row, and all ledger fields come from
        ' the first row of LvVoucherDetail. An empty narration is sent as "-".
        outMessage = "{""msgid"":""" + msgId + """,""from"":""" + JsonText(CmbCompany.Text) + """,""to"":""" + JsonText(ListView2.SelectedItems(0).SubItems(10).Text) + """,""vtype"":""" + JsonText(lblVoucherType.Text) + """,""vdate"":""" + JsonText(lblVDate.Text) + """,""eledger"":""" + JsonText(LvVoucherDetail.Items(0).Text.ToString()) + """,""parent"":""" + JsonText(LvVoucherDetail.Items(0).SubItems(3).Text.ToString()) + """,""transby"":""" + JsonText(LvVoucherDetail.Items(0).SubItems(4).Text.ToString()) + """,""chdate"":""" + JsonText(LvVoucherDetail.Items(0).SubItems(6).Text.ToString()) + """,""chno"":""" + JsonText(LvVoucherDetail.Items(0).SubItems(5).Text.ToString()) + """,""amount"":""" + JsonText(LvVoucherDetail.Items(0).SubItems(1).Text.ToString()) + """,""currency"":""" + JsonText(dtCurrency.Rows(0)(0).ToString()) + """,""narration"":""" + JsonText(CStr(IIf(txtNarration.Text.ToString() = "", "-", txtNarration.Text))) + """}"
        ' The whole JSON text is encrypted with ShKey, and the result becomes the chat body stored
        ' in outMessage.
        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)

        ' The button is disabled before the connection check and enabled again only when the
        ' message cannot be sent.
        Button1.Enabled = False
        Dim k As Integer = 1
        ' After a successful send the button stays disabled, which stops the same voucher being
        ' posted twice from this form.
        If xmpp.Authenticated Then
            xmpp.Send(New agsXMPP.protocol.client.Message(New Jid(JidRecv), agsXMPP.protocol.client.MessageType.chat, outMessage))
            Return True
        End If
        ' Enabling the button again after the message lets the user retry once the connection is
        ' back.
        MessageBox.Show("Not connected. The voucher was not sent.", "Voucher Not Sent", MessageBoxButtons.OK)
        Button1.Enabled = True
        Return False
    End Function
#End Region

End Class
