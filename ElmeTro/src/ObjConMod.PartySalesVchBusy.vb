' Pulls sales or sales-return vouchers for a date range through an interface object and flattens
' each voucher into one DataTable row. GetPartySalesVchBusyAll queries Tran1 for voucher codes and
' asks the interface for each voucher's XML. It wraps the fragments in one ENVELOP root and parses
' the result with MSXML. Each voucher's header values fill the leading SelectFields columns, while
' its bill sundries and item entries are packed into delimited lists in fixed trailing columns. FI
' and dt are passed by reference, so a caller can open the interface once and reuse it, and
' repeated calls append rows to the same column layout.
Imports ElmeTro.CommonModule
Imports DAO
Imports System.Linq.Expressions
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.OleDb
Imports System.Xml

Partial Module ObjConMod

#Region "Busy Functions"

    ''' <summary>
    ''' Fetches sales (type "9") or sales return vouchers in a date range and appends one row per
    ''' voucher to dt. The voucher's narration must not start with the NarrationHeader prefix for a row
    ''' to be added.
    ''' </summary>
    Public Function GetPartySalesVchBusyAll(ByVal CmpName As String, ByVal SelectFields As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal LedgerName As String, ByRef dt As DataTable, ByRef strout As String, ByVal FrmDate As String, ByVal ToDate As String, ByVal UserID As String, ByRef dtBank As DataTable, ByRef lblLoading As Label, Optional ByRef IsZedSales As Boolean = False, Optional ByVal PreLoadXml As String = "", Optional ByRef FI As Object = Nothing) As Boolean
        ' Any exception not caught further in, such as a failed interface open, a failed query or
        ' a malformed date or ServerIp string, ends in the outer Catch, which returns False with a
        ' fixed message.
        Try
            Dim x() As String
            ' ServerIp packs the connection settings separated by "þ" and needs at least eight
            ' parts, or indexing throws. x(0) selects the date syntax below and is passed as the
            ' second argument to OpenBusyInterface.
            x = ServerIp.Split("þ")

            ' The interface is opened only when the caller passed none. Because FI is ByRef, the
            ' opened object goes back to the caller for later calls, and it is also handed on to
            ' GetParentBusy and PullDataFromBusy below.
            If FI Is Nothing Then FI = OpenBusyInterface(x(1), x(0), x(2), x(3), x(4), x(5), x(6), x(7))

            Dim cmd As String
            ' FrmDate and ToDate are read as yyyymmdd: characters 0-3 are the year, 4-5 the month
            ' and 6-7 the day. They are rebuilt as dd-MON-yyyy, so month "03" becomes "MAR" from
            ' the first three letters of MonthName. Access takes the literal between # signs, the
            ' other back end between quotes. VoucherType passes through Val, so non-numeric text
            ' becomes 0.
            If x(0).ToLower = "msaccess" Then
                cmd = "Select Vchcode from Tran1 where VchType=" & Val(VoucherType) & " and Date>=#" & FrmDate.Substring(6, 2) & "-" & MonthName(FrmDate.Substring(4, 2), False).Substring(0, 3).ToUpper & "-" & FrmDate.Substring(0, 4) & "# and Date<=#" & ToDate.Substring(6, 2) & "-" & MonthName(ToDate.Substring(4, 2), False).Substring(0, 3).ToUpper & "-" & ToDate.Substring(0, 4) & "# order by Vchcode"
            Else
                cmd = "Select Vchcode from Tran1 where VchType=" & Val(VoucherType) & " and Date>='" & FrmDate.Substring(6, 2) & "-" & MonthName(FrmDate.Substring(4, 2), False).Substring(0, 3).ToUpper & "-" & FrmDate.Substring(0, 4) & "' and Date<='" & ToDate.Substring(6, 2) & "-" & MonthName(ToDate.Substring(4, 2), False).Substring(0, 3).ToUpper & "-" & ToDate.Substring(0, 4) & "'  order by Vchcode"
            End If
            ' Ordering by Vchcode means vouchers are fetched, and rows added, in voucher-code
            ' order.
            Dim rs As DAO.Recordset = FI.GetRecordset(cmd)


            Dim ConXML As String = ""
            Try
                ' With no matching vouchers ConXML stays empty, the envelope parses with no
                ' children, and the function still returns True without adding rows.
                If rs.RecordCount > 0 Then
                    rs.MoveFirst()
                    While Not rs.EOF
                        ' Each GetVchXML call returns the XML of one voucher. Several of these
                        ' side by side would have more than one root, which is why they are
                        ' wrapped in ENVELOP below.
                        ConXML = ConXML & FI.GetVchXML(Trim(rs.Fields("Vchcode").Value))
                        rs.MoveNext()
                    End While
                End If
            Finally
                ' Runs even when GetVchXML throws, so the recordset is closed before the exception
                ' reaches the outer Catch.
                rs.Close()
            End Try
            Dim XML As String = ""
            XML = "<ENVELOP>" & ConXML & "</ENVELOP>"

            Dim cols() As String
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer = 0
            Dim h As Integer = 0
            Dim l As Integer = 0

            cols = SelectFields.Split(",")
            ' Columns are created only when dt has none, so later calls reuse the first layout.
            ' The fixed indexes used below (7-9 for tax, 10-20 for items, 15 for TAXPARENT) line
            ' up only when SelectFields names exactly seven columns.
            If cols.Length > 0 And dt.Columns.Count = 0 Then
                For j = 0 To cols.Length - 1
                    dt.Columns.Add(cols(j), GetType(System.String))
                Next
                dt.Columns.Add("TAXNAME", GetType(System.String))
                dt.Columns.Add("TAXRATE", GetType(System.String))
                dt.Columns.Add("TAXAMOUNT", GetType(System.String))

                dt.Columns.Add("ITEM", GetType(System.String))
                dt.Columns.Add("UNIT", GetType(System.String))
                dt.Columns.Add("QTY", GetType(System.String))
                dt.Columns.Add("RATE", GetType(System.String))
                dt.Columns.Add("TAX", GetType(System.String))
                dt.Columns.Add("TAXPARENT", GetType(System.String))
                dt.Columns.Add("ITEMAMOUNT", GetType(System.String))
                dt.Columns.Add("BATCHNO", GetType(System.String))
                dt.Columns.Add("GODOWNNAME", GetType(System.String))
                dt.Columns.Add("VCHTYPE", GetType(System.String))
                dt.Columns.Add("ITEMDESC", GetType(System.String))

                j = j + 14
            End If


            ' async is False so loadXML finishes parsing before it returns. A False result is
            ' reported through parseError below.
            Dim doc As MSXML2.DOMDocument30 = New MSXML2.DOMDocument30Class()
            With doc
                .async = False
                If doc.loadXML(XML) Then

                    Dim rowL As MSXML2.IXMLDOMNode = doc.selectSingleNode("/ENVELOP")
                    Dim element As MSXML2.IXMLDOMElement = rowL
                    Dim nodelist As MSXML2.IXMLDOMNodeList


                    ' Any VoucherType other than "9" reads SaleReturn elements.
                    If VoucherType = "9" Then
                        nodelist = doc.getElementsByTagName("Sale")
                    Else
                        nodelist = doc.getElementsByTagName("SaleReturn")
                    End If


                    Dim itmNode As MSXML2.IXMLDOMNodeList
                    Dim docN As MSXML2.DOMDocument30
                    Dim VchNumber As String
                    Dim ColName As String = ""

                    If nodelist.length > 0 Then
                        Dim NarrationHeader As String = "***"
                        If IsZedSales Then NarrationHeader = "***$$"

                        ' Each voucher is handled inside its own Try, so any exception drops only
                        ' that voucher, without a message, and the loop moves on to the next one.
                        For i = 0 To nodelist.length - 1
                            Try
                                VchNumber = ""
                                Try
                                    ' When VchNo is absent, item(0) is Nothing and reading text
                                    ' throws, which triggers the fallback. If the fallback also
                                    ' fails, the whole voucher is dropped by the per-voucher
                                    ' Catch.
                                    VchNumber = nodelist.item(i).selectNodes("VchNo").item(0).text
                                Catch ex As Exception
                                    'Fallback for vouchers without a voucher number
                                    VchNumber = nodelist.item(i).selectNodes("BillingDetails/tmpVchCode").item(0).text
                                End Try
                                ' The voucher is reparsed as its own document so that
                                ' getElementsByTagName searches only this voucher and not the
                                ' whole envelope.
                                docN = New MSXML2.DOMDocument30Class()
                                docN.async = False
                                docN.loadXML(nodelist.item(i).xml)
                                itmNode = docN.getElementsByTagName("BillingDetails")
                                ' VoucherType "9" shows as Sales and "3" as Sales Return; any
                                ' other code is shown as it is. The counter is one-based, for
                                ' example "(1 of 40)".
                                lblLoading.Text = "Fetching " & IIf(VoucherType = "9", "Sales", IIf(VoucherType = "3", "Sales Return", VoucherType)) & " Voucher Number " & VchNumber & " (" & i + 1 & " of " & nodelist.length & ")"
                                ' Lets the form repaint the label while this long loop holds the
                                ' UI thread.
                                System.Windows.Forms.Application.DoEvents()
                                '-------Consolidate Date Wise---------
                                Dim NarrationBusy As String = ""
                                ' A voucher with no Narration1 gets an empty narration, which
                                ' never matches the header, so the voucher is kept.
                                Try
                                    NarrationBusy = nodelist.item(i).selectNodes("VchOtherInfoDetails/Narration1").item(0).text
                                Catch ex As Exception
                                    NarrationBusy = ""
                                End Try
                                ' Vouchers whose narration starts with NarrationHeader are left out. In
                                ' normal mode that is any narration starting with "***". In Zed
                                ' mode only "***$$" narrations are left out.
                                If Strings.Left(NarrationBusy, NarrationHeader.Length) <> NarrationHeader Then
                                    ' The lookup key is UserID, then "#", then the id GetUserID
                                    ' returns for the voucher's MasterName1 ledger. The True
                                    ' argument makes Find search all child levels of the tree.
                                    Dim tnc() As System.Windows.Forms.TreeNode = _
                                        MainMDIForm.TvCompany.Nodes.Find(UserID & "#" & GetUserID(nodelist.item(i).selectSingleNode("MasterName1").text, dtRoaster, "LedgerName", UserID), True)

                                    ' This compares strings, which orders correctly only because
                                    ' both values are fixed-width yyyymmdd. When FrmDate is later
                                    ' than ToDate, no row is added.
                                    If FrmDate <= ToDate Then
                                        Dim drOrd As DataRow
                                        drOrd = dt.NewRow()
                                        ' The header and sundry columns are filled once per
                                        ' BillingDetails element. With none, columns 0-9 stay
                                        ' unset, but the item columns are still filled and the row
                                        ' is added. Each extra BillingDetails element appends the
                                        ' sundry lists again.
                                        For l = 0 To itmNode.length - 1
                                            k = 0
                                            ' Columns 0-6 are the caller's SelectFields and are
                                            ' matched by name, not by position.
                                            While k <= 6
                                                ColName = dt.Columns.Item(k).ColumnName
                                                If ColName.ToUpper = "AMOUNT" Or ColName.ToUpper = "LEDGERNAME" Then
                                                    ' IIf evaluates both branches, so tmpTotalAmt and
                                                    ' MasterName1 must both exist, or the voucher is
                                                    ' dropped. The amount is made positive, so a total
                                                    ' of "-1180.50" is stored as 1180.5.
                                                    drOrd(k) = IIf(ColName.ToUpper = "AMOUNT", Math.Abs(Val(nodelist.item(i).selectNodes("tmpTotalAmt").item(0).text)), nodelist.item(i).selectNodes("MasterName1").item(0).text)
                                                ElseIf ColName.ToUpper = "PARENT" Then
                                                    ' Only the first AccDetail's group is used. There is
                                                    ' no Try here, so a voucher without it is dropped.
                                                    drOrd(k) = nodelist.item(i).selectNodes("AccEntries/AccDetail/tmpGroupName").item(0).text

                                                ElseIf ColName.ToUpper = "NARRATION" Then
                                                    Try
                                                        ' Stores the narration and the voucher number joined
                                                        ' by "ÿReference No:". If either node is missing,
                                                        ' the whole cell becomes empty, even when a
                                                        ' narration exists.
                                                        drOrd(k) = nodelist.item(i).selectNodes("VchOtherInfoDetails/Narration1").item(0).text & "ÿReference No:" & nodelist.item(i).selectNodes("VchNo").item(0).text
                                                    Catch Ex As Exception
                                                        drOrd(k) = ""
                                                    End Try
                                                ElseIf ColName.ToUpper = "GUID" Then
                                                    drOrd(k) = nodelist.item(i).selectNodes("tmpVchCode").item(0).text
                                                ElseIf ColName.ToUpper = "DATE" Then
                                                    Dim tmpColHelp() As String = nodelist.item(i).selectNodes("Date").item(0).text.Split("-")
                                                    ' The three dash-separated parts are written in
                                                    ' reverse order without separators, so "a-b-c"
                                                    ' becomes "cba".
                                                    drOrd(k) = tmpColHelp(2) & tmpColHelp(1) & tmpColHelp(0)
                                                ElseIf ColName.ToUpper = "VOUCHERNUMBER" Then
                                                    drOrd(k) = VchNumber
                                                Else
                                                    'For Column Name other than above
                                                    Try
                                                        ' Any other column name is used as a path relative
                                                        ' to the voucher node. A missing node gives an empty
                                                        ' cell.
                                                        drOrd(k) = nodelist.item(i).selectNodes(ColName).item(0).text
                                                    Catch Ex As Exception
                                                        drOrd(k) = ""
                                                    End Try
                                                End If
                                                k = k + 1
                                            End While

                                            'BillSundries Details
                                            Dim BSNode As MSXML2.IXMLDOMNodeList
                                            ' One pass runs per bill sundry entry under
                                            ' BillSundries. Each pass appends one comma-terminated
                                            ' value to each of columns 7-9.
                                            BSNode = docN.getElementsByTagName("BillSundries/BSDetail")
                                            For h = 0 To BSNode.length - 1
                                                k = 7
                                                Do While k <= 9
                                                    ColName = dt.Columns.Item(k).ColumnName
                                                    If ColName.ToUpper = "TAXNAME" Then
                                                        Try
                                                            drOrd(k) = drOrd(k) & BSNode.item(h).selectNodes("BSName").item(0).text & ","
                                                            ' TAXPARENT at index 15 is built in step with
                                                            ' TAXNAME, so the nth entry of each list belongs to
                                                            ' the same sundry. GetParentBusy is called with
                                                            ' master type 9.
                                                            drOrd(15) = drOrd(15) & GetParentBusy(BSNode.item(h).selectNodes("BSName").item(0).text, 9, ServerIp, FI) & ","
                                                        Catch Ex As Exception
                                                            ' On failure both lists still get an empty entry, so
                                                            ' their positions stay aligned.
                                                            drOrd(k) = drOrd(k) & "" & ","
                                                            drOrd(15) = drOrd(15) & "" & ","
                                                        End Try
                                                    ElseIf ColName.ToUpper = "TAXRATE" Then
                                                        Try
                                                            drOrd(k) = drOrd(k) & BSNode.item(h).selectNodes("PercentVal").item(0).text & ","
                                                        Catch Ex As Exception
                                                            ' A sundry with no PercentVal is recorded as rate 0.
                                                            drOrd(k) = drOrd(k) & "0" & ","
                                                        End Try
                                                    ElseIf ColName.ToUpper = "TAXAMOUNT" Then
                                                        Dim dtTaxType As New DataTable("dtTaxType")
                                                        ' Looks up a Master1 record of type 9 with i1=0
                                                        ' whose name matches the sundry. Single quotes in
                                                        ' the name are doubled so it stays a valid SQL
                                                        ' literal.
                                                        If PullDataFromBusy(ServerIp, "Master1", ServerIp, "i1", "where MasterType=9 and i1=0 and Name='" & Replace(BSNode.item(h).selectNodes("BSName").item(0).text, "'", "''") & "'", dtTaxType, strout, "", "", ServerIp.Split("þ")(1), ServerIp.Split("þ")(1), "", FI) Then
                                                            Try
                                                                ' A matching master marks the amount as a deduction.
                                                                ' For example, Amt "18.5" becomes "-18.5," when a
                                                                ' row is found and "18.5," when none is.
                                                                drOrd(k) = drOrd(k) & IIf(dtTaxType.Rows.Count > 0, "-", "") & Math.Abs(Val(BSNode.item(h).selectNodes("Amt").item(0).text)) & ","
                                                            Catch Ex As Exception
                                                                drOrd(k) = drOrd(k) & IIf(dtTaxType.Rows.Count > 0, "-", "") & "0" & ","
                                                            End Try
                                                        Else
                                                            Try
                                                                ' When the lookup itself fails, the amount is stored
                                                                ' unsigned.
                                                                drOrd(k) = drOrd(k) & Math.Abs(Val(BSNode.item(h).selectNodes("Amt").item(0).text)) & ","
                                                            Catch Ex As Exception
                                                                drOrd(k) = drOrd(k) & "0" & ","
                                                            End Try
                                                        End If
                                                    End If
                                                    k = k + 1
                                                Loop
                                            Next
                                            'BillSundries Details

                                        Next

                                        Dim ItemNode As MSXML2.IXMLDOMNodeList
                                        ' One pass runs per item entry, appending one value per
                                        ' item to columns 10-20.
                                        ItemNode = docN.getElementsByTagName("ItemEntries/ItemDetail")
                                        For h = 0 To ItemNode.length - 1
                                            k = 10

                                            ' Index 15 is skipped because TAXPARENT is filled by
                                            ' the bill sundry loop.
                                            While k <= 20
                                                If Not k = 15 Then
                                                    ColName = dt.Columns.Item(k).ColumnName
                                                    If ColName.ToUpper = "ITEM" Then
                                                        ' There is no Try here, so an item without ItemName
                                                        ' drops the whole voucher.
                                                        drOrd(k) = drOrd(k) & ItemNode.item(h).selectNodes("ItemName").item(0).text & ","
                                                    ElseIf ColName.ToUpper = "UNIT" Then
                                                        Try
                                                            drOrd(k) = drOrd(k) & ItemNode.item(h).selectNodes("UnitName").item(0).text & ","
                                                        Catch ex As Exception
                                                            ' A missing unit defaults to "Nos".
                                                            drOrd(k) = drOrd(k) & "Nos,"
                                                        End Try
                                                    ElseIf ColName.ToUpper = "QTY" Then
                                                        Try
                                                            drOrd(k) = drOrd(k) & ItemNode.item(h).selectNodes("Qty").item(0).text & ","
                                                        Catch ex As Exception
                                                            drOrd(k) = drOrd(k) & "0,"
                                                        End Try
                                                    ElseIf ColName.ToUpper = "RATE" Then
                                                        Try
                                                            drOrd(k) = drOrd(k) & ItemNode.item(h).selectNodes("Price").item(0).text & ","
                                                        Catch ex As Exception
                                                            drOrd(k) = drOrd(k) & "0,"
                                                        End Try
                                                    ElseIf ColName.ToUpper = "TAX" Then
                                                        ' Item-level tax is always recorded as 0. Taxes are
                                                        ' carried only by the bill sundry columns.
                                                        drOrd(k) = drOrd(k) & "0" & ","
                                                    ElseIf ColName.ToUpper = "ITEMAMOUNT" Then
                                                        Try
                                                            drOrd(k) = drOrd(k) & ItemNode.item(h).selectNodes("Amt").item(0).text & ","
                                                        Catch Ex As Exception
                                                            drOrd(k) = drOrd(k) & "0" & ","
                                                        End Try
                                                        'Batchwise Item
                                                    ElseIf ColName.ToUpper = "BATCHNO" Then
                                                        Dim BatchStr1 As String = ""
                                                        Try
                                                            Dim batchDoc1 As MSXML2.DOMDocument30 = New MSXML2.DOMDocument30Class()
                                                            batchDoc1.async = False
                                                            batchDoc1.loadXML(ItemNode.item(h).xml)
                                                            Dim batchnodelist1 As MSXML2.IXMLDOMNodeList
                                                            batchnodelist1 = batchDoc1.getElementsByTagName("BatchEntries/BatchDetails")
                                                            For b = 0 To batchnodelist1.length - 1
                                                                ' Each batch becomes BatchNo, Qty, Qty again,
                                                                ' MainUnitPrice, the item's first MC value and the
                                                                ' literal "Order0", joined by "ÿ" and ended with a
                                                                ' comma.
                                                                BatchStr1 = BatchStr1 & batchDoc1.getElementsByTagName("BatchEntries/BatchDetails").item(b).selectNodes("BatchNo").item(0).text & "ÿ" & batchDoc1.getElementsByTagName("BatchEntries/BatchDetails").item(b).selectNodes("Qty").item(0).text & "ÿ" & batchDoc1.getElementsByTagName("BatchEntries/BatchDetails").item(b).selectNodes("Qty").item(0).text & "ÿ" & batchDoc1.getElementsByTagName("BatchEntries/BatchDetails").item(b).selectNodes("MainUnitPrice").item(0).text & "ÿ" & batchDoc1.getElementsByTagName("MC").item(0).text & "ÿOrder0,"
                                                            Next
                                                            ' "þ" closes each item's batch list, so an item with
                                                            ' no batches contributes just "þ," and the items can
                                                            ' be told apart in the cell.
                                                            BatchStr1 = BatchStr1 & "þ"
                                                        Catch ex As Exception
                                                            BatchStr1 = ""
                                                        End Try
                                                        ' Any error while reading a batch discards every
                                                        ' batch of that item, leaving only ",".
                                                        drOrd(k) = drOrd(k) & BatchStr1 & ","
                                                    ElseIf ColName.ToUpper = "GODOWNNAME" Then
                                                        Dim GodownStr1 As String = ""
                                                        Try
                                                            Dim godownDoc1 As MSXML2.DOMDocument30 = New MSXML2.DOMDocument30Class()
                                                            godownDoc1.async = False
                                                            godownDoc1.loadXML(ItemNode.item(h).xml)
                                                            Dim batchnodelist1 As MSXML2.IXMLDOMNodeList
                                                            batchnodelist1 = godownDoc1.getElementsByTagName("BatchEntries/BatchDetails")
                                                            For b = 0 To batchnodelist1.length - 1
                                                                ' Repeats the item's first MC value once per batch
                                                                ' entry, so this list lines up with the batch list.
                                                                GodownStr1 = GodownStr1 & godownDoc1.getElementsByTagName("MC").item(0).text & ","
                                                            Next
                                                            GodownStr1 = GodownStr1 & "þ"
                                                        Catch ex As Exception
                                                            GodownStr1 = ""
                                                        End Try
                                                        drOrd(k) = drOrd(k) & GodownStr1 & ","
                                                    ElseIf ColName.ToUpper = "VCHTYPE" Then
                                                        ' This is assigned rather than appended, so the cell
                                                        ' holds a single type name however many items there
                                                        ' are.
                                                        drOrd(k) = IIf(VoucherType = "9", "Sales", IIf(VoucherType = "3", "Sales Return", VoucherType))
                                                        'ItemDescription
                                                    ElseIf ColName.ToUpper = "ITEMDESC" Then
                                                        Dim ItemDescStr1 As String = ""
                                                        Try
                                                            Dim serialDoc1 As MSXML2.DOMDocument30 = New MSXML2.DOMDocument30Class()
                                                            serialDoc1.async = False
                                                            serialDoc1.loadXML(ItemNode.item(h).xml)
                                                            Dim seriallist1 As MSXML2.IXMLDOMNodeList
                                                            seriallist1 = serialDoc1.getElementsByTagName("ItemSerialNoEntries")
                                                            ' The inner loop reads every ItemSerialNoDetail in
                                                            ' the item on each outer pass. An item with several
                                                            ' ItemSerialNoEntries elements therefore repeats its
                                                            ' serial numbers.
                                                            For b = 0 To seriallist1.length - 1
                                                                Dim tc As String = serialDoc1.getElementsByTagName("ItemSerialNoEntries").nextNode.childNodes.length
                                                                For sr = 0 To serialDoc1.getElementsByTagName("ItemSerialNoEntries/ItemSerialNoDetail").length - 1
                                                                    Try
                                                                        ' A detail without a SerialNo is skipped, and the
                                                                        ' remaining serials are kept.
                                                                        ItemDescStr1 = ItemDescStr1 & serialDoc1.getElementsByTagName("ItemSerialNoEntries/ItemSerialNoDetail").item(sr).selectNodes("SerialNo").item(0).text & ","
                                                                    Catch ex As Exception

                                                                    End Try
                                                                Next
                                                            Next
                                                            ItemDescStr1 = ItemDescStr1 & "þ"
                                                        Catch ex As Exception
                                                            ItemDescStr1 = ""
                                                        End Try
                                                        ' Unlike the other item columns, no trailing comma
                                                        ' is added, so items are separated only by the "þ"
                                                        ' at their end.
                                                        drOrd(k) = drOrd(k) & ItemDescStr1
                                                    End If
                                                End If
                                                k = k + 1
                                            End While
                                        Next
                                        ' Exactly one row is added per voucher that passes the
                                        ' narration and date checks, whatever its number of items
                                        ' or sundries.
                                        dt.Rows.Add(drOrd)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        Next
                    End If
                Else
                    ' parseError's reason and source text are appended to strout, keeping any
                    ' earlier content, before returning False.
                    strout = strout & "Parse Error: " & .parseError.reason & .parseError.srcText
                    Return False
                End If
            End With
            ' strout is cleared on success, so vouchers dropped inside the loop leave no trace in
            ' it.
            GetPartySalesVchBusyAll = True
            strout = ""
        Catch ex As Exception
            GetPartySalesVchBusyAll = False
            ' The message replaces any earlier strout content, and no rows are rolled back from
            ' dt.
            strout = "Busy and Selected Company unable to open. Please try again."
        End Try
    End Function

#End Region


End Module
