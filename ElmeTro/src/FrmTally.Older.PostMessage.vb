' Handles date entry and validation, voucher list clicks, and sending the selected voucher as an
' encrypted JSON chat message over XMPP. The two date boxes select their whole text on click or
' focus, and their validation handlers keep focus until a date in range is entered. PostMessage
' builds one JSON object from the company box, the selected ListView2 row, the voucher labels, the
' first LvVoucherDetail row and the first dtCurrency row. It encrypts the object with ShKey and
' sends it to JidRecv only while the xmpp connection is authenticated.
Imports agsXMPP
Imports agsXMPP.net
Imports agsXMPP.Xml
Imports agsXMPP.Xml.Dom
Imports agsXMPP.protocol.client

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Selecting everything lets a new date overwrite the old one instead of being inserted into
    ''' the mask.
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

    Private Sub txtVDate_TypeValidationCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.TypeValidationEventArgs) Handles txtVdate.TypeValidationCompleted
        Try

            ' An empty box cancels validation with no message, so focus stays in the box until
            ' something is typed.
            If txtVdate.Text = "" Then
                e.Cancel = True
                Return
            End If

            ' If validation failed show error
            If Not e.IsValidInput Then
                MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                e.Cancel = True
                txtVdate.Focus()
                txtVdate.SelectAll()
            Else
                Dim vDate As DateTime
                vDate = CDate(e.ReturnValue)
                ' Both bounds are inclusive: 01/01/2001 and 01/01/2099 pass, while a masked-valid
                ' 31/12/2000 fails and shows the same message as an unparsable date.
                If vDate < CDate("01/01/2001") Or vDate > CDate("01/01/2099") Then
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
    ''' Applies the same empty, parse and 2001 to 2099 range rules to the inbox date box.
    ''' </summary>
    Private Sub txtVDateInbox_TypeValidationCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.TypeValidationEventArgs) Handles txtVdateInbox.TypeValidationCompleted
        Try

            If txtVdateInbox.Text = "" Then
                e.Cancel = True
                Return
            End If

            ' If validation failed show error
            If Not e.IsValidInput Then
                MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                e.Cancel = True
                txtVdateInbox.Focus()
                txtVdateInbox.SelectAll()
            Else
                Dim vDate As DateTime
                vDate = CDate(e.ReturnValue)
                If vDate < CDate("01/01/2001") Or vDate > CDate("01/01/2099") Then
                    MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                    e.Cancel = True
                    txtVdateInbox.Focus()
                    txtVdateInbox.SelectAll()
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub ListView2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView2.DoubleClick
        ShowVoucher(ListView2, False)
    End Sub

    Private Sub LvVoucherInbox_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LvVoucherInbox.ColumnClick
        Try
            ' Sorting belongs to the whole list, so the clicked column only matters for reading
            ' the current order, and the sort is always by item text, flipping between descending
            ' and ascending.
            If LvVoucherInbox.Columns(e.Column).ListView.Sorting = SortOrder.Ascending Then
                LvVoucherInbox.Columns(e.Column).ListView.Sorting = SortOrder.Descending
            Else
                LvVoucherInbox.Columns(0).ListView.Sorting = SortOrder.Ascending
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Function JsonEscape(ByVal s As String) As String
        ' Backslashes are doubled before quotes are escaped; in the reverse order, the backslash
        ' added for a quote would itself be doubled, breaking the JSON.
        Return s.Replace("\", "\\").Replace("""", "\""")
    End Function

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        pnlVoucher.Visible = False
    End Sub

    Private Function PostMessage() As Boolean
        ' Message id is the current time down to milliseconds, with the hour in 12-hour form.
        Dim ms As String = System.DateTime.Now.ToString("yyyyMMddhhmmssfff")
        ' Needs a selected ListView2 item with at least 11 subitems, where index 10 is the
        ' recipient, plus at least one LvVoucherDetail row with 7 subitems and one dtCurrency row,
        ' or this throws. A blank narration is sent as "-".
        outMessage = "{""msgid"":""" & ms & """,""from"":""" & JsonEscape(CmbCompany.Text) & """,""to"":""" & JsonEscape(ListView2.SelectedItems(0).SubItems(10).Text) & """,""vtype"":""" & JsonEscape(lblVoucherType.Text) & """,""vdate"":""" & JsonEscape(lblVDate.Text) & """,""eledger"":""" & JsonEscape(LvVoucherDetail.Items(0).Text.ToString) & """,""parent"":""" & JsonEscape(LvVoucherDetail.Items(0).SubItems(3).Text.ToString) & """,""transby"":""" & JsonEscape(LvVoucherDetail.Items(0).SubItems(4).Text.ToString) & """,""chdate"":""" & JsonEscape(LvVoucherDetail.Items(0).SubItems(6).Text.ToString) & """,""chno"":""" & JsonEscape(LvVoucherDetail.Items(0).SubItems(5).Text.ToString) & """,""amount"":""" & JsonEscape(LvVoucherDetail.Items(0).SubItems(1).Text.ToString) & """,""currency"":""" & JsonEscape(dtCurrency.Rows(0).Item(0).ToString) & """,""narration"":""" & JsonEscape(IIf(txtNarration.Text.ToString = "", "-", txtNarration.Text).ToString) & """}"
        ' The ciphertext replaces the JSON in the shared outMessage field.
        outMessage = ObjConMod.EncryptWithKey(outMessage, ShKey)
        ' Disabled while sending; enabled again only when the message cannot be sent.
        Button1.Enabled = False
        ' On success, the function returns True and Button1 stays disabled.
        If xmpp.Authenticated Then xmpp.Send(New Message(New Jid(JidRecv), MessageType.chat, outMessage)) : Return True
        MessageBox.Show("Not connected. The voucher was not sent.", "Voucher Not Sent", MessageBoxButtons.OK)
        ' With no Return on this path, the function yields False.
        Button1.Enabled = True
    End Function

End Class
