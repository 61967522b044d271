Imports FlexCell
Imports System.Web
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.Drawing.Printing
Imports System.Data.SQLite

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    'Zedsales Coding
    Private Sub ZedSalesLogin(UserID As String, Pwd As String, SaleFromCode As String)
        ' Posts the login, and on status 200 stores the returned key and ids in the form's shared
        ' fields (AuthKey, ZedUserID, ZedAccountID and others) that the search and fetch handlers
        ' use later, then replaces this account's row in the corporate table.
        Try
            ' The body is compact JSON shaped as a loginDetail array holding one object with
            ' loginid, password and clientKey.
            Dim PostData As String = New JObject(New JProperty("loginDetail", New JArray(New JObject(New JProperty("loginid", UserID), New JProperty("password", Pwd), New JProperty("clientKey", "YOUR_CLIENT_KEY"))))).ToString(Newtonsoft.Json.Formatting.None)
            Dim JSON As String
            Dim statusCode As Integer = 0
            ' statusCode starts at 0 and is only read after this call, so if it is still 0,
            ' neither branch below runs and the user sees nothing.
            JSON = GetZedApiAccess(PostData, "POST", PnlZedSalesLogin.Tag, AuthUserID, AuthPWD, AuthKey, statusCode)
            ' "FAILED" anywhere in the response text stops the login before the status code is
            ' looked at.
            If JSON.Contains("FAILED") Then
                MsgBox("Please check internet.")
                Exit Sub
            End If
            ' Only 200 and 401 are handled, and any other code ends the method silently.
            If statusCode = 200 Then
                Dim o As JObject = JObject.Parse(JSON)
                ' A missing key makes SelectToken return Nothing, so ToString throws and the outer
                ' Catch reports it. Double quotes are stripped from each value.
                Dim NewAuthKey As String = o.SelectToken("authKey").ToString().Replace("""", "")
                ' Val reads only a leading number, so "42.0" becomes "42" and non-numeric text
                ' becomes "0".
                Dim NewUserID As String = CStr(Val(o.SelectToken("userId").ToString().Replace("""", "")))
                ' CInt rounds the Val result, so "12.6" is stored as 13.
                Dim NewAccountID As Integer = CInt(Val(o.SelectToken("accountId").ToString().Replace("""", "")))
                ' The shared fields are set before the database write, so if the insert below
                ' fails, this session still uses the new key.
                AuthKey = NewAuthKey
                ZedUserID = NewUserID
                ZedAccountID = NewAccountID
                ZedLoginID = UserID
                ZedSaleFromCode = SaleFromCode
                AuthPWD = Pwd
                ZedApiUrl = PnlZedSalesLogin.Tag
                ' Removing the account's old rows first leaves at most one corporate row per AccId
                ' after a successful insert. Single quotes are doubled to fit the SQL string
                ' literal.
                Call ExecuteNonQuery("delete from corporate where AccId='" & txtUserID.Text.Replace("'", "''") & "'")
                ' Success means exactly one affected row. ActiveStatus is stored as 'Y', and the
                ' HDDSerial column takes GetHDSno's value.
                If ExecuteNonQuery("Insert Into corporate(CompanyName,APIUrl,accid,HDDSerial,UserID,Pwd,AuthKey,AccountID,LoginID,ActiveStatus,SaleFromCode) Values('" & BtZedZenbenor.Tag & "','" & PnlZedSalesLogin.Tag & "','" & txtUserID.Text.Replace("'", "''") & "','" & GetHDSno() & "','" & ZedUserID & "','" & AuthPWD.Replace("'", "''") & "','" & AuthKey.Replace("'", "''") & "','" & ZedAccountID & "','" & ZedLoginID.Replace("'", "''") & "','Y','" & ZedSaleFromCode.Replace("'", "''") & "')") = 1 Then
                    PnlZedSalesLogin.Visible = False
                    UpdateLabelText("Congratulations! You have successfully configured with Zenbenor-ZedAxis.")
                    ' The logo image changes only here, after the account row is saved.
                    PicLogoZenbenor.Image = My.Resources.registeredzedsales
                Else
                    UpdateLabelText("Some error occured in Zed Sales Login. Please Try Again")
                End If
            ElseIf statusCode = 401 Then
                ' On 401 the login panel stays open so the user can retry with the same fields.
                UpdateLabelText("Invalid Zedsales Account Password. Please Try Again.")
                PnlZedSalesLogin.Visible = True
            End If
        Catch ex As Exception
            ' Parse errors, missing tokens and database exceptions all end up here with their
            ' message.
            UpdateLabelText("Some error occured in Zed Sales Login. Please Try Again. " & ex.Message)
        End Try
    End Sub
    Private Sub BtZedZenbenor_Click(sender As Object, e As EventArgs) Handles BtZedZenbenor.Click
        ' Only exactly empty text is rejected, so a field holding only spaces passes.
        If txtZedSalesUerID.Text = "" Or txtZedSalesPWD.Text = "" Or txtZedSaleCode.Text = "" Then
            MsgBox("All fields are mandatory. Please fill.")
            Exit Sub
        Else
             Call ZedSalesLogin(txtZedSalesUerID.Text, txtZedSalesPWD.Text, txtZedSaleCode.Text)
        End If
    End Sub

    ''' <summary>
    ''' Refills the login panel from the last stored login, sale code and password so the user can
    ''' log in again. Any error is ignored.
    ''' </summary>
    Private Sub PicLogoZenbenor_Click(sender As Object, e As EventArgs) Handles PicLogoZenbenor.Click
        Try
            PnlZedSalesLogin.Visible = True
            txtZedSalesUerID.Text = ZedLoginID
            txtZedSaleCode.Text = ZedSaleFromCode
            txtZedSalesPWD.Text = AuthPWD
            txtZedSalesUerID.Focus()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub PicLogoZenbenor_MouseHover(sender As Object, e As EventArgs) Handles PicLogoZenbenor.MouseHover
        ' The hand cursor appears only when the logo's Tag equals "Register". Any other Tag,
        ' including none, gives the default cursor.
        If PicLogoZenbenor.Tag = "Register" Then
            Cursor = Cursors.Hand
        Else
            Cursor = Cursors.Default
        End If
    End Sub

    Private Sub PicLogoZenbenor_MouseDown(sender As Object, e As EventArgs) Handles PicLogoZenbenor.MouseDown
        Cursor = Cursors.Default
    End Sub

    Private Sub BtZedZenbenorClose_Click(sender As Object, e As EventArgs) Handles BtZedZenbenorClose.Click
        PnlZedSalesLogin.Visible = False
    End Sub

    ''' <summary>
    ''' IsManualFetch is True only while LoadInvoice runs and is reset even after a caught error. On
    ''' success the button stays disabled here, and only the Catch turns it back on.
    ''' </summary>
    Private Sub btFetchVoucher_Click(sender As Object, e As EventArgs) Handles btFetchVoucher.Click
        IsManualFetch = True
        Try
            btFetchVoucher.Enabled = False
            CloseDb_Sub(FIObj)
            ' The date text must parse with CDate, otherwise the Catch shows the error. It is sent
            ' as eight digits of year, month and day.
            Call LoadInvoice("", Format(CDate(txtVoucherDate.Text), "yyyyMMdd"), "")
        Catch ex As Exception
            btFetchVoucher.Enabled = True
            MsgBox("Unable to fetch vouchers. " & ex.Message)
        End Try
        IsManualFetch = False
    End Sub

    ''' <summary>
    ''' A non-blank code is first saved as the mapping for the party shown in lblPartyNameSales,
    ''' then the party name is looked up. Focus moves to the narration box whether or not a code was
    ''' typed.
    ''' </summary>
    Private Sub txtZedSaleToCode_Leave(sender As Object, e As EventArgs) Handles txtZedSaleToCode.Leave
        Try
            If txtZedSaleToCode.Text.Trim() <> "" Then
                SetMappedItems(lblPartyNameSales.Text, txtZedSaleToCode.Text, txtUserID.Text, "ZedSaleCode")
                Try
                    Dim o As JObject = JObject.Parse(GetZedSalePartyNameJson(AuthKey, ZedAccountID, txtZedSaleToCode.Text, PnlZedSalesLogin.Tag))
                    ' Takes the first RDSList entry's rdsname. An empty list or a failed parse
                    ' throws, and the inner Catch blanks the label.
                    lblZedSalePartyName.Text = o.SelectToken("RDSList")(0).SelectToken("rdsname").ToString().Replace("""", "")
                    lblZedSalePartyName.Visible = True
                Catch ex As Exception
                    lblZedSalePartyName.Text = ""
                End Try
            End If
            txtNarrationSales.Focus()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button26_Click(sender As Object, e As EventArgs) Handles Button26.Click
        PnlVoucherTypeUpdate.Visible = False
    End Sub

    ''' <summary>
    ''' Both lookups are loaded before the panel is shown, so it opens already filled.
    ''' </summary>
    Private Sub btConfigVouchersZedSales_Click(sender As Object, e As EventArgs) Handles btConfigVouchersZedSales.Click
        Call LoadVoucherType()
        Call LoadVoucherTypeList()
        PnlVoucherTypeUpdate.Visible = True
    End Sub
    ''' <summary>
    ''' Lists this account's active ZedSaleType mappings, one row per mapping showing the original
    ''' name and the mapped name.
    ''' </summary>
    Private Sub LoadVoucherTypeList()
        Try
            Dim ds As DataSet = New DataSet()
            ' The account id is bound as a parameter rather than concatenated into the SQL.
            Dim cmd As SQLiteCommand = New SQLiteCommand("SELECT MapFinalName as Name,OrgMapName FROM MapMaster WHERE ElmeTroID=@AccId and MapType='ZedSaleType' and ActiveStatus='Y'", ObjConMod.SqlConn)
            cmd.Parameters.AddWithValue("@AccId", txtUserID.Text)
            Dim da As SQLiteDataAdapter = New SQLiteDataAdapter(cmd)
            da.Fill(ds)
            cmd.Dispose()
            Dim SalesVoucherListview = LvVoucherTypeList
            ' Both columns are sized from lvVoucherType's width, half each, not from this list's
            ' own width.
            Dim listviewWidth As Integer = lvVoucherType.Width
            With SalesVoucherListview
                If .Items.Count > 0 Then
                    .Items.Clear()
                End If
                ' Columns are added only when there are none, so repeated calls keep the existing
                ' headers.
                If .Columns.Count = 0 Then
                    .Columns.Clear()
                    .Columns.Add("Original", CInt(listviewWidth * 50 / 100), HorizontalAlignment.Left)
                    .Columns.Add("Mapped Name", CInt(listviewWidth * 50 / 100), HorizontalAlignment.Right)
                End If
                ' VB array bounds are upper indexes, so this array has one more slot than there
                ' are rows. The last slot stays Nothing.
                Dim lst_all(ds.Tables(0).Rows.Count) As ListViewItem
                For i As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    lst_all(i) = .Items.Add(ds.Tables(0).Rows(i).Item("OrgMapName").ToString)
                    lst_all(i).SubItems.Add(ds.Tables(0).Rows(i).Item("Name").ToString)
                    ' Each new row is repainted as soon as it is added.
                    lst_all(i).ListView.Invalidate(lst_all(i).Bounds)
                    lst_all(i).ListView.Update()
                Next
                .View = View.Details
            End With
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fills five lookup tables through PullDataFromBusy: sale voucher types, purchase voucher
    ''' types, purchase ledgers, godowns and tax or expense ledgers. They are bound to their pickers
    ''' for the mapping panel and the inbox grid.
    ''' </summary>
    Private Sub LoadVoucherType()
        Dim ErrMsg As String
        ' The update button is enabled before the cache check, so it is enabled even when the
        ' method exits early.
        btUpdateVtype.Enabled = True
        Try
            ' Once dtVoucherType has rows, every later call skips all five loads, including any
            ' that failed earlier.
            If dtVoucherType.Rows.Count > 0 Then
                Exit Sub
            End If
            ErrMsg = ""
            ' txtIpAdd text is split on the þ character, and parts 1 and 0 are passed separately.
            ' Text without that character makes index 1 throw, and the Catch shows the message in
            ' Label2.
            If Not PullDataFromBusy(txtIpAdd.Text, "Master1", txtIpAdd.Text, " Name as [$Name]", " where (ParentGrp=123) ", dtVoucherType, ErrMsg, "", "", txtIpAdd.Text.Split("þ")(1), txtIpAdd.Text.Split("þ")(0), "", FIObj) Then
                Label2.Text = "Please Check Busy."
                Exit Sub
            End If
            ' An empty result in either of the first two loads stops the method, while the last
            ' three only set Label2 and carry on.
            If dtVoucherType.Rows.Count = 0 Then
                MsgBox("Please Check Busy.")
                Exit Sub
            Else
                lvVoucherType.DataSource = dtVoucherType
                lvVoucherType.DisplayMember = "$Name"
                lvVoucherType.ValueMember = "$Name"
            End If
            If Not PullDataFromBusy(txtIpAdd.Text, "Master1", txtIpAdd.Text, " Name as [$Name]", " where (ParentGrp=122) ", dtVoucherTypePurchase, ErrMsg, "", "", txtIpAdd.Text.Split("þ")(1), txtIpAdd.Text.Split("þ")(0), "", FIObj) Then
                Label2.Text = "Please Check Busy."
                Exit Sub
            End If
            If dtVoucherTypePurchase.Rows.Count = 0 Then
                Label2.Text = "Please Check Busy."
                Exit Sub
            Else
                cmbVoucherTypePurchase.DataSource = dtVoucherTypePurchase
                cmbVoucherTypePurchase.DisplayMember = "$Name"
                cmbVoucherTypePurchase.ValueMember = "$Name"
            End If
            If Not PullDataFromBusy(txtIpAdd.Text, "Master1", txtIpAdd.Text, "Name as [$Name]", " where MasterType=14 ", dtPurchaseLedger, ErrMsg, "", "", txtIpAdd.Text.Split("þ")(1), txtIpAdd.Text.Split("þ")(0), "", FIObj) Then
                Label2.Text = "Please Check Busy."
            Else
                ' The ledger list is bound even when it is empty.
                If dtPurchaseLedger.Rows.Count = 0 Then
                    Label2.Text = "Please Check Busy."
                End If
                CmbPurchaseLedger.DataSource = dtPurchaseLedger
                CmbPurchaseLedger.DisplayMember = "$Name"
                CmbPurchaseLedger.ValueMember = "$Name"
            End If
            If Not PullDataFromBusy(txtIpAdd.Text, "Master1", txtIpAdd.Text, "Name as [$Name]", " where ParentGrp=122 or Code=1076 ", dtGodown, ErrMsg, "", "", txtIpAdd.Text.Split("þ")(1), txtIpAdd.Text.Split("þ")(0), "", FIObj) Then
                Label2.Text = "Please Check Busy."
            Else
                If dtGodown.Rows.Count = 0 Then
                    Label2.Text = "Please Check Busy."
                End If
                cmbGodownNameInbox.DataSource = dtGodown
                cmbGodownNameInbox.DisplayMember = "$Name"
                cmbGodownNameInbox.ValueMember = "$Name"
            End If
            ' The self-join gives each tax or expense ledger its parent's name plus a constant 0
            ' rate column, sorted by name. RowColChange binds this table to the grid.
            If Not PullDataFromBusy(txtIpAdd.Text, "Master1 a inner join Master1 b on a.ParentGrp=b.Code ", txtIpAdd.Text, " a.[Name] as [$Name],b.Name as [$Parent],0 as [$RateofTaxCalculation]", " where (a.ParentGrp=118 or a.ParentGrp=124 or a.ParentGrp=125) order by a.[Name] ", dtTaxesExpenceLedger, ErrMsg, "", "", txtIpAdd.Text.Split("þ")(1), txtIpAdd.Text.Split("þ")(0), "", FIObj) Then
                Label2.Text = "Please Check Busy."
            End If
        Catch ex As Exception
            Label2.Text = "Please Check Busy. " & ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Maps each selected voucher type to the chosen sale type and shows one message per item, so
    ''' three selections give three message boxes.
    ''' </summary>
    Private Sub btUpdateVtype_Click(sender As Object, e As EventArgs) Handles btUpdateVtype.Click
        Dim i As Integer
        Dim origVType As String
        Try
            If cmbSaleType.Text = "" Or lvVoucherType.SelectedItems.Count = 0 Then
                MsgBox("Please Select SaleType and Voucher Type.")
                Exit Sub
            End If
            For i = 0 To lvVoucherType.SelectedItems.Count - 1
                ' lvVoucherType is bound to a DataTable, so each selected item is a DataRowView
                ' whose column 0 holds the name.
                origVType = CType(lvVoucherType.SelectedItems(i), DataRowView).Item(0).ToString
                If SetMappedItems(origVType, cmbSaleType.Text, txtUserID.Text, "ZedSaleType") Then
                    MsgBox(origVType & " voucher type mapped with Zed Sales successfully.")
                Else
                    MsgBox("Sorry ! Unable to updated " & origVType & ". Try Again.")
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each time the active cell moves, the shared combo lists for columns 2, 4 and 8 are rebound
    ''' to suit the current row. Rows whose column 1 is empty keep whatever lists were bound before.
    ''' </summary>
    Private Sub LvVoucherDetailSalesInbox_RowColChange(ByVal Sender As Object, ByVal e As FlexCell.Grid.RowColChangeEventArgs) Handles LvVoucherDetailSalesInbox.RowColChange
        Try
            With LvVoucherDetailSalesInbox
                If .Cell(.ActiveCell.Row, 1).Text <> "" Then
                    ' A "Taxes and Expenses" row offers tax or expense ledgers in column 2 and
                    ' leaves columns 4 and 8 as they were.
                    If .Cell(.ActiveCell.Row, 3).Text = "Taxes and Expenses" Then
                        LvVoucherDetailSalesInbox.ComboBox(2).DataSource = dtTaxesExpenceLedger
                        LvVoucherDetailSalesInbox.ComboBox(2).DisplayMember = "$Name"
                        LvVoucherDetailSalesInbox.ComboBox(2).ValueMember = "$Name"
                    Else
                        LvVoucherDetailSalesInbox.ComboBox(2).DataSource = dtItems
                        LvVoucherDetailSalesInbox.ComboBox(2).DisplayMember = "$Name"
                        LvVoucherDetailSalesInbox.ComboBox(2).ValueMember = "$Name"
                        LvVoucherDetailSalesInbox.ComboBox(4).DataSource = dtUnits
                        LvVoucherDetailSalesInbox.ComboBox(4).DisplayMember = "$Name"
                        LvVoucherDetailSalesInbox.ComboBox(4).ValueMember = "$Name"
                        LvVoucherDetailSalesInbox.ComboBox(8).DataSource = dtPurchaseLedger
                        LvVoucherDetailSalesInbox.ComboBox(8).DisplayMember = "$Name"
                        LvVoucherDetailSalesInbox.ComboBox(8).ValueMember = "$Name"
                    End If
                End If

            End With
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The grab offset is the cursor's screen position minus the panel position. For example, with
    ''' the cursor at X 500 and Left at 200, mousex is 300, so moving the cursor to 600 puts Left at
    ''' 300.
    ''' </summary>
    Private Sub pnlSales_MouseDown(sender As Object, e As MouseEventArgs) Handles pnlSales.MouseDown
        Drag_me = True 'now allow the panel to move
        mousex = Windows.Forms.Cursor.Position.X - sender.left   'set the x coord of the mouse
        mousey = Windows.Forms.Cursor.Position.Y - sender.top    'set the y coord
    End Sub
    Private Sub pnlSales_MouseMove(sender As Object, e As MouseEventArgs) Handles pnlSales.MouseMove
        If Drag_me Then
            pnlSales.Top = Windows.Forms.Cursor.Position.Y - mousey   'set the control's coords to where the mouse is
            pnlSales.Left = Windows.Forms.Cursor.Position.X - mousex     'the 'grip' of the control will be the distance you clicked
        End If                                 'from its edge when you started dragging it
    End Sub
    Private Sub pnlSales_MouseUp(sender As Object, e As MouseEventArgs) Handles pnlSales.MouseUp
        Drag_me = False 'no longer drag panel
    End Sub
    Private Sub pnlSales_VisibleChanged(sender As Object, e As EventArgs) Handles pnlSales.VisibleChanged
        ' Panel changes raised from a non-UI thread are passed back to the UI thread with
        ' BeginInvoke, which does not wait for them.
        If pnlSales.InvokeRequired Then
            Dim d As New pnlSales_Delegate(AddressOf UpdateSalesPanel)
            pnlSales.BeginInvoke(d)
        Else
            Call UpdateSalesPanel()
        End If
    End Sub
    Private Sub UpdateSalesPanel()
        ' Processes pending window messages so the panel change is painted at once.
        Application.DoEvents()
    End Sub

    Private Sub LvSalesOutBox_KeyDown(sender As Object, e As KeyEventArgs) Handles LvSalesOutBox.KeyDown
        Try
            Dim KeyControl As Integer
            ' Modifiers must equal Control exactly, so Ctrl+Shift+E does not export.
            If e.KeyCode = Keys.E And e.Modifiers = Keys.Control Then
                KeyControl = 1
            Else
                KeyControl = 0
            End If
            ' KeyControl is an Integer used as a condition, where 1 means export.
            If KeyControl Then
                ' Export is retried until ExportToExcel returns True or the user picks Cancel.
                Do While Not ObjConMod.ExportToExcel(LvSalesOutBox, Label2)
                    If MsgBox("Unable to export. Try again", MsgBoxStyle.RetryCancel, _Company) = MsgBoxResult.Retry Then
                        ' Do nothing.
                    Else
                        Exit Do
                    End If
                Loop
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LvSalesOutBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles LvSalesOutBox.KeyPress
        Try
            ' Keys.Enter converts to character 13, the carriage return that KeyPress reports for
            ' Enter.
            If e.KeyChar = Convert.ToChar(Keys.Enter) Then
                ShowInvoice(LvSalesOutBox, False, False)
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
