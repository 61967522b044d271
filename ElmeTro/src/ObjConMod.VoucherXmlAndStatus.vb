' Reads sales vouchers from an accounting server through RTSlink and writes a status value back
' into one voucher, and it also restyles company nodes in the main form's tree and looks up user
' ids in DataTables. GetPartySalesVch gathers voucher types and fills one table through
' GetPartySalesVchAll for each type. UpdateVchStatus must first get an Alter request from
' GetSingleVoucherXML, which exports the voucher by its remote id and rebuilds its ledger entries.
' It then sends that request and reads the ALTERED count in the reply. The tree helpers all find
' nodes by key in MainMDIForm.TvCompany and only touch the first match.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO.Path
Imports System.Data.DataTableExtensions
Imports System.Security.Cryptography
Imports System.Xml
Imports System.Runtime.InteropServices
Imports agsXMPP
Imports System.Web
Partial Module ObjConMod

    ''' <summary>
    ''' ServerIp is expected as "host:port", for example "host:9000", which gives host "host" and
    ''' port 9000. Without a colon, index 1 throws, so strout gets the exception text and the result
    ''' is False. dt is emptied of rows and columns before any type is loaded.
    ''' </summary>
    Public Function GetPartySalesVch(ByVal CmpName As String, ByVal SelectFields As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal LedgerName As String, ByRef dt As DataTable, ByRef strout As String, ByVal FrmDate As String, ByVal ToDate As String, ByVal UserID As String, ByRef dtBank As DataTable, ByRef lblLoading As Label, Optional ByRef IsZedSales As Boolean = False, Optional ByVal PreLoadXMl As String = "", Optional VoucherTypeSrting As String = "") As Boolean
        Dim RetResult As Boolean = False
        Try
            dt.Rows.Clear()
            dt.Columns.Clear()
            Dim dtVchType As New DataTable("dtVchType")
            Dim i As Integer = 0
            If VoucherTypeSrting = "" Then
                ' With no explicit list, the voucher types come from the server: those whose
                ' parent is Sales, or whose name starts with Sale or Credit Note.
                If PullData(CmpName, "vouchertype", ServerIp.Split(":")(0), "$Name", " $Parent in ('Sales') or $Name like 'Sale%' or $Name Like 'Credit Note%'", dtVchType, strout, "", "", CInt(ServerIp.Split(":")(1)), "") Then
                    ' Zero matching types returns False without calling GetPartySalesVchAll.
                    RetResult = dtVchType.Rows.Count > 0
                    For i = 0 To dtVchType.Rows.Count - 1
                        ' Every call fills the same dt, and RetResult stays True only if every
                        ' voucher type succeeds. The first failure ends the loop, so strout keeps
                        ' its message.
                        RetResult = GetPartySalesVchAll(CmpName, SelectFields, dtVchType.Rows(i).Item(0).ToString(), ServerIp, LedgerName, dt, strout, FrmDate, ToDate, UserID, dtBank, lblLoading, IsZedSales, PreLoadXMl)
                        If Not RetResult Then Exit For
                    Next
                Else
                    Return False
                End If
            Else
                ' The list is split on commas and the items are passed untrimmed, so "Sales,
                ' Credit Note" sends " Credit Note" with its leading space. The first blank item
                ' stops the loop, so "Sales,,Credit Note" loads only Sales, and a leading blank
                ' item leaves the result False.
                Dim strAr() As String = VoucherTypeSrting.Split(",")
                For i = 0 To strAr.Length - 1
                    If strAr(i).Trim() = "" Then
                        Exit For
                    End If
                    RetResult = GetPartySalesVchAll(CmpName, SelectFields, strAr(i), ServerIp, LedgerName, dt, strout, FrmDate, ToDate, UserID, dtBank, lblLoading, IsZedSales, PreLoadXMl)
                    If Not RetResult Then Exit For
                Next
            End If
        Catch ex As Exception
            strout = ex.Message
            GetPartySalesVch = False
            Exit Function
        End Try
        Return RetResult
    End Function

    ''' <summary>
    ''' Guid may carry "remoteId$index". The part before "$" picks the voucher, and the number after
    ''' it picks which ledger entry gets Status as its narration. The built body is appended to the
    ''' incoming xmlout before being wrapped, so callers pass an empty string.
    ''' </summary>
    Public Function GetSingleVoucherXML(ByVal CmpName As String, ByVal LedgerName As String, ByVal Status As String, ByVal Guid As String, ByVal MasterID As String, ByVal VDate As String, ByVal ServerIp As String, ByRef xmlout As String, Optional ByVal TagName As String = "VoucherNumber") As Boolean
        Dim Success As Boolean = False
        Try
            Dim objNode As MSXML2.IXMLDOMNode
            Dim Retrow As DataRow
            Dim strOut As String
            Dim strOutTally As String
            Dim strAr() As String
            Dim i As Integer = 0
            Dim iFields As Integer = 0
            Dim IVCheck As Integer = 0
            Dim j As Integer = 0
            Dim rts As New RTSlinkDLL.RTSlink
            rts.Init("RTSLINK-LICENSE-KEY")

            Dim iCount As Long = 0
            Dim iCount1 As Long = 0
            Dim iCmpID As Long = 0
            Dim strComp As String()
            Dim mapindex As String
            Dim dom2 As MSXML2.DOMDocument30
            Dim nodeList2 As MSXML2.IXMLDOMNodeList
            Dim MenuOutput As String
            Dim nParentCount As Long = 0

            If 1 = 1 Then
                Dim strSplitVal() As String = Guid.Split("$")

                ' The company tag is left out when CmpName is empty, so the request then goes to
                ' whatever company the server has current.
                Dim strExportVchXML As String = "<ENVELOPE><HEADER><TALLYREQUEST>Export Data</TALLYREQUEST></HEADER><BODY><EXPORTDATA><REQUESTDESC><STATICVARIABLES>" & IIf(CmpName <> "", "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>", "") & "<SVRTSGUID>" & strSplitVal(0) & "</SVRTSGUID></STATICVARIABLES><REPORTNAME>RTS C6JV5E VoucherRegister</REPORTNAME></REQUESTDESC></EXPORTDATA></BODY></ENVELOPE>"
                ' Upper-case entity spellings are lowered before sending so the server reads them
                ' as XML entities.
                iCount1 = rts.Send(strExportVchXML.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
                ' An empty reply leaves Success False, so the caller sees failure along with this
                ' error text.
                If rts.GetResponse() = "" Then
                    xmlout = "<ERROR>Tally and Selected Company should be open. Please Check Again.</ERROR>"
                    Exit Function
                End If
                dom2 = New MSXML2.DOMDocument30
                With dom2
                    .async = False
                    If .loadXML(rts.GetResponse()) Then

                        Dim objNode2 As MSXML2.IXMLDOMNode = dom2.selectSingleNode("/ENVELOPE/BODY/IMPORTDATA/REQUESTDATA/TALLYMESSAGE")
                        Dim objNodeElement As MSXML2.IXMLDOMElement = objNode2
                        ' The first node returned is taken as the voucher. With none, nothing is
                        ' built.
                        nodeList2 = dom2.getElementsByTagName("VOUCHER[@REMOTEID='" & strSplitVal(0) & "']")
                        Dim VchNo As String = ""
                        If nodeList2.length > 0 Then
                            Dim xmldom As MSXML2.DOMDocument30
                            xmldom = New MSXML2.DOMDocument30
                            xmldom.async = False
                            ' The voucher is reparsed on its own, so the paths below start at
                            ' VOUCHER, and setting the narration changes only this copy. If any of
                            ' these header elements is missing, selectSingleNode gives Nothing and
                            ' .xml throws. The catch then returns False with the error text.
                            xmldom.loadXML(nodeList2.item(0).xml)
                            xmlout = xmlout & xmldom.selectSingleNode("VOUCHER/VOUCHERTYPENAME").xml
                            xmlout = xmlout & xmldom.selectSingleNode("VOUCHER/DATE").xml
                            xmlout = xmlout & xmldom.selectSingleNode("VOUCHER/EFFECTIVEDATE").xml
                            ' The rebuilt voucher is always sent as not an invoice, whatever the
                            ' source says.
                            xmlout = xmlout & "<ISINVOICE>No</ISINVOICE>"
                            xmlout = xmlout & xmldom.selectSingleNode("VOUCHER/VOUCHERNUMBER").xml
                            xmlout = xmlout & xmldom.selectSingleNode("VOUCHER/NARRATION").xml

                            'Ledger List
                            Dim ledgerlist As MSXML2.IXMLDOMNodeList = xmldom.getElementsByTagName("ALLLEDGERENTRIES.LIST")
                            ' A value of -1 matches no position, so a Guid without exactly one "$"
                            ' part marks no entry. For example, "abc$1$2" splits into three parts
                            ' and is skipped.
                            Dim iMapIndex As Integer = -1
                            Dim iListCount As Integer = ledgerlist.length
                            For i = 0 To iListCount - 1


                                If strSplitVal.Length = 2 Then
                                    ' Val reads the leading number, so "abc$2" marks entry 2. A
                                    ' non-numeric suffix gives 0, which marks the first entry.
                                    iMapIndex = Val(strSplitVal(1))
                                End If
                                xmlout = xmlout & "<ALLLEDGERENTRIES.LIST>"
                                Dim objEntry As MSXML2.IXMLDOMNode = ledgerlist.item(i)
                                ' Both the encoded ledger name and the position must match. With
                                ' Guid "abc$1", only entry 1 gets Status, and only if it belongs
                                ' to LedgerName. An entry without LEDGERNAME throws here and fails
                                ' the whole call.
                                If ConverToEncode(objEntry.selectSingleNode("LEDGERNAME").text) = ConverToEncode(LedgerName) And iMapIndex = i Then
                                    Dim objNarr As MSXML2.IXMLDOMNode = objEntry.selectSingleNode("NARRATION")
                                    If objNarr Is Nothing Then
                                        ' A missing NARRATION is created so that the copy below
                                        ' carries the status.
                                        objNarr = objEntry.appendChild(xmldom.createElement("NARRATION"))
                                    End If
                                    objNarr.text = Status
                                End If
                                ' Only these four children of each entry are carried into the
                                ' request. Any other child elements of the entry are left out, and
                                ' missing ones add nothing.
                                xmlout = xmlout & ChildXml(objEntry, "ISDEEMEDPOSITIVE")
                                xmlout = xmlout & ConverToEncode(ChildXml(objEntry, "LEDGERNAME"))
                                xmlout = xmlout & ChildXml(objEntry, "AMOUNT")
                                xmlout = xmlout & ChildXml(objEntry, "NARRATION")
                                xmlout = xmlout & "</ALLLEDGERENTRIES.LIST>"
                            Next
                            ' This wraps the copied fields in an Import request whose Alter action
                            ' targets the voucher named by TagName and MasterID. If no voucher
                            ' matched the remote id, xmlout is left as it came in and the
                            ' function returns False.
                            xmlout = "<ENVELOPE><HEADER><TALLYREQUEST>Import Data</TALLYREQUEST></HEADER><BODY><IMPORTDATA><REQUESTDESC><REPORTNAME>All Masters</REPORTNAME><STATICVARIABLES><SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY></STATICVARIABLES></REQUESTDESC><REQUESTDATA><TALLYMESSAGE  xmlns:UDF=""TallyUDF""><VOUCHER DATE=""" & VDate & """ TAGNAME= """ & TagName & """ TAGVALUE=""" & MasterID & """ Action=""Alter"" VCHTYPE= ""Payment"">" & xmlout & "</VOUCHER></TALLYMESSAGE></REQUESTDATA></IMPORTDATA></BODY></ENVELOPE>"
                            Success = True
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            Success = False
            xmlout = "<ERROR>Tally and Selected Company should be open. Please Check Again.</ERROR>"
        End Try
        ' True means the request was built. False means an exception, an empty or unparsable
        ' reply, or no matching voucher.
        Return Success
    End Function
    ''' <summary>
    ''' Returns the outer XML of the first child matching ChildName, or "" when there is none, so
    ''' optional fields can be copied without a null check.
    ''' </summary>
    Private Function ChildXml(ByVal objParent As MSXML2.IXMLDOMNode, ByVal ChildName As String) As String
        Dim objChild As MSXML2.IXMLDOMNode = objParent.selectSingleNode(ChildName)
        If objChild Is Nothing Then Return ""
        Return objChild.xml
    End Function
    ''' <summary>
    ''' Runs the same export by remote id, but returns the matching voucher element unchanged
    ''' instead of building an Alter request. FullXML receives the whole reply.
    ''' </summary>
    Public Function GetSingleSalesVoucherXML(ByVal CmpName As String, ByVal LedgerName As String, ByVal Status As String, ByVal Guid As String, ByVal MasterID As Integer, ByVal VDate As String, ByVal ServerIp As String, ByRef xmlout As String, Optional ByRef FullXML As String = "") As Boolean
        Dim Success As Boolean = False
        Try
            Dim objNode As MSXML2.IXMLDOMNode
            Dim Retrow As DataRow
            Dim strOut As String
            Dim strOutTally As String
            Dim strAr() As String
            Dim i As Integer = 0
            Dim iFields As Integer = 0
            Dim IVCheck As Integer = 0
            Dim j As Integer = 0
            Dim rts As New RTSlinkDLL.RTSlink
            rts.Init("RTSLINK-LICENSE-KEY")

            Dim iCount1 As Long = 0
            Dim strComp As String()
            Dim mapindex As String
            Dim dom2 As MSXML2.DOMDocument30
            Dim nodeList2 As MSXML2.IXMLDOMNodeList
            Dim MenuOutput As String

            If 1 = 1 Then
                Dim strSplitVal() As String = Guid.Split("$")
                Dim strExportVchXML As String = "<ENVELOPE><HEADER><TALLYREQUEST>Export Data</TALLYREQUEST></HEADER><BODY><EXPORTDATA><REQUESTDESC><STATICVARIABLES>" & IIf(CmpName <> "", "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>", "") & "<SVRTSGUID>" & strSplitVal(0) & "</SVRTSGUID></STATICVARIABLES><REPORTNAME>RTS C6JV5E VoucherRegister</REPORTNAME></REQUESTDESC></EXPORTDATA></BODY></ENVELOPE>"
                iCount1 = rts.Send(strExportVchXML.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
                If rts.GetResponse() = "" Then
                    xmlout = "<ERROR>Tally and Selected Company should be open. Please Check Again.</ERROR>"
                    Exit Function
                End If
                FullXML = rts.GetResponse()
                dom2 = New MSXML2.DOMDocument30
                With dom2
                    .async = False
                    If .loadXML(FullXML) Then

                        ' If no voucher carries that REMOTEID, selectSingleNode gives Nothing and
                        ' .xml throws, so the catch sets the error text and False.
                        Dim objNodeElement As MSXML2.IXMLDOMElement = dom2.selectSingleNode("/ENVELOPE/BODY/IMPORTDATA/REQUESTDATA/TALLYMESSAGE/VOUCHER[@REMOTEID='" & strSplitVal(0) & "']")
                        xmlout = objNodeElement.xml
                    End If
                End With
                ' This is reached whether or not the reply parsed. On a parse failure the result
                ' is True and xmlout keeps its incoming value.
                Success = True
            End If
        Catch ex As Exception
            Success = False
            xmlout = "<ERROR>Tally and Selected Company should be open. Please Check Again.</ERROR>"
        End Try
        Return Success
    End Function
    ''' <summary>
    ''' Nodes.Find searches every level by node key, not by visible text. Only the first match is
    ''' made bold and recolored, and no match changes nothing.
    ''' </summary>
    Public Function UpdateTreeView(ByVal SearchStr As String, ByRef ColorName As Color) As Boolean
        Dim whereclause As String = String.Empty
        whereclause = SearchStr
        Dim treeNodes As TreeNode() = MainMDIForm.TvCompany.Nodes.Find(SearchStr, True)

        If treeNodes.Length > 0 Then
            treeNodes(0).NodeFont = New Font(MainMDIForm.TvCompany.Font, FontStyle.Bold)
            treeNodes(0).ForeColor = ColorName
        End If
    End Function
    ''' <summary>
    ''' Works like UpdateTreeView, but the caller chooses the font style.
    ''' </summary>
    Public Function UpdateTreeViewDetail(ByVal SearchStr As String, ByRef ColorName As Color, ByRef Font_Style As FontStyle) As Boolean
        Dim whereclause As String = String.Empty
        whereclause = SearchStr
        Dim treeNodes As TreeNode() = MainMDIForm.TvCompany.Nodes.Find(SearchStr, True)
        If treeNodes.Length > 0 Then
            treeNodes(0).NodeFont = New Font(MainMDIForm.TvCompany.Font, Font_Style)
            treeNodes(0).ForeColor = ColorName
            treeNodes(0).Text = treeNodes(0).Text
        End If
    End Function
    ''' <summary>
    ''' The node's Tag holds the bare label. "Online" shows the label with "(Online)" on a second
    ''' line in bold black, and "Offline" shows the bare label in regular gray. Any other status,
    ''' for example "Busy", shows "label" then " (Busy)" in gray italic.
    ''' </summary>
    Public Function UpdateStatus(ByVal SearchStr As String, ByVal Status As String) As Boolean
        Dim whereclause As String = String.Empty
        whereclause = SearchStr
        Dim treeNodes As TreeNode() = MainMDIForm.TvCompany.Nodes.Find(SearchStr, True)

        If treeNodes.Length > 0 Then
            If Status = "Online" Then
                ' Each branch rewrites text, font and color only when the text would change.
                ' Repeated calls with the same status then create no new Font and cause no redraw.
                If treeNodes(0).Tag & Environment.NewLine & " (" & Status & ")" <> treeNodes(0).Text Then
                    treeNodes(0).Text = treeNodes(0).Tag & Environment.NewLine & " (" & Status & ")"
                    treeNodes(0).NodeFont = New Font(MainMDIForm.TvCompany.Font, FontStyle.Bold)
                    treeNodes(0).ForeColor = Color.Black
                End If
            ElseIf Status = "Offline" Then
                If treeNodes(0).Text <> treeNodes(0).Tag Then
                    treeNodes(0).Text = treeNodes(0).Tag
                    treeNodes(0).NodeFont = New Font(MainMDIForm.TvCompany.Font, FontStyle.Regular)
                    treeNodes(0).ForeColor = Color.Gray
                End If
            Else
                If treeNodes(0).Text <> treeNodes(0).Tag & Environment.NewLine & " (" & Status & ")" Then
                    treeNodes(0).Text = treeNodes(0).Tag & Environment.NewLine & " (" & Status & ")"
                    treeNodes(0).NodeFont = New Font(MainMDIForm.TvCompany.Font, FontStyle.Italic)
                    treeNodes(0).ForeColor = Color.Gray
                End If
            End If

        End If
    End Function
    ''' <summary>
    ''' Returns the first column of the first row whose ColName equals the trimmed CompanyName and
    ''' whose CompanyID equals CompID. It gives "" when no row matches or when Select throws, for
    ''' example on an unknown column name.
    ''' </summary>
    Public Function GetUserID(ByVal CompanyName As String, ByRef dtCompany As DataTable, ByVal ColName As String, ByVal CompID As String) As String
        Dim rstr As String = ""
        Try
            CompanyName = Trim(CompanyName)
            ' Single quotes are doubled for the filter syntax, so "A'1" becomes 'A''1'. CompID is
            ' matched untrimmed.
            Dim myrowarray() As DataRow = dtCompany.Select(ColName & "='" & Replace(CompanyName, "'", "''") & "' and CompanyID='" & Replace(CompID, "'", "''") & "'")
            If myrowarray.Length > 0 Then
                rstr = myrowarray(0)(0).ToString
            End If
        Catch ex As Exception
            rstr = ""
        End Try
        Return rstr
    End Function

    ''' <summary>
    ''' Same lookup as GetUserID, but the column is fixed to LedgerName, and the name is not
    ''' trimmed.
    ''' </summary>
    Public Function GetRoasterUserID(ByVal LedgerName As String, ByVal CompanyID As String, ByRef dtCmp As DataTable) As String
        Dim rstr As String = ""
        Try
            Dim myrowarray() As DataRow = dtCmp.Select("LedgerName='" & Replace(LedgerName, "'", "''") & "' and CompanyID='" & Replace(CompanyID, "'", "''") & "'")
            If myrowarray.Length > 0 Then
                rstr = myrowarray(0)(0).ToString
            End If
        Catch ex As Exception
            rstr = ""
        End Try
        Return rstr
    End Function
    ''' <summary>
    ''' Status is written as its decimal text into the chosen ledger entry's narration through the
    ''' Alter request. The result is True only when the server reports exactly one altered voucher.
    ''' </summary>
    Public Function UpdateVchStatus(ByVal CmpName As String, ByVal vDate As String, ByVal MasterID As String, ByVal Status As Integer, ByVal ServerIp As String, ByRef strout As String, ByVal Narration As String, ByVal GUID As String, ByVal LedgerName As String, Optional ByVal TagName As String = "") As Boolean
        Dim Success As Boolean = False
        Try
            Dim rts As New RTSlinkDLL.RTSlink
            rts.Init("RTSLINK-LICENSE-KEY")
            Dim iCount As Integer = 0
            Dim iChildCount As Integer = 0
            Dim iFieldCount As Integer = 0
            Dim iCmpID As Integer = 0
            Dim dom As MSXML2.DOMDocument30
            Dim iCount1 As Long = 0
            Dim objNode As MSXML2.IXMLDOMNode
            Dim objNodeElement As MSXML2.IXMLDOMElement
            Dim XMLTally As String = ""

            ' A failure while building returns False and leaves strout unchanged. The error text
            ' in XMLTally is not passed on.
            If GetSingleVoucherXML(CmpName, LedgerName, CStr(Status), GUID, MasterID, vDate, ServerIp, XMLTally, TagName) = False Then
                Return False
            End If
            ' The same entity lowering as in the export request is applied to the whole Alter
            ' request.
            iCount1 = rts.Send(XMLTally.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)

            If rts.GetResponse() = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            End If
            dom = New MSXML2.DOMDocument30
            With dom
                .async = False
                If .loadXML(rts.GetResponse()) Then
                    Dim AlertedNode As MSXML2.IXMLDOMElement = dom.selectSingleNode("/RESPONSE/ALTERED")
                    ' The node text is compared as a number. "1" succeeds, while "0" or any other
                    ' count reports Failed. A reply without ALTERED gives Nothing here, which
                    ' throws and ends in the catch message.
                    If AlertedNode.text = 1 Then
                        Success = True
                        strout = "Altered"
                    Else
                        Success = False
                        strout = "Failed"
                    End If
                Else
                    Success = False
                    strout = "Failed"
                End If
            End With
        Catch ex As Exception
            Success = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try
        Return Success
    End Function
End Module
