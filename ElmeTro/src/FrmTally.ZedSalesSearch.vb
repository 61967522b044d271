' Fetches sales and IMEI data through ObjConMod and lays it out in the gvZedItemDetail grid, one
' row per IMEI. The handlers also dock panels, copy the outbox list and toggle a SKU summary. Both
' loaders follow the same steps: show pnlLoading, request JSON, stop on the "FAILED" reply, clear
' the grid back to its header, then rebuild the columns for the reply's shape.
' btZedViewReport_Click opens PnlZedReport with an empty grid, and the IMEI check stops its loop
' as soon as that panel is hidden.
Imports System.Data.SqlClient
Imports System.Security
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.SQLite


Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' An invoice number selects the single-invoice lookup with five columns; a blank number
    ''' selects the date-range lookup with seven columns. Each IMEI in the reply becomes one grid
    ''' row.
    ''' </summary>
    Private Sub btZedSearch_Click(sender As Object, e As EventArgs) Handles btZedSearch.Click
        Try
            pnlLoading.Visible = True
            UpdateLabelText("Loading detail from Zed-Sales")
            Dim JsonResponse As String
            If txtZedInvoiceNo.Text.Trim <> "" Then
                ' UrlEncode turns spaces, slashes and similar characters in the invoice number
                ' into one escaped query value.
                JsonResponse = ObjConMod.GetZedViewSales(AuthKey, ZedAccountID, System.Web.HttpUtility.UrlEncode(txtZedInvoiceNo.Text.Trim()), ZedApiUrl)
            Else
                ' Each picker's text is read as a date and sent as eight digits: year, then
                ' zero-padded month and day.
                JsonResponse = ObjConMod.GetZedViewSalesDateWise(AuthKey, ZedAccountID, Format(CDate(dtZedFromDate.Text), "yyyyMMdd"), Format(CDate(dtZedToDate.Text), "yyyyMMdd"), ZedApiUrl)
            End If
            ' On "FAILED" the grid is left untouched and control falls through to "Load Complete".
            If JsonResponse = "FAILED" Then
                Exit Try
            End If
            Try
                ' Unparsable JSON, or a missing token such as saleItemList, ends up in the inner
                ' Catch. The user sees "Data not available." and the label still ends at "Load
                ' Complete".
                Dim JsonObject As JObject = JObject.Parse(JsonResponse)
                With gvZedItemDetail
                    ' The upper bound is read once, so with Rows = 5 row 1 is deleted four times
                    ' and only header row 0 remains. Rows = 2 then adds the blank row that the
                    ' first data row will fill.
                    For i = 1 To .Rows - 1
                        .Row(1).Delete()
                    Next
                    .Rows = 2
                    ' Repeats the request test so the column layout matches the reply's shape:
                    ' saleItemList here, invoiceList below.
                    If txtZedInvoiceNo.Text.Trim <> "" Then
                        .Cols = 5
                        ' Widths are percentages of the grid width and add up to 74% in this
                        ' layout.
                        .Column(0).Width = Val(gvZedItemDetail.Width * 5 / 100)
                        .Column(1).Width = Val(gvZedItemDetail.Width * 18 / 100)
                        .Column(2).Width = Val(gvZedItemDetail.Width * 18 / 100)
                        .Column(3).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        .Column(3).Alignment = FlexCell.AlignmentEnum.RightCenter
                        .Column(4).Width = Val(gvZedItemDetail.Width * 18 / 100)
                        Dim Count As Integer = 0
                        .Cell(Count, 0).Text = "Sno"
                        .Cell(Count, 1).Text = "Invoice No"
                        .Cell(Count, 2).Text = "SkuCode"
                        .Cell(Count, 3).Text = "SkuQty(SkuCode Wise)"
                        .Cell(Count, 4).Text = "IMEI NO"
                        For s As Integer = 0 To JsonObject.SelectToken("saleItemList").Count - 1
                            Dim ImeiNo As String = JsonObject.SelectToken("saleItemList")(s).SelectToken("imei").ToString().Replace("""", "")
                            Dim ImeiSplit() As String = ImeiNo.Split(",")
                            For r As Integer = 0 To ImeiSplit.Length - 1
                                Count = Count + 1
                                ' Count is both the serial number and the row index; header row 0
                                ' makes the first data row 1.
                                .Cell(Count, 0).Text = Count
                                .Cell(Count, 1).Text = txtZedInvoiceNo.Text.Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                ' The SKU cell carries the item's total skuQty, while column 3
                                ' counts each IMEI row as one.
                                .Cell(Count, 2).Text = JsonObject.SelectToken("saleItemList")(s).SelectToken("skuCode").ToString().Replace("""", "").Replace("[", "").Replace("]", "").Trim & "( Qty : " & JsonObject.SelectToken("saleItemList")(s).SelectToken("skuQty").ToString().Replace("""", "").Replace("[", "").Replace("]", "").Trim & ")"
                                .Cell(Count, 3).Text = "1"
                                .Cell(Count, 4).Text = ImeiSplit(r).ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                ' Rows always stays one ahead of Count, so the next Cell(Count, …)
                                ' write targets a row that already exists.
                                .Rows += 1
                                UpdateLabelText(.Rows & " Items Loaded.")
                            Next
                        Next
                    Else
                        ' Seven columns whose widths add up to 100% of the grid.
                        .Cols = 7
                        .Column(0).Width = Val(gvZedItemDetail.Width * 5 / 100)
                        .Column(1).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        .Column(2).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        .Column(3).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        .Column(4).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        .Column(5).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        .Column(5).Alignment = FlexCell.AlignmentEnum.RightCenter
                        .Column(6).Width = Val(gvZedItemDetail.Width * 20 / 100)
                        Dim Count As Integer = 0
                        .Cell(Count, 0).Text = "Sno"
                        .Cell(Count, 1).Text = "Date"
                        .Cell(Count, 2).Text = "SaleToCode"
                        .Cell(Count, 3).Text = "Invoice No"
                        .Cell(Count, 4).Text = "SkuCode"
                        .Cell(Count, 5).Text = "SkuQty(SkuCode Wise)"
                        .Cell(Count, 6).Text = "IMEI NO"
                        ' Walks invoices, then each invoice's salesItemList, then the IMEIs. The
                        ' date, party and invoice number repeat on every IMEI row of that invoice.
                        For s As Integer = 0 To JsonObject.SelectToken("invoiceList").Count - 1
                            For t As Integer = 0 To JsonObject.SelectToken("invoiceList")(s).SelectToken("salesItemList").Count - 1
                                Dim ImeiNo As String = JsonObject.SelectToken("invoiceList")(s).SelectToken("salesItemList")(t).SelectToken("imei").ToString().Replace("""", "")
                                Dim ImeiSplit() As String = ImeiNo.Split(",")
                                For r As Integer = 0 To ImeiSplit.Length - 1
                                    Count = Count + 1
                                    .Cell(Count, 0).Text = Count
                                    .Cell(Count, 1).Text = JsonObject.SelectToken("invoiceList")(s).SelectToken("invoiceDate").ToString().Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                    .Cell(Count, 2).Text = JsonObject.SelectToken("invoiceList")(s).SelectToken("saleToCode").ToString().Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                    ' Doubled backslashes become single ones so the invoice number
                                    ' shows as typed.
                                    .Cell(Count, 3).Text = JsonObject.SelectToken("invoiceList")(s).SelectToken("invoiceNumber").ToString().Replace("""", "").Replace("\\", "\").Replace("[", "").Replace("]", "").Trim
                                    .Cell(Count, 4).Text = JsonObject.SelectToken("invoiceList")(s).SelectToken("salesItemList")(t).SelectToken("skuCode").ToString().Replace("""", "").Replace("[", "").Replace("]", "").Trim & "( Qty : " & JsonObject.SelectToken("invoiceList")(s).SelectToken("salesItemList")(t).SelectToken("skuQty").ToString().Replace("""", "").Replace("[", "").Replace("]", "").Trim & ")"
                                    .Cell(Count, 5).Text = "1"
                                    .Cell(Count, 6).Text = ImeiSplit(r).ToString.Replace("""", "").Replace("[", "").Replace("]", "").Trim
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
            ' Catches errors outside the JSON handling, for example a picker text CDate cannot
            ' convert. The message is shown, and Exit Sub skips "Load Complete".
            MsgBox(ex.Message)
            UpdateLabelText(ex.Message)
            Exit Sub
        End Try
        ' Errors caught by the outer Try are reported and end the load, so this runs when the
        ' earlier steps finish or the service returns "FAILED".
        UpdateLabelText("Load Complete")
    End Sub

    ''' <summary>
    ''' Copies the user ID into the sale code only while the sale code is blank, so a code the user
    ''' typed is kept.
    ''' </summary>
    Private Sub txtZedSalesUerID_LostFocus(sender As Object, e As EventArgs) Handles txtZedSalesUerID.LostFocus
        If txtZedSaleCode.Text.Trim = "" Then
            txtZedSaleCode.Text = txtZedSalesUerID.Text
        End If
    End Sub


    ''' <summary>
    ''' Clears the grid to its header plus one blank row before showing the report panel, so no
    ''' earlier results appear in it.
    ''' </summary>
    Private Sub btZedViewReport_Click(sender As Object, e As EventArgs) Handles btZedViewReport.Click
        Try
            Button31.Visible = True
            With gvZedItemDetail
                For i = 1 To .Rows - 1
                    .Row(1).Delete()
                Next
                .Rows = 2
            End With
            PnlZedReport.Visible = True
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Hiding the report panel also stops a running IMEI check at its next row (see
    ''' Button28_Click).
    ''' </summary>
    Private Sub Button27_Click_1(sender As Object, e As EventArgs) Handles Button27.Click
        PnlZedReport.Visible = False
    End Sub
    ''' <summary>
    ''' Ctrl+C copies the selected outbox rows as tab-separated text, one CRLF-ended line per item,
    ''' in list order.
    ''' </summary>
    Private Sub LvZedSalesOutbox_KeyDown(sender As Object, e As KeyEventArgs) Handles LvZedSalesOutbox.KeyDown
        Dim s As String
        If (e.KeyCode = Keys.C AndAlso e.Modifiers = Keys.Control) Then
            ' The clipboard is cleared first. With nothing selected, s stays Nothing, which VB
            ' treats as equal to "", so SetText is skipped and the clipboard stays empty.
            System.Windows.Forms.Clipboard.Clear()
            With LvZedSalesOutbox
                For i As Integer = 0 To .Items.Count - 1
                    If .Items(i).Selected Then
                        s += .Items(i).Text
                        For j As Integer = 1 To .Items(i).SubItems.Count - 1
                            s += vbTab + .Items(i).SubItems(j).Text
                        Next
                        s += vbCrLf
                    End If
                Next
            End With
            If s <> "" Then System.Windows.Forms.Clipboard.SetText(s)
        End If
    End Sub
    ''' <summary>
    ''' Switches pnlSales between filling the form and its design size. When ZedLoginID is
    ''' non-empty, the outbox list height also switches between 208 and 104.
    ''' </summary>
    Private Sub Button25_Click_2(sender As Object, e As EventArgs) Handles Button25.Click
        If pnlSales.Dock = DockStyle.None Then
            pnlSales.Dock = DockStyle.Fill
            Button25.Text = "Minimize"
            If ZedLoginID <> "" Then LvZedSalesOutbox.Height = 208
        Else
            pnlSales.Dock = DockStyle.None
            Button25.Text = "Maximize"
            If ZedLoginID <> "" Then LvZedSalesOutbox.Height = 104
        End If
    End Sub
    ''' <summary>
    ''' The same fill/restore switch for the report panel, with the button caption naming the next
    ''' action.
    ''' </summary>
    Private Sub Button29_Click(sender As Object, e As EventArgs) Handles Button29.Click
        If PnlZedReport.Dock = DockStyle.None Then
            PnlZedReport.Dock = DockStyle.Fill
            Button29.Text = "Minimize"
        Else
            PnlZedReport.Dock = DockStyle.None
            Button29.Text = "Maximize"
        End If
    End Sub

    ''' <summary>
    ''' Checks the typed IMEIs against the service and lists each valid one with its SkuCode and the
    ''' party holding it. Button19 is shown at the start.
    ''' </summary>
    Private Sub Button28_Click(sender As Object, e As EventArgs) Handles Button28.Click
        Try
            Button19.Visible = True
            pnlLoading.Visible = True
            UpdateLabelText("Loading detail from Zed-Sales")
            Dim JsonResponse As String
            ' IMEIs are entered one per line (vbCrLf, or vbLf under Mono) and sent comma-joined. Trim
            ' runs first so a trailing newline adds no empty entry.
            JsonResponse = ObjConMod.GetZedValidIMEI(AuthKey, ZedAccountID, txtImeiNosVerify.Text.Trim().Replace(vbCr, "").Replace(vbLf, ","), ZedApiUrl)

            ' On "FAILED" the grid keeps its previous contents.
            If JsonResponse = "FAILED" Then
                Exit Try
            End If
            Try
                Dim JsonObject As JObject = JObject.Parse(JsonResponse)
                With gvZedItemDetail
                    For i = 1 To .Rows - 1
                        .Row(1).Delete()
                    Next
                    .Rows = 2
                    ' With blank input, the grid stays cleared with no header text.
                    If txtImeiNosVerify.Text.Trim <> "" Then
                        .Cols = 4
                        .Column(0).Width = Val(gvZedItemDetail.Width * 5 / 100)
                        .Column(1).Width = Val(gvZedItemDetail.Width * 18 / 100)
                        .Column(2).Width = Val(gvZedItemDetail.Width * 18 / 100)
                        .Column(3).Width = Val(gvZedItemDetail.Width * 15 / 100)
                        Dim Count As Integer = 0
                        .Cell(Count, 0).Text = "Sno"
                        .Cell(Count, 1).Text = "IMEI No"
                        .Cell(Count, 2).Text = "SkuCode"
                        .Cell(Count, 3).Text = "In Stock of"
                        For s As Integer = 0 To JsonObject.SelectToken("validIMEIList").Count - 1
                            ' ValidImeis turns one validIMEIList entry into IMEI strings; each
                            ' string gets its own row and is trimmed when written.
                            Dim ImeiSplit() As String = ValidImeis(JsonObject.SelectToken("validIMEIList")(s))
                            For r As Integer = 0 To ImeiSplit.Length - 1
                                Count = Count + 1
                                .Cell(Count, 0).Text = Count
                                .Cell(Count, 1).Text = ImeiSplit(r).ToString.Trim
                                .Cell(Count, 2).Text = JsonObject.SelectToken("validIMEIList")(s).SelectToken("skuCode").ToString().Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                .Cell(Count, 3).Text = JsonObject.SelectToken("validIMEIList")(s).SelectToken("partyCode").ToString().Replace("""", "").Replace("[", "").Replace("]", "").Trim
                                .Rows += 1
                                UpdateLabelText(.Rows & " Items Loaded.")
                                ' Hiding the report panel mid-load returns at once, skipping the
                                ' empty-list message and "Load Complete".
                                If PnlZedReport.Visible = False Then
                                    Exit Sub
                                End If
                            Next
                        Next
                        ' An empty validIMEIList still leaves the header, plus this notice that
                        ' none of the IMEIs matched.
                        If JsonObject.SelectToken("validIMEIList").Count = 0 Then
                            MsgBox("All IMEIs are invalid or not in Zed Sales system.")
                        End If
                    End If
                End With
            Catch ex As Exception
                MsgBox("Data not available.")
            End Try
        Catch ex As Exception
            MsgBox(ex.Message)
            UpdateLabelText(ex.Message)
            Exit Sub
        End Try
        UpdateLabelText("Load Complete")
    End Sub

    ''' <summary>
    ''' The caption selects the action. A caption containing "VIEW" builds and shows the summary and
    ''' switches to "Hide Summary"; any other caption hides it.
    ''' </summary>
    Private Sub Button30_Click(sender As Object, e As EventArgs) Handles Button30.Click
        If Button30.Text.ToUpper.Contains("VIEW") = True Then
            Dim dtGroupSku As New DataTable("dtGroupSku")
            ObjConMod.GetFinalSkuCodeWiseQty(dtGroupSku, LvZedSalesOutbox)
            ' DataSource is set to Nothing before the new table is assigned, so the list rebinds
            ' to the new table. That table must have a NAME column, which is used as both value
            ' and display member.
            Me.lvZedSaleFinalQty.DataSource = Nothing
            Me.lvZedSaleFinalQty.DataSource = dtGroupSku
            Me.lvZedSaleFinalQty.ValueMember = "NAME"
            Me.lvZedSaleFinalQty.DisplayMember = "NAME"
            lvZedSaleFinalQty.Visible = True
            Button30.Text = "Hide Summary"
        Else
            lvZedSaleFinalQty.Visible = False
            Button30.Text = "View Summary"
        End If
    End Sub
End Class
