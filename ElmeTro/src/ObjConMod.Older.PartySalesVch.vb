' Pulls sales vouchers from an accounting server over RTSlink as an XML Voucher Register export
' and flattens each voucher into one DataTable row. GetPartySalesVch clears the table, fetches the
' voucher-type names under the Sales parent through PullData, and calls GetPartySalesVchAll once
' per type, so all rows accumulate in the same table. GetPartySalesVchAll builds the table's
' columns on its first call, parses the response with MSXML2, and keeps only vouchers whose party
' maps to a node in the company tree. Fields with several values, such as tax lines, items and
' batches, are packed into comma-separated strings inside single cells.
Imports MSXML2
Imports RTSlinkDLL

Partial Module ObjConMod

    ''' <summary>
    ''' Returns True and clears strout on success, or returns False with a message in strout on
    ''' failure. Rows are appended to dt and never cleared here, so repeated calls accumulate.
    ''' </summary>
    Public Function GetPartySalesVchAll(CmpName As String, SelectFields As String, VoucherType As String, ServerIp As String, LedgerName As String, ByRef dt As DataTable, ByRef strout As String, FrmDate As String, ToDate As String, UserID As String, Optional ByRef dtBank As DataTable = Nothing) As Boolean
        Dim retval As Boolean = False
        Try
            Dim objRTS As New RTSlinkDLL.RTSlink
            ' The link object is initialized before Send. GetResponse is then read twice: once to
            ' test for an empty reply and once to parse it.
            objRTS.Init("YOUR-RTSLINK-LICENSE-KEY")

            Dim ReqId As Long
            Dim id As Integer = 0
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer = 0
            Dim SelectFieldsArr() As String
            Dim VoucherList As MSXML2.IXMLDOMNodeList        'Voucher Data List
            Dim InnerVoucherList As MSXML2.IXMLDOMNodeList   'Ledger Entries List
            Dim InvVoucherList As MSXML2.IXMLDOMNodeList    'Inventory Entries List
            Dim pDoc As MSXML2.DOMDocument30   '"Microsoft.xmlDOM" [Required] reference
            Dim node As MSXML2.IXMLDOMNode
            Dim ele As MSXML2.IXMLDOMElement
            Dim r1 As DataRow
            Dim NodeVal As String = ""
            ' The period, company and voucher type tags are emitted only when their arguments are
            ' non-empty. Company and type are XML-escaped, while dates are inserted as given. The
            ' inventory explode flag requests the stock item detail that the inventory loop below
            ' reads.
            Dim ReqStr As String = "<ENVELOPE><HEADER><TALLYREQUEST>Export Data</TALLYREQUEST></HEADER><BODY><EXPORTDATA><REQUESTDESC><STATICVARIABLES><!--Specify the Period here-->" & IIf(FrmDate <> "", "<SVFROMDATE>" & FrmDate & "</SVFROMDATE>", "") & IIf(ToDate <> "", "<SVTODATE>" & ToDate & "</SVTODATE>", "") & IIf(CmpName <> "", "<SVCURRENTCOMPANY>" & System.Security.SecurityElement.Escape(CmpName) & "</SVCURRENTCOMPANY>", "") & IIf(VoucherType <> "", "<VOUCHERTYPENAME>" & System.Security.SecurityElement.Escape(VoucherType) & "</VOUCHERTYPENAME>", "") & "<!--Display Stock Item details-->" & "<DBINVEXPLODEFLAG>Yes</DBINVEXPLODEFLAG>" & "<!--Specify the Report FORMAT here-->" & "<SVEXPORTFORMAT>$$SysName:XML</SVEXPORTFORMAT>" & "</STATICVARIABLES>" & "<!--Specify the Report Name here-->" & "<REPORTNAME>Voucher Register</REPORTNAME>" & "</REQUESTDESC>" & "</EXPORTDATA>" & "</BODY>" & "</ENVELOPE>"
            ReqId = objRTS.Send(ReqStr, ServerIp)

            ' An empty reply ends the call with False and this message, before any columns are
            ' built.
            If objRTS.GetResponse() = "" Then strout = "Tally and Selected Company should be open. Please Check Again." : Exit Function

            SelectFieldsArr = SelectFields.Split(",")
            ' Split always yields at least one element, so the schema is built whenever dt has no
            ' columns. A table that already has columns must follow this same layout. The fixed
            ' indices used later (7 to 9, 15, 10 to 19) match these names only when SelectFields
            ' lists exactly seven fields. For example, fields at 0 to 6 put TAXNAME at 7 and
            ' TAXPARENT at 15.
            If SelectFieldsArr.Length > 0 And dt.Columns.Count = 0 Then
                For i = 0 To SelectFieldsArr.Length - 1
                    dt.Columns.Add(SelectFieldsArr(i), GetType(String))
                Next
                dt.Columns.Add("TAXNAME", GetType(String))
                dt.Columns.Add("TAXRATE", GetType(String))
                dt.Columns.Add("TAXAMOUNT", GetType(String))
                dt.Columns.Add("ITEM", GetType(String))
                dt.Columns.Add("UNIT", GetType(String))
                dt.Columns.Add("QTY", GetType(String))
                dt.Columns.Add("RATE", GetType(String))
                dt.Columns.Add("TAX", GetType(String))
                dt.Columns.Add("TAXPARENT", GetType(String))
                dt.Columns.Add("ITEMAMOUNT", GetType(String))
                dt.Columns.Add("BATCHNO", GetType(String))
                dt.Columns.Add("GODOWNNAME", GetType(String))
                dt.Columns.Add("VCHTYPE", GetType(String))

                j = j + 13
            End If
            pDoc = New DOMDocument30
            With pDoc
                .async = False
                If pDoc.loadXML(objRTS.GetResponse()) Then
                    node = pDoc.selectSingleNode("/ENVELOPE/BODY/IMPORTDATA/REQUESTDATA/TALLYMESSAGE")
                    ele = CType(node, IXMLDOMElement)
                    ' VOUCHER elements are collected at any depth of the response.
                    VoucherList = pDoc.getElementsByTagName("VOUCHER")
                    Dim ItemVal As String = ""
                    If VoucherList.length > 0 Then
                        For i = 0 To VoucherList.length() - 1
                            Dim InnVch As New MSXML2.DOMDocument30
                            InnVch.async = False
                            ' Each voucher is reloaded into its own document, so the tag searches
                            ' below see only that voucher's ledger and inventory entries.
                            InnVch.loadXML(VoucherList.Item(i).xml)

                            InnerVoucherList = InnVch.getElementsByTagName("LEDGERENTRIES.LIST")

                            ' Vouchers whose narration begins with "***" are left out. A voucher
                            ' without a NARRATION node is kept.
                            If VoucherList.Item(i).selectNodes("NARRATION").length = 0 OrElse Left(VoucherList.Item(i).selectNodes("NARRATION").Item(0).text, 3) <> "***" Then

                                ' A voucher is kept only when its party ledger resolves, through
                                ' GetUserID and dtRoaster, to a key UserID#value found anywhere in
                                ' the company tree. Other vouchers add no row.
                                Dim tNode() As TreeNode = MainMDIForm.TvCompany.Nodes.Find(UserID & "#" & GetUserID(InnVch.selectSingleNode("VOUCHER/PARTYLEDGERNAME").text, dtRoaster, "LedgerName", UserID), True)
                                If tNode.Length > 0 Then
                                    r1 = dt.NewRow()
                                    ' The first ledger entry supplies the header cells. Every
                                    ' later entry is treated as a tax line and appended to the tax
                                    ' columns.
                                    For j = 0 To InnerVoucherList.length - 1
                                        If j = 0 Then
                                            For k = 0 To dt.Columns.Count - 1
                                                NodeVal = dt.Columns.Item(k).ColumnName
                                                If NodeVal.ToUpper = "AMOUNT" Or NodeVal.ToUpper = "LEDGERNAME" Then
                                                    ' AMOUNT is stored as the absolute value of the
                                                    ' first ledger entry's amount, so -1180 becomes
                                                    ' 1180. Val yields 0 for non-numeric text.
                                                    r1(k) = IIf(NodeVal.ToUpper = "AMOUNT", Math.Abs(Val(InnerVoucherList.Item(j).selectNodes(NodeVal).Item(0).text)), InnerVoucherList.Item(j).selectNodes(NodeVal).Item(0).text)
                                                ElseIf NodeVal.ToUpper = "PARENT" Then
                                                    ' ServerIp must be host:port. Without a colon, the
                                                    ' (1) index throws and the whole call returns False.
                                                    r1(k) = GetParent(CmpName, VoucherList.Item(i).selectNodes("LEDGERENTRIES.LIST/LEDGERNAME").Item(0).text, ServerIp.Split(":")(0).ToString, ServerIp.Split(":")(1).ToString)
                                                ElseIf NodeVal.ToUpper = "NARRATION" Then
                                                    Try
                                                        ' Narration and reference are joined as narration,
                                                        ' Ö, "Reference No:", reference. If either node is
                                                        ' missing, the cell is left empty.
                                                        r1(k) = VoucherList.Item(i).selectNodes(NodeVal).Item(0).text & "Ö" & "Reference No:" & VoucherList.Item(i).selectNodes("REFERENCE").Item(0).text
                                                    Catch ex As Exception
                                                        r1(k) = ""
                                                    End Try
                                                ElseIf NodeVal.ToUpper = "GUID" Then
                                                    ' Unlike the other fields, a missing GUID is not
                                                    ' caught here, so it ends the whole call through the
                                                    ' outer handler.
                                                    r1(k) = VoucherList.Item(i).selectNodes(NodeVal).Item(0).text
                                                Else
                                                    Try
                                                        ' Any other selected field is read from the
                                                        ' voucher's direct child of that name, with empty
                                                        ' text when that child is absent.
                                                        r1(k) = VoucherList.Item(i).selectNodes(NodeVal).Item(0).text
                                                    Catch ex As Exception
                                                        r1(k) = ""
                                                    End Try
                                                End If
                                            Next
                                        Else
                                            For k = 7 To 9
                                                NodeVal = dt.Columns.Item(k).ColumnName
                                                If NodeVal.ToUpper = "TAXNAME" Then
                                                    ' Each tax ledger name is appended with a trailing
                                                    ' comma, and its parent group goes to the matching
                                                    ' position in column 15. Two tax lines A and B
                                                    ' therefore give "A,B," and "parentA,parentB,".
                                                    r1(k) = r1(k) & InnerVoucherList.Item(j).selectNodes("LEDGERNAME").Item(0).text & ","
                                                    r1(15) = r1(15) & GetParent(CmpName, InnerVoucherList.Item(j).selectNodes("LEDGERNAME").Item(0).text, ServerIp.Split(":")(0), ServerIp.Split(":")(1)) & ","
                                                ElseIf NodeVal.ToUpper = "TAXRATE" Then
                                                    Try
                                                        ' A tax line without a rate records 0, which keeps
                                                        ' TAXRATE positions aligned with TAXNAME.
                                                        r1(k) = r1(k) & InnerVoucherList.Item(j).selectNodes("BASICRATEOFINVOICETAX.LIST/BASICRATEOFINVOICETAX").Item(0).text & ","
                                                    Catch ex As Exception
                                                        r1(k) = r1(k) & "0" & ","
                                                    End Try
                                                ElseIf NodeVal.ToUpper = "TAXAMOUNT" Then
                                                    ' The tax amount keeps its sign as sent, unlike the
                                                    ' header AMOUNT.
                                                    r1(k) = r1(k) & InnerVoucherList.Item(j).selectNodes("AMOUNT").Item(0).text & ","
                                                End If
                                            Next
                                        End If

                                    Next
                                    ' Inventory entries append to columns 10 to 19, one
                                    ' comma-terminated value per entry. Index 15 is skipped
                                    ' because it holds tax parents.
                                    InvVoucherList = InnVch.getElementsByTagName("ALLINVENTORYENTRIES.LIST")
                                    For k = 0 To InvVoucherList.length - 1
                                        For j = 10 To 19
                                            If Not j = 15 Then
                                                NodeVal = dt.Columns.Item(j).ColumnName
                                                If NodeVal.ToUpper = "ITEM" Then
                                                    r1(j) = r1(j) & InvVoucherList.Item(k).selectNodes("STOCKITEMNAME").Item(0).text & ","
                                                ElseIf NodeVal.ToUpper = "UNIT" Then
                                                    Try
                                                        ' ACTUALQTY is split on the space after trimming, so
                                                        ' " 5 Nos" gives UNIT "Nos" and QTY "5". When there
                                                        ' is no unit part, the fallback "Nos" is used.
                                                        r1(j) = r1(j) & InvVoucherList.Item(k).selectNodes("ACTUALQTY").Item(0).text.Trim.Split(" ")(1) & ","
                                                    Catch ex As Exception
                                                        r1(j) = r1(j) & "Nos" & ","
                                                    End Try
                                                ElseIf NodeVal.ToUpper = "QTY" Then
                                                    Try
                                                        r1(j) = r1(j) & InvVoucherList.Item(k).selectNodes("ACTUALQTY").Item(0).text.Trim.Split(" ")(0) & ","
                                                    Catch ex As Exception
                                                        r1(j) = r1(j) & "0" & ","
                                                    End Try
                                                ElseIf NodeVal.ToUpper = "RATE" Then
                                                    Try
                                                        ' A rate like "250.00/Nos" keeps only "250.00". A
                                                        ' missing rate gives 0.
                                                        r1(j) = r1(j) & InvVoucherList.Item(k).selectNodes("RATE").Item(0).text.Split("/")(0) & ","
                                                    Catch ex As Exception
                                                        r1(j) = r1(j) & "0" & ","
                                                    End Try
                                                ElseIf NodeVal.ToUpper = "TAX" Then
                                                    ' TAX is always recorded as 0 for each item.
                                                    r1(j) = r1(j) & "0" & ","
                                                ElseIf NodeVal.ToUpper = "ITEMAMOUNT" Then
                                                    r1(j) = r1(j) & InvVoucherList.Item(k).selectNodes("AMOUNT").Item(0).text & ","
                                                ElseIf NodeVal.ToUpper = "BATCHNO" Then
                                                    Dim val As String = ""
                                                    Try
                                                        Dim avt As New MSXML2.DOMDocument30
                                                        avt.async = False
                                                        avt.loadXML(InvVoucherList.Item(k).xml)
                                                        Dim BatchList As MSXML2.IXMLDOMNodeList = avt.getElementsByTagName("BATCHALLOCATIONS.LIST")
                                                        For a1 As Integer = 0 To BatchList.length - 1
                                                            ' Each batch adds six Ö-separated fields ending in a
                                                            ' comma, and þ closes the entry's list. Two batches
                                                            ' therefore give "b1...,b2...,þ" before the cell's
                                                            ' own comma is added. One missing field in any batch
                                                            ' empties the whole entry's value.
                                                            val = val & avt.getElementsByTagName("BATCHALLOCATIONS.LIST").Item(a1).selectNodes("BATCHNAME").Item(0).text & "Ö" & avt.getElementsByTagName("BATCHALLOCATIONS.LIST").Item(a1).selectNodes("ACTUALQTY").Item(0).text & "Ö" & avt.getElementsByTagName("BATCHALLOCATIONS.LIST").Item(a1).selectNodes("BILLEDQTY").Item(0).text & "Ö" & avt.getElementsByTagName("BATCHALLOCATIONS.LIST").Item(a1).selectNodes("AMOUNT").Item(0).text & "Ö" & avt.getElementsByTagName("BATCHALLOCATIONS.LIST").Item(a1).selectNodes("GODOWNNAME").Item(0).text & "Ö" & avt.getElementsByTagName("BATCHALLOCATIONS.LIST").Item(a1).selectNodes("ORDERNO").Item(0).text & ","
                                                        Next
                                                        val = val & "þ"
                                                    Catch ex As Exception
                                                        val = ""
                                                    End Try
                                                    r1(j) = r1(j) & val & ","
                                                ElseIf NodeVal.ToUpper = "GODOWNNAME" Then
                                                    Dim val As String = ""
                                                    Try
                                                        ' Batch allocations are read from the current
                                                        ' inventory entry, so each entry appends its own
                                                        ' godown list.
                                                        Dim gdn As New MSXML2.DOMDocument30
                                                        gdn.async = False
                                                        gdn.loadXML(InvVoucherList.Item(k).xml)
                                                        Dim BatchList As MSXML2.IXMLDOMNodeList = gdn.getElementsByTagName("BATCHALLOCATIONS.LIST")
                                                        ' Each batch's godown name is appended, so two
                                                        ' batches give "G1,G2,þ" before the cell's comma. A
                                                        ' missing godown empties the entry's value.
                                                        For a As Integer = 0 To BatchList.length - 1
                                                            val = val & BatchList.Item(a).selectNodes("GODOWNNAME").Item(0).text & ","
                                                        Next
                                                        val = val & "þ"
                                                    Catch ex As Exception
                                                        val = ""
                                                    End Try
                                                    r1(j) = r1(j) & val & ","
                                                ElseIf NodeVal.ToUpper = "VCHTYPE" Then
                                                    ' VCHTYPE is assigned, not appended, so it holds the
                                                    ' type once however many entries there are.
                                                    r1(j) = VoucherType
                                                End If
                                            End If
                                        Next
                                    Next
                                    dt.Rows.Add(r1)
                                End If
                            End If
                            ' Reading stops after index 100, so at most 101 vouchers are taken
                            ' from each response.
                            If i = 100 Then Exit For
                        Next
                    End If
                Else
                    ' On a parse failure, the reason and source text are appended to strout and
                    ' False is returned without reaching the success lines.
                    strout &= "Parse Error: " & .parseError.reason & .parseError.srcText
                    Return retval
                End If
            End With

            retval = True
            strout = ""
        Catch ex As Exception
            retval = False
            ' Any exception, including a missing node outside the inner Try blocks, is reported
            ' with the same open-company message. Rows already added stay in dt.
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try
        Return retval
    End Function
    ''' <summary>
    ''' Clears dt's rows and columns so that the first GetPartySalesVchAll call rebuilds the schema.
    ''' It then runs that function once per sales voucher type, accumulating rows in dt.
    ''' </summary>
    Public Function GetPartySalesVch(CmpName As String, SelectFields As String, VoucherType As String, ServerIp As String, LedgerName As String, ByRef dt As DataTable, ByRef strout As String, FrmDate As String, ToDate As String, UserID As String, Optional ByRef dtBank As DataTable = Nothing) As Boolean
        Dim retval As Boolean = False
        Try
            Dim i As Integer
            dt.Rows.Clear()
            dt.Columns.Clear()

            Dim dtVchType As New DataTable("dtVchType")
            i = 0
            ' PullData is asked for the $Name of vouchertype records whose parent is Sales, using
            ' the host and port parts of ServerIp.
            If PullData(CmpName, "vouchertype", ServerIp.Split(":")(0), "$Name", " $Parent in ('Sales')", dtVchType, strout, "", "", ServerIp.Split(":")(1)) Then
                For i = 0 To dtVchType.Rows.Count - 1
                    ' retval is True only when every voucher type succeeds, and strout keeps the
                    ' first failure's message. With no types it stays False.
                    If i = 0 Then retval = True : strout = ""
                    Dim vchOut As String = ""
                    ' Each type gets its own request and its own 101-voucher limit, and the same
                    ' dtBank is passed through.
                    If Not GetPartySalesVchAll(CmpName, SelectFields, dtVchType.Rows(i)(0).ToString, ServerIp, LedgerName, dt, vchOut, FrmDate, ToDate, UserID, dtBank) Then
                        If retval Then strout = vchOut
                        retval = False
                    End If
                Next
            Else
                retval = False
            End If
        Catch ex As Exception
            ' An exception returns False and leaves strout as it was at that point.
            retval = False

        End Try
        Return retval
    End Function
End Module
