' Fetches the vouchers of one type from a Tally server through the RTSlink component and flattens
' each kept voucher into one row of a caller-supplied DataTable. GetPartySalesVchAll builds a
' Voucher Register export request, sends it, parses the reply with MSXML, and walks every voucher.
' The first ledger entry fills the seven selected columns, later ledger entries become tax lists,
' and inventory entries become item lists. NarrationWithReference supplies the NARRATION column.
' Results and errors go back through the ByRef dt and strout, with True only when the whole
' response was parsed.
Imports System.Xml
Imports System.Web
Imports System.Data.OleDb
Imports System.IO.File
Imports System.Security.Cryptography
Imports agsXMPP
Imports Microsoft.Office.Interop
Imports System.Math
Imports System.Object
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.DBNull

Partial Module ObjConMod
    ''' <summary>
    ''' The fixed column indices below assume SelectFields names exactly seven columns, so that
    ''' column 7 is TAXNAME, 15 is TAXPARENT and 20 is ITEMDESC. Every Exit Function path returns
    ''' False, because the function value is only set at the end.
    ''' </summary>
    Public Function GetPartySalesVchAll(ByVal CmpName As String, ByVal SelectFields As String, _
                                  ByVal VoucherType As String, ByVal ServerIp As String, _
                                  ByVal LedgerName As String, ByRef dt As DataTable, _
                                  ByRef strout As String, ByVal FrmDate As String, _
                                  ByVal ToDate As String, ByVal UserID As String, ByRef dtBank As DataTable, ByRef lblLoading As Label, Optional ByRef IsZedSales As Boolean = False, Optional PreLoadXml As String = "") As Boolean
        Dim lRet As Boolean = False
        Try
            Dim RTSObj As New RTSlinkDLL.RTSlink
            RTSObj.Init("YOUR-RTSLINK-LICENSE-KEY")
            Dim XMLString As String, svTallyVoucherDoc_ As String
            Dim arrStrg() As String
            Dim i As Integer, j As Integer, k1 As Integer, l As Integer, m As Integer, p As Integer
            Dim ResponseInt As Int64 = 0
            Dim ResponseStr As String = ""
            ' An empty FrmDate, ToDate, CmpName or VoucherType leaves its whole tag out of the
            ' request. The arguments are inserted as they are, with no escaping.
            XMLString = "<ENVELOPE>" & _
                     "<HEADER>" & _
                          "<TALLYREQUEST>Export Data</TALLYREQUEST>" & _
                     "</HEADER>" & _
                     "<BODY>" & _
                          "<EXPORTDATA>" & _
                               "<REQUESTDESC>" & _
                                    "<STATICVARIABLES>" & _
                                        "<!--Specify the Period here-->" & _
                                              IIf(FrmDate <> "", "<SVFROMDATE>" & FrmDate & "</SVFROMDATE>", "") & IIf(ToDate <> "", "<SVTODATE>" & ToDate & "</SVTODATE>", "") & _
                                        IIf(CmpName <> "", "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>", "") & _
                                        IIf(VoucherType <> "", "<VOUCHERTYPENAME>" & VoucherType & "</VOUCHERTYPENAME>", "") & _
                                        "<!--Display Stock Item details-->" & _
                                        "<DBINVEXPLODEFLAG>Yes</DBINVEXPLODEFLAG>" & _
                                        "<!--Specify the Report FORMAT here-->" & _
                                        "<SVEXPORTFORMAT>$$SysName:XML</SVEXPORTFORMAT>" & _
                                    "</STATICVARIABLES>" & _
                                    "<!--Specify the Report Name here-->" & _
                                    "<REPORTNAME>Voucher Register</REPORTNAME>" & _
                               "</REQUESTDESC>" & _
                          "</EXPORTDATA>" & _
                     "</BODY>" & _
                     "</ENVELOPE>"
            ' XML entity names are case-sensitive, so upper-case &AMP; and &APOS; in the inserted
            ' values would make the request invalid. They are lowered here.
            ResponseInt = RTSObj.Send(XMLString.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            ' An empty reply is reported as Tally or the company not being open, and nothing is
            ' added to dt.
            If RTSObj.GetResponse() = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            End If
            ' Tally Request Data ends
            ' Response Data starts
            arrStrg = SelectFields.Split(",")
            ' Split always returns at least one element, so only the column count matters here.
            ' Columns are created only for an empty table; a table that already has columns is
            ' used as it is, and new rows are appended to it.
            If arrStrg.Length > 0 And dt.Columns.Count = 0 Then
                For k1 = 0 To arrStrg.Length - 1
                    dt.Columns.Add(arrStrg(k1), GetType(String))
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
                k1 += 14
            End If

           
            svTallyVoucherDoc_ = RTSObj.GetResponse.Replace(Chr(5), "|").Replace("&#4;", "-")
            Dim ObjTallyVoucherDOM As New MSXML2.DOMDocument30Class
            With ObjTallyVoucherDOM
                .async = False
                ' XML 1.0 forbids the control characters Chr(5) and &#4;, so they are swapped for
                ' "|" and "-" before parsing. Without this, loadXML fails on the whole response.
                If .loadXML(RTSObj.GetResponse.Replace(Chr(5), "|").Replace("&#4;", "-")) Then
                    Dim olist1 As MSXML2.IXMLDOMNodeList
                    Dim olist As MSXML2.IXMLDOMNodeList, olistn As MSXML2.IXMLDOMNodeList, olistn1 As MSXML2.IXMLDOMNodeList, oChildNode As MSXML2.IXMLDOMNode
                    Dim onode2 As MSXML2.IXMLDOMNode, oDoc As MSXML2.IXMLDOMElement
                    onode2 = .selectSingleNode("/ENVELOPE/BODY/IMPORTDATA/REQUESTDATA/TALLYMESSAGE")

                    oDoc = onode2
                    ' Each voucher matched here yields at most one row in dt.
                    olist = .getElementsByTagName("VOUCHER[@ACTION='Create']")
                    Dim ObjNewNode As MSXML2.IXMLDOMElement
                    Dim xmlStr As String = ""
                    Dim colval1 As String = ""
                    If olist.length > 0 Then


                        ' A narration starting with "***" is skipped normally, but with IsZedSales
                        ' the marker is "***$$". For example, "***Cash sale" is skipped when
                        ' IsZedSales is False and kept when it is True.
                        Dim NarrationHeader As String = "***"
                        If IsZedSales Then
                            NarrationHeader = "***$$"
                        End If

                        For i = 0 To olist.length - 1
                            ' Any exception while reading a voucher is swallowed, and that voucher
                            ' is silently left out. The next voucher is still processed.
                            Try
                                ' The voucher is reloaded into its own document so that
                                ' getElementsByTagName on obj1 finds only this voucher's ledger
                                ' and inventory entries, not those of the whole response.
                                Dim obj1 As New MSXML2.DOMDocument30Class
                                With obj1
                                    .async = False
                                    .loadXML(olist.item(i).xml)
                                    olist1 = .getElementsByTagName("LEDGERENTRIES.LIST")
                                    ' DoEvents lets the form repaint the progress label during a
                                    ' long fetch. The label shows, for example, "(3 of 40)".
                                    lblLoading.Text = "Fetching " & VoucherType & " Voucher Number " & olist.item(i).selectNodes("VOUCHERNUMBER").item(0).text & " (" & i + 1 & " of " & olist.length & ")"
                                    Application.DoEvents()
                                    ' Vouchers whose narration starts with the marker are skipped.
                                    ' A voucher without a NARRATION node is kept. A missing
                                    ' VOUCHERNUMBER node throws, and the catch below drops that
                                    ' voucher.
                                    Dim narrNode As MSXML2.IXMLDOMNode = olist.item(i).selectSingleNode("NARRATION")
                                    If narrNode Is Nothing OrElse Strings.Left(narrNode.text, NarrationHeader.Length) <> NarrationHeader Then
                                        ' A voucher without PARTYLEDGERNAME makes .text throw
                                        ' here, so it is dropped by the catch above.
                                        Dim sNodes() As TreeNode = MainMDIForm.TvCompany.Nodes.Find(UserID & "#" & GetUserID(.selectSingleNode("VOUCHER/PARTYLEDGERNAME").text, dtRoaster, "LedgerName", UserID), True)
                                        ' The dates are compared as strings, not as dates. An
                                        ' empty FrmDate always passes, while a non-empty FrmDate
                                        ' with an empty ToDate fails, and then no voucher is
                                        ' added.
                                        If FrmDate <= ToDate Then
                                            ' A single row collects everything for this voucher.
                                            ' Columns that no entry fills stay DBNull.
                                            Dim row As Data.DataRow = dt.NewRow
                                            For l = 0 To olist1.length - 1
                                                ' Only the first ledger entry fills the seven
                                                ' selected columns. If a voucher has no ledger
                                                ' entries, those columns stay empty.
                                                If l = 0 Then
                                                    j = 0
                                                    Do While j <= 6
                                                        colval1 = dt.Columns(j).ColumnName
                                                        If colval1.ToUpper = "AMOUNT" Or colval1.ToUpper = "LEDGERNAME" Then
                                                            ' IIf evaluates both branches. The node lookup
                                                            ' therefore runs for both AMOUNT and LEDGERNAME, and
                                                            ' a missing node throws and drops the voucher.
                                                            ' AMOUNT is stored unsigned, so a value of -1180.00
                                                            ' becomes 1180.
                                                            row(j) = IIf(colval1.ToUpper = "AMOUNT", Math.Abs(Val(olist1.item(l).selectNodes(colval1).item(0).text)), olist1.item(l).selectNodes(colval1).item(0).text)
                                                        ElseIf colval1.ToUpper = "PARENT" Then
                                                            ' ServerIp must have the form "host:port". Without a
                                                            ' colon, index 1 is out of range and the voucher is
                                                            ' dropped.
                                                            row(j) = GetParent(CmpName, olist.item(i).selectNodes("LEDGERENTRIES.LIST/LEDGERNAME").item(0).text, ServerIp.Split(":")(0), ServerIp.Split(":")(1))
                                                        ElseIf colval1.ToUpper = "NARRATION" Then
                                                            row(j) = NarrationWithReference(olist.item(i), colval1)
                                                        ElseIf colval1.ToUpper = "GUID" Then
                                                            ' Unlike the generic branch below, a missing GUID is
                                                            ' not caught here, so it drops the whole voucher.
                                                            row(j) = olist.item(i).selectNodes(colval1).item(0).text
                                                        Else
                                                            Try
                                                                row(j) = olist.item(i).selectNodes(colval1).item(0).text
                                                            Catch ex As Exception
                                                                row(j) = ""
                                                            End Try
                                                        End If
                                                        j += 1
                                                    Loop
                                                Else
                                                    ' Each later ledger entry adds one comma-terminated
                                                    ' item to TAXNAME, TAXRATE and TAXAMOUNT. For
                                                    ' example, two tax ledgers give "CGST,SGST," and
                                                    ' "9,9,".
                                                    j = 7
                                                    Do While j <= 9
                                                        colval1 = dt.Columns(j).ColumnName
                                                        If colval1.ToUpper = "TAXNAME" Then
                                                            row(j) = row(j) & olist1.item(l).selectNodes("LEDGERNAME").item(0).text & ","

                                                            ' TAXPARENT (column 15) is filled here, in step with
                                                            ' TAXNAME, so that both lists keep the same order.
                                                            ' The inventory loop skips this column for that
                                                            ' reason.
                                                            row(15) = row(15) & GetParent(CmpName, olist1.item(l).selectNodes("LEDGERNAME").item(0).text, ServerIp.Split(":")(0), ServerIp.Split(":")(1)) & ","

                                                        ElseIf colval1.ToUpper = "TAXRATE" Then
                                                            Try
                                                                row(j) = row(j) & olist1.item(l).selectNodes("BASICRATEOFINVOICETAX.LIST/BASICRATEOFINVOICETAX").item(0).text & ","
                                                            Catch ex As Exception
                                                                ' A ledger entry without a tax rate still adds "0,"
                                                                ' so that the positions in the three lists stay
                                                                ' aligned.
                                                                row(j) = row(j) & "0" & ","
                                                            End Try
                                                        ElseIf colval1.ToUpper = "TAXAMOUNT" Then
                                                            ' Unlike the first entry's AMOUNT, this amount keeps
                                                            ' its sign as Tally sent it.
                                                            row(j) = row(j) & olist1.item(l).selectNodes("AMOUNT").item(0).text & ","
                                                        End If
                                                        j += 1
                                                    Loop

                                                End If
                                            Next
                                            olistn = .getElementsByTagName("ALLINVENTORYENTRIES.LIST")

                                            For m = 0 To olistn.length - 1
                                                j = 10
                                                Do While j <= 20
                                                    ' Column 15 already holds the tax-ledger groups, so
                                                    ' the inventory loop must not write to it.
                                                    If j <> 15 Then
                                                        colval1 = dt.Columns(j).ColumnName
                                                        If colval1.ToUpper = "ITEM" Then
                                                            row(j) = row(j) & olistn.item(m).selectNodes("STOCKITEMNAME").item(0).text & ","
                                                        ElseIf colval1.ToUpper = "UNIT" Then
                                                            Try
                                                                ' ACTUALQTY holds a quantity and a unit separated by
                                                                ' a space. For example, "5 Nos" splits into "5" and
                                                                ' "Nos". A value with no unit makes index 1 throw,
                                                                ' and "Nos" is used instead.
                                                                row(j) = row(j) & olistn.item(m).selectNodes("ACTUALQTY").item(0).text.Trim.Split(" ")(1) & ","
                                                            Catch ex As Exception
                                                                row(j) = row(j) & "Nos" & ","
                                                            End Try
                                                        ElseIf colval1.ToUpper = "QTY" Then
                                                            Try
                                                                row(j) = row(j) & olistn.item(m).selectNodes("ACTUALQTY").item(0).text.Trim.Split(" ")(0) & ","
                                                            Catch ex As Exception
                                                                row(j) = row(j) & "0" & ","
                                                            End Try
                                                        ElseIf colval1.ToUpper = "RATE" Then
                                                            Try
                                                                ' The rate text holds a price and a unit. For
                                                                ' example, "120.00/Nos" keeps "120.00".
                                                                row(j) = row(j) & olistn.item(m).selectNodes("RATE").item(0).text.Split("/")(0) & ","
                                                            Catch ex As Exception
                                                                row(j) = row(j) & "0" & ","
                                                            End Try
                                                        ElseIf colval1.ToUpper = "TAX" Then
                                                            ' TAX is always "0," for each item. This keeps it
                                                            ' the same length as the other item lists.
                                                            row(j) = row(j) & "0" & ","

                                                        ElseIf colval1.ToUpper = "ITEMAMOUNT" Then

                                                            row(j) = row(j) & olistn.item(m).selectNodes("AMOUNT").item(0).text & ","
                                                        ElseIf colval1.ToUpper = "BATCHNO" Then
                                                            Dim bth As String = ""
                                                            Try
                                                                ' The inventory entry is reloaded on its own so that
                                                                ' getElementsByTagName searches only this item's
                                                                ' batch allocations.
                                                                Dim obj2 As New MSXML2.DOMDocument30Class
                                                                With obj2
                                                                    .async = False
                                                                    .loadXML(olistn.item(m).xml)
                                                                    olistn1 = .getElementsByTagName("BATCHALLOCATIONS.LIST")
                                                                    For p = 0 To olistn1.length - 1

                                                                        ' Each batch becomes six fields joined with "ÿ" and
                                                                        ' ending with ",". For example, batch B1 gives "B1ÿ5
                                                                        ' Nosÿ5 Nosÿ600.00ÿMainÿO1,". If any one of the six
                                                                        ' nodes is missing, the whole item's batch text
                                                                        ' becomes "".
                                                                        bth = bth & .getElementsByTagName("BATCHALLOCATIONS.LIST").item(p).selectNodes("BATCHNAME").item(0).text & "ÿ" & .getElementsByTagName("BATCHALLOCATIONS.LIST").item(p).selectNodes("ACTUALQTY").item(0).text & "ÿ" & .getElementsByTagName("BATCHALLOCATIONS.LIST").item(p).selectNodes("BILLEDQTY").item(0).text & "ÿ" & .getElementsByTagName("BATCHALLOCATIONS.LIST").item(p).selectNodes("AMOUNT").item(0).text & "ÿ" & .getElementsByTagName("BATCHALLOCATIONS.LIST").item(p).selectNodes("GODOWNNAME").item(0).text & "ÿ" & .getElementsByTagName("BATCHALLOCATIONS.LIST").item(p).selectNodes("ORDERNO").item(0).text & ","

                                                                    Next
                                                                    ' "þ" marks the end of one item's batch list. After
                                                                    ' the extra "," below, each item in BATCHNO looks
                                                                    ' like "...,þ,".
                                                                    bth = bth & "þ"
                                                                End With
                                                            Catch ex As Exception
                                                                bth = ""
                                                            End Try
                                                            row(j) = row(j) & bth & ","
                                                        ElseIf colval1.ToUpper = "GODOWNNAME" Then
                                                            Dim gdn As String = ""
                                                            Try
                                                                ' Unlike BATCHNO, selectNodes here looks only at
                                                                ' direct children of the inventory entry, not at
                                                                ' deeper descendants.
                                                                olistn1 = olistn.item(m).selectNodes("BATCHALLOCATIONS.LIST")
                                                                For p = 0 To olistn1.length - 1

                                                                    gdn = gdn & olistn1.item(p).selectNodes("GODOWNNAME").item(0).text & ","


                                                                Next
                                                                gdn = gdn & "þ"
                                                            Catch ex As Exception
                                                                gdn = ""
                                                            End Try
                                                            row(j) = row(j) & gdn & ","
                                                        ElseIf colval1.ToUpper = "VCHTYPE" Then
                                                            ' VCHTYPE is assigned, not appended, so it holds the
                                                            ' requested type once, however many items there are.
                                                            row(j) = VoucherType
                                                        ElseIf colval1.ToUpper = "ITEMDESC" Then
                                                            Dim ItemDescText As String = ""
                                                            Try
                                                                Dim obj2 As New MSXML2.DOMDocument30Class
                                                                With obj2
                                                                    .async = False
                                                                    .loadXML(olistn.item(m).xml)
                                                                    olistn1 = .getElementsByTagName("BASICUSERDESCRIPTION.LIST")
                                                                    For p = 0 To olistn1.length - 1

                                                                        ' k1 is reused here as a loop counter. Its earlier
                                                                        ' value is not read again after the columns are
                                                                        ' created.
                                                                        For k1 = 0 To .getElementsByTagName("BASICUSERDESCRIPTION.LIST").item(p).selectNodes("BASICUSERDESCRIPTION").length - 1
                                                                            ItemDescText = ItemDescText & .getElementsByTagName("BASICUSERDESCRIPTION.LIST").item(p).selectNodes("BASICUSERDESCRIPTION").item(k1).text & ","
                                                                        Next


                                                                    Next
                                                                    ItemDescText = ItemDescText & "þ"
                                                                End With
                                                            Catch ex As Exception
                                                                ItemDescText = ""
                                                            End Try
                                                            ' ITEMDESC gets no trailing "," after its "þ",
                                                            ' unlike the other item columns. For example, two
                                                            ' items give "Blue,þRed,þ".
                                                            row(j) = row(j) & ItemDescText

                                                        End If
                                                    End If

                                                    j += 1
                                                Loop
                                            Next
                                            ' The row is added only after every entry has been
                                            ' read. A throw anywhere earlier therefore leaves no
                                            ' partial row in dt.
                                            dt.Rows.Add(row)
                                        End If
                                    End If

                                End With
                            Catch ex As Exception
                            End Try


                        Next

                    End If
                Else
                    ' The parse error is appended to whatever strout already held, and the
                    ' function returns False.
                    strout = strout & "Parse Error: " & .parseError.reason & .parseError.srcText
                    Exit Function
                End If
            End With
            lRet = True
            ' On success strout is cleared, so callers can treat an empty strout as no error.
            strout = ""
        Catch ex As Exception
            lRet = False
            ' Any failure outside the per-voucher catch gets this same message. This includes a
            ' Send error, and a duplicate name in SelectFields that makes Columns.Add throw.
            strout = "Tally and Selected Company should be open. Please Check Again."
            Exit Function
        End Try
        GetPartySalesVchAll = lRet
    End Function

    ''' <summary>
    ''' The voucher's narration (the node named field) and its REFERENCE joined with "ÿ", as in
    ''' "Two phonesÿReference No:R-7". A missing REFERENCE leaves the reference empty; a missing
    ''' narration gives "".
    ''' </summary>
    Private Function NarrationWithReference(ByVal vch As MSXML2.IXMLDOMNode, ByVal field As String) As String
        ' Both lookups use relative paths, which look only at the voucher's direct children. A
        ' NARRATION or REFERENCE nested deeper is not found.
        Dim narr As MSXML2.IXMLDOMNode = vch.selectSingleNode(field)
        Dim ref As MSXML2.IXMLDOMNode = vch.selectSingleNode("REFERENCE")
        Return If(narr Is Nothing, "", narr.text & "ÿ" & "Reference No:" & If(ref Is Nothing, "", ref.text))
    End Function
   
End Module
