' Builds XML request envelopes as strings and sends them to the accounting server at ServerIp
' through a new RTSlink object on each call. Replies are read with an MSXML DOM to export and
' alter vouchers and ledgers; the module also restyles company nodes in MainMDIForm.TvCompany and
' reads ids out of DataTables. For payment vouchers, UpdateVchStatus first calls
' GetSingleVoucherXML, which exports the voucher by its remote id and rewrites it into a complete
' alter envelope; UpdateVchStatus then sends that envelope and checks the ALTERED count in the
' reply. UpdateSalesVchStatus makes two round trips instead: an SQL export that turns a voucher
' number into its MasterID, then an alter keyed on that id. Each function catches its own
' exceptions and reports through a Boolean plus a ByRef string, and text values placed into
' envelopes pass through EscapeXmlValue.
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports MSXML2

Partial Module ObjConMod

    ''' <summary>
    ''' Guid is either a remote id alone or "remoteid$index". The part before the first "$" selects
    ''' the voucher, and the optional index picks which ledger entry receives Status as its
    ''' narration. On success xmlout becomes an Import Data envelope ready to send, and the incoming
    ''' xmlout is kept in front of the copied fields, which is why UpdateVchStatus passes an empty
    ''' string. MasterID and vDate are only written into that envelope; they play no part in finding
    ''' the voucher.
    ''' </summary>
    Public Function GetSingleVoucherXML(ByVal CmpName As String, ByVal LedgerName As String, ByVal Status As String, ByVal Guid As String, ByVal MasterID As String, vDate As String, ByVal ServerIp As String, ByRef xmlout As String) As Boolean
        Dim bRet As Boolean = False
        Dim xmlNode As IXMLDOMNode
        Dim DRedit As DataRow()
        Dim sp() As String
        Dim Vch As String = ""
        Dim InvId As Integer
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim m As Integer = 0
        Dim cnt As Integer = 0
        Dim CanVch As String = ""
        Dim RTSlinkObj As RTSlinkDLL.RTSlink
        Dim xmlDom As MSXML2.DOMDocument30
        Dim xmlnodelist As IXMLDOMNodeList
        Dim xmlDomcheck As MSXML2.DOMDocument30
        Dim nodecheck As IXMLDOMNodeList
        Dim IsInserted As Long = 0
        Dim xmlNodecheck As IXMLDOMNode

        Dim element As IXMLDOMElement

        Dim xmlparts As String
        Dim ParentID As String
        Dim djk As Integer
        Dim ledcnt As Integer = -1
        Try
            RTSlinkObj = New RTSlinkDLL.RTSlink
            RTSlinkObj.Init("YOUR-RTSLINK-KEY")
            InvId = 0
            i = 0
            j = 0
            k = 0
            m = 0
            IsInserted = 0

            ' Example: "V17$2" gives sp(0) = "V17" and sp(1) = "2"; a Guid with no "$" gives a
            ' one-element array and no entry index.
            sp = Guid.Split("$")

            ' The export asks for the named report filtered by SVRTSGUID = sp(0); the
            ' SVCURRENTCOMPANY element is left out entirely when CmpName is empty.
            xmlparts = "<ENVELOPE><HEADER><TALLYREQUEST>Export Data</TALLYREQUEST></HEADER><BODY><EXPORTDATA><REQUESTDESC><STATICVARIABLES>" & IIf(CmpName <> "", "<SVCURRENTCOMPANY>" & EscapeXmlValue(CmpName) & "</SVCURRENTCOMPANY>", "") & "<SVRTSGUID>" & EscapeXmlValue(sp(0)) & "</SVRTSGUID></STATICVARIABLES><REPORTNAME>RTS C6JV5E VoucherRegister</REPORTNAME></REQUESTDESC></EXPORTDATA></BODY></ENVELOPE>"
            IsInserted = RTSlinkObj.Send(xmlparts, ServerIp)
            ' An empty reply is taken to mean the server or company is not open; the Return inside
            ' the Try skips the bRet computation further down.
            If RTSlinkObj.GetResponse() = "" Then
                xmlout = "<ERROR>Tally and Selected Company should be open. Please Check Again.</ERROR>"
                Return False
            Else

                xmlDomcheck = New MSXML2.DOMDocument30Class
                With xmlDomcheck
                    .async = False
                    ' If the reply does not parse or no voucher matches, xmlout keeps its incoming
                    ' value and the function returns False.
                    If .loadXML(RTSlinkObj.GetResponse()) = True Then
                        xmlNodecheck = xmlDomcheck.selectSingleNode("/ENVELOPE/BODY/IMPORTDATA/REQUESTDATA/TALLYMESSAGE")
                        element = xmlNodecheck
                        ' Looks for VOUCHER elements whose REMOTEID attribute equals sp(0); only
                        ' the first match is used.
                        nodecheck = xmlDomcheck.getElementsByTagName("VOUCHER[@REMOTEID='" & sp(0) & "']")
                        ParentID = ""
                        If nodecheck.length > 0 Then
                            xmlDom = New MSXML2.DOMDocument30Class
                            xmlDom.async = False
                            ' Re-parsing the matched voucher as its own document means the
                            ' relative "VOUCHER/..." paths and the getElementsByTagName calls
                            ' below see only this voucher's entries.
                            xmlDom.loadXML(nodecheck.Item(0).xml)

                            ' Each field is copied as raw XML, tags included. A voucher missing
                            ' any of these elements makes selectSingleNode return Nothing, and the
                            ' .xml access then throws into the Catch.
                            xmlout = xmlout & xmlDom.selectSingleNode("VOUCHER/VOUCHERTYPENAME").xml
                            xmlout = xmlout & xmlDom.selectSingleNode("VOUCHER/DATE").xml
                            xmlout = xmlout & xmlDom.selectSingleNode("VOUCHER/EFFECTIVEDATE").xml
                            xmlout = xmlout & "<ISINVOICE>No</ISINVOICE>"
                            xmlout = xmlout & xmlDom.selectSingleNode("VOUCHER/VOUCHERNUMBER").xml
                            xmlout = xmlout & xmlDom.selectSingleNode("VOUCHER/NARRATION").xml

                            ' ledcnt stays -1 unless Guid had exactly two parts, and no loop index
                            ' is -1, so without an index no narration changes. Val turns a
                            ' non-numeric suffix into 0. Example: "V17$2" sets ledcnt to 2, so
                            ' only the third entry can take Status.
                            xmlnodelist = xmlDom.getElementsByTagName("ALLLEDGERENTRIES.LIST")
                            ledcnt = -1
                            If sp.Length = 2 Then
                                ledcnt = Val(sp(1))
                            End If
                            ' Each entry is rebuilt with four fields only. The nth match of each
                            ' "ALLLEDGERENTRIES.LIST/..." path is paired with the nth entry, which
                            ' holds only while every entry carries exactly one of each field; a
                            ' missing one yields Nothing and throws into the Catch.
                            For djk = 0 To xmlnodelist.length - 1
                                xmlout = xmlout & "<ALLLEDGERENTRIES.LIST>"
                                ' An entry changes only when its position equals ledcnt and its
                                ' ledger name matches LedgerName after both pass through
                                ' ConverToEncode. Status is written into the DOM first, so the
                                ' NARRATION copied below already holds the new text.
                                If ConverToEncode(xmlDom.getElementsByTagName("ALLLEDGERENTRIES.LIST/LEDGERNAME").item(djk).text) = ConverToEncode(LedgerName) And ledcnt = djk Then
                                    xmlDom.getElementsByTagName("ALLLEDGERENTRIES.LIST/NARRATION").item(djk).text = Status
                                End If
                                xmlout = xmlout & xmlDom.getElementsByTagName("ALLLEDGERENTRIES.LIST/ISDEEMEDPOSITIVE").item(djk).xml
                                ' ConverToEncode is applied here to the whole LEDGERNAME element
                                ' markup, tags included, not just its text.
                                xmlout = xmlout & ConverToEncode(xmlDom.getElementsByTagName("ALLLEDGERENTRIES.LIST/LEDGERNAME").item(djk).xml)
                                xmlout = xmlout & xmlDom.getElementsByTagName("ALLLEDGERENTRIES.LIST/AMOUNT").item(djk).xml
                                xmlout = xmlout & xmlDom.getElementsByTagName("ALLLEDGERENTRIES.LIST/NARRATION").item(djk).xml
                                xmlout = xmlout & "</ALLLEDGERENTRIES.LIST>"
                            Next

                            ' This replaces xmlout with the full alter request. The voucher is
                            ' matched on its VoucherNumber, using MasterID, as a Payment voucher.
                            ' MasterID is the voucher number as Tally shows it, leading zeros kept.
                            xmlout = "<ENVELOPE><HEADER><TALLYREQUEST>Import Data</TALLYREQUEST></HEADER><BODY><IMPORTDATA><REQUESTDESC><REPORTNAME>All Masters</REPORTNAME><STATICVARIABLES><SVCURRENTCOMPANY>" & EscapeXmlValue(CmpName) & "</SVCURRENTCOMPANY></STATICVARIABLES></REQUESTDESC><REQUESTDATA><TALLYMESSAGE  xmlns:UDF=""TallyUDF""><VOUCHER DATE=""" & EscapeXmlValue(vDate) & """ TAGNAME= ""VoucherNumber"" TAGVALUE=""" & EscapeXmlValue(MasterID) & """ Action=""Alter"" VCHTYPE= ""Payment"">" & xmlout & "</VOUCHER></TALLYMESSAGE></REQUESTDATA></IMPORTDATA></BODY></ENVELOPE>"


                        End If
                    End If
                End With
                xmlDomcheck = Nothing
            End If

            ' True only when at least one voucher matched; an unparsable reply leaves nodecheck as
            ' Nothing and gives False.
            bRet = (nodecheck IsNot Nothing AndAlso nodecheck.length > 0)
        Catch ex As Exception
            bRet = False
            xmlout = "<ERROR>Tally and Selected Company should be open. Please Check Again.</ERROR>"
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Sends the same export request as GetSingleVoucherXML and puts the matching VOUCHER element's
    ''' full markup in xmlout, overwriting the incoming value. Only sp(0) of Guid is used.
    ''' </summary>
    Public Function GetSingleSalesVoucherXML(ByVal CmpName As String, ByVal LedgerName As String, ByVal Status As String, ByVal Guid As String, ByVal MasterID As Int32, vDate As String, ByVal ServerIp As String, ByRef xmlout As String) As Boolean
        Dim bRet As Boolean = False
        Dim xmlNode As IXMLDOMNode
        Dim DRedit As DataRow()
        Dim sp() As String
        Dim Vch As String = ""
        Dim InvId As Integer
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim m As Integer = 0
        Dim cnt As Integer = 0
        Dim CanVch As String = ""
        Dim RTSlinkObj As RTSlinkDLL.RTSlink
        Dim xmlDom As MSXML2.DOMDocument30
        Dim xmlnodelist As IXMLDOMNodeList
        Dim xmlDomcheck As MSXML2.DOMDocument30
        Dim nodecheck As IXMLDOMNodeList
        Dim IsInserted As Long = 0
        Dim xmlNodecheck As IXMLDOMNode

        Dim element As IXMLDOMElement

        Dim xmlparts As String
        Dim ParentID As String

        Try
            RTSlinkObj = New RTSlinkDLL.RTSlink
            RTSlinkObj.Init("YOUR-RTSLINK-KEY")
            InvId = 0
            i = 0
            j = 0
            k = 0
            m = 0
            IsInserted = 0

            sp = Guid.Split("$")

            xmlparts = "<ENVELOPE><HEADER><TALLYREQUEST>Export Data</TALLYREQUEST></HEADER><BODY><EXPORTDATA><REQUESTDESC><STATICVARIABLES>" & IIf(CmpName <> "", "<SVCURRENTCOMPANY>" & EscapeXmlValue(CmpName) & "</SVCURRENTCOMPANY>", "") & "<SVRTSGUID>" & EscapeXmlValue(sp(0)) & "</SVRTSGUID></STATICVARIABLES><REPORTNAME>RTS C6JV5E VoucherRegister</REPORTNAME></REQUESTDESC></EXPORTDATA></BODY></ENVELOPE>"
            IsInserted = RTSlinkObj.Send(xmlparts, ServerIp)
            If RTSlinkObj.GetResponse() = "" Then
                xmlout = "<ERROR>Tally and Selected Company should be open. Please Check Again.</ERROR>"
                ' Exit Try skips the bRet assignment, so the function returns False with the error
                ' element in xmlout.
                Exit Try
            Else

                xmlDomcheck = New MSXML2.DOMDocument30Class
                With xmlDomcheck
                    .async = False
                    If .loadXML(RTSlinkObj.GetResponse()) = True Then
                        ' The voucher is located by a path rooted at TALLYMESSAGE. If none has the
                        ' REMOTEID, element is Nothing and reading .xml throws, so the Catch
                        ' returns False with the error text.
                        xmlNodecheck = xmlDomcheck.selectSingleNode("/ENVELOPE/BODY/IMPORTDATA/REQUESTDATA/TALLYMESSAGE/VOUCHER[@REMOTEID='" & sp(0) & "']")
                        element = xmlNodecheck
                        xmlout = element.xml
                    End If
                End With
                xmlDomcheck = Nothing
            End If

            ' Reached only when the reply was non-empty and nothing above threw.
            bRet = True
        Catch ex As Exception
            bRet = False
            xmlout = "<ERROR>Tally and Selected Company should be open. Please Check Again.</ERROR>"
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Nodes.Find with searchAllChildren True matches the Name key at any depth; the first hit is
    ''' made bold in ColorName, and nothing happens when no node has that key. The new font is
    ''' derived from the tree's own font, so only the style differs.
    ''' </summary>
    Public Function UpdateTreeView(ByVal SearchStr As String, ByRef ColorName As Color) As Boolean
        Dim tnFound() As TreeNode
        Dim SearchText As String = String.Empty
        SearchText = SearchStr
        tnFound = MainMDIForm.TvCompany.Nodes.Find(SearchStr, True)
        If tnFound.Length > 0 Then
            tnFound(0).NodeFont = New Font(MainMDIForm.TvCompany.Font, FontStyle.Bold)
            tnFound(0).ForeColor = ColorName
        End If
    End Function

    ''' <summary>
    ''' Same lookup as UpdateTreeView, but the caller chooses the font style as well as the colour.
    ''' </summary>
    Public Function UpdateTreeViewDetail(ByVal SearchStr As String, ByRef ColorName As Color, ByRef Font_Style As FontStyle) As Boolean
        Dim tnFound() As TreeNode
        Dim SearchText As String = String.Empty
        SearchText = SearchStr
        tnFound = MainMDIForm.TvCompany.Nodes.Find(SearchStr, True)
        If tnFound.Length > 0 Then
            tnFound(0).NodeFont = New Font(MainMDIForm.TvCompany.Font, Font_Style)
            tnFound(0).ForeColor = ColorName
            ' Assigning the text back to itself leaves it unchanged; it only runs the Text setter
            ' again after the font change.
            tnFound(0).Text = tnFound(0).Text
        End If
    End Function


    ''' <summary>
    ''' Tag holds the plain label, and the visible Text is that label plus, except for Offline, a
    ''' second line with the status in brackets. Example: Tag "Main" with Status "Online" gives
    ''' "Main", a newline, then " (Online)". Each branch compares first, so repeating the same
    ''' status creates no new Font and leaves the node alone.
    ''' </summary>
    Public Function UpdateStatus(ByVal SearchStr As String, ByVal Status As String) As Boolean

        Dim tnFound() As TreeNode
        Dim SearchText As String = String.Empty
        SearchText = SearchStr
        tnFound = MainMDIForm.TvCompany.Nodes.Find(SearchStr, True)
        If tnFound.Length > 0 Then
            ' Online shows the status line in bold black.
            If Status = "Online" Then
                If tnFound(0).Text <> tnFound(0).Tag & Environment.NewLine & " (" & Status & ")" Then
                    tnFound(0).Text = tnFound(0).Tag & Environment.NewLine & " (" & Status & ")"
                    tnFound(0).NodeFont = New Font(MainMDIForm.TvCompany.Font, FontStyle.Bold)
                    tnFound(0).ForeColor = Color.Black
                End If
            ElseIf Status = "Offline" Then
                If tnFound(0).Text <> tnFound(0).Tag Then
                    tnFound(0).Text = tnFound(0).Tag
                    tnFound(0).NodeFont = New Font(MainMDIForm.TvCompany.Font, FontStyle.Regular)
                    tnFound(0).ForeColor = Color.Gray
                End If
            Else
                If tnFound(0).Text <> tnFound(0).Tag & Environment.NewLine & " (" & Status & ")" Then
                    tnFound(0).Text = tnFound(0).Tag & Environment.NewLine & " (" & Status & ")"
                    tnFound(0).NodeFont = New Font(MainMDIForm.TvCompany.Font, FontStyle.Italic)
                    tnFound(0).ForeColor = Color.Gray
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns column 0 of the first row whose ColName column equals the trimmed CompanyName and
    ''' whose CompanyID equals CompID. Returns "" when nothing matches or the filter throws, for
    ''' example when ColName is not a column of dtCompany.
    ''' </summary>
    Public Function GetUserID(ByVal CompanyName As String, ByRef dtCompany As DataTable, ByVal ColName As String, CompID As String) As String
        GetUserID = ""
        Dim dr() As DataRow
        Try
            CompanyName = Trim(CompanyName)
            ' Doubling single quotes keeps a name such as "A'B" inside the quoted filter literal
            ' as 'A''B'.
            dr = dtCompany.Select(ColName & "='" & Replace(CompanyName, "'", "''") & "' and CompanyID='" & CompID & "'")
            If dr.Length > 0 Then
                GetUserID = dr(0)(0).ToString
            End If
        Catch ex As Exception
            GetUserID = ""
        End Try
    End Function
    ''' <summary>
    ''' Same lookup as GetUserID with the column fixed to LedgerName and no trimming; returns column
    ''' 0 of the first match or "".
    ''' </summary>
    Public Function GetRoasterUserID(ByVal LedgerName As String, ByVal CompanyID As String, ByRef dtCmp As DataTable) As String
        GetRoasterUserID = ""
        Dim dr() As DataRow
        Try
            dr = dtCmp.Select("LedgerName='" & Replace(LedgerName, "'", "''") & "' and CompanyID='" & CompanyID & "'")
            If dr.Length > 0 Then
                GetRoasterUserID = dr(0)(0).ToString
            End If
        Catch ex As Exception
            GetRoasterUserID = ""
        End Try
    End Function

    ''' <summary>
    ''' Status is an Int32 passed to GetSingleVoucherXML's String parameter, so its decimal text (3
    ''' becomes "3") is what lands in the chosen entry's narration. strout ends as "Altered",
    ''' "Failed" or the error message, except when the lookup itself fails.
    ''' </summary>
    Public Function UpdateVchStatus(ByVal CmpName As String, ByVal vDate As String, ByVal MasterID As String, ByVal Status As Int32, ByVal ServerIp As String, ByRef strout As String, ByVal Narration As String, ByVal GUID As String, ByVal LedgerName As String) As Boolean
        Dim bRet As Boolean = False
        Dim xmlNode As IXMLDOMNode
        Dim DRedit As DataRow()
        Dim Vch As String = ""
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim m As Integer = 0
        Dim CanVch As String = ""
        Dim RTSlinkObj As RTSlinkDLL.RTSlink
        Dim xmlDom As MSXML2.DOMDocument30
        Dim IsInserted As Long = 0
        Dim element As IXMLDOMElement
        Dim xmlparts As String

        Try
            RTSlinkObj = New RTSlinkDLL.RTSlink
            RTSlinkObj.Init("YOUR-RTSLINK-KEY")
            i = 0
            j = 0
            k = 0
            m = 0
            IsInserted = 0
            xmlparts = ""

            ' xmlparts starts empty so the returned value is only the alter envelope. If the
            ' lookup fails, Exit Try returns False and strout keeps its incoming value; the error
            ' text left in xmlparts is not copied.
            If GetSingleVoucherXML(CmpName, LedgerName, Status, GUID, MasterID, vDate, ServerIp, xmlparts) = False Then
                bRet = False
                Exit Try
            End If

            ' Sends the envelope built above, which alters the Payment voucher matched by voucher
            ' number MasterID.
            IsInserted = RTSlinkObj.Send(xmlparts, ServerIp)
            If RTSlinkObj.GetResponse() = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
            Else

                xmlDom = New MSXML2.DOMDocument30Class
                With xmlDom
                    .async = False
                    If .loadXML(RTSlinkObj.GetResponse()) = True Then
                        ' The import reply's ALTERED count decides success; if that element is
                        ' absent, element is Nothing and reading .text throws into the Catch.
                        xmlNode = xmlDom.selectSingleNode("/RESPONSE/ALTERED")
                        element = xmlNode
                        ' The node text is compared with the number 1 by numeric conversion, so
                        ' "1" means exactly one voucher altered. Any other count gives "Failed",
                        ' and non-numeric text throws into the Catch.
                        If element.text = 1 Then
                            bRet = True
                            strout = "Altered"
                        Else
                            bRet = False
                            strout = "Failed"
                        End If

                    Else
                        bRet = False
                        strout = "Failed"
                    End If
                End With
                xmlDom = Nothing
            End If

        Catch ex As Exception
            bRet = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Alters the narration of the voucher identified by VoucherType and voucher number MasterID,
    ''' in two round trips. strout carries the looked-up MasterID between the steps before it is
    ''' overwritten with "Altered" or "Failed". If no id is found, the function returns False with
    ''' strout "".
    ''' </summary>
    Public Function UpdateSalesVchStatus(ByVal CmpName As String, ByVal vDate As String, ByVal MasterID As String, ByVal Status As String, ByVal ServerIp As String, ByRef strout As String, ByVal Narration As String, ByVal GUID As String, ByVal LedgerName As String, Optional ByVal VoucherType As String = "Sales") As Boolean
        Dim bRet As Boolean = False
        Dim xmlNode As IXMLDOMNode
        Dim DRedit As DataRow()
        Dim Vch As String = ""
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim m As Integer = 0
        Dim CanVch As String = ""
        Dim RTSlinkObj As RTSlinkDLL.RTSlink
        Dim xmlDom As MSXML2.DOMDocument30
        Dim IsInserted As Long = 0
        Dim element As IXMLDOMElement
        Dim xmlparts As String

        Try
            RTSlinkObj = New RTSlinkDLL.RTSlink
            RTSlinkObj.Init("YOUR-RTSLINK-KEY")
            i = 0
            j = 0
            k = 0
            m = 0
            IsInserted = 0
            ' The tabs are only layout inside the request. The ODBC Report export runs the SQL
            ' text over a fixed, wide date range and returns the internal MasterID of the voucher
            ' whose type name and number match.
            xmlparts = "<ENVELOPE>" & _
                       vbTab & "<HEADER>" & _
                       vbTab & vbTab & "<TALLYREQUEST>Export Data</TALLYREQUEST>" & _
                       vbTab & "</HEADER>" & _
                       vbTab & "<BODY>" & _
                       vbTab & vbTab & "<EXPORTDATA>" & _
                       vbTab & vbTab & vbTab & "<REQUESTDESC>" & _
                       vbTab & vbTab & vbTab & vbTab & "<REPORTNAME>ODBC Report</REPORTNAME>" & _
                       vbTab & vbTab & vbTab & vbTab & "<SQLREQUEST Type='General' Method='SQLExecute'>Select $MasterID from CompanyVouchers where $VoucherTypeName=""" & EscapeXmlValue(VoucherType) & """ and $VoucherNumber=""" & EscapeXmlValue(MasterID) & """</SQLREQUEST>" & _
                       vbTab & vbTab & vbTab & vbTab & "<STATICVARIABLES>" & _
                       "                   <SVCURRENTCOMPANY>" & EscapeXmlValue(CmpName) & "</SVCURRENTCOMPANY>" & _
                       vbTab & vbTab & vbTab & vbTab & vbTab & "<SVEXPORTFORMAT>$$SysName:XML</SVEXPORTFORMAT>" & _
                       vbTab & vbTab & vbTab & vbTab & vbTab & "<SVFROMDATE>19800401</SVFROMDATE>" & _
                       vbTab & vbTab & vbTab & vbTab & vbTab & "<SVTODATE>20500331</SVTODATE>" & _
                       vbTab & vbTab & vbTab & vbTab & "</STATICVARIABLES>" & _
                       vbTab & vbTab & vbTab & "</REQUESTDESC>" & _
                       vbTab & vbTab & vbTab & "<REQUESTDATA/>" & _
                       vbTab & vbTab & "</EXPORTDATA>" & _
                       vbTab & "</BODY>" & _
                       "</ENVELOPE>"

            IsInserted = RTSlinkObj.Send(xmlparts, ServerIp)
            If RTSlinkObj.GetResponse() = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Return False
            Else

                xmlDom = New MSXML2.DOMDocument30Class
                With xmlDom
                    .async = False
                    If .loadXML(RTSlinkObj.GetResponse()) = True Then
                        ' Only the first ROW/COL is read, so if several vouchers share type and
                        ' number the first returned id is used. With no row, xmlNode is Nothing
                        ' and the .text access throws into the Catch.
                        xmlNode = xmlDom.selectSingleNode("/ENVELOPE/BODY/EXPORTDATARESPONSE/RESULTDATA/ROW/COL")
                        element = xmlNode
                        ' An empty id ends the function with False and strout "" before any alter
                        ' is sent.
                        If xmlNode.text <> "" Then
                            bRet = True
                            strout = xmlNode.text
                        Else
                            bRet = False
                            strout = ""
                            Exit Try
                        End If

                    Else
                        bRet = False
                        strout = "Failed"
                        Exit Try
                    End If
                End With
                xmlDom = Nothing
            End If
            ' The second request alters by TAGNAME MasterID using the id read above and sets only
            ' DATE and NARRATION. Narration is cut at the first ChrW(255) and prefixed with "***";
            ' e.g. "Paid" & ChrW(255) & "ref" becomes "***Paid".
            xmlparts = "<ENVELOPE><HEADER><TALLYREQUEST>Import Data</TALLYREQUEST></HEADER><BODY><IMPORTDATA><REQUESTDESC><REPORTNAME>All Masters</REPORTNAME><STATICVARIABLES><SVCURRENTCOMPANY>" & EscapeXmlValue(CmpName) & "</SVCURRENTCOMPANY></STATICVARIABLES></REQUESTDESC><REQUESTDATA><TALLYMESSAGE  xmlns:UDF=""TallyUDF""><VOUCHER DATE=""" & EscapeXmlValue(vDate) & """ TAGNAME= ""MasterID"" TAGVALUE=""" & EscapeXmlValue(strout) & """ Action=""Alter"" VCHTYPE= """ & EscapeXmlValue(VoucherType) & """><DATE>" & EscapeXmlValue(vDate) & "</DATE><NARRATION>***" & EscapeXmlValue(Narration.Split(ChrW(255))(0)) & "</NARRATION></VOUCHER></TALLYMESSAGE></REQUESTDATA></IMPORTDATA></BODY></ENVELOPE>"
            IsInserted = RTSlinkObj.Send(xmlparts, ServerIp)
            If RTSlinkObj.GetResponse() = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Return False
            Else

                xmlDom = New MSXML2.DOMDocument30Class
                With xmlDom
                    .async = False
                    If .loadXML(RTSlinkObj.GetResponse()) = True Then
                        xmlNode = xmlDom.selectSingleNode("/RESPONSE/ALTERED")
                        element = xmlNode
                        ' Same numeric check as UpdateVchStatus: only an ALTERED count of 1 gives
                        ' True and "Altered".
                        If element.text = 1 Then
                            bRet = True
                            strout = "Altered"
                        Else
                            bRet = False
                            strout = "Failed"
                        End If

                    Else
                        bRet = False
                        strout = "Failed"
                    End If
                End With
                xmlDom = Nothing
            End If

        Catch ex As Exception
            bRet = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Alters the ledger named PartyName, setting its NARRATION. Success means only that the server
    ''' sent a non-empty reply; strout then holds the raw reply text, which is not parsed for an
    ''' ALTERED count, so callers must inspect it themselves.
    ''' </summary>
    Public Function UpdatePartyStatus(ByVal CmpName As String, ByVal PartyName As String, ByVal Narration As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal Amount As String, ByRef strout As String) As Boolean
        Dim bRet As Boolean = False

        Dim RTSlinkObj As RTSlinkDLL.RTSlink

        Dim xmlparts As String

        Try
            RTSlinkObj = New RTSlinkDLL.RTSlink
            RTSlinkObj.Init("YOUR-RTSLINK-KEY")
            VoucherType = "Receipt"
            Dim IsInserted As Long = 0

            ' The ledger is addressed by its NAME attribute with ACTION Alter. NAME.LIST repeats
            ' the same name, and NARRATION is the only other field sent.
            xmlparts = "<ENVELOPE><HEADER><TALLYREQUEST>Import Data</TALLYREQUEST></HEADER><BODY><IMPORTDATA><REQUESTDESC><REPORTNAME>All Masters</REPORTNAME><STATICVARIABLES><SVCURRENTCOMPANY>" & EscapeXmlValue(CmpName) & "</SVCURRENTCOMPANY></STATICVARIABLES></REQUESTDESC><REQUESTDATA><TALLYMESSAGE xmlns:UDF=""TallyUDF""><LEDGER NAME=""" & EscapeXmlValue(PartyName) & """ ACTION=""Alter""><NAME.LIST><NAME>" & EscapeXmlValue(PartyName) & "</NAME></NAME.LIST><NARRATION>" & EscapeXmlValue(Narration) & "</NARRATION></LEDGER></TALLYMESSAGE></REQUESTDATA></IMPORTDATA></BODY></ENVELOPE>"
            IsInserted = RTSlinkObj.Send(xmlparts, ServerIp)
            If RTSlinkObj.GetResponse() = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
            Else
                bRet = True
                strout = RTSlinkObj.GetResponse()
            End If

        Catch ex As Exception
            bRet = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Returns "" for Nothing; otherwise SecurityElement.Escape replaces &amp;, &lt;, &gt;, " and '
    ''' with entity references, e.g. "A&amp;B" becomes "A&amp;amp;B". Because both quote kinds are
    ''' escaped, the result fits in element text and in double-quoted attributes alike.
    ''' </summary>
    Private Function EscapeXmlValue(ByVal value As String) As String
        If value Is Nothing Then
            Return ""
        End If
        Return System.Security.SecurityElement.Escape(value)
    End Function

End Module
