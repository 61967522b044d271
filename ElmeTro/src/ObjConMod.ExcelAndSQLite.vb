Imports System.Data.SQLite
Imports System.Runtime.InteropServices
Imports agsXMPP
Partial Module ObjConMod

    ''' <summary>
    ''' Matching functions receive a node name value and the current TreeNode and return a TreeNode.
    ''' </summary>
    Public Delegate Function UpdateTree(ByVal nodeName As Object, CurrentNode As TreeNode) As TreeNode
    ''' <summary>
    ''' Copies every grid cell, as text, into a new Excel workbook and saves it at the path chosen
    ''' in the dialog. The result is True only after SaveAs succeeds. On an error the label shows
    ''' "Export Failed." and a message box shows the error text.
    ''' </summary>
    Public Function GridExportToExcel(ByRef Gv As FlexCell.Grid, ByRef lblStatus As Label) As Boolean
        Dim result As DialogResult
        Dim oDlg As New SaveFileDialog
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim intCount As Integer
        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook
        Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet
        Try
            oDlg.Title = "Save Excel File"
            oDlg.Filter = "Excel files (*.xls)|*.xls|Excel Files (*.xlsx)|*.xlsx"
            oDlg.ShowDialog()
            ' Returning inside the Try still runs Finally, so QuitExcel is called with all three
            ' Excel variables still Nothing. It skips the quit step, and ReleaseObject's empty
            ' Catch absorbs the error from releasing Nothing.
            If oDlg.FileName = "" Then Return False
            lblStatus.Text = "Exporting..."
            'Start Excel and get Application object 
            oExcel = New Microsoft.Office.Interop.Excel.ApplicationClass
            ' Adding a workbook makes it the active one, which is how the next two lines reach the
            ' new book and its first sheet.
            oExcel.Workbooks.Add()
            ' Get a new workbook.
            oBook = oExcel.ActiveWorkbook
            oSheet = oBook.ActiveSheet
            i = 1
            j = 1
            k = 1
            intCount = 0

            For i = 0 To Gv.Rows - 1
                For j = 0 To Gv.Cols - 1
                    ' Excel cells are 1-based, so grid cell (2,3) lands in sheet row 3, column 4.
                    ' Each cell is one COM call, so a 100-row, 10-column grid costs 1000 calls.
                    oSheet.Cells(i + 1, j + 1) = Gv.Cell(i, j).Text
                Next
            Next
            oBook.SaveAs(oDlg.FileName)
            GridExportToExcel = True
            lblStatus.Text = "Exported to " & oDlg.FileName


        Catch ex As Exception
            lblStatus.Text = "Export Failed."
            GridExportToExcel = False
            MsgBox(ex.Message)
        Finally
            ' This runs on success and on failure, so the Excel instance started above is closed
            ' and released on both paths.
            QuitExcel(oExcel, oBook, oSheet)
        End Try
        ' Assigning the function name set the value without leaving the Try. Returning it here
        ' hands it back after Finally has run.
        Return GridExportToExcel
    End Function
    ''' <summary>
    ''' Writes the picture box image to the chosen path. A cancelled dialog gives False. If any
    ''' error is raised, for example from an empty Image, a message is shown and the unassigned
    ''' function value, False, is returned.
    ''' </summary>
    Public Function SaveFile(ByRef PicBox As PictureBox) As Boolean
        Dim result As DialogResult
        Dim oDlg As New SaveFileDialog
        Dim i As Integer
        Dim j As Integer
        Dim intCount As Integer

        Try
            oDlg.Title = "Save Picture File"
            oDlg.Filter = "Picture files (*.png)|*.png"
            oDlg.ShowDialog()
            If oDlg.FileName = "" Then Return False
            ' The image is always written as PNG, whatever extension the user typed.
            PicBox.Image.Save(oDlg.FileName, System.Drawing.Imaging.ImageFormat.Png)
            Return True

        Catch ex As Exception

            MsgBox(ex.Message)
        End Try
        Return SaveFile
    End Function
    ''' <summary>
    ''' Writes the ListView headers to sheet row 1 and one item per row from row 2. Columns with
    ''' widths 80, 0 and 60 fill sheet columns A and B only, and sub-item 2 goes to column B.
    ''' </summary>
    Public Function ExportToExcel(ByRef Lv As ListView, ByRef lblStatus As Label) As Boolean
        ExportToExcel = False
        Dim SaveFile1 As New SaveFileDialog
        Dim oExcel As Excel.ApplicationClass = Nothing
        Dim oBook As Excel.Workbook = Nothing
        Dim oSheet As Excel.Worksheet = Nothing

        Try
            SaveFile1.Title = "Save Excel File"
            SaveFile1.Filter = "Excel files (*.xls)|*.xls|Excel Files (*.xlsx)|*.xlsx"
            SaveFile1.ShowDialog()
            ' A cancelled dialog leaves FileName empty, so the export returns False.
            If SaveFile1.FileName = "" Then
                Exit Function
            End If

            lblStatus.Text = "Exporting..."
            oExcel = New Excel.ApplicationClass

            oExcel.Workbooks.Add()
            oBook = oExcel.ActiveWorkbook
            oSheet = oBook.ActiveSheet()

            ' RowCnt is the sheet row being written. Arr, not ColCnt, decides the sheet column.
            Dim RowCnt As Integer = 1
            Dim ColCnt As Integer = 1

            Dim Arr As Integer = 1
            Dim i As Integer = 0
            ' Zero-width (hidden) columns are skipped, and Arr counts only the visible columns
            ' written, so sheet columns stay contiguous.
            For i = 0 To Lv.Columns.Count - 1
                If Lv.Columns.Item(i).Width > 0 Then
                    oSheet.Cells(RowCnt, Arr) = Lv.Columns.Item(i).Text
                    Arr += 1
                End If
            Next
            ' Arr returns to 1 so the first item starts in column A, and RowCnt moves below the
            ' header row.
            Arr = 1
            RowCnt += 1

            For Each objListItem As ListViewItem In Lv.Items
                For i = 0 To objListItem.SubItems.Count - 1
                    ' Sub-item i is paired with column i. An item with more sub-items than columns
                    ' throws and reports the export as failed.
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

            ' Missing.Value leaves each optional SaveAs argument at Excel's default. Only the
            ' access mode is given explicitly.
            oBook.SaveAs(SaveFile1.FileName, Missing.Value, Missing.Value, Missing.Value, Missing.Value, _
                         Missing.Value, Excel.XlSaveAsAccessMode.xlNoChange, Missing.Value, _
                         Missing.Value, Missing.Value, Missing.Value, Missing.Value)

            ' The function ends with this value, so it is True only when SaveAs finished without
            ' throwing.
            ExportToExcel = True
            lblStatus.Text = "Exported to " & SaveFile1.FileName
        Catch ex As Exception
            lblStatus.Text = "Export Failed."
            ExportToExcel = False
            MsgBox(ex.Message)
        Finally
            QuitExcel(oExcel, oBook, oSheet)
        End Try
        ExportToExcel = ExportToExcel
    End Function

    ''' <summary>Closes Excel's workbooks without asking, quits it and releases its objects.</summary>
    Private Sub QuitExcel(ByVal oExcel As Microsoft.Office.Interop.Excel.Application, ByVal oBook As Object, ByVal oSheet As Object)
        If oExcel IsNot Nothing Then
            ' The empty Catch keeps a failed close or quit from skipping the releases below.
            Try
                oExcel.DisplayAlerts = False
                oExcel.Workbooks.Close()
                oExcel.Quit()
            Catch
            End Try
        End If
        ' Objects are released in reverse order of acquisition: sheet, then book, then
        ' application.
        ReleaseObject(oSheet)
        ReleaseObject(oBook)
        ReleaseObject(oExcel)
    End Sub

    Private Sub ReleaseObject(ByVal o As Object)
        Try
            ' ReleaseComObject returns the remaining reference count, so the loop runs until it
            ' reaches 0, for example 2 to 1 to 0. A Nothing or non-COM argument throws and is
            ' ignored.
            While (System.Runtime.InteropServices.Marshal.ReleaseComObject(o) > 0)
            End While
        Catch
        Finally
            ' This clears only the local ByVal copy. The caller's variable keeps its reference.
            o = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs the statement on the shared SqlConn and discards any error text, so a caller sees only
    ''' True or False. A closed connection also yields False.
    ''' </summary>
    Public Function CreateTable(ByVal sql As String) As Boolean
        Dim ok As Boolean = False
        Try
            Dim cmd As SQLiteCommand
            cmd = New SQLiteCommand(SqlConn)
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
            ok = True
        Catch ex As Exception
            ok = False
        End Try

        Return ok
    End Function
    ''' <summary>
    ''' TbName and Condition are spliced into the SQL text unchanged. Count(*) always returns one
    ''' row, so False, with Cnt set to 0, means the query or the conversion failed.
    ''' </summary>
    Public Function CheckData(ByVal AccID As String, ByVal TbName As String, ByVal Condition As String, ByRef Cnt As Integer) As Boolean
        Dim status As Boolean = False
        Try
            Dim cmd As SQLiteCommand
            Dim dr As SQLiteDataReader
            cmd = New SQLiteCommand(SqlConn)
            cmd.CommandText = "Select Count(*) as Cnt from " & TbName & " where " & Condition
            dr = cmd.ExecuteReader()
            Try
                If (dr.Read()) Then
                    Cnt = CInt(dr("Cnt"))
                    status = True
                End If
            Catch ex As Exception
                Cnt = 0
            End Try
            dr.Close()
        Catch ex As Exception
            status = False
            Cnt = 0
        End Try
        Return status
    End Function
    ''' <summary>
    ''' Returns the number of affected rows. Errors are not caught here, and Delete relies on that
    ''' to report them.
    ''' </summary>
    Public Function ExecuteNonQuery(ByVal sql As String) As Integer
        Dim command As New SQLiteCommand(SqlConn)

        command.CommandText = sql
        Dim res As Integer = command.ExecuteNonQuery()
        command.Dispose()
        Return res
    End Function
    ''' <summary>
    ''' Looks up the mapped name for the ID, party and original name. Nothing arguments are sent as
    ''' empty strings. No row gives "". A NULL MapItemName makes CStr throw, and the Catch also
    ''' returns "".
    ''' </summary>
    Public Function GetItemName(ByVal OrgItemName As String, ByVal AccXID As String, ByVal PartyName As String) As String
        Dim status As Boolean = False, ItemName As String
        Dim cmd As SQLiteCommand
        Dim dr As SQLiteDataReader
        Try
            cmd = New SQLiteCommand(SqlConn)
            cmd.CommandText = "Select MapItemName from MapItem where ElmeTroID=@AccXID and PartyName=@PartyName and orgItemName=@OrgItemName"
            cmd.Parameters.AddWithValue("@AccXID", If(AccXID, ""))
            cmd.Parameters.AddWithValue("@PartyName", If(PartyName, ""))
            cmd.Parameters.AddWithValue("@OrgItemName", If(OrgItemName, ""))
            dr = cmd.ExecuteReader()
            If (dr.Read()) Then
                ItemName = CStr(dr("MapItemName"))
            Else
                ItemName = ""
            End If
            dr.Close()
        Catch ex As Exception
            If dr IsNot Nothing Then dr.Close()
            ItemName = ""
        End Try
        Return ItemName
    End Function
    ''' <summary>
    ''' ExecuteScalar gives Nothing only when there is no row. A NULL first column comes back as
    ''' DBNull, so the result is still True. Errors propagate to the caller.
    ''' </summary>
    Public Function ExecuteScalar(ByVal sql As String) As Boolean
        Using command As New SQLiteCommand(SqlConn)

            command.CommandText = sql
            Dim res As Object = command.ExecuteScalar()
            If res IsNot Nothing Then
                Return True
            End If
        End Using

        Return False
    End Function

    ''' <summary>
    ''' Delete("MapItem", "PartyName='X'") runs "delete from MapItem where PartyName='X';". The
    ''' affected-row count is ignored, so deleting nothing still returns True.
    ''' </summary>
    Public Function Delete(ByVal tableName As String, ByVal where As String) As Boolean
        Dim status = True
        Try
            ExecuteNonQuery(String.Format("delete from {0} where {1};", tableName, where))
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            status = False
        End Try
        Return status
    End Function
    ''' <summary>
    ''' A named browser is started with the URL as its argument. If it cannot start, the URL is
    ''' opened by the shell's default handler. A failure on the default path propagates.
    ''' </summary>
    Public Sub NavigateWebURL(ByVal URL As String, Optional ByVal browser As String = "default")
        If browser <> "default" Then
            Try
                Process.Start(browser, URL)
            Catch ex As Exception
                Process.Start(URL)
            End Try
        Else
            Process.Start(URL)
        End If

    End Sub
    Public Function SaveInvoice(ByRef fr As FrmNewInvoice) As Boolean
        Dim Rst As Boolean = False
        Try
            Dim sql, sql1 As String
            sql = ""
            sql1 = ""
        Catch ex As Exception

        End Try
        Return Rst
    End Function

    ''' <summary>
    ''' The msgid is the current time as a 17-digit string down to milliseconds. The JSON is
    ''' encrypted with ShKey and sent as a "Notification" message. True means only that sending
    ''' returned without throwing; no reply is awaited.
    ''' </summary>
    Public Function StatementRequest(ByRef XmppCtrl As XmppClientConnection, ByVal FromUser As String, ByVal ToUser As String, ByVal FromDate As String, ByVal ToDate As String, ByVal ShKey As String) As Boolean
        Dim Rst As Boolean = False
        Dim msg, msgid As String
        Try
            msgid = Format(Date.Now, "yyyyMMddHHmmssfff")
            msg = "{""msgid"":""" & msgid & """,""vtype"":""statementreq"",""fromdate"":""" & FromDate & """,""todate"":""" & ToDate & """}"
            msg = EncryptWithKey(msg, ShKey)
            SendXmppMessage(msg, XmppCtrl, New Jid(FromUser), New Jid(ToUser), "Notification")
            Rst = True
        Catch ex As Exception
            Rst = False
        End Try
        Return Rst
    End Function
End Module
