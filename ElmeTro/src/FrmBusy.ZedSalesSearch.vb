' Event handlers for one part of a busy form that query a remote sales service and show the
' results. ObjConMod fetches JSON text; the handlers parse it with JObject and rebuild the shared
' grid gvZedItemDetail, writing one row per IMEI. Every loader clears the grid the same way,
' leaving only header row 0 and one blank row to fill. The other handlers toggle panel docking and
' summary visibility, copy outbox rows to the clipboard, and default the sale code from the user
' ID.
Imports Newtonsoft.Json.Linq
Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Invoice number takes precedence. The date range is used only when the invoice box is blank.
    ''' Any exception outside the parse block is reported with its message.
    ''' </summary>
    Private Sub btZedSearch_Click(sender As Object, e As EventArgs) Handles btZedSearch.Click
        ' The outer Try reports unexpected errors by their message. Both Exit Try and any caught
        ' error still reach the final "Load Complete" label update below.
        Try
            pnlLoading.Visible = True
            UpdateLabelText("Loading detail from Zed-Sales")
            Dim StrInput As String

            If txtZedInvoiceNo.Text.Trim <> "" Then
                ' Only the invoice number is URL-encoded. The date pickers are parsed with CDate
                ' and sent as eight-digit year-month-day strings.
                StrInput = ObjConMod.GetZedViewSales(AuthKey, ZedAccountID, System.Web.HttpUtility.UrlEncode(txtZedInvoiceNo.Text.Trim), ZedApiUrl)
            Else
                StrInput = ObjConMod.GetZedViewSalesDateWise(AuthKey, ZedAccountID, Format(CDate(dtZedFromDate.Text), "yyyyMMdd"), Format(CDate(dtZedToDate.Text), "yyyyMMdd"), ZedApiUrl)
            End If
            ' "FAILED" is the text the fetch methods return to signal failure. Exit Try skips
            ' parsing but keeps the closing label update.
            If StrInput = "FAILED" Then Exit Try
            ' Any error from here on shows the generic message instead of the exception text. For
            ' example, SelectToken returns Nothing for a missing key, so calling .Count on it
            ' throws.
            Try
                Dim jObjItem As JObject = JObject.Parse(StrInput)
                With gvZedItemDetail
                    ' Deleting row 1 once per data row removes every row except header row 0.
                    ' Setting Rows to 2 then gives one blank row, so row m is always free to write
                    ' before Rows grows.
                    For i = 1 To .Rows - 1
                        .Row(1).Delete()
                    Next
                    .Rows = 2
                    If txtZedInvoiceNo.Text.Trim <> "" Then
                        .Cols = 5
                        ' Widths are percentages of the grid width; this layout uses 74% in total.
                        .Column(0).Width = Val(gvZedItemDetail.Width * 5 / 100)
                        .Column(1).Width = Val(gvZedItemDetail.Width * 18 / 100)
                        .Column(2).Width = Val(gvZedItemDetail.Width * 18 / 100)
                        .Column(3).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        .Column(3).Alignment = FlexCell.AlignmentEnum.RightCenter
                        .Column(4).Width = Val(gvZedItemDetail.Width * 18 / 100)
                        Dim m As Integer = 0
                        .Cell(m, 0).Text = "Sno"
                        .Cell(m, 1).Text = "Invoice No"
                        .Cell(m, 2).Text = "SkuCode"
                        .Cell(m, 3).Text = "SkuQty(SkuCode Wise)"
                        .Cell(m, 4).Text = "IMEI NO"
                        For o = 0 To jObjItem.SelectToken("saleItemList").Count - 1
                            Dim s() As String
                            ' Each IMEI becomes its own row with quantity "1", and the SKU's total
                            ' quantity is appended to the SkuCode text. The imei token's ToString
                            ' gives indented JSON, such as a two-item array split into "[\r\n  A"
                            ' and "\r\n  B\r\n]". The bracket removal and Trim at the cell write
                            ' reduce these to A and B.
                            s = jObjItem.SelectToken("saleItemList")(o).SelectToken("imei").ToString.Replace("""", "").Split(",")
                            For i = 0 To s.Length - 1
                                m = m + 1
                                .Cell(m, 0).Text = m
                                ' In invoice mode the invoice number comes from the text box, not
                                ' from the response.
                                .Cell(m, 1).Text = txtZedInvoiceNo.Text.Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                .Cell(m, 2).Text = jObjItem.SelectToken("saleItemList")(o).SelectToken("skuCode").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim & "( Qty : " & jObjItem.SelectToken("saleItemList")(o).SelectToken("skuQty").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim & ")"
                                .Cell(m, 3).Text = "1"
                                .Cell(m, 4).Text = s(i).ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                ' Each data row adds one spare row, so after n data rows Rows is n
                                ' + 2. That count, including the header and spare row, is what the
                                ' label shows.
                                .Rows += 1
                                UpdateLabelText(.Rows & " Items Loaded.")
                            Next
                        Next
                    Else
                        .Cols = 7
                        ' In this layout the widths add up to exactly 100%: 5 + 15 × 5 + 20.
                        .Column(0).Width = Val(gvZedItemDetail.Width * 5 / 100)
                        .Column(1).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        .Column(2).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        .Column(3).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        .Column(4).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        .Column(5).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        .Column(5).Alignment = FlexCell.AlignmentEnum.RightCenter
                        .Column(6).Width = Val(gvZedItemDetail.Width * 20 / 100)
                        Dim m As Integer = 0
                        .Cell(m, 0).Text = "Sno"
                        .Cell(m, 1).Text = "Date"
                        .Cell(m, 2).Text = "SaleToCode"
                        .Cell(m, 3).Text = "Invoice No"
                        .Cell(m, 4).Text = "SkuCode"
                        .Cell(m, 5).Text = "SkuQty(SkuCode Wise)"
                        .Cell(m, 6).Text = "IMEI NO"
                        ' Date-range results are nested: invoiceList holds invoices, and each
                        ' invoice holds salesItemList, which is named differently from
                        ' saleItemList in the invoice response.
                        For o = 0 To jObjItem.SelectToken("invoiceList").Count - 1
                            For y = 0 To jObjItem.SelectToken("invoiceList")(o).SelectToken("salesItemList").Count - 1
                                Dim s() As String
                                s = jObjItem.SelectToken("invoiceList")(o).SelectToken("salesItemList")(y).SelectToken("imei").ToString.Replace("""", "").Split(",")
                                For i = 0 To s.Length - 1
                                    m = m + 1
                                    .Cell(m, 0).Text = m
                                    .Cell(m, 1).Text = jObjItem.SelectToken("invoiceList")(o).SelectToken("invoiceDate").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                    .Cell(m, 2).Text = jObjItem.SelectToken("invoiceList")(o).SelectToken("saleToCode").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                    ' Besides removing quotes and brackets, this replaces each
                                    ' pair of backslashes in the invoice number with a single one.
                                    .Cell(m, 3).Text = jObjItem.SelectToken("invoiceList")(o).SelectToken("invoiceNumber").ToString.Replace("""", "").Replace("\\", "\").Replace("[", "").Replace("]", "").Trim
                                    .Cell(m, 4).Text = jObjItem.SelectToken("invoiceList")(o).SelectToken("salesItemList")(y).SelectToken("skuCode").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim & "( Qty : " & jObjItem.SelectToken("invoiceList")(o).SelectToken("salesItemList")(y).SelectToken("skuQty").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim & ")"
                                    .Cell(m, 5).Text = "1"
                                    .Cell(m, 6).Text = s(i).ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                    .Rows += 1
                                    UpdateLabelText(.Rows & " Items Loaded.")
                                Next
                            Next
                        Next
                    End If
                End With
            Catch ex As Exception
                MsgBox("Data not available.")
            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        UpdateLabelText("Load Complete")
    End Sub
    Private Sub btZedViewReport_Click(sender As Object, e As EventArgs) Handles btZedViewReport.Click
        ' Errors here are ignored without any message.
        Try
            Button31.Visible = True
            With gvZedItemDetail
                ' Clears the grid to a header plus one blank row, the same way the search handlers
                ' do, before the report panel opens.
                For i = 1 To .Rows - 1
                    .Row(1).Delete()
                Next
                .Rows = 2
            End With
            PnlZedReport.Visible = True
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Button27_Click_1(sender As Object, e As EventArgs) Handles Button27.Click
        ' Hiding this panel also stops an IMEI verification load that is running (see the
        ' visibility check in Button28_Click).
        PnlZedReport.Visible = False
    End Sub
    Private Sub LvZedSalesOutbox_KeyDown(sender As Object, e As KeyEventArgs) Handles LvZedSalesOutbox.KeyDown
        ' Because Modifiers must equal Control exactly, Ctrl+Shift+C does not copy.
        If e.KeyCode = Keys.C AndAlso e.Modifiers = Keys.Control Then
            ' Each selected item becomes one line with its subitems separated by tabs.
            ' Concatenating onto Nothing treats it as an empty string.
            Dim text As String = Nothing
            Clipboard.Clear()
            With LvZedSalesOutbox
                For i = 0 To .Items.Count - 1
                    If .Items.Item(i).Selected Then
                        text += .Items.Item(i).Text
                        For j = 1 To .Items.Item(i).SubItems.Count - 1
                            text &= vbTab & .Items.Item(i).SubItems(j).Text
                        Next
                        text &= vbNewLine
                    End If
                Next
            End With
            ' The clipboard is cleared even when nothing is selected. SetText throws on an empty
            ' string, so it runs only when there is text.
            If Not String.IsNullOrEmpty(text) Then Clipboard.SetText(text)
        End If
    End Sub
    Private Sub Button25_Click_2(sender As Object, e As EventArgs) Handles Button25.Click
        If pnlSales.Dock = DockStyle.None Then
            pnlSales.Dock = DockStyle.Fill
            Button25.Text = "Minimize"
            ' The outbox height changes only when a login ID is set; maximized height is 208,
            ' double the restored 104.
            If ZedLoginID <> "" Then LvZedSalesOutbox.Height = 208
        Else
            pnlSales.Dock = DockStyle.None
            Button25.Text = "Maximize"
            If ZedLoginID <> "" Then LvZedSalesOutbox.Height = 104
        End If
    End Sub
    Private Sub Button29_Click(sender As Object, e As EventArgs) Handles Button29.Click
        ' Toggles the report panel between filling the form and its designed size, and the button
        ' caption names the next action.
        If PnlZedReport.Dock = DockStyle.None Then
            PnlZedReport.Dock = DockStyle.Fill
            Button29.Text = "Minimize"
        Else
            PnlZedReport.Dock = DockStyle.None
            Button29.Text = "Maximize"
        End If
    End Sub
    Private Sub Button28_Click(sender As Object, e As EventArgs) Handles Button28.Click
        Try
            Button19.Visible = True
            pnlLoading.Visible = True
            UpdateLabelText("Loading detail from Zed-Sales")
            ' Pasted lines become one comma-separated list: carriage returns are removed and line
            ' feeds turn into commas, so "111\r\n222" becomes "111,222".
            Dim StrInput As String = ObjConMod.GetZedValidIMEI(AuthKey, ZedAccountID, txtImeiNosVerify.Text.Trim.Replace(vbCr, "").Replace(vbLf, ","), ZedApiUrl)

            If StrInput = "FAILED" Then Exit Try
            Try
                Dim jObjItem As JObject = JObject.Parse(StrInput)
                With gvZedItemDetail
                    For i = 1 To .Rows - 1
                        .Row(1).Delete()
                    Next
                    .Rows = 2
                    ' If the IMEI box is blank, the grid is cleared but no header or rows are
                    ' written.
                    If txtImeiNosVerify.Text.Trim <> "" Then
                        .Cols = 4
                        .Column(0).Width = Val(gvZedItemDetail.Width * 5 / 100)
                        .Column(1).Width = Val(gvZedItemDetail.Width * 18 / 100)
                        .Column(2).Width = Val(gvZedItemDetail.Width * 18 / 100)
                        .Column(3).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        Dim m As Integer = 0
                        .Cell(m, 0).Text = "Sno"
                        .Cell(m, 1).Text = "IMEI No"
                        .Cell(m, 2).Text = "SkuCode"
                        .Cell(m, 3).Text = "In Stock of"
                        For o = 0 To jObjItem.SelectToken("validIMEIList").Count - 1
                            Dim s() As String
                            ' ValidImeis gives the IMEIs for one entry, and each one becomes its
                            ' own row with that entry's skuCode and partyCode.
                            s = ValidImeis(jObjItem.SelectToken("validIMEIList")(o))
                            For i = 0 To s.Length - 1
                                m = m + 1
                                .Cell(m, 0).Text = m
                                .Cell(m, 1).Text = s(i).Trim
                                .Cell(m, 2).Text = jObjItem.SelectToken("validIMEIList")(o).SelectToken("skuCode").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                .Cell(m, 3).Text = jObjItem.SelectToken("validIMEIList")(o).SelectToken("partyCode").ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                .Rows += 1
                                UpdateLabelText(.Rows & " Items Loaded.")
                                ' Once the report panel is hidden, the handler exits right away
                                ' and skips the "Load Complete" label update.
                                If PnlZedReport.Visible = False Then Exit Sub
                            Next
                        Next

                        ' An empty validIMEIList leaves just the header and blank row, and this
                        ' message explains why.
                        If jObjItem.SelectToken("validIMEIList").Count = 0 Then MsgBox("All IMEIs are invalid or not in Zed Sales system.")

                    End If
                End With
            Catch ex As Exception
                MsgBox("Data not available.")
            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        UpdateLabelText("Load Complete")
    End Sub
    Private Sub Button30_Click(sender As Object, e As EventArgs) Handles Button30.Click
        ' The button caption holds the toggle state. "View Summary" contains VIEW in any letter
        ' case, but "Hide Summary" does not.
        If Button30.Text.ToUpper.Contains("VIEW") Then
            Dim dt As DataTable = New DataTable("dtGroupSku")
            ' GetFinalSkuCodeWiseQty fills dt from the outbox list. The table must have a NAME
            ' column, because the member bindings below use it.
            ObjConMod.GetFinalSkuCodeWiseQty(dt, LvZedSalesOutbox)
            ' Setting DataSource to Nothing first forces the list to rebind even when it already
            ' had a table.
            lvZedSaleFinalQty.DataSource = Nothing
            lvZedSaleFinalQty.DataSource = dt
            lvZedSaleFinalQty.ValueMember = "NAME"
            lvZedSaleFinalQty.DisplayMember = "NAME"
            lvZedSaleFinalQty.Visible = True
            Button30.Text = "Hide Summary"
        Else
            lvZedSaleFinalQty.Visible = False
            Button30.Text = "View Summary"
        End If
    End Sub
    Private Sub txtZedSalesUerID_LostFocus(sender As Object, e As EventArgs) Handles txtZedSalesUerID.LostFocus
        ' The sale code takes the user ID only while it is still blank, so a code the user typed
        ' is kept.
        If txtZedSaleCode.Text.Trim = "" Then txtZedSaleCode.Text = txtZedSalesUerID.Text
    End Sub
End Class
