' Registers an online company by recording the caller's connection details in a row of
' DtOnlineCompany, a child node under the tree's first root node, per-user flags in the registry,
' a child form chosen by software type, and a SQLite table named after the user. The other members
' export a ListView to an Excel workbook through COM interop and release the COM objects, run SQL
' text against the SQLite database at dbConnection, and open a URL in a browser. Each SQLite
' helper opens and disposes its own connection per call.
Imports System.Data.Odbc
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.IO
Imports System.Configuration.Install
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports Microsoft.Office.Interop

Partial Module ObjConMod

    Delegate Function UpdateTree(ByVal nodeName As Object, ByVal CurrentNode As TreeNode) As TreeNode

    ''' <summary>
    ''' Everything after the parameters sits in an outer Try with an empty Catch, so the first
    ''' failure silently skips all later steps. For example, a non-numeric port makes CInt throw
    ''' before the row, node, form or table exist.
    ''' </summary>
    Public Sub PhraseBuilder_Thread_xmpp(ByVal UserID As String, ByVal CompanyName As String, ByVal UrlPort As String, ByRef tv As TreeView, ByRef FrmSource As Form, ByVal IsSplash As Boolean, ByVal MaxCompany As String, ByVal AllowPaymentVoucher As String, ByVal AllowSalesInvoice As String, ByVal Software As String, ByVal dsn As String, ByVal dsnid As String, ByVal dsnpwd As String, ByVal BooksFrmDate As String, ByVal PostFromDate As String, ByVal Passw As String)
        Dim dr As DataRow
        Dim stopPmtVoucher, stopSalesVoucher As String
        Try
            Dim DArr() As String
            Dim pUrlPort As String = CType(UrlPort, String)
            DArr = pUrlPort.Split(":")
            Dim port As Integer = 0
            If DArr.Length = 0 OrElse pUrlPort = "" Then
                UrlPort = "127.0.0.1"
                port = 9000
            ElseIf DArr.Length = 1 Then
                UrlPort = DArr(0)
                port = 9000
            Else
                UrlPort = DArr(0)
                port = CInt(DArr(1))
            End If

            CompanyName = Trim(CompanyName)
            ' Columns are filled by position 0 to 13, so DtOnlineCompany must have at least
            ' fourteen columns in this order. The port is stored as its trimmed string form.
            dr = DtOnlineCompany.NewRow
            dr(0) = UserID
            dr(1) = Trim(CompanyName)
            dr(2) = Trim(UrlPort)
            dr(3) = Trim(port)
            dr(4) = Trim(MaxCompany)
            dr(5) = Trim(AllowPaymentVoucher)
            dr(6) = Trim(AllowSalesInvoice)
            dr(7) = Trim(Software)
            dr(8) = Trim(dsn)
            dr(9) = Trim(dsnid)
            dr(10) = Trim(dsnpwd)
            dr(11) = Trim(BooksFrmDate)
            dr(12) = Trim(PostFromDate)
            dr(13) = Trim(Passw)
            DtOnlineCompany.Rows.Add(dr)

            Dim tvNode As New TreeNode
            tvNode.Name = UserID
            tvNode.Text = CompanyName
            tvNode.Tag = CompanyName
            ' The node's Name is the user ID, so key lookups on the tree find it by user. The tree
            ' must already have a root node at index 0, or the exception ends the method here.
            tv.Nodes(0).Nodes.Add(tvNode)
            tv.CollapseAll()


            ' These defaults keep the later CBool calls valid when the registry cannot be read.
            stopPmtVoucher = "False"
            stopSalesVoucher = "False"
            Try
                ' The flags are values named UserID & "fpv" and UserID & "fsv" under _RegPath.
                ' When the key is missing, "SOFTWARE\elmeTro" is created and _RegPath is reopened
                ' writable. The defaults are written only if that reopen finds a key; otherwise
                ' the empty Catch skips them.
                Dim probeKey As RegistryKey = Registry.CurrentUser.OpenSubKey(_RegPath)
                If probeKey Is Nothing Then
                    regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\elmeTro", RegistryKeyPermissionCheck.ReadWriteSubTree)
                    regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
                    regKey.SetValue(UserID & "fsv", "False")
                    regKey.SetValue(UserID & "fpv", "False")
                    regKey.Close()
                Else
                    probeKey.Close()
                    regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
                    Try
                        ' GetValue returns Nothing for a missing value. Each missing flag is then
                        ' written as "False" and read back with "False" as the fallback.
                        stopPmtVoucher = CType(regKey.GetValue(UserID & "fpv"), String)
                        stopSalesVoucher = CType(regKey.GetValue(UserID & "fsv"), String)

                        If stopPmtVoucher Is Nothing Then
                            regKey.SetValue(UserID & "fpv", "False")
                            stopPmtVoucher = regKey.GetValue(UserID & "fpv", "False")
                        End If

                        If stopSalesVoucher Is Nothing Then
                            regKey.SetValue(UserID & "fsv", "False")
                            stopSalesVoucher = regKey.GetValue(UserID & "fsv", "False")
                        End If
                    Catch ex As Exception
                        ' On any read error both stored flags are reset to "False". The local
                        ' variables keep whatever was read before the error.
                        regKey.SetValue(UserID & "fpv", "False")
                        regKey.SetValue(UserID & "fsv", "False")
                    Finally
                        regKey.Close()
                    End Try
                End If
            Catch ex As Exception

            End Try

            ' Software must match one of these strings exactly. Any other value opens no form, but
            ' the row, node and table are still created.
            If Software = "Tally Solutions" Then
                Dim frmTallyNew As New FrmTally
                frmTallyNew.Name = UserID
                ' If FrmSource is the MDI container, the new form becomes its child. Otherwise it
                ' joins FrmSource's own parent and appears beside it.
                If FrmSource.IsMdiContainer Then
                    frmTallyNew.MdiParent = FrmSource
                Else
                    frmTallyNew.MdiParent = FrmSource.MdiParent
                End If
                frmTallyNew.txtUserID.Text = UserID
                frmTallyNew.txtPwd.Text = Passw
                frmTallyNew.txtIpAdd.Text = UrlPort
                frmTallyNew.txtPort.Text = CType(port, String)
                frmTallyNew.lblBooksFromDate.Text = BooksFrmDate
                frmTallyNew.lblPostFromDate.Text = PostFromDate
                frmTallyNew.Tag = "Tally"
                frmTallyNew.CmbCompany.Text = CompanyName
                frmTallyNew.Dock = DockStyle.Fill
                ' CBool accepts "True" or "False". Any other stored text throws into the outer
                ' Catch, and the form is never shown.
                frmTallyNew.ChkStopPaymentVoucher.Checked = CBool(stopPmtVoucher)
                frmTallyNew.chkStopSalesVoucher.Checked = CBool(stopSalesVoucher)
                frmTallyNew.Show()

            ElseIf Software = "ODBC" Then
                Dim frmODBCNew As New FrmODBC
                frmODBCNew.Name = UserID
                If FrmSource.IsMdiContainer Then
                    frmODBCNew.MdiParent = FrmSource
                Else
                    frmODBCNew.MdiParent = FrmSource.MdiParent
                End If
                frmODBCNew.txtUserID.Text = UserID
                frmODBCNew.txtPwd.Text = Passw
                frmODBCNew.txtIpAdd.Text = UrlPort
                frmODBCNew.txtPort.Text = CType(port, String)
                frmODBCNew.lblDsnName.Text = dsn
                frmODBCNew.lblUid.Text = dsnid
                frmODBCNew.lblPwd.Text = dsnpwd
                frmODBCNew.Tag = "ODBC"
                frmODBCNew.CmbCompany.Text = CompanyName
                frmODBCNew.Dock = DockStyle.Fill
                frmODBCNew.Show()
            ElseIf Software = "URL" Then
                Dim frmURLNew As New FrmURL
                frmURLNew.Name = UserID
                If FrmSource.IsMdiContainer Then
                    frmURLNew.MdiParent = FrmSource
                Else
                    frmURLNew.MdiParent = FrmSource.MdiParent
                End If
                frmURLNew.txtUserID.Text = UserID
                frmURLNew.txtPwd.Text = Passw
                frmURLNew.txtIpAdd.Text = UrlPort
                frmURLNew.txtPort.Text = CType(port, String)
                frmURLNew.lblDsnName.Text = dsn
                frmURLNew.lblUid.Text = dsnid
                frmURLNew.lblPwd.Text = dsnpwd
                frmURLNew.Tag = "URL"
                frmURLNew.CmbCompany.Text = CompanyName
                frmURLNew.Dock = DockStyle.Fill
                frmURLNew.Show()
            End If
            Try
                tv.Nodes(0).Expand()
            Catch ex As Exception
            End Try

            Try
                ' The user ID becomes a double-quoted table name with embedded quotes doubled, so
                ' ab"c yields "ab""c". If the table already exists, CreateTable returns False, and
                ' that result is ignored here.
                Dim sql As String = "CREATE TABLE """ & Replace(UserID, """", """""") & """ ([msgid] NVARCHAR(1000) UNIQUE NOT NULL PRIMARY KEY," &
                              "[transid] NVARCHAR(1000) NOT NULL," &
                              "[rectimestamp] TIMESTAMP DEFAULT CURRENT_TIMESTAMP NOT NULL)"
                CreateTable(sql)
            Catch ex As Exception

            End Try

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only after the workbook has been saved. Cancelling the dialog returns False
    ''' without starting Excel.
    ''' </summary>
    Public Function ExportToExcel(ByRef Lv As ListView, ByRef lblStatus As Label) As Boolean
        ExportToExcel = False
        Dim SaveFile1 As New SaveFileDialog

        Try
            SaveFile1.Title = "Save Excel File"
            SaveFile1.Filter = "Excel files (*.xls)|*.xls|Excel Files (*.xlsx)|*.xlsx"
            SaveFile1.ShowDialog()
            ' A cancelled dialog leaves FileName empty.
            If SaveFile1.FileName = "" Then
                Exit Function
            End If

            lblStatus.Text = "Exporting..."
            Dim oExcel As New Excel.ApplicationClass
            Dim oBook As Excel.Workbook
            Dim oSheet As Excel.Worksheet

            oExcel.Workbooks.Add()
            oBook = oExcel.ActiveWorkbook
            oSheet = oBook.ActiveSheet()

            Dim RowCnt As Integer = 1
            Dim ColCnt As Integer = 1

            Dim Arr As Integer = 1
            Dim i As Integer = 0
            For i = 0 To Lv.Columns.Count - 1
                ' Zero-width columns count as hidden and are skipped. Arr advances only for
                ' written cells, so widths 50, 0, 80 put column 0 in sheet column 1 and column 2
                ' in sheet column 2.
                If Lv.Columns.Item(i).Width > 0 Then
                    oSheet.Cells(RowCnt, Arr) = Lv.Columns.Item(i).Text
                    Arr += 1
                End If
            Next
            Arr = 1
            RowCnt += 1

            For Each objListItem As ListViewItem In Lv.Items
                For i = 0 To objListItem.SubItems.Count - 1
                    ' Subitem i is tested against column i's width, so each row's cells follow the
                    ' same packing as the header.
                    If Lv.Columns.Item(i).Width > 0 Then
                        oSheet.Cells(RowCnt, Arr) = objListItem.SubItems.Item(i).Text
                        Arr += 1
                    End If
                    ColCnt += 1
                Next
                RowCnt = RowCnt + 1
                ColCnt = 1
                Arr = 1
            Next

            ' Only the file name and access mode are given; every other SaveAs argument is left at
            ' Excel's default.
            oBook.SaveAs(SaveFile1.FileName, Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                         Missing.Value, Excel.XlSaveAsAccessMode.xlNoChange, Missing.Value, _
                         Missing.Value, Missing.Value, Missing.Value, Missing.Value)
            oExcel.Workbooks.Close()
            oExcel.Quit()

            ExportToExcel = True
            lblStatus.Text = "Exported to " & SaveFile1.FileName

            ReleaseObject(oSheet)
            ReleaseObject(oBook)
            ReleaseObject(oExcel)
        Catch ex As Exception
            lblStatus.Text = "Export Failed."
            ExportToExcel = False
            MsgBox(ex.Message)
        End Try
        ExportToExcel = ExportToExcel
    End Function

    Private Sub ReleaseObject(ByVal o As Object)
        Try
            ' ReleaseComObject returns the remaining reference count, so the loop repeats until
            ' the runtime wrapper holds no reference to the COM object.
            Do While System.Runtime.InteropServices.Marshal.ReleaseComObject(o) > 0
            Loop
        Catch
        Finally
            o = Nothing
        End Try
    End Sub

    Public Function CreateTable(ByVal sql As String) As Boolean
        CreateTable = False
        Try
            ' Any error, including a table that already exists, is caught and reported as False.
            Using connection As New SQLite.SQLiteConnection(dbConnection)
            connection.Open()
            Dim command As New SQLite.SQLiteCommand(connection)
            command.CommandText = sql
            command.ExecuteNonQuery()
            CreateTable = True
            End Using
        Catch ex As Exception
            CreateTable = False
        End Try
    End Function

    ''' <summary>
    ''' Returns the affected-row count. Errors are not caught here, so Delete relies on them
    ''' reaching it to show the message.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal sql As String) As Integer
        Dim rows As Integer

        Using connection As New SQLite.SQLiteConnection(dbConnection)
        connection.Open()

        Dim command As New SQLite.SQLiteCommand(connection)
        command.CommandText = sql
        rows = command.ExecuteNonQuery()
        connection.Close()
        End Using

        ExecuteNonQuery = rows
    End Function
    ''' <summary>
    ''' Returns True when the query yields a first cell, even if that cell holds DBNull. It returns
    ''' False when there are no rows. Errors propagate to the caller.
    ''' </summary>
    Public Function ExecuteScalar(ByVal sql As String) As Boolean
        ExecuteScalar = False
        Dim Val As Object
        Using connection As New SQLite.SQLiteConnection(dbConnection)
        connection.Open()
        Dim command As New SQLite.SQLiteCommand(connection)
        command.CommandText = sql
        Val = command.ExecuteScalar()
        connection.Close()
        End Using
        If Val Is Nothing Then
            ExecuteScalar = False
        Else
            ExecuteScalar = True
        End If
    End Function
    Public Function Delete(ByVal tableName As String, ByVal where As String) As Boolean
        Delete = True
        ' Both parts are inserted verbatim, so the caller must quote values. For example, ("t",
        ' "msgid='a'") gives "delete from t where msgid='a';". The result is True even when no row
        ' matches.
        Dim commandText As String = [String].Format("delete from {0} where {1};", tableName, where)
        Try
            ExecuteNonQuery(commandText)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Delete = False
        End Try
    End Function

    ''' <summary>
    ''' A named browser is started as an executable with the URL as its argument. If that start
    ''' fails, the shell opens the URL with the default handler instead.
    ''' </summary>
    Public Sub NavigateWebURL(ByVal URL As String, ByVal Optional browser As String = "default")
        If browser <> "default" Then
            Try
                Process.Start(browser, URL)
            Catch ex As Exception
                ' Use default browser if specific browser not found.
                Process.Start(URL)
                Exit Sub
            End Try
        Else
            ' Use default browser
            Process.Start(URL)
            Exit Sub
        End If
    End Sub

End Module
