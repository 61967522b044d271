Option Strict Off
Option Explicit On

Imports MSXML2
Imports RTSlinkDLL

Partial Module ObjConMod
    ''' <summary>
    ''' Changes sales vouchers and party ledgers in Tally by building XML envelopes, sending each
    ''' through a new RTSLINK (Init, then Send, then GetResponse) to ServerIp, and parsing the reply
    ''' with an MSXML DOMDocument30. A status change first exports the voucher's MasterID by type
    ''' and number, picking the table through CheckTallyVersion, then imports an Alter with a
    ''' rebuilt narration. A description change instead alters the voucher XML got from
    ''' GetSingleSalesVoucherXML. Each update reads success from /RESPONSE/ALTERED in the import
    ''' reply. In the update functions, an empty reply or an exception gives False with the "Tally
    ''' and Selected Company should be open" message in strout.
    ''' </summary>
    Public Function UpdateSalesVchStatus(ByVal CmpName As String, ByVal vDate As String, ByVal MasterID As String, ByVal Status As String, ByVal ServerIp As String, ByRef strout As String, ByVal Narration As String, ByVal GUID As String, ByVal LedgerName As String, Optional ByVal VoucherType As String = "Sales") As Boolean
        ' The function value starts False, so every Exit Function below returns False whatever
        ' bReturn holds at that point.
        UpdateSalesVchStatus = False
        Dim bReturn As Boolean = False
        Try
            Dim objRTS As New RTSLINK()
            objRTS.Init("YOUR_RTSLINK_KEY")
            Dim i, j, k, l As Integer
            i = 0
            j = 0
            k = 0
            l = 0
            Dim lngRetVal As Long
            lngRetVal = 0
            Dim strXML As String
            ' The lookup uses vDate as both the from and to date and matches on voucher type and
            ' number. MasterID is compared with $VoucherNumber here. CheckTallyVersion makes its
            ' own round trip first: a version string containing "7.2" selects CompanyVouchers, and
            ' anything else, including an empty result, selects RtsAllVouchers.
            strXML = "<ENVELOPE>" & _
                                "	<HEADER>" & _
                                "		<TALLYREQUEST>Export Data</TALLYREQUEST>" & _
                                "	</HEADER>" & _
                                "	<BODY>" & _
                                "		<EXPORTDATA>" & _
                                "			<REQUESTDESC>" & _
                                "				<REPORTNAME>ODBC Report</REPORTNAME>" & _
                                "				<SQLREQUEST Type='General' Method='SQLExecute'>Select $MasterID from " & IIf(CheckTallyVersion(ServerIp).Contains("7.2"), "CompanyVouchers", "RtsAllVouchers") & " where $VoucherTypeName=""" & VoucherType & """ and $VoucherNumber=""" & MasterID & """</SQLREQUEST>" & _
                                "				<STATICVARIABLES>" & _
                                "                   <SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>" & _
                                "					<SVEXPORTFORMAT>$$SysName:XML</SVEXPORTFORMAT>" & _
                                "					<SVFROMDATE>" & vDate & "</SVFROMDATE>" & _
                                "					<SVTODATE>" & vDate & "</SVTODATE>" & _
                                "				</STATICVARIABLES>" & _
                                "			</REQUESTDESC>" & _
                                "			<REQUESTDATA/>" & _
                                "		</EXPORTDATA>" & _
                                "	</BODY>" & _
                            "</ENVELOPE>"

            ' ServerIp is used as the whole address, and no port is added here, unlike PullData.
            lngRetVal = objRTS.Send(strXML.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            If objRTS.GetResponse() = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            End If
            Dim xmlDoc As DOMDocument30
            xmlDoc = New DOMDocument30
            With xmlDoc
                .async = False
                If .loadXML(objRTS.GetResponse()) Then
                    Dim oNode2 As MSXML2.IXMLDOMNode
                    Dim oIXMLElement2 As MSXML2.IXMLDOMElement
                    ' Only the first COL of the first ROW is read, so when several vouchers match,
                    ' the first one returned is the one altered. A reply without any ROW ends in
                    ' the Catch message.
                    oNode2 = xmlDoc.selectSingleNode("/ENVELOPE/BODY/EXPORTDATARESPONSE/RESULTDATA/ROW/COL")
                    oIXMLElement2 = oNode2
                    ' strout now carries the exported master id, which becomes the TAGVALUE of the
                    ' alter request below.
                    If oNode2.text <> "" Then
                        bReturn = True
                        strout = oNode2.text
                    Else
                        bReturn = False
                        strout = ""
                        Exit Function
                    End If
                Else
                    bReturn = False
                    strout = "Failed"
                    Exit Function
                End If
            End With

            ' Only the text before the first Chr(255) is kept, and anything after it is dropped
            ' from the new narration. NewNarr holds at most the first five characters, which is
            ' the length of the longest marker, "***$$".
            Dim BaseNarr As String = Narration.Split(Chr(255))(0)
            Dim NewNarr As String
            NewNarr = BaseNarr
            If NewNarr <> "" Then
                NewNarr = NewNarr.Substring(0, IIf(NewNarr.Length < 5, NewNarr.Length, 5))
            End If
            ' The markers combine: "$$" keeps a leading "***", and "***" keeps a "$$" found at the
            ' start or after "***", so the result is "$$", "***" or "***$$". For example, Status
            ' "$$" on narration "***Paid" gives NewNarr "***$$" and, after the prefix strip below,
            ' "***$$Paid". Applying it again gives the same text.
            If Status = "$$" Then
                If Not NewNarr.StartsWith("***") Then
                    NewNarr = Status
                Else
                    NewNarr = "***" & Status
                End If
            ElseIf Status = "***" Then
                If Not NewNarr.StartsWith("$$") And Not NewNarr.StartsWith("***$$") Then
                    NewNarr = Status
                Else
                    NewNarr = Status & "$$"
                End If
            End If
            ' When Status is neither marker and the first five characters hold neither "$$" nor
            ' "***", nothing is altered, and True is returned because the lookup set bReturn.
            If (Not NewNarr.Contains("$$") And Not NewNarr.Contains("***")) Then Return bReturn
            ' The old markers are stripped, "***" before "$$", so the new markers replace them
            ' rather than being prepended to them.
            If BaseNarr.StartsWith("***") Then BaseNarr = BaseNarr.Substring(3)
            If BaseNarr.StartsWith("$$") Then BaseNarr = BaseNarr.Substring(2)

            ' The voucher is found by TAGNAME MasterID with the id exported above, and only DATE
            ' and NARRATION are sent in the alter.
            strXML = "<ENVELOPE>" & _
                "<HEADER>" & _
                    "<TALLYREQUEST>Import Data</TALLYREQUEST>" & _
                "</HEADER>" & _
                "<BODY>" & _
                    "<IMPORTDATA>" & _
                        "<REQUESTDESC>" & _
                            "<REPORTNAME>All Masters</REPORTNAME>" & _
                            "<STATICVARIABLES>" & _
                                "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>" & _
                            "</STATICVARIABLES>" & _
                        "</REQUESTDESC>" & _
                        "<REQUESTDATA>" & _
                          "<TALLYMESSAGE  xmlns:UDF=""TallyUDF"">" & _
                            "<VOUCHER DATE=""" & vDate & """ TAGNAME= ""MasterID"" TAGVALUE=""" & strout & """ Action=""Alter"" VCHTYPE= """ & VoucherType & """>" & _
                              "<DATE>" & vDate & "</DATE>" & _
                                 "<NARRATION>" & NewNarr & BaseNarr & "</NARRATION>" & _
                            "</VOUCHER>" & _
                        "</TALLYMESSAGE>" & _
                      "</REQUESTDATA>" & _
                    "</IMPORTDATA>" & _
                 "</BODY>" & _
             "</ENVELOPE>"

            lngRetVal = objRTS.Send(strXML.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            If objRTS.GetResponse() = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            End If
            xmlDoc = New DOMDocument30
            With xmlDoc
                .async = False
                If .loadXML(objRTS.GetResponse()) Then
                    Dim oIXMLElement As MSXML2.IXMLDOMElement
                    oIXMLElement = xmlDoc.selectSingleNode("/RESPONSE/ALTERED")
                    ' Under Option Strict Off the reply text is converted to a number for this
                    ' comparison, so only a value equal to 1 counts as success. A missing ALTERED
                    ' node or non-numeric text ends in the Catch.
                    If oIXMLElement.text = 1 Then
                        bReturn = True
                        strout = "Altered"
                    Else
                        bReturn = False
                        strout = "Failed"
                    End If
                Else
                    bReturn = False
                    strout = "Failed"
                End If
            End With
        Catch ex As Exception
            bReturn = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try
        UpdateSalesVchStatus = bReturn
    End Function
    ''' <summary>
    ''' Rewrites the BASICUSERDESCRIPTION.LIST of each inventory entry of one voucher and sends the
    ''' whole voucher back as an Alter, with MasterID as the TAGVALUE.
    ''' </summary>
    Public Function UpdateSalesVchDescription(ByVal CmpName As String, ByVal MasterID As String, ByVal Desc As String, ByVal ServerIp As String, ByRef strout As String, ByVal GUID As String, Optional ByVal VoucherType As String = "Sales") As Boolean
        UpdateSalesVchDescription = False
        Dim bReturn As Boolean = False
        Try
            Dim objRTS As New RTSLINK()
            objRTS.Init("YOUR_RTSLINK_KEY")
            Dim ItemDescGroups() As String
            Dim i, j, k, l As Integer
            i = 0
            j = 0
            k = 0
            l = 0
            Dim lngRetVal As Long
            lngRetVal = 0
            Dim strXML1, strXML, VoucherXml As String
            VoucherXml = ""
            ' The voucher XML is read from VoucherXml after this call. If it is still empty,
            ' loadXML below fails and the function returns False with "Failed".
            GetSingleSalesVoucherXML(CmpName, "", "", GUID, MasterID, "", ServerIp, VoucherXml, "")

            strXML1 = ""
            Dim VchDoc, DescDoc As DOMDocument30
            VchDoc = New DOMDocument30
            With VchDoc
                .async = False
                If .loadXML(VoucherXml) Then
                    Dim oNode As MSXML2.IXMLDOMNode
                    Dim oIXMLElement As MSXML2.IXMLDOMElement
                    ' The path is relative to the document, so VOUCHER must be the root element of
                    ' VoucherXml. Any other root leaves oNode as Nothing, and the code ends in the
                    ' Catch.
                    oNode = VchDoc.selectSingleNode("VOUCHER")
                    oIXMLElement = oNode
                    If oNode.text <> "" Then
                        bReturn = True
                        strout = oNode.text
                    Else
                        bReturn = False
                        strout = ""
                        Exit Function
                    End If
                Else
                    bReturn = False
                    strout = "Failed"
                    Exit Function
                End If
            End With

            ' Desc holds one group per inventory entry, in document order, separated by Chr(254),
            ' and "|" separates the lines within a group. For example, "A|B" & Chr(254) & "C"
            ' gives the first entry the lines A and B and the second entry the line C. Fewer
            ' groups than entries ends in the Catch at ItemDescGroups(i1), and extra groups are
            ' ignored.
            ItemDescGroups = Desc.Split(Chr(254))
            Dim InvNodeList As MSXML2.IXMLDOMNodeList

            DescDoc = New DOMDocument30
            Dim oNode2, oNode1, oNode3 As MSXML2.IXMLDOMNode
            InvNodeList = VchDoc.getElementsByTagName("ALLINVENTORYENTRIES.LIST")
            ' The alter request is dated with the text of the first DATE element in the voucher.
            Dim strDate As String = VchDoc.getElementsByTagName("DATE").item(0).text
            Dim sxml As String
            Dim i1 As Integer = 0
            For Each oNode2 In VchDoc.getElementsByTagName("ALLINVENTORYENTRIES.LIST")
                ' Group text is placed into the markup as it stands, so each group must be
                ' well-formed XML content for the list to load.
                sxml = "<BASICUSERDESCRIPTION.LIST  TYPE=""String""><BASICUSERDESCRIPTION>" & ItemDescGroups(i1).Replace("|", "</BASICUSERDESCRIPTION><BASICUSERDESCRIPTION>") & "</BASICUSERDESCRIPTION></BASICUSERDESCRIPTION.LIST>"
                DescDoc.loadXML(sxml)
                ' An existing description list is replaced, so its earlier lines are not kept. An
                ' entry without a list gets the new one appended at its end.
                If Not oNode2.selectSingleNode("BASICUSERDESCRIPTION.LIST") Is Nothing Then
                    oNode2.replaceChild(DescDoc.selectSingleNode("BASICUSERDESCRIPTION.LIST"), oNode2.selectSingleNode("BASICUSERDESCRIPTION.LIST"))
                Else
                    oNode2.appendChild(DescDoc.selectSingleNode("BASICUSERDESCRIPTION.LIST"))
                End If
                i1 += 1
            Next

            ' strout is reused to hold the markup of every child of the root VOUCHER, now carrying
            ' the new descriptions, without the VOUCHER tag itself. The envelope below supplies
            ' that tag with its own attributes.
            strout = ""
            For Each oNode1 In VchDoc.selectNodes("VOUCHER")
                If oNode1.hasChildNodes Then
                    For Each oNode3 In oNode1.childNodes
                        strout = strout & oNode3.xml
                    Next
                End If
            Next


            strXML = "<ENVELOPE>" & _
                "<HEADER>" & _
                    "<TALLYREQUEST>Import Data</TALLYREQUEST>" & _
                "</HEADER>" & _
                "<BODY>" & _
                    "<IMPORTDATA>" & _
                        "<REQUESTDESC>" & _
                            "<REPORTNAME>All Masters</REPORTNAME>" & _
                            "<STATICVARIABLES>" & _
                                "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>" & _
                            "</STATICVARIABLES>" & _
                        "</REQUESTDESC>" & _
                        "<REQUESTDATA>" & _
                          "<TALLYMESSAGE  xmlns:UDF=""TallyUDF"">" & _
                            "<VOUCHER DATE=""" & strDate & """ TAGNAME= ""MasterID"" TAGVALUE=""" & MasterID & """ Action=""Alter"" VCHTYPE= """ & VoucherType & """>" & strout & _
                            "</VOUCHER>" & _
                        "</TALLYMESSAGE>" & _
                      "</REQUESTDATA>" & _
                    "</IMPORTDATA>" & _
                 "</BODY>" & _
             "</ENVELOPE>"


            lngRetVal = objRTS.Send(strXML.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            If objRTS.GetResponse = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            End If
            VchDoc = New DOMDocument30
            With VchDoc
                .async = False
                If .loadXML(objRTS.GetResponse()) Then
                    Dim oIXMLElement As MSXML2.IXMLDOMElement
                    oIXMLElement = VchDoc.selectSingleNode("/RESPONSE/ALTERED")
                    ' Success again needs an ALTERED value equal to 1, and a missing node ends in
                    ' the Catch.
                    If oIXMLElement.text = 1 Then
                        bReturn = True
                        strout = "Altered"
                    Else
                        bReturn = False
                        strout = "Failed"
                    End If
                Else
                    bReturn = False
                    strout = "Failed"
                End If
            End With
        Catch ex As Exception
            bReturn = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try
        UpdateSalesVchDescription = bReturn
    End Function
    ''' <summary>
    ''' Returns the server's reply to an empty request with "Tally", "Server is Running" and the
    ''' RESPONSE tags removed (case-sensitive) and trimmed. For example, "&lt;RESPONSE&gt;Tally 7.2
    ''' Server is Running&lt;/RESPONSE&gt;" gives "7.2". An empty reply or a failure gives an empty
    ''' string.
    ''' </summary>
    Public Function CheckTallyVersion(ByVal ServerIp As String) As String
        CheckTallyVersion = ""
        Try
            Dim i, j, k, l As Integer

            Dim objRTS As New RTSLINK()
            objRTS.Init("YOUR_RTSLINK_KEY")
            i = 0
            j = 0
            k = 0
            l = 0
            Dim lngRetVal As Long
            lngRetVal = 0

            ' An empty body is sent only to get the server's status line.
            lngRetVal = objRTS.Send("", ServerIp)
            If objRTS.GetResponse() = "" Then
                CheckTallyVersion = ""
                Exit Function
            End If
            CheckTallyVersion = objRTS.GetResponse().Replace("Tally", "").Replace("Server is Running", "").Replace("<RESPONSE>", "").Replace("</RESPONSE>", "").Trim
        Catch ex As Exception
            CheckTallyVersion = ""
        End Try
    End Function
    ''' <summary>
    ''' Alters the ledger named PartyName in CmpName by setting its narration. Once a reply arrives,
    ''' strout receives the raw reply text whether or not the alter succeeded.
    ''' </summary>
    Public Function UpdatePartyStatus(ByVal CmpName As String, ByVal PartyName As String, ByVal Narration As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal Amount As String, ByRef strout As String) As Boolean

        UpdatePartyStatus = False
        Dim bReturn As Boolean = False
        Try
            Dim objRTS As New RTSLINK()
            objRTS.Init("YOUR_RTSLINK_KEY")
            VoucherType = "Receipt"
            Dim lngRtn As Long
            lngRtn = 0
            Dim strXML As String
            ' PartyName is used both as the NAME attribute that finds the ledger and as its
            ' NAME.LIST entry.
            strXML = "<ENVELOPE>" & _
                "<HEADER>" & _
                    "<TALLYREQUEST>Import Data</TALLYREQUEST>" & _
                "</HEADER>" & _
                "<BODY>" & _
                    "<IMPORTDATA>" & _
                        "<REQUESTDESC>" & _
                            "<REPORTNAME>All Masters</REPORTNAME>" & _
                            "<STATICVARIABLES>" & _
                                "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>" & _
                                 "</STATICVARIABLES>" & _
                        "</REQUESTDESC>" & _
                        "<REQUESTDATA>" & _
                          "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & _
                            "<LEDGER NAME=""" & PartyName & """ ACTION=""Alter""><NAME.LIST><NAME>" & PartyName & "</NAME></NAME.LIST><NARRATION>" & Narration & "</NARRATION></LEDGER>" & _
                          "</TALLYMESSAGE>" & _
                        "</REQUESTDATA>" & _
                     "</IMPORTDATA>" & _
                   "</BODY>" & _
                 "</ENVELOPE>"

            lngRtn = objRTS.Send(strXML.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            If objRTS.GetResponse = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            End If

            ' Unlike the voucher updates, a missing or non-numeric ALTERED gives False here
            ' instead of reaching the Catch.
            bReturn = TallyReplyAltered(objRTS.GetResponse())
            strout = objRTS.GetResponse()

        Catch ex As Exception
            bReturn = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try
        UpdatePartyStatus = bReturn
    End Function

    ''' <summary>True when a Tally import reply parses and reports ALTERED &gt; 0.</summary>
    Friend Function TallyReplyAltered(ByVal response As String) As Boolean
        ' Val reads the leading number of the text, so "1" or "2" gives True. "0", an empty node
        ' or text without a leading digit gives False, as does a reply that does not parse or has
        ' no ALTERED node.
        Dim doc As New DOMDocument30
        doc.async = False
        If Not doc.loadXML(response) Then Return False
        Dim node As IXMLDOMNode = doc.selectSingleNode("/RESPONSE/ALTERED")
        Return node IsNot Nothing AndAlso Val(node.text) > 0
    End Function
End Module
