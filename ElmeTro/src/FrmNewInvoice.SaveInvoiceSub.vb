' Gathers the invoice's item serials and header fields, queues SaveInvoice to run on the grid's UI
' thread, then clears the form for the next voucher, keeping the save panel disabled until queuing
' ends.
Partial Public Class FrmNewInvoice
    Inherits System.Windows.Forms.Form

    Private Sub SAveInvoiceSub()
        PnlSave.Enabled = False

        Dim MyAsyncInvokeSafe As SaveInvoice_Delegate
        Try
            Dim StrSerials As String = ""

            With GvItemDetail
                ' Row 0 is skipped; each column 2 value gets a trailing "þ", so "A" and "B" give
                ' "AþBþ".
                For i = 1 To .Rows - 1
                    StrSerials += .Cell(i, 2).Text & "þ"
                Next
            End With

            MyAsyncInvokeSafe = AddressOf SaveInvoice

            ' BeginInvoke returns at once, and the arguments are evaluated here, so ResetForm
            ' cannot alter them; an unparsable voucher date throws into the Catch.
            gvItemDesc.BeginInvoke(MyAsyncInvokeSafe, ObjConMod.ConverToEncode(Me.Text), lblMasterID.Text, StrSerials, Tag, lblGuid.Text, cmbVoucherType.Text, Format(CDate(txtVoucherDate.Text), "yyyyMMdd"), CmbPartyName.Text, txtVoucherNo.Text.Trim())
            ResetForm()
            txtVoucherNo.Focus()
            SendKeys.Send("{F4}")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            PnlSave.Enabled = True
            Exit Sub
        End Try
        ' Runs after success, so the save panel is re-enabled and
        ' hidden.
        PnlSave.Enabled = True
        PnlSave.Visible = False

    End Sub

End Class
