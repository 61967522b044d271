Imports System.IO
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports Newtonsoft.Json.Linq

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>Imports the Receipt sheet as PaymentImportSub imports the Payment sheet.</summary>
    Sub ReceiptImportSub() Handles BtnReceiptExcel.Click
        PaymentImportSub("Receipt")
    End Sub

    ''' <summary>
    ''' Creates one Tally master (ledger or stock item) for each row of the Master sheet whose Imported
    ''' value is N, then flags that row Y.
    ''' </summary>
    Sub MasterImportSub()
        Dim ImpConn As OleDbConnection = Nothing
        Dim PostCount As Integer = 0
        Try
            Dim OFdlg As New OpenFileDialog
            OFdlg.Filter = "Excel files (*.xls or .xlsx)|*.xls;*.xlsx"
            OFdlg.Title = "Choose Excel File"
            If OFdlg.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            Dim ConStr As String = String.Format(If(Path.GetExtension(OFdlg.FileName) = ".xls", Excel03ConString, Excel07ConString), OFdlg.FileName, "YES", "0")
            ImpConn = New OleDbConnection(ConStr)
            ImpConn.Open()
            Dim TrnDs As New DataTable
            Dim da As New OleDbDataAdapter("Select * FROM [Master$] where UCASE([IMPORTED])='N'", ImpConn)
            da.Fill(TrnDs)
            For Each TmpRow As DataRow In TrnDs.Rows
                Dim Cell = Function(name As String) If(TrnDs.Columns.Contains(name), Trim(TmpRow.Item(name).ToString()), "")
                If ObjConMod.PostMastersImportUtility(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(Cell("PartyName")), ObjConMod.ConverToEncode(Cell("ParentName")), ObjConMod.ConverToEncode(Cell("ItemName")), Cell("Unit"), Cell("OpeningUnit"), Val(Cell("IGSTRate")), Val(Cell("CGSTRate")), Val(Cell("SGSTRate")), txtIpAdd.Text, Val(txtPort.Text), ObjConMod.ConverToEncode(Cell("Narration")), ObjConMod.ConverToEncode(Cell("Address1")), ObjConMod.ConverToEncode(Cell("Address2")), Cell("State"), Cell("PinCode"), Cell("MasterType"), Cell("TinNo"), Cell("GSTStateName"), "INDIA", Cell("HSNCode"), If(Cell("IsBatchWiseOn") = "", "No", Cell("IsBatchWiseOn")), Cell("OpeningBalance"), Cell("OpeningRate"), Cell("OpeningValue"), Cell("GSTRegistrationType")) Then
                    Dim ExcelCmd As New OleDbCommand("UPDATE [Master$] SET Imported='Y' WHERE Cstr(SrNo)=?", ImpConn)
                    ExcelCmd.Parameters.AddWithValue("@SrNo", Cell("SrNo"))
                    ExcelCmd.ExecuteNonQuery()
                    PostCount += 1
                    UpdateLabelText(CStr(PostCount) + " Masters Posted.")
                End If
            Next
            MsgBox(CStr(PostCount) + " Records Imported Successfully.")
            ImpConn.Close()
        Catch ex As Exception
            If ImpConn IsNot Nothing AndAlso ImpConn.State = ConnectionState.Open Then ImpConn.Close()
            UpdateLabelText("Error Raised : '" + ex.Message + "'")
        End Try
    End Sub

    ''' <summary>
    ''' Logs in to the Zed sales service at PnlZedSalesLogin.Tag and keeps the login in the corporate
    ''' table for this company and machine.
    ''' </summary>
    Private Sub ZedSalesLogin(UserID As String, Pwd As String, SaleFromCode As String)
        Try
            Dim PostData As String = New JObject(New JProperty("loginDetail", New JArray(New JObject(New JProperty("loginid", UserID), New JProperty("password", Pwd), New JProperty("clientKey", "YOUR_CLIENT_KEY"))))).ToString(Newtonsoft.Json.Formatting.None)
            Dim statusCode As Integer = 0
            Dim JSON As String = ObjConMod.GetZedApiAccess(PostData, "POST", PnlZedSalesLogin.Tag, AuthUserID, AuthPWD, AuthKey, statusCode)
            If JSON.Contains("FAILED") Then
                MsgBox("Please check internet.")
                Exit Sub
            End If
            If statusCode = 200 Then
                Dim o As JObject = JObject.Parse(JSON)
                AuthKey = o.SelectToken("authKey").ToString().Replace("""", "")
                ZedUserID = CStr(Val(o.SelectToken("userId").ToString().Replace("""", "")))
                ZedAccountID = CInt(Val(o.SelectToken("accountId").ToString().Replace("""", "")))
                ZedLoginID = UserID
                ZedSaleFromCode = SaleFromCode
                ZedApiUrl = PnlZedSalesLogin.Tag
                AuthPWD = Pwd
                Dim DelCmd As New System.Data.SQLite.SQLiteCommand("delete from corporate where AccId=@AccID", ObjConMod.SqlConn)
                DelCmd.Parameters.AddWithValue("@AccID", txtUserID.Text)
                DelCmd.ExecuteNonQuery()
                Dim InsCmd As New System.Data.SQLite.SQLiteCommand("Insert Into corporate(CompanyName,APIUrl,accid,HDDSerial,UserID,Pwd,AuthKey,AccountID,LoginID,ActiveStatus,SaleFromCode) Values(@CompanyName,@APIUrl,@AccID,@HDDSerial,@UserID,@Pwd,@AuthKey,@AccountID,@LoginID,'Y',@SaleFromCode)", ObjConMod.SqlConn)
                InsCmd.Parameters.AddWithValue("@CompanyName", CStr(BtZedZenbenor.Tag))
                InsCmd.Parameters.AddWithValue("@APIUrl", ZedApiUrl)
                InsCmd.Parameters.AddWithValue("@AccID", txtUserID.Text)
                InsCmd.Parameters.AddWithValue("@HDDSerial", ObjConMod.GetHDSno())
                InsCmd.Parameters.AddWithValue("@UserID", ZedUserID)
                InsCmd.Parameters.AddWithValue("@Pwd", AuthPWD)
                InsCmd.Parameters.AddWithValue("@AuthKey", AuthKey)
                InsCmd.Parameters.AddWithValue("@AccountID", ZedAccountID)
                InsCmd.Parameters.AddWithValue("@LoginID", ZedLoginID)
                InsCmd.Parameters.AddWithValue("@SaleFromCode", ZedSaleFromCode)
                If InsCmd.ExecuteNonQuery() = 1 Then
                    PnlZedSalesLogin.Visible = False
                    UpdateLabelText("Congratulations! You have successfully configured with Zenbenor-ZedAxis.")
                    PicLogoZenbenor.Image = My.Resources.registeredzedsales
                    PicLogoZenbenor.Tag = "Registered"
                Else
                    UpdateLabelText("Some error occured in Zed Sales Login. Please Try Again")
                End If
            ElseIf statusCode = 401 Then
                UpdateLabelText("Invalid Zedsales Account Password. Please Try Again.")
                PnlZedSalesLogin.Visible = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>The JalroRias service takes the same login as Zed Sales.</summary>
    Private Sub JalroRiasLogin(UserID As String, Pwd As String, SaleFromCode As String)
        ZedSalesLogin(UserID, Pwd, SaleFromCode)
        JalroRiaFromCode = SaleFromCode
    End Sub

    Private Sub Button22_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button22.Click
        If ObjConMod.SaveFile(picProof) = True Then
            MsgBox("Saved Successfully.")
        End If
    End Sub

    ''' <summary>Nothing fills LvExpImageList; a selected entry names an image to show, its file name the cache name.</summary>
    Private Sub LvExpImageList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LvExpImageList.SelectedIndexChanged
        If LvExpImageList.SelectedItems.Count = 0 Then Exit Sub
        picProof.Tag = Path.GetFileName(LvExpImageList.SelectedItems(0).Text)
        picProof.LoadAsync(LvExpImageList.SelectedItems(0).Text)
    End Sub

    ''' <summary>
    ''' Column 7 is "Yes" for a line with a proof image and column 8 holds its address. The image is
    ''' loaded into pnlImg; picProof_LoadCompleted keeps a copy in ExpImages under picProof.Tag.
    ''' </summary>
    Private Sub LvVoucherDetailInbox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LvVoucherDetailInbox.DoubleClick
        Try
            If LvVoucherDetailInbox.SelectedItems.Item(0).SubItems(7).Text = "Yes" Then
                Dim ImgUrl As String = LvVoucherDetailInbox.SelectedItems.Item(0).SubItems(8).Text.Trim()
                picProof.Image = Nothing
                lblLoadImg.Visible = True
                pnlImg.BringToFront()
                pnlImg.Visible = True
                Directory.CreateDirectory(ObjConMod.LocalFolder & "\ExpImages")
                picProof.Tag = Path.GetFileName(ImgUrl)
                picProof.LoadAsync(ImgUrl)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LvVoucherDetailInbox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles LvVoucherDetailInbox.KeyPress
        If e.KeyChar = Convert.ToChar(13) Then LvVoucherDetailInbox_DoubleClick(sender, e)
    End Sub

    ''' <summary>The inverse of UpdateExpEditItem: the selected line fills the fields Button35 writes back.</summary>
    Private Sub LvVoucherDetailInbox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LvVoucherDetailInbox.SelectedIndexChanged
        If LvVoucherDetailInbox.SelectedItems.Count = 0 Then Exit Sub
        cmbExpInboxLedgerName.Text = LvVoucherDetailInbox.SelectedItems(0).Text
        txtExpInboxAmount.Text = LvVoucherDetailInbox.SelectedItems(0).SubItems(1).Text
        cmbExpInboxGroupHead.Text = LvVoucherDetailInbox.SelectedItems(0).SubItems(3).Text
    End Sub

    ''' <summary>Opens the invoice editor in Edit mode, one per user ID (the editor's Name), or brings the open one back.</summary>
    Private Sub btAlterInvoice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btAlterInvoice.Click
        If TypeOf Application.OpenForms.Item(txtUserID.Text) Is FrmNewInvoice Then
            Application.OpenForms.Item(txtUserID.Text).Activate()
            Application.OpenForms.Item(txtUserID.Text).BringToFront()
            Exit Sub
        End If
        Dim frmNewOrder As New FrmNewInvoice
        frmNewOrder.Name = txtUserID.Text
        frmNewOrder.Text = lblCmpName.Text
        ' The Tag carries "address:port" for the editor.
        frmNewOrder.Tag = txtIpAdd.Text & ":" & txtPort.Text
        frmNewOrder.lblServerUrl.Text = btAlterInvoice.Tag
        frmNewOrder.lblInvoiceTypeAddEdit.Text = "Edit"
        frmNewOrder.lblAccID.Text = txtUserID.Text
        frmNewOrder.WindowState = FormWindowState.Maximized
        frmNewOrder.TopLevel = True
        Try
            frmNewOrder.Show()
        Catch ex As ObjectDisposedException
            ' The editor closes itself in its Load, after its own message, when Tally does not answer.
            Exit Sub
        End Try
        frmNewOrder.cmbVoucherType.Focus()
        frmNewOrder.BringToFront()
    End Sub

    ''' <summary>The window has no border of its own (FormBorderStyle None); pnlBorder fills it and draws one.</summary>
    Private Sub pnlBorder_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlBorder.Paint
        ControlPaint.DrawBorder(e.Graphics, pnlBorder.ClientRectangle, Color.Gray, ButtonBorderStyle.Solid)
    End Sub

    ''' <summary>
    ''' The look-back days of sales (svdays) and payment (pvdays) vouchers are kept in the registry
    ''' under the user ID: Enter moves on and saves, leaving the field saves, only digits and
    ''' backspace can be typed.
    ''' </summary>
    Private Sub txtVoucherDays_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSalesVoucherDays.KeyDown, txtPaymentVoucherDays.KeyDown
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send(vbTab)
            txtVoucherDays_LostFocus(sender, e)
        End If
    End Sub

    Private Sub txtVoucherDays_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSalesVoucherDays.KeyPress, txtPaymentVoucherDays.KeyPress
        e.Handled = Not (Asc(e.KeyChar) = 8 OrElse (Asc(e.KeyChar) >= 48 And Asc(e.KeyChar) <= 57))
    End Sub

    Private Sub txtVoucherDays_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSalesVoucherDays.LostFocus, txtPaymentVoucherDays.LostFocus
        regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
        regKey.SetValue(txtUserID.Text + If(sender Is txtSalesVoucherDays, "svdays", "pvdays"), Val(CType(sender, TextBox).Text))
    End Sub
End Class
