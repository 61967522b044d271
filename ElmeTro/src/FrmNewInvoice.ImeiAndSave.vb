' Handles IMEI entry for an invoice item line and the final save of an altered voucher. Each typed
' entry is checked for duplicates in its own grid and in the IMEI lists already stored in column 2
' of the other item rows. It is then checked against the server, whose JSON reply either colours
' the cell or, for a non-numeric box code, expands into several IMEI rows. Enter on an empty
' description cell joins the accepted IMEIs into the active item row and opens the batch panel.
' SaveInvoice updates the voucher description first, then posts the IMEIs to the server, and only
' after an OK reply does it update the registry and the local SQLite sync copy.
Imports System.Threading
Imports System.Data.SQLite
Imports Microsoft.Win32

Partial Public Class FrmNewInvoice
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Enter or Tab on a filled cell validates that row. On an empty cell it commits the list.
    ''' Ctrl+Delete removes the selected rows.
    ''' </summary>
    Private Sub gvItemDesc_KeyDown(ByVal Sender As Object, ByVal e As KeyEventArgs) Handles gvItemDesc.KeyDown
        Try
            If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then
                If gvItemDesc.ActiveCell.Text.Trim = "" Then
                    ' Row 0 is used as a header and status line, so more than one row means at
                    ' least one entry row exists. With only row 0, nothing is committed.
                    If gvItemDesc.Rows > 1 Then
                        Dim Str As String = ""
                        ' Only cells whose fore colour is green or is named "0" are collected, so
                        ' red (rejected) entries are left out. Example: rows A green, B red, C
                        ' green give "A|C|", with a trailing separator.
                        For i As Integer = 1 To gvItemDesc.Rows - 1
                            If gvItemDesc.Cell(i, 1).Text.Trim <> "" Then
                                If gvItemDesc.Cell(i, 1).ForeColor.Name = Color.Green.Name Or gvItemDesc.Cell(i, 1).ForeColor.Name.ToString() = 0.ToString Then
                                    Str &= gvItemDesc.Cell(i, 1).Text & "|"
                                End If
                            End If
                        Next
                        ' CheckImeiValue and GvItemDescUpdate search this column of other item
                        ' rows for duplicates, so its "|"-joined format must stay searchable by
                        ' substring.
                        GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 2).Text = Str
                        PnlDescription.Visible = False
                        PnlBatchDetail.Visible = True
                        LoadBatch(GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 3).Text, GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 5).Text, GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 6).Text)
                        gvBatchDetail.Focus()
                        ' Focus must be on the target cell before the keystrokes are queued,
                        ' because SendKeys delivers them to whichever control is focused.
                        gvBatchDetail.Cell(gvBatchDetail.Rows - 1, 1).SetFocus()
                        SendKeys.Send("{F2}")
                        SendKeys.Send("{F4}")
                        ' Rows - 1 excludes only row 0, so a blank entry row at the end is counted
                        ' too.
                        lblDescCount.Text = gvItemDesc.Rows - 1
                    End If
                Else
                    Dim tempItemDesc As String = gvItemDesc.ActiveCell.Text.Trim
                    ' The check runs synchronously on the UI thread here, so any server call
                    ' finishes before focus returns to the last row.
                    CheckImeiValue(gvItemDesc.ActiveCell.Row)

                    gvItemDesc.Focus()
                    gvItemDesc.Cell(gvItemDesc.Rows - 1, 1).SetFocus()
                    SendKeys.Send("{F2}")
                End If
            ElseIf e.KeyCode = Keys.Delete And e.Modifiers = Keys.Control Then
                With gvItemDesc
                    .Selection.DeleteByRow()
                    ' Keeps at least one row below row 0 so there is always a cell to type into.
                    If .Rows < 2 Then
                        .Rows += 1
                    End If
                End With
            ElseIf e.KeyCode = Keys.F5 And e.Modifiers = Keys.Control Then
                Dim str As String = Clipboard.GetText(TextDataFormat.Text)
                Dim strall() As String = str.Split(New String() {vbCrLf}, StringSplitOptions.None)
            ElseIf e.Control And e.KeyCode = Keys.C Then
                ' Marks Ctrl+C as handled so the grid does not act on it.
                e.Handled = True
            End If
        Catch ex As Exception

        End Try
    End Sub
    Public Sub QueueImeiCheck(ByVal RowNo As Integer)
        ' BeginInvoke returns at once, so the caller does not wait for the check to finish.
        Try
            ' This path queues CheckImeiValue on the UI thread, since it reads the grids,
            ' deletes rows and shows dialogs.
            Me.BeginInvoke(New Action(Of Integer)(AddressOf CheckImeiValue), RowNo)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' The worker loop exits as soon as pnlLoading is hidden, so the panel must be visible before
    ''' this is called or the thread ends at once.
    ''' </summary>
    Public Sub Loading_Thred()
        Try
            Dim workerThread As New Thread(AddressOf UpdateLoadingLabel)
            workerThread.Priority = ThreadPriority.Lowest
            workerThread.Start()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub UpdateLoadingLabel()
        ' Visible is polled from the worker thread every half second, and each label change is
        ' posted to the UI thread rather than made directly.
        Do While pnlLoading.Visible = True
            Dim UpdateLbl As New UpdateLabelText_Delegate(AddressOf UpdateLabelText)
            ' The text passed ends in "...", so UpdateLabelText adds nothing and the label is
            ' reset to this text on each pass.
            lblLoading.BeginInvoke(UpdateLbl, "Please Wait. Loading Data...")
            Thread.Sleep(500)
        Loop
    End Sub
    ''' <summary>
    ''' Picks how many dots to add from the text's trailing dots, testing the longest suffix first
    ''' so "..." is not read as "..". Example: "Loading." ends in "." but not "..", so it becomes
    ''' "Loading...". Input shorter than three characters makes the first Substring throw.
    ''' </summary>
    Private Sub UpdateLabelText(ByRef lblText As String)
        Dim addText As String = ""
        If lblText.Substring(lblText.Length - 3, 3) = "..." Then
            addText = ""
        ElseIf lblText.Substring(lblText.Length - 2, 2) = ".." Then
            addText = "..."
        ElseIf lblText.Substring(lblText.Length - 1, 1) = "." Then
            addText = ".."
        Else
            addText = "."
        End If
        Application.DoEvents()
        lblLoading.Text = lblText + addText
    End Sub
    ''' <summary>
    ''' Validates one description row in a fixed order: grid duplicates, other item rows, the server
    ''' reply, then the SKU match. Every rejection deletes the row and jumps to the final re-enable.
    ''' Any exception, including a reply that is not JSON, is swallowed.
    ''' </summary>
    Private Sub CheckImeiValue(ByVal RowNo As Integer)
        Try
            Dim RetVal As String = ""
            With gvItemDesc
                ' The in-grid scan runs only for rows after row 1 that have text, and it compares
                ' the exact untrimmed text.
                If .Cell(RowNo, 1).Text.Trim <> "" And RowNo > 1 Then
                    For I As Integer = 1 To .Rows - 1
                        If .Cell(I, 1).Text = .Cell(RowNo, 1).Text Then
                            If I <> RowNo Then
                                MsgBox("Already Exist. Try Again")
                                .Row(RowNo).Delete()
                                Exit Try
                            End If
                        End If
                    Next
                End If
            End With
            With GvItemDetail
                For I As Integer = 1 To .Rows - 1
                    ' The active item row is skipped because its list is the one being rebuilt.
                    ' Other rows are matched with a substring test on their "|"-joined text.
                    If .Cell(I, 2).Text.Contains(gvItemDesc.Cell(RowNo, 1).Text) And I <> .ActiveCell.Row Then
                        MsgBox("Already Exist. Try Again")
                        gvItemDesc.Row(RowNo).Delete()
                        Exit Try
                    End If
                Next
            End With
            ' IsNumeric chooses the lookup: a numeric entry is checked as one IMEI, and anything
            ' else is sent as a box code. The grid is disabled and row 0 shows a status while the
            ' box lookup runs.
            If IsNumeric(gvItemDesc.Cell(RowNo, 1).Text.Trim) Then
                RetVal = ObjConMod.CheckIMEI(gvItemDesc.Cell(RowNo, 1).Text, TrustUrl)
            Else
                gvItemDesc.Enabled = False
                gvItemDesc.Cell(0, 1).Text = "Loading IMEI. Please wait..."
                RetVal = ObjConMod.GetBoxIMEI(gvItemDesc.Cell(RowNo, 1).Text, TrustUrl)
            End If
            Dim sJSON As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(RetVal)
            ' The "response" token is required. Its quotes are stripped, and for box codes its
            ' text is later used as the IMEI list.
            Dim status As String = sJSON.SelectToken("response").ToString.Replace("""", "")
            ' The FAILED test ignores case. This path re-enables the grid itself because Exit Sub
            ' skips the final line.
            If status.ToUpper = "FAILED" Then
                gvItemDesc.Cell(0, 1).Text = "Invalid IMEI. Please try again or Check Internet."
                gvItemDesc.Cell(RowNo, 1).Text = ""
                gvItemDesc.Row(RowNo).Delete()
                gvItemDesc.Enabled = True
                Exit Sub
            End If
            ' The branch is chosen by searching the raw reply for a quoted Y or N anywhere, not a
            ' named field. Y is tested first.
            If RetVal.Contains("""Y""") Then
                Dim skucode As String = sJSON.SelectToken("skucode").ToString.Replace("""", "")
                Dim tempe1 As String = (GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 1).Text.Trim)
                ' The SKU is cut at its first "(" or ",". For example, "ABC1(Blue)" becomes
                ' "ABC1,Blue" and then "ABC1", which must appear case-insensitively in column 1 of
                ' the active item row.
                If tempe1.ToUpper.Contains(skucode.ToUpper.Replace("(", ",").Replace(")", "").Split(",")(0)) = False Then
                    MsgBox("Invalid IMEI of SKU Code")
                    gvItemDesc.Row(RowNo).Delete()
                    Exit Try
                End If
                ' Posts the update when called off the UI thread. Otherwise it runs inline.
                If gvItemDesc.InvokeRequired Then
                    Dim GvItemDescUpdate_T As GvItemDescUpdate_Delegate = New GvItemDescUpdate_Delegate(AddressOf GvItemDescUpdate)
                    gvItemDesc.BeginInvoke(GvItemDescUpdate_T, RowNo, "Y")
                Else
                    GvItemDescUpdate(RowNo, "Y")
                End If
            ElseIf RetVal.Contains("""N""") Then
                If gvItemDesc.InvokeRequired Then
                    Dim GvItemDescUpdate_T As GvItemDescUpdate_Delegate = New GvItemDescUpdate_Delegate(AddressOf GvItemDescUpdate)
                    gvItemDesc.BeginInvoke(GvItemDescUpdate_T, RowNo, "N")
                Else
                    GvItemDescUpdate(RowNo, "N")
                End If
            Else
                ' With neither Y nor N, only box codes continue, and the response text is passed
                ' on as the comma-separated IMEI list. A numeric entry with such a reply gets no
                ' colour.
                If IsNumeric(gvItemDesc.Cell(RowNo, 1).Text.Trim) = False Then
                    Dim skucode As String = sJSON.SelectToken("skucode").ToString.Replace("""", "")
                    Dim tempe1 As String = (GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 1).Text.Trim)
                    If tempe1.ToUpper.Contains(skucode.ToUpper.Replace("(", ",").Replace(")", "").Split(",")(0)) = False Then
                        MsgBox("Invalid IMEI of SKU Code")
                        gvItemDesc.Row(RowNo).Delete()
                        Exit Try
                    End If
                    If gvItemDesc.InvokeRequired Then
                        Dim GvItemDescUpdate_T As GvItemDescUpdate_Delegate = New GvItemDescUpdate_Delegate(AddressOf GvItemDescUpdate)
                        gvItemDesc.BeginInvoke(GvItemDescUpdate_T, RowNo, status)
                    Else
                        GvItemDescUpdate(RowNo, status)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        gvItemDesc.Enabled = True
    End Sub
    ''' <summary>
    ''' For a numeric row, "Y" means green and any other value means red, both bold. Green is what
    ''' the Enter handler collects. For a box code, Exist is split on commas, and each IMEI not
    ''' already in this grid or in another item row is written in and marked green.
    ''' </summary>
    Private Sub GvItemDescUpdate(ByVal RowNo As Integer, ByVal Exist As String)
        Try
            If IsNumeric(gvItemDesc.Cell(RowNo, 1).Text) Then
                If Exist.ToUpper = "Y" Then
                    gvItemDesc.Cell(RowNo, 1).ForeColor = Color.Green
                    gvItemDesc.Cell(RowNo, 1).FontBold = True
                Else
                    gvItemDesc.Cell(RowNo, 1).ForeColor = Color.Red
                    gvItemDesc.Cell(RowNo, 1).FontBold = True
                End If
            Else
                With gvItemDesc
                    Dim IMEIs As String() = Exist.Replace("""", "").Split(",")
                    For j As Integer = 0 To IMEIs.Length - 1
                        Dim Exist1 As Integer = 0
                        With gvItemDesc
                            For i As Integer = 1 To .Rows - 1
                                If .Cell(i, 1).Text = IMEIs(j) Then
                                    Exist1 = 1
                                    Exit For
                                End If
                            Next
                        End With
                        With GvItemDetail
                            For i As Integer = 1 To .Rows - 1
                                ' Unlike the scan above, this loop does not stop at the first
                                ' match, but any match still leaves Exist1 at 1.
                                If .Cell(i, 2).Text.Contains(IMEIs(j)) And i <> .ActiveCell.Row Then
                                    Exist1 = 1
                                End If
                            Next
                        End With
                        If Exist1 = 0 Then
                            ' Each new IMEI goes into row Rows - 2 and then Rows grows, so the
                            ' next one lands a row lower. Example: with Rows = 3, the first goes
                            ' to row 1 and the second to row 2.
                            .Cell(.Rows - 2, 1).Text = IMEIs(j)
                            .Cell(.Rows - 2, 1).FontBold = True
                            .Cell(.Rows - 2, 1).ForeColor = Color.Green
                            .Rows += 1
                        End If
                    Next
                    .Focus()
                    .Cell(.Rows - 1, 1).SetFocus()
                    SendKeys.Send("{F2}")
                End With
            End If
        Catch ex As Exception
        End Try
        ' Runs after every path, including numeric rows, so the status line always ends on this
        ' text.
        gvItemDesc.Cell(0, 1).Text = "IMEI Loaded."
        gvItemDesc.Enabled = True
    End Sub
    Private Sub gvItemDesc_LeaveCell(ByVal Sender As Object, ByVal e As FlexCell.Grid.LeaveCellEventArgs) Handles gvItemDesc.LeaveCell
        Try
            ' Only the back colour and bold are reset. The fore colour that marks validation
            ' stays, and that is what the Enter handler reads.
            gvItemDesc.Cell(e.Row, e.Col).BackColor = Color.White
            gvItemDesc.Cell(e.Row, e.Col).FontBold = False
        Catch ex As Exception

        End Try
    End Sub

    Private Sub gvItemDesc_RowColChange(ByVal Sender As Object, ByVal e As FlexCell.Grid.RowColChangeEventArgs) Handles gvItemDesc.RowColChange
        Try
            ' Queues an F2 keystroke on every move, then highlights the new cell until LeaveCell
            ' resets it.
            SendKeys.Send("{F2}")
            gvItemDesc.ActiveCell.BackColor = Color.LightGray
            gvItemDesc.ActiveCell.FontBold = True
        Catch ex As Exception

        End Try
    End Sub
    Private Sub GvItemDetail_KeyPress(ByVal Sender As Object, ByVal e As KeyPressEventArgs) Handles GvItemDetail.KeyPress
        ' Columns 4 and 5 accept only digits, a decimal point and Backspace. The dot test splits
        ' the current text, so "12.5" gives two parts and a second dot is refused.
        If GvItemDetail.ActiveCell.Col = 4 Or GvItemDetail.ActiveCell.Col = 5 Then
            If IsNumeric(e.KeyChar) Or CStr(e.KeyChar) = "." Or e.KeyChar = ChrW(Keys.Back) Then

            Else
                e.Handled = True
            End If
            If CStr(e.KeyChar) = "." Then
                Dim str1 As String() = GvItemDetail.ActiveCell.Text.Split(".")
                If str1.Length >= 2 Then e.Handled = True
            End If
        End If
    End Sub

    Private Sub GvItemDetail_LeaveCell(ByVal Sender As Object, ByVal e As FlexCell.Grid.LeaveCellEventArgs) Handles GvItemDetail.LeaveCell
        GvItemDetail.Cell(e.Row, e.Col).BackColor = Color.White
        GvItemDetail.Cell(e.Row, e.Col).FontBold = False
    End Sub

    Private Sub GvItemDetail_RowColChange(ByVal Sender As Object, ByVal e As FlexCell.Grid.RowColChangeEventArgs) Handles GvItemDetail.RowColChange
        ' When the grid has focus, all of the cell text is selected so typing replaces it. A row
        ' with an empty column 1 sends focus back to column 1 with F2 and F4, so an item is filled
        ' before the other columns.
        If Me.ActiveControl.Name = GvItemDetail.Name Then
            GvItemDetail.ActiveCell.SetFocus()
            GvItemDetail.SelectionStart = 0
            GvItemDetail.SelectionLength = GvItemDetail.ActiveCell.Text.Length
        Else
            SendKeys.Send("{F2}")
        End If
        GvItemDetail.ActiveCell.BackColor = Color.LightGreen
        GvItemDetail.ActiveCell.FontBold = True
        If Me.ActiveControl.Name = GvItemDetail.Name And GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 1).Text = "" Then
            GvItemDetail.Cell(GvItemDetail.ActiveCell.Row, 1).SetFocus()
            SendKeys.Send("{F2}")
            SendKeys.Send("{F4}")
        End If
    End Sub

    Private Sub txtNarration_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtNarration.KeyDown
        ' Enter in the narration box opens the save panel instead of moving on.
        If e.KeyCode = Keys.Enter Then
            PnlSave.Visible = True
            PnlSave.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Each step depends on the one before it. The server post runs only if the description update
    ''' returns True, and the registry and SQLite steps run only on an "OK" reply. A failure after
    ''' the first step reports that the voucher was altered but the server was not updated.
    ''' </summary>
    Private Sub SaveInvoice(ByVal CompanyName As String, ByVal MasterID As String, ByVal ItemDescCellValue As String, ByVal ServerIP As String, ByVal Guid As String, ByVal VoucherTypeName As String, ByVal VoucherDate As String, ByVal PartyName As String, ByVal VoucherNo As String)

        Try
            Dim tempItemDescCellValue As String = ItemDescCellValue

            Dim retStr As String = ""
            If ObjConMod.UpdateSalesVchDescription(CompanyName, MasterID, ItemDescCellValue, ServerIP, retStr, Guid, VoucherTypeName) = True Then

                Try
                    Dim sJSON_Reply As String = ""
                    Dim responsestr As String = ""
                    ' The "þ" separators become commas, and doubled commas are collapsed in a
                    ' single pass. Example: "111þþ222" becomes "111,,222" and then "111,222".
                    sJSON_Reply = ObjConMod.SaveIMEIinvoice(tempItemDescCellValue.Replace("þ", ",").Replace(",,", ","), TrustUrl, VoucherDate, ObjConMod.ConverToEncode(PartyName), VoucherNo.Trim, responsestr)
                    Dim sJSON As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(sJSON_Reply)
                    Dim status As String = sJSON.SelectToken("response").ToString.Replace("""", "")
                    If status = "OK" Then
                        Try
                            ' The value name is prefixed with the account label, so each account
                            ' keeps its own last sales voucher type. A failure here is ignored.
                            regKey = Registry.CurrentUser.OpenSubKey(_RegPath, True)
                            regKey.SetValue(lblAccID.Text + "salesvouchertype", VoucherTypeName)
                            regKey.Close()
                        Catch ex As Exception

                        End Try

                        Try
                            Dim xml1 As String = ""
                            Dim xml As String = ""
                            ' The call fills both output strings, but only xml is stored,
                            ' encrypted, in the VoucherSync row matching user, number and type. If
                            ' no row matches, the update changes nothing.
                            ObjConMod.GetSingleSalesVoucherXML(CompanyName, "", "", Guid, CInt(MasterID), "", ServerIP, xml1, xml)

                            Dim cmd1 As New SQLiteCommand("Update VoucherSync Set XML=@XML where UserID=@UserID and VoucherNumber=@VoucherNumber and VoucherType=@VoucherType", sqlCon)
                            cmd1.Parameters.AddWithValue("@XML", ObjConMod.EncryptWithKey(xml, "YOUR_ENCRYPTION_KEY"))
                            ' The user ID is the form's Name with a fixed substring removed.
                            cmd1.Parameters.AddWithValue("@UserID", Me.Name.Replace("TallySync", ""))
                            cmd1.Parameters.AddWithValue("@VoucherNumber", VoucherNo.Trim)
                            cmd1.Parameters.AddWithValue("@VoucherType", VoucherTypeName)
                            cmd1.ExecuteNonQuery()
                            cmd1.Dispose()
                        Catch ex As Exception

                        End Try
                    Else
                        MsgBox("Voucher No " & VoucherNo & " Successfully Altered but Update to server is Failed. Please check Internet.")
                    End If
                Catch ex As Exception
                    MsgBox("Voucher No " & VoucherNo & " Successfully Altered but Update to server is Failed. Please check Internet.")
                End Try
            Else
                ' Shown when the first step returns False, so neither the server nor the local
                ' copy is touched.
                MsgBox("Sorry! Unable to save voucher No " & VoucherNo & " . Please check Tally.")
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub gvBatchDetail_CellChange(ByVal Sender As Object, ByVal e As FlexCell.Grid.CellChangeEventArgs) Handles gvBatchDetail.CellChange
    End Sub
End Class
