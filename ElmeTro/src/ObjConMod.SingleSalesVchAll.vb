' Turns an exported voucher register into rows of a DataTable, one row per voucher.
' GetSingleSalesVchAll either sends an export request through RTSlink or takes XML the caller
' already has. It parses the reply with MSXML and fills the row from three sources: header fields
' from the voucher, tax details from its later ledger entries, and item details from its inventory
' entries. Multi-value cells are built by string concatenation with separators. The same ByRef
' table can be reused across calls, so rows accumulate. FindValueInArry is a standalone helper
' that does a substring search over a string array.
Imports System.Data.OleDb
Imports System.Xml
Imports RTSlinkDLL.clbadd
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports MSXML2

Imports agsXMPP
Imports agsXMPP.Xml
Imports agsXMPP.Xml.Dom
Imports agsXMPP.Collections
Partial Module ObjConMod
    ''' <summary>
    ''' Returns True when the XML parsed and every voucher was added. Returns False with a message
    ''' in strout when the server gives no response, the XML fails to parse, or any step throws. The
    ''' fixed column indices used below line up with the added columns only when SelectFields names
    ''' exactly seven fields, which then occupy columns 0 to 6. In that case TAXNAME is 7 and
    ''' TAXPARENT is 15.
    ''' </summary>
    Public Function GetSingleSalesVchAll(ByVal CmpName As String, ByVal SelectFields As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal LedgerName As String, ByRef dt As DataTable, ByRef strout As String, ByVal Guid As String, Optional ByVal XML As String = "") As Boolean
        Dim Success As Boolean = False
        Try
            Dim RtsRet As New RTSlinkDLL.RTSlink
            ' Init is called on the link before any Send or GetResponse call in this function.
            RtsRet.Init("RTS2TDK8BCL9")

            Dim v As Integer = 0, i As Integer = 0, j As Integer = 0, k As Integer = 0, m As Integer = 0, n As Integer = 0

            Dim qr As Long = 0
            ' The company element is left out entirely when CmpName is empty, while the Guid is
            ' always sent as SVRTSGUID. Values are concatenated into the markup as given.
            Dim CmpRequest As String = "<ENVELOPE>" & _
                   "<HEADER>" & _
                   "<TALLYREQUEST>Export Data</TALLYREQUEST>" & _
                   "</HEADER>" & _
                   "<BODY>" & _
                   "<EXPORTDATA>" & _
                   "<REQUESTDESC>" & _
                   "<STATICVARIABLES>" & _
                   IIf(CmpName <> "", "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>", "") & _
                   "<SVRTSGUID>" & Guid & "</SVRTSGUID>" & _
                   "</STATICVARIABLES>" & _
                   "<REPORTNAME>RTS C6JV5E VoucherRegister</REPORTNAME>" & _
                   "</REQUESTDESC>" & _
                   "</EXPORTDATA>" & _
                   "</BODY>" & _
                   "</ENVELOPE>"
            Dim OutXML As String = ""
            ' When the caller passes XML, the server is never contacted, and the parsing below
            ' runs on that text directly.
            If XML.Trim() = "" Then
                ' XML entity names are case-sensitive, so upper-case &AMP; and &APOS; are
                ' rewritten to the lower-case forms the parser accepts.
                qr = RtsRet.Send(CmpRequest.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
                ' An empty response is treated as the server or company not being open, and the
                ' function returns before touching dt.
                If RtsRet.GetResponse = "" Then
                    strout = "Tally and Selected Company should be open. Please Check Again."
                    Return False
                Else
                    OutXML = RtsRet.GetResponse
                End If
            Else
                OutXML = XML
            End If

            Dim arr() As String = SelectFields.Split(",")
            ' Columns are created only when the table has none yet. This lets the caller pass the
            ' same table again and append more vouchers to the existing layout. The seventeen
            ' fixed columns always follow the caller's fields in this exact order, because later
            ' code addresses them by position.
            If arr.Length > 0 And dt.Columns.Count = 0 Then
                For i = 0 To arr.Length - 1
                    dt.Columns.Add(arr(i), GetType(String))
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
                dt.Columns.Add("ITEMDESC", GetType(String))
                dt.Columns.Add("SALESLEDGER", GetType(String))
                dt.Columns.Add("MASTERID", GetType(String))
                dt.Columns.Add("PARTYNAME", GetType(String))
                i += 16
            End If

            Dim DOMDoc As New DOMDocument30
            With DOMDoc
                .async = False

                If .loadXML(OutXML) Then
                    Dim MysEnvelope As MSXML2.IXMLDOMNode = DOMDoc.selectSingleNode("/ENVELOPE/BODY/IMPORTDATA/REQUESTDATA/TALLYMESSAGE")
                    Dim Import As IXMLDOMElement = MysEnvelope
                    'Get Voucher
                    Dim xn As IXMLDOMNodeList = DOMDoc.getElementsByTagName("VOUCHER[@ACTION='Create']")
                    Dim TmpColName As String = ""
                    If xn.length > 0 Then
                        ' Each matched voucher produces exactly one new row, which is added at the
                        ' end of this loop body.
                        For v = 0 To xn.length - 1
                            Dim Doc As New DOMDocument30
                            Doc.async = False

                            ' Each voucher is reloaded as its own document, so the tag search
                            ' below finds only this voucher's ledger entries rather than those of
                            ' every voucher.
                            Doc.loadXML(xn.item(v).xml)
                            Dim yn As IXMLDOMNodeList = Doc.getElementsByTagName("LEDGERENTRIES.LIST")

                            Dim nrow As DataRow = dt.NewRow
                            For k = 0 To yn.length - 1
                                ' The first ledger entry supplies the header columns 0 to 6. Every
                                ' later entry is treated as a tax line, and its values are
                                ' appended to comma-separated lists. For example, three entries
                                ' give TAXNAME "LedgerB,LedgerC," with matching TAXRATE and
                                ' TAXAMOUNT lists.
                                If k = 0 Then
                                    For i = 0 To 6
                                        TmpColName = dt.Columns(i).ColumnName
                                        If TmpColName.ToUpper = "AMOUNT" Or TmpColName.ToUpper = "LEDGERNAME" Then
                                            ' AMOUNT is made positive through Val and Math.Abs, so
                                            ' "-1500.00" is stored as 1500. LEDGERNAME is read
                                            ' from the current ledger entry instead of the
                                            ' voucher.
                                            nrow(i) = IIf(TmpColName.ToUpper = "AMOUNT", Math.Abs(Val(yn.item(k).selectNodes(TmpColName).item(0).text)), yn.item(k).selectNodes(TmpColName).item(0).text)
                                        ElseIf TmpColName.ToUpper = "PARENT" Then
                                            ' ServerIp must be "host:port", because it is split on
                                            ' the colon into separate arguments. Without a colon,
                                            ' index 1 raises an exception, the outer handler
                                            ' catches it, and the whole call returns False.
                                            nrow(i) = GetParent(CmpName, xn.item(v).selectNodes("LEDGERENTRIES.LIST/LEDGERNAME").item(0).text, ServerIp.Split(":")(0), ServerIp.Split(":")(1))
                                        ElseIf TmpColName.ToUpper = "NARRATION" Then
                                            nrow(i) = NarrationWithReference(xn.item(v), TmpColName)
                                        Else
                                            ' GUID has no local handler, so a voucher without one
                                            ' aborts the whole call. Other fields fall back to an
                                            ' empty string at 115.
                                            If TmpColName.ToUpper = "GUID" Then
                                                nrow(i) = xn.item(v).selectNodes(TmpColName).item(0).text
                                            Else
                                                Try
                                                    nrow(i) = xn.item(v).selectNodes(TmpColName).item(0).text
                                                Catch ex As Exception
                                                    nrow(i) = ""
                                                End Try
                                            End If
                                        End If
                                    Next
                                Else
                                    For i = 7 To 9
                                        TmpColName = dt.Columns(i).ColumnName
                                        If TmpColName.ToUpper = "TAXNAME" Then
                                            nrow(i) = nrow(i) & yn.item(k).selectNodes("LEDGERNAME").item(0).text & ","
                                            ' Column 15, TAXPARENT, collects each tax ledger's
                                            ' parent in step with TAXNAME. For this reason the
                                            ' inventory loop below skips index 15.
                                            nrow(15) = nrow(15) & GetParent(CmpName, yn.item(k).selectNodes("LEDGERNAME").item(0).text, ServerIp.Split(":")(0), ServerIp.Split(":")(1)) & ","
                                        ElseIf TmpColName.ToUpper = "TAXRATE" Then
                                            Try
                                                ' A tax ledger without a rate contributes "0," so
                                                ' the rate list stays aligned with the name and
                                                ' amount lists.
                                                nrow(i) = nrow(i) & yn.item(k).selectNodes("BASICRATEOFINVOICETAX.LIST/BASICRATEOFINVOICETAX").item(0).text & ","
                                            Catch ex As Exception
                                                nrow(i) = nrow(i) & "0" & ","
                                            End Try
                                        ElseIf TmpColName.ToUpper = "TAXAMOUNT" Then
                                            nrow(i) = nrow(i) & yn.item(k).selectNodes("AMOUNT").item(0).text & ","
                                        End If
                                    Next
                                End If
                            Next
                            Dim yn1 As IXMLDOMNodeList
                            yn1 = Doc.getElementsByTagName("ALLINVENTORYENTRIES.LIST")
                            ' Each inventory entry appends one comma-terminated value to the item
                            ' columns. For example, two entries give ITEM "A,B,".
                            For j = 0 To yn1.length - 1
                                For i = 10 To 21
                                    If i <> 15 Then
                                        TmpColName = dt.Columns(i).ColumnName
                                        If TmpColName.ToUpper = "ITEM" Then
                                            nrow(i) = nrow(i) & yn1.item(j).selectNodes("STOCKITEMNAME").item(0).text & ","
                                        ElseIf TmpColName.ToUpper = "UNIT" Then
                                            Try
                                                ' ACTUALQTY such as " 5 Nos" is trimmed and split on
                                                ' the space. The second part, "Nos", is the unit and
                                                ' the first part, "5", is the quantity at 154. A
                                                ' missing unit falls back to "Nos".
                                                nrow(i) = nrow(i) & yn1.item(j).selectNodes("ACTUALQTY").item(0).text.Trim.Split(" ")(1) & ","
                                            Catch ex As Exception
                                                nrow(i) = nrow(i) & "Nos,"
                                            End Try
                                        ElseIf TmpColName.ToUpper = "QTY" Then
                                            Try
                                                nrow(i) = nrow(i) & yn1.item(j).selectNodes("ACTUALQTY").item(0).text.Trim.Split(" ")(0) & ","
                                            Catch ex As Exception
                                                nrow(i) = nrow(i) & "0,"
                                            End Try
                                        ElseIf TmpColName.ToUpper = "RATE" Then
                                            Try
                                                ' A rate such as "100.00/Nos" keeps only the part
                                                ' before the slash, "100.00".
                                                nrow(i) = nrow(i) & yn1.item(j).selectNodes("RATE").item(0).text.Split("/")(0) & ","
                                            Catch ex As Exception
                                                nrow(i) = nrow(i) & "0,"
                                            End Try
                                        ElseIf TmpColName.ToUpper = "TAX" Then
                                            nrow(i) = nrow(i) & "0" & ","
                                        ElseIf TmpColName.ToUpper = "ITEMAMOUNT" Then
                                            nrow(i) = nrow(i) & yn1.item(j).selectNodes("AMOUNT").item(0).text & ","
                                        ElseIf TmpColName.ToUpper = "BATCHNO" Then
                                            Dim BatchNo As String = ""
                                            Try
                                                Dim Doc1 As New DOMDocument30
                                                Doc1.async = False
                                                Doc1.loadXML(yn1.item(j).xml)
                                                Dim msBatchNo As IXMLDOMNodeList = Doc1.getElementsByTagName("BATCHALLOCATIONS.LIST")
                                                For bat = 0 To msBatchNo.length - 1
                                                    ' Each batch is written as godown, batch name,
                                                    ' quantity, amount, unit, and the product of amount
                                                    ' and quantity formatted to two decimals. The fields
                                                    ' are separated by "ÿ" and the batch ends with a
                                                    ' comma. For example, amount 200 and quantity "2
                                                    ' Nos" give a last field of "400.00".
                                                    BatchNo = BatchNo & Doc1.getElementsByTagName("BATCHALLOCATIONS.LIST").item(bat).selectNodes("GODOWNNAME").item(0).text & "ÿ" & Doc1.getElementsByTagName("BATCHALLOCATIONS.LIST").item(bat).selectNodes("BATCHNAME").item(0).text & "ÿ" & Doc1.getElementsByTagName("BATCHALLOCATIONS.LIST").item(bat).selectNodes("ACTUALQTY").item(0).text.Split(" ")(0) & "ÿ" & Doc1.getElementsByTagName("BATCHALLOCATIONS.LIST").item(bat).selectNodes("AMOUNT").item(0).text & "ÿ" & Doc1.getElementsByTagName("BATCHALLOCATIONS.LIST").item(bat).selectNodes("ACTUALQTY").item(0).text.Split(" ")(1) & "ÿ" & Format(Val(Doc1.getElementsByTagName("BATCHALLOCATIONS.LIST").item(bat).selectNodes("AMOUNT").item(0).text) * Val(Doc1.getElementsByTagName("BATCHALLOCATIONS.LIST").item(bat).selectNodes("ACTUALQTY").item(0).text.Split(" ")(0)), "0.00") & ","
                                                Next
                                                ' "þ" closes the batch list of one inventory entry.
                                                ' A failure anywhere in the entry drops all of its
                                                ' batches, because BatchNo is reset to an empty
                                                ' string.
                                                BatchNo = BatchNo & "þ"
                                            Catch ex As Exception
                                                BatchNo = ""
                                            End Try
                                            nrow(i) = nrow(i) & BatchNo
                                        ElseIf TmpColName.ToUpper = "GODOWNNAME" Then
                                            Dim GodownNames As String = ""
                                            Try
                                                ' This reads the current inventory entry, so each
                                                ' entry appends its own godowns, followed by "þ"
                                                ' and a comma.
                                                Dim msBatch As IXMLDOMNodeList = yn1.item(j).selectNodes("BATCHALLOCATIONS.LIST")
                                                For bat = 0 To msBatch.length - 1
                                                    GodownNames = GodownNames & msBatch.item(bat).selectNodes("GODOWNNAME").item(0).text & ","
                                                Next
                                                GodownNames = GodownNames & "þ"
                                            Catch ex As Exception
                                                GodownNames = ""
                                            End Try
                                            ' Each inventory entry therefore adds its godown list,
                                            ' then "þ", then a comma. For example, an entry with
                                            ' two godowns adds "Main,Store,þ,".
                                            nrow(i) = nrow(i) & GodownNames & ","
                                        ElseIf TmpColName.ToUpper = "VCHTYPE" Then
                                            ' VCHTYPE and SALESLEDGER are overwritten rather than
                                            ' appended, so the last inventory entry decides their
                                            ' value.
                                            nrow(i) = VoucherType
                                        ElseIf TmpColName.ToUpper = "ITEMDESC" Then
                                            Dim ItemDesc As String = ""
                                            Try
                                                Dim Doc1 As New DOMDocument30
                                                Doc1.async = False
                                                Doc1.loadXML(yn1.item(j).xml)
                                                Dim msTemp As IXMLDOMNodeList = Doc1.getElementsByTagName("BASICUSERDESCRIPTION.LIST")
                                                For bas = 0 To msTemp.length - 1
                                                    ' Every description line of every description list
                                                    ' in the entry is appended with a trailing comma.
                                                    For bas1 = 0 To Doc1.getElementsByTagName("BASICUSERDESCRIPTION.LIST").item(bas).selectNodes("BASICUSERDESCRIPTION").length - 1
                                                        ItemDesc = ItemDesc & Doc1.getElementsByTagName("BASICUSERDESCRIPTION.LIST").item(bas).selectNodes("BASICUSERDESCRIPTION").item(bas1).text & ","
                                                    Next
                                                Next
                                                ItemDesc = ItemDesc & "þ"
                                            Catch ex As Exception
                                                ' On failure the text gathered so far is kept and
                                                ' still closed with "þ", so each entry stays
                                                ' delimited.
                                                ItemDesc = ItemDesc & "þ"
                                            End Try
                                            nrow(i) = nrow(i) & ItemDesc
                                        ElseIf TmpColName.ToUpper = "SALESLEDGER" Then
                                            Dim Doc1 As New DOMDocument30
                                            Doc1.async = False
                                            Doc1.loadXML(yn1.item(j).xml)
                                            ' There is no local handler here, so an inventory
                                            ' entry without an accounting allocation aborts the
                                            ' whole call through the outer catch.
                                            nrow(i) = Doc1.getElementsByTagName("ACCOUNTINGALLOCATIONS.LIST").item(0).selectNodes("LEDGERNAME").item(0).text
                                        End If
                                    End If
                                Next
                            Next
                            For i = 22 To 22
                                TmpColName = dt.Columns(i).ColumnName
                                ' This comparison is case-sensitive, unlike the ToUpper checks
                                ' above. It relies on the column being added as "MASTERID".
                                If TmpColName = "MASTERID" Then
                                    nrow(i) = xn.item(v).selectNodes(TmpColName).item(0).text
                                End If
                            Next
                            dt.Rows.Add(nrow)
                        Next
                    End If
                Else
                    ' The parse reason and source text are appended to whatever strout already
                    ' holds.
                    strout &= "Parse Error: " & .parseError.reason & .parseError.srcText
                    Return False
                End If
            End With
            Success = True
            ' On success strout receives RtsRet.GetResponse. When XML was supplied, no Send
            ' happened in this call.
            strout = RtsRet.GetResponse
        Catch ex As Exception
            Success = False
            ' Any exception, including a missing element or a malformed ServerIp, is reported with
            ' the same message as an unopened server.
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try
        Return Success
    End Function
    ''' <summary>
    ''' Sets Idx to the first index whose element contains SearchStr as a case-sensitive substring,
    ''' or -1 when nothing matches. For example, searching {"ab","cd"} for "c" gives 1. An empty
    ''' SearchStr matches index 0 of any non-empty array.
    ''' </summary>
    Public Sub FindValueInArry(ByRef Ary() As String, ByVal SearchStr As String, ByRef Idx As Integer)
        Idx = -1
        Try
            ' A Nothing array leaves Idx at -1 without throwing.
            If Ary Is Nothing Then Return
            For inx As Integer = 0 To Ary.Length - 1
                If Ary(inx).Contains(SearchStr) Then
                    Idx = inx
                    Return
                End If
            Next
        Catch ex As Exception
            ' A Nothing element makes Contains throw, which is reported as no match even if a
            ' later element would have matched.
            Idx = -1
        End Try
    End Sub
End Module
