' Handles date entry in two masked voucher-date boxes, sorts the voucher inbox by column, and
' opens or hides the voucher panel. It also builds a voucher message as JSON text and encrypts it
' into the form-level outMessage. It then sends it as an XMPP chat message to JidRecv, but only
' while the connection is authenticated. PostMessage reads the selected row of ListView2, the
' first row of LvVoucherDetail and the first row of dtCurrency, so these must already hold data.
Imports FlexCell
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports RTSlink
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports Newtonsoft.Json.Linq
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Selecting all on click and on focus lets the next keystrokes replace the whole date instead
    ''' of editing it in place.
    ''' </summary>
    Private Sub txtVdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVdate.Click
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

#Region "Masked Text Box Events"
    Private Sub txtVDate_TypeValidationCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.TypeValidationEventArgs) Handles txtVdate.TypeValidationCompleted
        Try
            ' An empty box cancels validation with no message, so focus stays in the box until a
            ' date is typed.
            If txtVdate.Text = "" Then
                e.Cancel = True
                Return
            End If
            If Not e.IsValidInput Then
                MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                e.Cancel = True
                txtVdate.Focus()
                txtVdate.SelectAll()
            Else

                Dim datetime As Date = e.ReturnValue
                ' The strings are converted to dates before comparing. Both bounds are inclusive:
                ' 01/01/2099 passes, and any later date or any date before 2001 is rejected.
                If datetime < "01/01/2001" Or datetime > "01/01/2099" Then
                    MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                    e.Cancel = True
                    txtVdate.Focus()
                    txtVdate.SelectAll()
                End If
            End If
        Catch os As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same rules as the voucher-date box, but to the inbox date box.
    ''' </summary>
    Private Sub txtVDateInbox_TypeValidationCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.TypeValidationEventArgs) Handles txtVdateInbox.TypeValidationCompleted
        Try
            If txtVdateInbox.Text = "" Then
                e.Cancel = True
                Return
            End If
            If Not e.IsValidInput Then
                MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                e.Cancel = True
                txtVdateInbox.Focus()
                txtVdateInbox.SelectAll()
            Else

                Dim datetime As Date = e.ReturnValue
                If datetime < "01/01/2001" Or datetime > "01/01/2099" Then
                    MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                    e.Cancel = True
                    txtVdateInbox.Focus()
                    txtVdateInbox.SelectAll()
                End If
            End If
        Catch os As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Opens the double-clicked voucher through ShowVoucher, passing False.
    ''' </summary>
    Private Sub ListView2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView2.DoubleClick
        ShowVoucher(ListView2, False)
    End Sub

    Private Sub LvVoucherInbox_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LvVoucherInbox.ColumnClick
        Try
            ' Columns(e.Column).ListView is the owning list, so every column flips the same
            ' Sorting setting. The column sorter then orders the list by the clicked column's text.
            If LvVoucherInbox.Columns(e.Column).ListView.Sorting = SortOrder.Ascending Then
                LvVoucherInbox.Columns(e.Column).ListView.Sorting = SortOrder.Descending
            Else
                LvVoucherInbox.Columns(0).ListView.Sorting = SortOrder.Ascending
            End If
            LvVoucherInbox.ListViewItemSorter = New ListViewItemDateComparer(e.Column, LvVoucherInbox.Sorting)
        Catch en As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Hiding the panel only closes the voucher view. The list stays as it was.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        pnlVoucher.Visible = False
    End Sub


    Private Function PostMessage() As Boolean
        ' "HH" is the 24-hour clock, so 14:05:09.123 gives a time part of 140509123.
        Dim mgid As String = DateTime.Now.ToString("yyyyMMddHHmmssfff")
        ' Only the first detail row and the first currency row are read, and subitem 10 of the
        ' selected item gives the recipient. Each value passes through JsonText before
        ' concatenation, and an empty narration is sent as "-". With no selected item or no detail
        ' row, this line throws, and nothing here catches it.
        outMessage = "{""msgid"":""" & mgid & """,""from"":""" & JsonText(CmbCompany.Text) & """,""to"":""" & JsonText(ListView2.SelectedItems(0).SubItems(10).Text) & """,""vtype"":""" & JsonText(lblVoucherType.Text) & """,""vdate"":""" & JsonText(lblVDate.Text) & """,""eledger"":""" & JsonText(LvVoucherDetail.Items(0).Text.ToString()) & """,""parent"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(3).Text.ToString()) & """,""transby"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(4).Text.ToString()) & """,""chdate"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(6).Text.ToString()) & """,""chno"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(5).Text.ToString()) & """,""amount"":""" & JsonText(LvVoucherDetail.Items(0).SubItems(1).Text.ToString()) & """,""currency"":""" & JsonText(dtCurrency.Rows(0).Item(0).ToString()) & """,""narration"":""" & JsonText(CStr(IIf(txtNarration.Text.ToString() = "", "-", txtNarration.Text))) & """}"
        ' outMessage is overwritten with the encrypted text, so the plain JSON is not kept after
        ' this line.
        outMessage = EncryptWithKey(outMessage, ShKey)
        ' The button is enabled again only when the message cannot be sent.
        Button1.Enabled = False
        Dim OnlineStatus As Boolean
        Dim xcnt As Integer = 1
        ' OnlineStatus starts False, so the function returns True only when Send was called. This
        ' does not confirm delivery.
        If xmpp.Authenticated Then
            ' The encrypted text becomes the chat body, so the receiver must decrypt it with the
            ' same ShKey.
            xmpp.Send(New Message(New Jid(JidRecv),
                           MessageType.chat,
                           outMessage))
            OnlineStatus = True
        Else
            MessageBox.Show("Not connected. The voucher was not sent.", "Voucher Not Sent", MessageBoxButtons.OK)
            Button1.Enabled = True
        End If
        Return OnlineStatus
    End Function

End Class
