Imports Interop.MSXML2
Imports AxFPDNETLib
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Windows
Imports System.Xml
Imports System.Xml.XPath
Imports System.Math
Imports SearchTextbox.Extensions
Imports System.Data.SQLite
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each delegate type below fixes a parameter list, so only a method with exactly that shape
    ''' can be bound to it; the two list-item delegates here share one signature of six strings.
    ''' </summary>
    Private Delegate Sub ListViewAddItem_Delegate(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
    ''' <summary>
    ''' Its parameters are ByRef, so a method bound to it receives the caller's own list view and
    ''' table variables rather than copies of the references.
    ''' </summary>
    Private Delegate Sub ListViewAddPaymentItem_Delegate(ByRef LvOutbox As ListView, ByRef dt1 As DataTable, ByRef dtBank As DataTable, ByRef dtPayLedger As DataTable)
    Private Delegate Sub ListViewAddSalesItem_Delegate(ByVal LEDGERNAME As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal NARRATION As String, ByVal GUID As String, ByVal VOUCHERNUMBER As String, ByVal PARENT As String, ByVal TAXNAME As String, ByVal TAXRATE As String, ByVal TAXAMOUNT As String, ByVal ITEM As String, ByVal UNIT As String, ByVal QTY As String, ByVal RATE As String, ByVal TAX As String, ByVal TAXPARENT As String, ByVal ITEMAMOUNT As String, ByVal BATCHNAME As String, ByVal GODOWNNAME As String, ByVal VOUCHERTYPE As String)
    Private Delegate Sub ListViewLedgerBalance_Delegate(ByRef Lv As ListView, ByRef dt As DataTable)
    Private Delegate Sub ListViewNotification_Delegate(ByVal TransactionID As String, ByVal SUBJECT As String, ByVal DETAIL As String, ByVal vDATE As String, ByVal [from] As String, ByVal UserID As String)
    Private Delegate Sub ListViewPostItem_Delegate(ByVal Ledger As String, ByVal Amount As String, ByVal Parent As String, ByVal Transby As String, ByVal Chno As String, ByVal ChDate As String)
    Private Delegate Sub ListViewSalesDetailAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As Label, ByVal ItemAmount As String)
    Private Delegate Sub ListViewSalesDetailInboxAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As Label, ByRef lblItemAmount As Label)
    Private Delegate Sub ListViewVoucherInboxAddItem_Delegate(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal VOUCHERTYPE As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal CURRENCY As String, ByVal PAYMENTTYPE As String, ByVal NARRATION As String, ByVal VOUCHERGROUP As String, ByVal PAYMENTMODE As String, ByVal CHQNO As String, ByVal CHQDATE As String, ByVal VOUCHERDATE As String, ByVal TAXRATE As String, ByVal TAXPARENT As String, ByVal ITEMAMOUNT As String, ByVal FROMUSER As String, ByVal BATCHNAME As String, ByVal GODOWNNAME As String)
    Private Delegate Sub LvFriendListLoad_Delegate(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String)
    ''' <summary>
    ''' The first thirteen fields are strings and the last is an Integer, so a bound method must
    ''' take a numeric value in that final position.
    ''' </summary>
    Private Delegate Sub LvVoucherOutbox_Delegate(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String, ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String, ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)
    Private Delegate Sub NameChange_Delegate(ByVal StrStatus As String)
    ''' <summary>
    ''' It takes no arguments and returns nothing, so any parameterless Sub can be bound to it.
    ''' </summary>
    Private Delegate Sub del()

#Region "ClsText"


#End Region

#Region "Click"


    Private Sub Button16_Click(sender As Object, e As EventArgs) Handles Button16.Click
        Try
            ' The request is skipped without any message when the number reads as zero (blank or
            ' non-numeric text included), when no country code is chosen, or when the trimmed
            ' number begins with 0.
            If Val(TxtMobileNo.Text) = 0 Or cmbISDCode.Text = "" Or TxtMobileNo.Text.Trim.StartsWith("0") = True Then Exit Sub
            If MsgBox("Are you sure, you want to change mobileno?", MsgBoxStyle.YesNo) = vbNo Then Exit Sub
            ' The request is built by string concatenation, so the country code and number are
            ' joined into one value with no separator and no escaping of quotes inside the fields.
            jsonString = "{""reqtype"":""updatemobileno"",""userid"":""" & GlobleEMail & """,""passwd"":""" & GloblePass & """,""requserid"":""" & txtUserID.Text & """,""mobileno"":""" & cmbISDCode.Text + TxtMobileNo.Text & """}"
            Dim RtrnResponse As String = GetWebData(EncryptWithKey(jsonString, "YOUR_ENCRYPTION_KEY"), ApiUrl)
            ' The reply is decrypted with the same key used to encrypt the request before it is
            ' parsed as JSON; a reply that fails to decrypt or parse throws and ends in the catch
            ' block.
            Dim jsonObj = Newtonsoft.Json.Linq.JObject.Parse(DecryptWithKey(RtrnResponse, "YOUR_ENCRYPTION_KEY")) ' parse responce
            ' If the reply has no response token, SelectToken returns Nothing and ToString throws,
            ' which also lands in the catch block.
            Dim Response As String = jsonObj.SelectToken("response").ToString()
            ' Success is reported only when the token's text, uppercased, equals OK wrapped in
            ' double quotes; any other value gives the failure message.
            If Response.ToUpper() = """OK""" Then
                MsgBox("Updated Successfully.")
            Else
                MsgBox("Sorry! Failed to update. Please check input or check internet.")
            End If

        Catch ex As Exception
            ' Every exception, whether network, decryption or parsing, shows the same message as a
            ' refused update.
            MsgBox("Sorry! Failed to update. Please check input or check internet.")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the masked box tries to convert its text to a date; setting e.Cancel keeps focus
    ''' in the box.
    ''' </summary>
    Private Sub txtFrmLedgerDate_TypeValidationCompleted(ByVal sender As System.Object, ByVal e As TypeValidationEventArgs) Handles txtFrmLedgerDate.TypeValidationCompleted
        Try
            ' An empty box is cancelled with no message, so the user cannot leave it blank.
            If txtFrmLedgerDate.Text = "" Then
                e.Cancel = True
                Exit Sub
            End If
            ' For text that cannot be read as a date, the message is shown and the box refocused,
            ' but e.Cancel is not set here; the button the user picks is ignored.
            If Not e.IsValidInput Then
                MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                txtFrmLedgerDate.Focus() 'bring focus to maskedtextbox to try again
                txtFrmLedgerDate.SelectAll() 'select the text that is in the maskedtextbox
            Else ' the format of the date is a valid format 
                Dim DateEnt As Date = e.ReturnValue
                ' Both limits use day and month 01, so they parse the same under either day-first
                ' or month-first settings; the upper limit itself is accepted, and any date after
                ' it or before the lower limit is refused.
                If (DateEnt < CDate("01/01/2001")) Or (DateEnt > CDate("01/01/2099")) Then
                    MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                    e.Cancel = True
                    txtFrmLedgerDate.Focus() 'bring focus to maskedtextbox to try again
                    txtFrmLedgerDate.SelectAll() 'select the text that is in the maskedtextbox
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same checks as the from-date handler, applied to the end of the ledger period.
    ''' </summary>
    Private Sub txtToLedgerDate_TypeValidationCompleted(ByVal sender As System.Object, ByVal e As TypeValidationEventArgs) Handles txtToLedgerDate.TypeValidationCompleted
        Try
            If txtToLedgerDate.Text = "" Then
                e.Cancel = True
                Exit Sub
            End If
            If Not e.IsValidInput Then
                MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                txtToLedgerDate.Focus() 'bring focus to maskedtextbox to try again
                txtToLedgerDate.SelectAll() 'select the text that is in the maskedtextbox
            Else ' the format of the date is a valid format 
                Dim DateEnt As Date = e.ReturnValue
                If (DateEnt < CDate("01/01/2001")) Or (DateEnt > CDate("01/01/2099")) Then
                    MessageBox.Show("Please input a valid date in the format dd/mm/yyyy.", "Invalid Date Entered", MessageBoxButtons.RetryCancel)
                    e.Cancel = True
                    txtToLedgerDate.Focus() 'bring focus to maskedtextbox to try again
                    txtToLedgerDate.SelectAll() 'select the text that is in the maskedtextbox
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Needs a selected row in ListView1 and numeric port text; with no selection SelectedItems(0)
    ''' throws, and nothing in this handler catches it.
    ''' </summary>
    Private Sub Button19_Click(sender As Object, e As EventArgs) Handles Button19.Click
        Dim ResHTML As String
        ' Both period dates are reformatted as eight-digit year, month, day strings before being
        ' passed with the company name, the selected ledger and the connection address.
        ResHTML = GetLedgerDetail(ConverToEncode(CmbCompany.Text), ListView1.SelectedItems(0).Text, txtIpAdd.Text, CInt(txtPort.Text), Format(CDate(txtFrmLedgerDate.Text.ToString), "yyyyMMdd"), Format(CDate(txtToLedgerDate.Text.ToString), "yyyyMMdd"))
        ' An empty result opens no report and leaves the period panel visible for another try.
        If ResHTML <> "" Then
            Dim objMainHTML As New frmHTMLReport
            ' The report opens as a borderless child of the same MDI parent, filling its client
            ' area, with the returned HTML shown in its browser control.
            objMainHTML.MdiParent = Me.MdiParent
            objMainHTML.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            objMainHTML.Name = "wbMainHTML"
            objMainHTML.Dock = DockStyle.Fill
            objMainHTML.wbElmeTro.DocumentText = ResHTML
            objMainHTML.Show()
            pnlLedgerPeriod.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Hides the period panel without requesting a report.
    ''' </summary>
    Private Sub Button18_Click(sender As Object, e As EventArgs) Handles Button18.Click
        pnlLedgerPeriod.Visible = False
    End Sub


#End Region

End Class
