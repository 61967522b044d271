' Shows a loading indicator and posts a voucher from the form's inbox panel. Loading_Thred starts
' a low-priority background thread that, for as long as pnlLoading is visible, asks the UI thread
' every 500 ms to refresh lblLoading. PostPurchase reads the voucher fields from the panel's
' labels and grid and sends them through ObjConMod.PostSalesVch. On success it removes the voucher
' from the inbox file and the list view, and may update the party status.
Imports System.Threading
Imports System.IO
Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

#Region "--Declearation of Variables--"

#End Region
#Region "=====Loading Thread=============="
    ''' <summary>
    ''' Any exception from creating or starting the thread is swallowed, so the caller gets no sign
    ''' that the thread failed.
    ''' </summary>
    Public Sub Loading_Thred()
        Try
            Dim TdSt = New Thread(New ThreadStart(AddressOf UpdateLoadingLabel))
            TdSt.Priority = ThreadPriority.Lowest
            TdSt.Start()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub UpdateLoadingLabel()

        ' Visibility is checked once per pass, so the loop can keep running for up to about 500 ms
        ' after the panel is hidden.
        While pnlLoading.Visible = True

            Dim d As New UpdateLabelText_Delegate(AddressOf UpdateLabelText)

            ' Invoke runs the update on the thread that owns lblLoading and waits for it.
            lblLoading.Invoke(d, New Object() {lblLoading.Text})
            Thread.Sleep(500)
        End While
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke. DoEvents lets pending window messages run first, so
    ''' the form keeps repainting while it is busy.
    ''' </summary>
    Private Sub UpdateLabelText(ByRef lblText As String)

        Application.DoEvents()
        lblLoading.Text = lblText

    End Sub

#End Region

#Region "Voucher Posting"
    ''' <summary>
    ''' Only the "Local" type is handled; any other VchType skips the posting entirely.
    ''' </summary>
    Private Function PostPurchase(ByVal VchType As String) As Boolean
        Try
            Dim ReturnStream As Boolean
            Dim ReturnMessage, PartyName, itemlist, BatchName, GodownName As String
            ReturnMessage = "" : PartyName = ""
            If VchType = "Local" Then
                BtPostVoucherSalesInbox.Enabled = True

                ' CDate throws on unparsable text, which ends up in the error log below.
                lblVDateSalesInbox.Text = Format(CDate(txtVDateSalesInbox.Text.ToString), "yyyyMMdd")
                Dim nocount As Integer
                itemlist = ""
                Dim qty As String = lblQtyInbox.Text
                Dim unit As String = lblUnitInbox.Text
                Dim rate As String = lblRateInbox.Text
                Dim Amt As String = lblNetAmount.Text
                Dim TaxName As String = lblTaxNameInbox.Text
                Dim TaxRate As String = lblTaxRateInbox.Text
                Dim TaxAmount As String = lblTaxAmountInbox.Text
                Dim TaxParentName As String = lblTaxParentInbox.Text
                Dim ItemName As String = lblItemAmountSalesInbox.Text

                BatchName = lblBatchNameSalesInbox.Text
                GodownName = lblGodownNameSalesInbox.Text
                nocount = 0
                With LvVoucherDetailSalesInbox
                    ' Scanning stops at the first empty cell in column 1; for example, rows "A",
                    ' "B", "" give "A,B," with the trailing comma kept.
                    For nocount = 1 To .Rows
                        If .Cell(nocount, 1).Text = "" Then
                            Exit For
                        Else
                            itemlist = itemlist & .Cell(nocount, 1).Text & ","
                        End If

                    Next
                End With

                ' Text values go through ConverToEncode, while numbers, address, port, date and
                ' GUID are passed unchanged. Doubled "&&" in the party name is collapsed to "&".
                ReturnStream = ObjConMod.PostSalesVch(ObjConMod.ConverToEncode(CmbCompany.Text), ObjConMod.ConverToEncode(lblPartyNameSalesInbox.Text.Replace("&&", "&")), ObjConMod.ConverToEncode(itemlist), qty, unit, rate, ObjConMod.ConverToEncode(TaxName), TaxRate, TaxAmount, lblNetAmountInbox.Text, ipadd, txtPort.Text, ObjConMod.ConverToEncode(txtNarrationSalesInbox.Text), lblVDateSalesInbox.Text, GUIDSalesInbox.Text, ObjConMod.ConverToEncode(TaxParentName), ItemName, BatchName, GodownName, "", "", "", "", "", "", "Sales", "", "", "INDIA", "", "")

                If Not ReturnStream Then
                    ' The fallback text is shown whenever ReturnMessage is empty.
                    Label2.Text = IIf(ReturnMessage <> "", ReturnMessage, "Posting failed.")
                Else
                    Label2.Text = "Posted Successfully."
                    ' The voucher is removed from the user's local inbox file.
                    ObjConMod.RemoveFromVoucherInbox(txtUserID.Text, ShKey, LvVoucherInbox.SelectedItems(0).Text)


                    ' Needs a selected inbox item; without one, SelectedItems(0) throws and the
                    ' error is logged.
                    LvVoucherInbox.Items.Remove(LvVoucherInbox.Items(LvVoucherInbox.SelectedItems(0).Index))
                    If chkAsk.Checked = True Then
                        ObjConMod.UpdatePartyStatus(CmbCompany.Text, lblPartyNameInbox.Text, "always", ipadd, 4, txtPort.Text)
                    End If
                    pnlSalesInbox.Visible = False

                    LvVoucherInbox.Focus()
                End If
            End If
        Catch ex As Exception
            ' Appends to a per-user log file in LocalFolder whose name is built from the encoded
            ' user ID.
            Dim sw As New IO.StreamWriter(ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "errorlog.txt", True)
            sw.Write("PostVoucher" & ex.Message & vbNewLine)
            sw.Close()
        End Try
    End Function

    Private Sub txtPort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPort.Click
        ' Clicking the port box starts a remote posting with an empty second argument.
        PostVoucher("Remote", "")
    End Sub
#End Region

End Class
