' Imports sales vouchers from an Excel workbook into an accounting server, one voucher for each
' group of sheet rows. The import button reads the unimported rows of the Sales sheet through OLE
' DB. It merges consecutive rows that share a VchNo into comma-joined item, quantity, rate and
' amount lists plus a delimited batch string. Each finished voucher goes to
' ObjConMod.PostSalesVch, along with the server address from txtIpAdd and txtPort. Each voucher
' the post accepts is marked Imported='Y' in the same sheet over the still-open connection, so a
' rerun skips it. The dialog's FileOk handler separately opens the chosen workbook and reads its
' first table.
Imports System.IO
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml.XPath
Imports Microsoft.Office.Interop
Imports excel = Microsoft.Office.Interop.Excel
Imports System.Math

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' A voucher is posted only when the next voucher's first row arrives, so each group is sent
    ''' after all its rows are read; the last group is sent after the loop.
    ''' </summary>
    Private Sub BtnSalesExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSalesExcel.Click
        Dim Conn As OleDbConnection = Nothing
        Try

            Dim iCnt As Integer = 0

            Dim Strconnection As String
            Dim FileName As String = ""
            Dim Query As String = ""
            Dim dtimptsales As New DataTable
            Dim fdlg As New OpenFileDialog

            OpenFileDialog1.Filter = "Excel files (*.xls or .xlsx)|*.xls;*.xlsx"
            OpenFileDialog1.Title = "Choose Excel File"
            If Not (OpenFileDialog1.ShowDialog() = DialogResult.Cancel) Then
                FileName = OpenFileDialog1.FileName
                ' The comparison is case-sensitive, so a file ending in .XLS takes the 2007
                ' connection string; both format strings receive the path and "YES" for a header
                ' row.
                If Path.GetExtension(OpenFileDialog1.FileName) = ".xls" Then
                    Strconnection = String.Format(Excel03ConString, OpenFileDialog1.FileName, "YES")
                Else
                    Strconnection = String.Format(Excel07ConString, OpenFileDialog1.FileName, "YES")
                End If
                Conn = New OleDbConnection(Strconnection)
                Conn.Open()

                ' Only rows whose IMPORTED column is N, in either case, are read. Ordering by
                ' VchNo keeps each voucher's rows consecutive, which the grouping below relies on.
                Query = "Select * FROM [Sales$] where UCASE([IMPORTED])='N' ORDER By VchNo,[TaxType]"
                Dim MyDa As OleDbDataAdapter = New OleDbDataAdapter(Query, Conn)

                MyDa.Fill(dtimptsales)
                If dtimptsales.Rows.Count > 0 Then

                    Dim strVchNumber As String = ""
                    Dim strVchType As String
                    Dim strPartyName As String = ""

                    Dim strNarration As String = ""
                    Dim dblTaxAmt As String
                    Dim strItemNames As String
                    Dim strTotQty As String
                    Dim strUnits As String
                    Dim strRates As String

                    Dim strTotalAmt As String
                    Dim strTaxType As String
                    Dim strTaxRate As String
                    Dim strGodownName As String
                    Dim VchDate As String = ""
                    Dim strAddress As String = ""
                    Dim strPinCode As String = ""
                    Dim strState As String = ""
                    Dim strGSTIN As String = ""
                    Dim strParentLedger As String
                    Dim TaxNetAmt As String
                    Dim dr As DataRow
                    Dim strBatch() As String
                    Dim strExpiry() As String
                    Dim strQty() As String

                    Dim strItmBatchDet As String
                    Dim strBatchSep As String

                    Dim strXMLString As String

                    Dim arVchNo As New ArrayList

                    Dim AstrTmpLdrAmt As New ArrayList

                    Dim ip As Integer
                    For Each dr In dtimptsales.Rows
                        ' arVchNo keeps every voucher number seen, and rows are sorted, so a match
                        ' means the row continues the voucher being built. Party, date, narration,
                        ' tax type, rate and parent ledger stay as set by the first row, while
                        ' address, state, pin code and GSTIN take the latest row's values.
                        If arVchNo.Contains(dr("VchNo").ToString) Then
                            strItemNames = strItemNames & "," & dr("ItemName").ToString()
                            strTotQty = strTotQty & "," & dr("Qty").ToString()
                            strUnits = strUnits & "," & dr("Unit").ToString()
                            strRates = strRates & "," & dr("Rate").ToString()
                            ' dblTaxAmt and TaxNetAmt are strings, but + with Val adds
                            ' numerically. For example, tax 18 then 9 gives 27, and amounts 100
                            ' then 50 give TaxNetAmt 118 then 177.
                            dblTaxAmt = dblTaxAmt + Val(dr("TAX").ToString())
                            strTotalAmt = strTotalAmt & "," & dr("Amt").ToString()
                            TaxNetAmt = Val(TaxNetAmt.ToString) + Val(dr("Amt").ToString) + Val(dr("TAX").ToString)
                            strVchType = strVchType & "," & dr("VchType").ToString()
                            strGodownName = strGodownName & "," & dr("GodownName").ToString()


                            ' B1, B2 and B3 hold comma-separated lists read in parallel by index.
                            ' B2 and B3 need at least as many entries as B1, or the indexing
                            ' throws and the whole import ends in the failure message.
                            strBatch = (dr("B1").ToString + "").Split(",")
                            strExpiry = (dr("B2").ToString + "").Split(",")
                            strQty = (dr("B3").ToString + "").Split(",")
                            strItmBatchDet = ""
                            strBatchSep = ""


                            strAddress = Trim(dr("Address1").ToString) & " " & Trim(dr("Address2").ToString)
                            strState = Trim(dr("State").ToString)
                            strPinCode = Trim(dr("PinCode").ToString)
                            strGSTIN = Trim(dr("TinNo").ToString)


                            For ip = 0 To strBatch.Length - 1

                                ' Each batch adds five ÿ-terminated fields and a comma: the B1
                                ' entry, the B2 entry with the row's unit (twice), B2 times B3 to
                                ' two decimals, and the godown. For example, B1 "A,B", B2 "2,3"
                                ' and B3 "10,20" give amounts 20.00 and 60.00.
                                strItmBatchDet = strItmBatchDet & strBatch(ip) & "ÿ" & strExpiry(ip) & " " & dr("Unit").ToString() & "ÿ" & strExpiry(ip) & " " & dr("Unit").ToString() & "ÿ" & Format((Val(strExpiry(ip)) * Val(strQty(ip))), "0.00") & "ÿ" & dr("GodownName") & "ÿ,"

                                strBatchSep = strBatchSep & ","
                            Next
                            ' Each row's batch list is closed with þ, so the string holds one
                            ' þ-terminated segment per item line of the voucher.
                            strXMLString = strXMLString & strItmBatchDet & "þ"

                        Else

                            ' Nothing has been accumulated before the first row, so posting is
                            ' skipped there.
                            If arVchNo.Count > 0 Then


                                'Post one voucher 
                                If ObjConMod.PostSalesVch(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(strPartyName), ObjConMod.ConverToEncode(strItemNames), strTotQty, strUnits, strRates, ObjConMod.ConverToEncode(strTaxType), strTaxRate, dblTaxAmt.ToString, TaxNetAmt, txtIpAdd.Text & ":" & txtPort.Text, txtPort.Text, _
                                                                        ObjConMod.ConverToEncode(strNarration), VchDate, Format(Now, "yyyyMMddHHmmssfff") & strVchNumber, ObjConMod.ConverToEncode(strParentLedger), strTotalAmt, strXMLString, strGodownName, strAddress, "", strState, strPinCode, strGSTIN, "", strVchType, "", "", "INDIA", "", "") Then

                                    ' Marking follows each successful post immediately, so
                                    ' vouchers posted before a later failure stay marked.
                                    ' Concatenating VchNo with an empty string makes the cell
                                    ' compare as text against the string parameter.
                                    Dim cmd As OleDbCommand = New OleDbCommand("UPDATE [Sales$]  SET Imported='Y' WHERE (VchNo & '')=?", Conn)
                                    cmd.Parameters.AddWithValue("?", strVchNumber)
                                    cmd.ExecuteNonQuery()
                                    iCnt = iCnt + 1
                                End If

                            End If

                            AstrTmpLdrAmt.Clear()


                            AstrTmpLdrAmt.Add(dr("TaxType").ToString)

                            ' A new voucher starts from this row, and every accumulator is
                            ' replaced rather than appended.
                            strVchType = dr("VchType").ToString()
                            arVchNo.Add(dr("VchNo").ToString)
                            strPartyName = Trim(dr("Name").ToString)
                            VchDate = Trim(dr("Date").ToString)

                            strAddress = Trim(dr("Address1").ToString) & " " & Trim(dr("Address2").ToString)
                            strState = Trim(dr("State").ToString)
                            strPinCode = Trim(dr("PinCode").ToString)
                            strGSTIN = Trim(dr("TinNo").ToString)

                            strVchNumber = dr("VchNo").ToString
                            strGodownName = dr("GodownName").ToString


                            strNarration = "This is text voucherŸ" & "Reference No:" & dr("VchRefNo").ToString
                            ' A blank VchNo stops the whole import without the count message,
                            ' while vouchers already posted in this run remain marked.
                            If strVchNumber = "" Then
                                Conn.Close()
                                MsgBox("Please check voucher No.")
                                Exit Sub
                            End If
                            strItemNames = dr("ItemName").ToString()
                            strTotQty = dr("Qty").ToString()
                            strRates = dr("Rate").ToString()
                            strUnits = dr("Unit").ToString()

                            strTaxType = dr("TaxType").ToString()
                            strTaxRate = dr("TaxRate").ToString()
                            strParentLedger = dr("TaxParent").ToString()


                            dblTaxAmt = Val(dr("TAX").ToString())
                            Dim taxAmt As Double = Val(dr("TAX").ToString())
                            strTotalAmt = dr("Amt").ToString()
                            TaxNetAmt = Val(dr("Amt").ToString) + Val(dr("TAX").ToString)


                            strBatch = (dr("B1").ToString + "").Split(",")
                            strExpiry = (dr("B2").ToString + "").Split(",")
                            strQty = (dr("B3").ToString + "").Split(",")
                            strItmBatchDet = ""

                            For ip = 0 To strBatch.Length - 1

                                strItmBatchDet = strItmBatchDet & strBatch(ip) & "ÿ" & strExpiry(ip) & " " & dr("Unit").ToString() & "ÿ" & strExpiry(ip) & " " & dr("Unit").ToString() & "ÿ" & Format((Val(strExpiry(ip)) * Val(strQty(ip))), "0.00") & "ÿ" & dr("GodownName") & "ÿ,"


                            Next
                            ' Assignment rather than append resets the batch string for the new
                            ' voucher.
                            strXMLString = strItmBatchDet & "þ"

                        End If

                    Next

                    'Post Last Remaining Vouchers
                    If Trim(strPartyName) <> "" And strVchNumber <> "" Then
                        ' The last voucher is still pending after the loop, so it is posted here
                        ' if it has a party name and a number. The id sent is a 17-digit
                        ' yyyyMMddHHmmssfff timestamp followed by VchNo, so repeated runs send
                        ' different ids for the same VchNo. Unlike the call inside the loop, this
                        ' one passes only the first entry of the VchType list.
                        If ObjConMod.PostSalesVch(ObjConMod.ConverToEncode(lblCmpName.Text), ObjConMod.ConverToEncode(strPartyName), ObjConMod.ConverToEncode(strItemNames), strTotQty, strUnits, strRates, ObjConMod.ConverToEncode(strTaxType), strTaxRate, dblTaxAmt.ToString, TaxNetAmt, txtIpAdd.Text & ":" & txtPort.Text, txtPort.Text, _
                                                            ObjConMod.ConverToEncode(strNarration), VchDate, Format(Now, "yyyyMMddHHmmssfff") & strVchNumber, ObjConMod.ConverToEncode(strParentLedger), strTotalAmt, strXMLString, strGodownName, strAddress, "", strState, strPinCode, strGSTIN, "", strVchType.Split(",")(0), "", "", "INDIA", "", "") Then
                            Dim cmd1 As New OleDbCommand
                            cmd1.CommandText = "UPDATE [Sales$]  SET Imported='Y' WHERE (VchNo & '')=?"
                            cmd1.Parameters.AddWithValue("?", strVchNumber)
                            cmd1.Connection = Conn
                            cmd1.ExecuteNonQuery()
                            cmd1.Cancel()
                            iCnt = iCnt + 1
                        End If
                    End If

                End If
            End If
            ' Close runs in its own Try so that a failure there still shows the count. If the
            ' dialog was cancelled, Conn is Nothing, the close throws and is swallowed, and the
            ' message reports 0.
            Try
                Conn.Close()
            Catch ex As Exception

            End Try

            MsgBox(iCnt & " " & "Vouchers Imported Successfully.")
        Catch ex As Exception
            ' Any exception while reading, posting or marking lands here, and the count of
            ' vouchers already marked is not reported.
            If Conn IsNot Nothing Then Conn.Close()
            MsgBox("Not Imported.Please Check Busy or Excel file.")
        End Try
    End Sub

    ''' <summary>
    ''' Runs when a file is confirmed in OpenFileDialog1, before ShowDialog returns in the import
    ''' handler. It opens the workbook twice, first to read the schema and take a table name, then
    ''' to load that table into a local DataTable.
    ''' </summary>
    Private Sub openFileDialog1_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles OpenFileDialog1.FileOk
        Dim filepath As String = OpenFileDialog1.FileName
        ' Lowercasing lets .XLS and .XLSX match the cases below.
        Dim extension As String = System.IO.Path.GetExtension(filepath).ToLowerInvariant()
        Dim isHeader As String = "YES"
        Dim conStr As String = String.Empty

        Dim tabNam As String

        ' Any other extension leaves conStr empty, so opening the connection
        ' throws.
        Select Case extension
            Case ".xls"
                'Excel 97-03
                conStr = String.Format(Excel03ConString, filepath, isHeader)
                Exit Select

            Case ".xlsx"
                'Excel 07
                conStr = String.Format(Excel07ConString, filepath, isHeader)
                Exit Select
        End Select

        Using AccExcon As OleDbConnection = New OleDbConnection(conStr)
            Using cmd As New OleDbCommand()
                cmd.Connection = AccExcon
                AccExcon.Open()
                Dim absSchma As DataTable = AccExcon.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing)
                ' The name is whichever table the provider lists first; a schema with no rows
                ' makes Rows(0) throw.
                tabNam = absSchma.Rows(0)("TABLE_NAME").ToString()
                AccExcon.Close()
            End Using

        End Using


        ' A second connection on the same string reads the chosen table, using the header row as
        ' column names.
        Using AccExcon As OleDbConnection = New OleDbConnection(conStr)
            Using cmd As OleDbCommand = New OleDbCommand()
                Using AccOlsda As OleDbDataAdapter = New OleDbDataAdapter()
                    Dim excdt1 As DataTable = New DataTable()
                    ' Brackets are needed because sheet table names end with $ and may contain
                    ' spaces.
                    cmd.CommandText = "SELECT * From [" & tabNam & "]"
                    cmd.Connection = AccExcon
                    AccExcon.Open()
                    AccOlsda.SelectCommand = cmd
                    AccOlsda.Fill(excdt1)
                    AccExcon.Close()
                End Using
            End Using

        End Using

    End Sub
End Class
