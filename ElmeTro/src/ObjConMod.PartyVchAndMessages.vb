Imports System.Xml
Imports Microsoft.Office.Interop
Imports System.Security.Cryptography
Imports System.Threading
Imports agsXMPP
Imports agsXMPP.xml.Dom
Imports System.Collections.Generic
Imports agsXMPP.protocol.iq.version
Imports agsXMPP.protocol.iq.disco
Imports System.Xml.Serialization
Imports agsXMPP.protocol
Imports ElmeTro.agsXMPP.protocol.iq.register
Imports ElmeTro.agsXMPP.Xml.Dom
Imports System.Net.Mail
Imports ElmeTro.RTSSessionClass
Imports MSXML2

Partial Module ObjConMod

    ''' <summary>
    ''' Splits the comma-separated list, turns each piece into a number with Val (its leading
    ''' numeric text, or 0 if there is none) and adds them up. For example, "12.5,abc,3" gives 12.50
    ''' + 0 + 3.00 = 15.5. On any exception the loop stops and the running total so far is returned,
    ''' so a null argument returns 0.
    ''' </summary>
    Public Function GetTotalAmount(ByVal aryAmount As String) As Double
        Dim Amount As Double = 0
        Try
            Dim vals() As String = aryAmount.Split(",")
            For i As Integer = 0 To vals.Length - 1
                ' Format rounds each piece to two decimals as text, and the += converts it back to
                ' Double, so rounding happens per item before summing.
                Amount += Format(Val(vals(i)), "0.00")
            Next
        Catch ex As Exception
        End Try
        Return Amount
    End Function
    Public Function SendNotification(ByVal OutMessage As String, ByRef SendFrom As String, ByRef Sendto As String, ByVal Pwd As String) As Boolean
        Try
            ' The JSON request is built by string concatenation, and only the message goes through
            ' JsonText. The whole payload is encrypted with EncryptWithKey and encKey before
            ' WRequestNew posts it to ApiUrl.
            Dim Auth As String = " {""reqtype"":""sendnotification"",""userid"":""" & SendFrom & """,""passwd"":""" & Pwd & """,""message"":""" & JsonText(OutMessage) & """,""receiveraccid"":""" & Sendto & """}"
            Dim Reply As String = WRequestNew(ApiUrl, "POST", EncryptWithKey(Auth, encKey))
            ' Success means a non-empty reply that does not begin with the "An error occurred: "
            ' prefix. If an exception occurs before this line, the function returns its default
            ' value, False.
            SendNotification = Reply <> "" AndAlso Not Reply.StartsWith("An error occurred: ")
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Sends a raw XML chat stanza with a delivery-receipt request, and uses the agsXMPP Message
    ''' object only to generate an id. Text longer than 4000 characters sent to a recipient whose
    ''' user part is not numeric is split into 4000-character parts. The result is True only if the
    ''' connection was authenticated when the last stanza was sent.
    ''' </summary>
    Public Function SendXmppMessage(ByVal OutMessage As String, ByRef xmppConnection As XmppClientConnection, ByRef SendFrom As Jid, ByRef Sendto As Jid, Optional ByRef vtype As String = "Notification") As Boolean
        Dim i As Integer = 0
        Try

            SendXmppMessage = False
            Dim mssg As New agsXMPP.protocol.client.Message
            mssg.GenerateId()
            mssg.Body = OutMessage
            mssg.Type = agsXMPP.protocol.client.MessageType.chat

            ' One millisecond timestamp is shared by every part, so all parts carry the same group
            ' key, which is iDate followed by mssg.Id.
            Dim iDate As String = Format(Date.Now, "yyyyMMddHHmmssfff")

            ' Both sides of And are always evaluated. Any exception they raise lands in the Catch
            ' and returns False.
            If OutMessage.Length > 4000 And Not IsNumeric(Sendto.User.ToString) Then
                Dim j As Integer = 0
                ' This is the number of parts, rounded up. For example, 9000 characters gives
                ' 2.25, which becomes 3 parts, while exactly 8000 characters gives 2.0 and stays
                ' 2.
                Dim lCount As Double = OutMessage.Length / 4000
                If lCount - Math.Floor(lCount) > 0 Then
                    lCount = Math.Floor(lCount) + 1
                End If
                Dim OutStr As String = ""
                ' i counts the characters already taken. Tracing 9000 characters: part 0 takes
                ' 0–3999 and i becomes 4000; part 1 takes 4000–7999 and i becomes 8000; part 2
                ' takes the remaining 1000 from offset 8000.
                For j = 0 To Convert.ToInt32(lCount) - 1
                    If OutMessage.Length - i >= 4000 Then
                        OutStr = OutMessage.Substring(j * 4000, 4000)
                        i += OutStr.Length
                    Else
                        OutStr = OutMessage.Substring(j * 4000, OutMessage.Length - i)
                    End If

                    ' Each part's id and thread are the group key followed by the part index. The
                    ' escaped chunk is followed by the text "MultipartMsg=part/total/groupkey" and
                    ' a literal `"}`, for example "MultipartMsg=2/3/…".
                    Dim xml As String = "<message id=""" & iDate & mssg.Id & Convert.ToDouble(j) & """ to=""" & Sendto.Bare & """ from=""" & SendFrom.Bare & """ type=""chat""><body>" & System.Security.SecurityElement.Escape(OutStr) & "MultipartMsg=" & j + 1 & "/" & Convert.ToInt32(lCount) & "/" & iDate & mssg.Id & """}</body><thread>" & iDate & mssg.Id & Convert.ToDouble(j) & "</thread><request xmlns=""urn:xmpp:receipts""></request></message>"
                    ' If authentication drops partway through, the parts already sent stay sent
                    ' and the function returns False at once.
                    If xmppConnection.Authenticated = True Then
                        xmppConnection.Send(xml)
                        SendXmppMessage = True
                    Else
                        SendXmppMessage = False
                        Exit Function
                    End If
                Next
            Else
                ' A single stanza has no part suffix: its id and thread are both the timestamp
                ' followed by mssg.Id.
                Dim xml As String = "<message id=""" & iDate & mssg.Id & """ to=""" & Sendto.Bare & """ from=""" & SendFrom.Bare & """ type=""chat""><body>" & System.Security.SecurityElement.Escape(OutMessage) & "</body><thread>" & iDate & mssg.Id & "</thread><request xmlns=""urn:xmpp:receipts""></request></message>"

                If xmppConnection.Authenticated = True Then
                    xmppConnection.Send(xml)
                    SendXmppMessage = True
                Else
                    SendXmppMessage = False
                End If
            End If

        Catch ex As Exception
            SendXmppMessage = False
        End Try
    End Function

    ''' <summary>
    ''' Asks Tally for the Voucher Register over RTSlink, parses the reply with MSXML and adds one
    ''' row to dt per ledger entry (except the last) of each voucher. Only vouchers whose party
    ''' ledger maps to a node in the company tree are used. dt is cleared and its columns are
    ''' rebuilt. Returns False with a message in strout if the response is empty or cannot be
    ''' parsed, or if an exception occurs. Returns False with strout unchanged if Tally reports a
    ''' LINEERROR.
    ''' </summary>
    Public Function GetPartyVch(ByVal CmpName As String, ByVal SelectFields As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal LedgerName As String, ByRef dt As DataTable, ByRef strout As String, ByVal FrmDate As String, ByVal ToDate As String, ByVal UserID As String, ByRef dtBank As DataTable) As Boolean
        GetPartyVch = False
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim m As Integer = 0

        Try
            dt.Rows.Clear()
            dt.Columns.Clear()
            Dim xTinyObj As New RTSlinkDLL.RTSlink
            ' The RTSlink object must be initialised with a key before Send is called.
            xTinyObj.Init("RTSLINK_LICENSE_KEY")
            Dim l As Long = 0

            ' Period, company and voucher-type variables are added only when their arguments are
            ' non-empty, so Tally's own defaults apply otherwise.
            Dim strXML As String = "<ENVELOPE>" & _
                  "<HEADER>" & _
                    "<TALLYREQUEST>Export Data</TALLYREQUEST>" & _
                  "</HEADER>" & _
                  "<BODY>" & _
                    "<EXPORTDATA>" & _
                      "<REQUESTDESC>" & _
                        "<STATICVARIABLES>" & _
                          "<!--Specify the Period here-->" & _
                          IIf(FrmDate <> "", "<SVFROMDATE>" & FrmDate & "</SVFROMDATE>", "") & IIf(ToDate <> "", "<SVTODATE>" & ToDate & "</SVTODATE>", "") & IIf(CmpName <> "", "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>", "") & _
                          IIf(VoucherType <> "", "<VOUCHERTYPENAME>" & VoucherType & "</VOUCHERTYPENAME>", "") & "<!--Display Stock Item details-->" & "<DBINVEXPLODEFLAG>Yes</DBINVEXPLODEFLAG>" & _
                          "<!--Specify the Report FORMAT here-->" & "<SVEXPORTFORMAT>$$SysName:XML</SVEXPORTFORMAT>" & _
                        "</STATICVARIABLES>" & _
                          "<!--Specify the Report Name here-->" & "<REPORTNAME>Voucher Register</REPORTNAME>" & _
                      "</REQUESTDESC>" & _
                    "</EXPORTDATA>" & _
                  "</BODY>" & _
                "</ENVELOPE>"

            ' Rewrites the uppercase entity spellings &AMP; and &APOS; to their lowercase forms
            ' before sending, in case the request text was uppercased.
            l = xTinyObj.Send(strXML.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            If xTinyObj.GetResponse() = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            End If
            If xTinyObj.GetResponse().Contains("<LINEERROR>") Then
                Exit Function
            End If

            'Create all the column of Datatable that will be shown in Item Grid
            Dim arrfld() As String = SelectFields.Split(",")
            ' Split always returns at least one element, so the caller's columns are always added.
            ' If a name in SelectFields repeats one of the nine fixed columns, Add throws and the
            ' call fails through the outer Catch.
            If arrfld.Length > 0 Then
                For m = 0 To arrfld.Length - 1
                    dt.Columns.Add(arrfld(m), GetType(System.String))
                Next
                dt.Columns.Add("PARENT", GetType(System.String))
                dt.Columns.Add("TRANSBY", GetType(System.String))
                dt.Columns.Add("CHNO", GetType(System.String))
                dt.Columns.Add("CHDATE", GetType(System.String))
                dt.Columns.Add("PARTYLEDGERNAME", GetType(System.String))
                dt.Columns.Add("VOUCHERTYPENAME", GetType(System.String))
                dt.Columns.Add("NARRATION1", GetType(System.String))
                dt.Columns.Add("DEBITTO", GetType(System.String))
                dt.Columns.Add("MASTERID", GetType(System.String))
                ' After the For loop, m equals the number of selected fields, so adding 9 makes m
                ' the total column count. For example, "DATE,AMOUNT" gives m = 11. This count
                ' bounds the field loop below, and m - 3 then indexes the NARRATION1 column.
                m = m + 9
            End If

            Dim RegisterDoc As New DOMDocument30()

            With RegisterDoc
                .async = False
                If (Not (.loadXML(xTinyObj.GetResponse()))) Then
                    strout = strout & "Parse Error: " & .parseError.reason & .parseError.srcText
                    Exit Function
                Else
                    Dim masterData As IXMLDOMNode
                    masterData = RegisterDoc.selectSingleNode("/ENVELOPE/BODY/IMPORTDATA/REQUESTDATA/TALLYMESSAGE")
                    Dim BODY As IXMLDOMElement = masterData
                    Dim xn As MSXML2.IXMLDOMNodeList
                    xn = RegisterDoc.getElementsByTagName("VOUCHER[@ACTION='Create']")
                    Dim FieldName As String = ""
                    If xn.length > 0 Then
                        For i = 0 To xn.length - 1
                            Dim VchDoc As New DOMDocument30()
                            VchDoc.async = False
                            ' Each voucher is reloaded into its own document. This scopes
                            ' getElementsByTagName to that voucher's own ledger entries and lets
                            ' "VOUCHER/PARTYLEDGERNAME" resolve from the new root.
                            VchDoc.loadXML(xn.item(i).xml)

                            Dim xn2 As MSXML2.IXMLDOMNodeList
                            xn2 = VchDoc.getElementsByTagName("ALLLEDGERENTRIES.LIST")

                            ' The last ALLLEDGERENTRIES.LIST never becomes a row; it only supplies
                            ' DEBITTO and PARENT. For example, a voucher with 3 entries gives rows
                            ' for entries 0 and 1, and a voucher with one entry gives no rows.
                            For j = 0 To xn2.length - 2

                                Dim dr As DataRow
                                ' A row is built only if the tree, searching all descendants, has
                                ' a node keyed UserID & "#" & the id that GetUserID returns for
                                ' the voucher's party ledger.
                                If MainMDIForm.TvCompany.Nodes.Find(UserID & "#" & GetUserID(VchDoc.selectSingleNode("VOUCHER/PARTYLEDGERNAME").text, dtRoaster, "LedgerName", UserID), True).Length > 0 Then
                                    dr = dt.NewRow()
                                    ' Every column is filled in order, and its name decides where
                                    ' the value comes from: the current ledger entry, the last
                                    ' entry, the whole voucher or a further Tally lookup.
                                    For k = 0 To m - 1
                                        FieldName = dt.Columns.Item(k).ColumnName
                                        If FieldName.ToUpper = "AMOUNT" Or FieldName.ToUpper = "LEDGERNAME" Then
                                            ' IIf evaluates both branches, and both read the same
                                            ' child named by FieldName. AMOUNT is stored as an
                                            ' absolute value, so Tally's debit/credit sign is
                                            ' dropped.
                                            dr(k) = IIf(FieldName.ToUpper = "AMOUNT", Math.Abs(Val(xn2.item(j).selectNodes(FieldName).item(0).text)), xn2.item(j).selectNodes(FieldName).item(0).text)
                                        ElseIf FieldName.ToUpper = "PARENT" Then
                                            ' Makes an extra Tally request for every row to find
                                            ' the group of the last entry's ledger. ServerIp must
                                            ' be in "host:port" form.
                                            dr(k) = GetParent(CmpName, xn2.item(xn2.length - 1).selectNodes("LEDGERNAME").item(0).text, ServerIp.Split(":")(0), ServerIp.Split(":")(1))
                                        ElseIf FieldName.ToUpper = "TRANSBY" Then
                                            ' The bank details are read from the first matching
                                            ' node anywhere in the voucher, so every row of one
                                            ' voucher gets the same TRANSBY, CHNO and CHDATE.
                                            If xn.item(i).selectNodes("ALLLEDGERENTRIES.LIST/BANKALLOCATIONS.LIST/TRANSACTIONTYPE").length > 0 Then
                                                dr(k) = xn.item(i).selectNodes("ALLLEDGERENTRIES.LIST/BANKALLOCATIONS.LIST/TRANSACTIONTYPE").item(0).text
                                            Else
                                                dr(k) = ""
                                            End If
                                        ElseIf FieldName.ToUpper = "CHNO" Then
                                            If xn.item(i).selectNodes("ALLLEDGERENTRIES.LIST/BANKALLOCATIONS.LIST/INSTRUMENTNUMBER").length > 0 Then
                                                dr(k) = xn.item(i).selectNodes("ALLLEDGERENTRIES.LIST/BANKALLOCATIONS.LIST/INSTRUMENTNUMBER").item(0).text
                                            Else
                                                dr(k) = ""
                                            End If
                                        ElseIf FieldName.ToUpper = "CHDATE" Then
                                            If xn.item(i).selectNodes("ALLLEDGERENTRIES.LIST/BANKALLOCATIONS.LIST/INSTRUMENTDATE").length > 0 Then
                                                dr(k) = xn.item(i).selectNodes("ALLLEDGERENTRIES.LIST/BANKALLOCATIONS.LIST/INSTRUMENTDATE").item(0).text
                                            Else
                                                dr(k) = ""
                                            End If
                                        ElseIf FieldName.ToUpper = "NARRATION1" Then
                                            ' If the entry has no NARRATION child,
                                            ' selectSingleNode returns Nothing and .text throws,
                                            ' so the column falls back to "".
                                            Try
                                                dr(k) = xn2.item(j).selectSingleNode("NARRATION").text
                                            Catch ex As Exception
                                                dr(k) = ""
                                            End Try
                                        ElseIf FieldName.ToUpper = "DEBITTO" Then
                                            dr(k) = xn2.item(xn2.length - 1).selectSingleNode("LEDGERNAME").text
                                        ElseIf FieldName.ToUpper = "PARTYLEDGERNAME" Then
                                            dr(k) = xn2.item(j).selectNodes("LEDGERNAME").item(0).text
                                        ElseIf FieldName.ToUpper = "NARRATION" Then
                                            Try
                                                dr(k) = xn.item(i).selectNodes(FieldName).item(0).text
                                            Catch ex As Exception
                                                dr(k) = ""
                                            End Try
                                        ElseIf FieldName.ToUpper = "GUID" Then
                                            ' Appending "$" and the entry index keeps rows from
                                            ' one voucher distinct, for example "g1$0" and "g1$1".
                                            dr(k) = xn.item(i).selectNodes(FieldName).item(0).text & "$" & j
                                        ElseIf FieldName.ToUpper = "MASTERID" Then
                                            ' If the voucher has no MASTERID node, it is looked up
                                            ' in Tally by voucher number, type and date through
                                            ' GetMasterID.
                                            Try
                                                dr(k) = xn.item(i).selectNodes(FieldName).item(0).text
                                            Catch ex As Exception
                                                dr(k) = GetMasterID(CmpName, xn.item(i).selectNodes("VOUCHERNUMBER").item(0).text, ServerIp.Split(":")(0), ServerIp.Split(":")(1), xn.item(i).selectNodes("VOUCHERTYPENAME").item(0).text, xn.item(i).selectNodes("DATE").item(0).text)
                                            End Try
                                        Else
                                            ' Any other field is read from the voucher's direct
                                            ' child. If that child is missing, the exception
                                            ' aborts the whole call through the outer Catch.
                                            dr(k) = xn.item(i).selectNodes(FieldName).item(0).text
                                        End If
                                    Next

                                    ' m - 3 is the NARRATION1 column, so an entry is added only
                                    ' when it has no narration of its own.
                                    If dr(m - 3).ToString = "" Then
                                        dt.Rows.Add(dr)
                                    End If
                                End If
                            Next
                            ' The loop stops after the voucher at index 100, so at most 101
                            ' vouchers are read.
                            If i = 100 Then
                                Exit For
                            End If
                        Next
                    End If
                End If
            End With
            GetPartyVch = True
            ' On success strout is reset, which clears any earlier parse text.
            strout = ""
        Catch ex As Exception
            GetPartyVch = False
            ' Every exception, including a missing node or a bad ServerIp, is reported with the
            ' same message.
            strout = "Tally and Selected Company should be open. Please Check Again."
            Exit Function
        End Try
    End Function
    Public Function GetParent(ByVal CmpName As String, ByVal LedgerName As String, ByVal ServiceIP As String, ByVal TallyPort As String) As String
        Dim dt As New DataTable
        Dim strOut As String = ""
        ' Selects $Parent from the Ledger collection, filtered on the encoded ledger name. A
        ' failed pull and a ledger with no match both return "".
        If PullData(CmpName, "Ledger", ServiceIP, "$Parent", "$Name=""" + ConverToEncode(LedgerName) + """", dt, strOut, "", "", TallyPort, "") = True Then
            If dt.Rows.Count > 0 Then
                GetParent = dt.Rows(0).Item(0).ToString
            Else
                GetParent = ""
            End If
        Else
            GetParent = ""
        End If
    End Function
    Public Function GetParentBusy(ByVal LedgerName As String, ByVal MasterType As String, ByVal ServerIp As String, ByRef FI As Object) As String
        Dim dt As New DataTable
        Dim strOut As String = ""
        ' Self-joins Master1 so that a is the group whose Code equals b's ParentGrp, where b is
        ' the named master of type 2. Single quotes in the name are doubled for the SQL literal.
        ' ServerIp must contain a "þ" separator; its second and first parts are passed as separate
        ' arguments.
        If PullDataFromBusy(ServerIp, "Master1 as a,Master1 as b", "", " a.[Name] as Name ", " where a.Code=b.ParentGrp and b.Name='" & Replace(LedgerName, "'", "''") & "' and b.MasterType=2 ", dt, strOut, "", "", ServerIp.Split("þ")(1), ServerIp.Split("þ")(0), "", FI) = True Then
            If dt.Rows.Count > 0 Then
                GetParentBusy = dt.Rows(0).Item(0).ToString
            Else
                GetParentBusy = ""
            End If
        Else
            GetParentBusy = ""
        End If
    End Function
    Public Function GetMasterID(ByVal CmpName As String, ByVal VOUCHERNUMBER As String, ByVal ServiceIP As String, ByVal TallyPort As String, ByVal VOUCHERTYPENAME As String, ByVal VOUCHERDATE As String) As String
        Dim dt As New DataTable
        Dim strOut As String = ""
        ' The collection is chosen from the version text: "RtsAllVouchers" when it contains "ERP",
        ' otherwise "CompanyVouchers". The filter matches voucher type, number and date together,
        ' and the first MasterID found is returned.
        If PullData(CmpName, IIf(CheckTallyVersion(ServiceIP).ToUpper.Contains("ERP") = False, "CompanyVouchers", "RtsAllVouchers"), ServiceIP, "$MasterID", "$VOUCHERTYPENAME=""" & ConverToEncode(VOUCHERTYPENAME) & """ and $VOUCHERNUMBER=""" & ConverToEncode(VOUCHERNUMBER) & """ and $DATE=$$date:""" & ConverToEncode(VOUCHERDATE) & """", dt, strOut, "", "", TallyPort, "") = True Then
            If dt.Rows.Count > 0 Then
                GetMasterID = dt.Rows(0).Item(0).ToString
            Else
                GetMasterID = ""
            End If
        Else
            GetMasterID = ""
        End If
    End Function
    Public Function IsExist(ByVal CmpName As String, ByVal TableName As String, ByVal SelectField As String, ByVal FieldValue As String, ByVal ServiceIP As String, ByVal TallyPort As String) As Boolean
        Dim dt As New DataTable
        Dim strOut As String = ""
        ' The filter is built as "$" & SelectField compared with the encoded value. A failed pull
        ' also returns False, so the caller cannot tell a failure from a missing record.
        If PullData(CmpName, TableName, ServiceIP, SelectField, "$" & SelectField & "=""" & ConverToEncode(FieldValue) & """", dt, strOut, "", "", TallyPort, "") = True Then
            If dt.Rows.Count > 0 Then
                IsExist = True
            Else
                IsExist = False
            End If
        Else
            IsExist = False
        End If
    End Function
    Public Function IsExistBusy(ByVal CmpName As String, ByVal TableName As String, ByVal SelectField As String, ByVal FieldValue As String, ByVal ServiceIP As String, ByVal Conditions As String, ByRef FI As Object) As Boolean
        Dim dt As New DataTable
        Dim strOut As String = ""
        ' The comparison is case-insensitive through ucase on both sides. Conditions is appended
        ' to the WHERE clause as given.
        If PullDataFromBusy(ServiceIP, TableName, ServiceIP, SelectField, " where ucase(" & SelectField & ")=ucase(" & ConverToEncodeBusy(FieldValue) & ") " & Conditions, dt, strOut, "", "", ServiceIP.Split("þ")(1), ServiceIP.Split("þ")(0), "", FI) = True Then
            If dt.Rows.Count > 0 Then
                IsExistBusy = True
            Else
                IsExistBusy = False
            End If
        Else
            IsExistBusy = False
        End If
    End Function

    ''' <summary>The "displayed" receipt for an incoming message, every value XML-escaped.</summary>
    Friend Function DisplayedReceiptXml(ByVal fromJid As String, ByVal toJid As String, ByVal id As String) As String
        ' Attributes are single-quoted. SecurityElement.Escape also escapes apostrophes, so a
        ' value cannot end its attribute early.
        Return "<message from='" & System.Security.SecurityElement.Escape(fromJid) & "' to='" & System.Security.SecurityElement.Escape(toJid) & "'><received xmlns='urn:xmpp:receipts' type='displayed' id='" & System.Security.SecurityElement.Escape(id) & "'></received></message>"
    End Function

    ''' <summary>The "chatsuccess" reply to a displayed receipt, every value XML-escaped.</summary>
    Friend Function ChatSuccessReceiptXml(ByVal fromJid As String, ByVal toJid As String, ByVal id As String) As String
        ' Attributes here are double-quoted, and the same escaping covers the double quote
        ' character.
        Return "<message from=""" & System.Security.SecurityElement.Escape(fromJid) & """ to=""" & System.Security.SecurityElement.Escape(toJid) & """ type=""chatsuccess"" id=""" & System.Security.SecurityElement.Escape(id) & """><received xmlns=""urn:xmpp:receipts""></received></message>"
    End Function

    ''' <summary>In JSON text from JToken.ToString ("name": value), swaps the raw value of property name for newText there only.</summary>
    Friend Function ReplacePropertyValue(ByVal jsonText As String, ByVal name As String, ByVal value As Newtonsoft.Json.Linq.JToken, ByVal newText As String) As String
        ' Only text exactly matching `"name": ` followed by the value's compact form is changed.
        ' Inside that match, the value's quote-free text is swapped for newText. For example, the
        ' string value "abc" turns `"k": "abc"` into `"k": "NEW"`.
        Dim raw As String = value.ToString(Newtonsoft.Json.Formatting.None)
        Return jsonText.Replace("""" & name & """: " & raw, """" & name & """: " & raw.Replace(value.ToString.Replace("""", ""), newText))
    End Function

End Module
