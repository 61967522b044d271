' Pulls the Voucher Register from the accounting server addressed by ServerIp through the RTSlink
' component, and flattens it into a DataTable with one row per ledger entry, keeping only parties
' found in the main form's company tree. GetPartyVch builds the XML export request and parses the
' reply with MSXML. It then walks each voucher's ledger entries and calls GetParent, which goes
' through PullData, to look up the group of the voucher's last ledger. IsExist uses the same
' PullData lookup to report whether any record matches a field value. Results and errors come back
' through ByRef arguments, and the Boolean return tells the caller which of them to read.
Imports System.Xml
Imports System.Xml.Linq
Imports System.Web.HttpUtility
Imports Newtonsoft.Json

Partial Module ObjConMod

    ''' <summary>
    ''' Returns True with dt filled and strout cleared on success. On any failure it returns False
    ''' with a message in strout. dt is emptied of rows and columns first, so the caller's table
    ''' schema is rebuilt on every call.
    ''' </summary>
    Public Function GetPartyVch(ByVal CmpName As String, ByVal SelectFields As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal LedgerName As String, ByRef dt As DataTable, ByRef strout As String, ByVal FrmDate As String, ByVal ToDate As String, ByVal UserID As String, ByRef dtBank As DataTable) As Boolean
        GetPartyVch = False
        Try
            dt.Rows.Clear()
            dt.Columns.Clear()
            Dim xmldoc As MSXML2.IXMLDOMNodeList
            Dim xmlnodechild As MSXML2.IXMLDOMNode
            Dim xmlelementchild As MSXML2.IXMLDOMElement
            Dim rowdt As DataRow
            Dim tmpArr() As String
            Dim i As Integer
            Dim J As Integer
            Dim K As Integer
            Dim L As Integer
            Dim obj As New RTSlinkDLL.RTSlink
            Dim dblDoc1 As MSXML2.DOMDocument30
            Dim dblNode1 As MSXML2.IXMLDOMNodeList
            Dim xmlDoc2 As MSXML2.DOMDocument30
            Dim MySession As Long
            Dim xmlStr As String
            ' The component must be initialised before Send, because the response read below comes
            ' from this same object.
            obj.Init("YOUR-RTSLINK-KEY")
            i = 0
            J = 0
            K = 0
            L = 0
            MySession = 0
            ' Each filter element is added only when its argument is non-empty. For example, an
            ' empty VoucherType exports vouchers of every type in the period.
            xmlStr = "<ENVELOPE>" &
                     "<HEADER>" &
                     "<TALLYREQUEST>Export Data</TALLYREQUEST>" &
                     "</HEADER>" &
                     "<BODY>" &
                     "<EXPORTDATA>" &
                     "<REQUESTDESC>" &
                          "<STATICVARIABLES>" &
                               "<!--Specify the Period here-->" &
                               IIf(FrmDate <> "", "<SVFROMDATE>" & FrmDate & "</SVFROMDATE>", "") &
                               IIf(ToDate <> "", "<SVTODATE>" & ToDate & "</SVTODATE>", "") &
                               IIf(CmpName <> "", "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>", "") &
                               IIf(VoucherType <> "", "<VOUCHERTYPENAME>" & VoucherType & "</VOUCHERTYPENAME>", "") &
                               "<!--Display Stock Item details-->" &
                               "<DBINVEXPLODEFLAG>Yes</DBINVEXPLODEFLAG>" &
                               "<!--Specify the Report FORMAT here-->" &
                               "<SVEXPORTFORMAT>$$SysName:XML</SVEXPORTFORMAT>" &
                          "</STATICVARIABLES>" &
                          "<!--Specify the Report Name here-->" &
                          "<REPORTNAME>Voucher Register</REPORTNAME>" &
                     "</REQUESTDESC>" &
                     "</EXPORTDATA>" &
                     "</BODY>" &
                     "</ENVELOPE>"

            MySession = obj.Send(xmlStr, ServerIp)
            ' An empty reply is the only sign that the server or the selected company was not
            ' reachable, so it ends the call with that message and a False result.
            If obj.GetResponse = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            End If
            ' The caller's fields become the first columns, in the order given. After the loop, J
            ' equals the field count, and adding 8 makes it the total column count. For example,
            ' "DATE,AMOUNT" gives J = 10, with NARRATION1 at index 8 and DEBITTO at index 9.
            tmpArr = SelectFields.Split(","c)
            If tmpArr.Length > 0 Then
                For J = 0 To tmpArr.Length - 1
                    dt.Columns.Add(tmpArr(J), GetType(String))

                Next
                dt.Columns.Add("PARENT", GetType(String))
                dt.Columns.Add("TRANSBY", GetType(String))
                dt.Columns.Add("CHNO", GetType(String))
                dt.Columns.Add("CHDATE", GetType(String))
                dt.Columns.Add("PARTYLEDGERNAME", GetType(String))
                dt.Columns.Add("VOUCHERTYPENAME", GetType(String))
                dt.Columns.Add("NARRATION1", GetType(String))
                dt.Columns.Add("DEBITTO", GetType(String))
                J = J + 8
            End If
            xmlDoc2 = New MSXML2.DOMDocument30
            With xmlDoc2
                .async = False
                If .loadXML(obj.GetResponse()) Then
                    xmlnodechild = xmlDoc2.selectSingleNode("/ENVELOPE/BODY/IMPORTDATA/REQUESTDATA/TALLYMESSAGE")
                    xmlelementchild = xmlnodechild
                    xmldoc = xmlDoc2.getElementsByTagName("VOUCHER")
                    Dim ColName As String = ""
                    If xmldoc.length > 0 Then
                        For i = 0 To xmldoc.length - 1
                            dblDoc1 = New MSXML2.DOMDocument30
                            dblDoc1.async = False
                            ' Each voucher is reloaded into its own document. This keeps
                            ' ALLLEDGERENTRIES.LIST limited to that voucher and lets
                            ' "VOUCHER/PARTYLEDGERNAME" resolve from the document root.
                            dblDoc1.loadXML(xmldoc.item(i).xml)
                            dblNode1 = dblDoc1.getElementsByTagName("ALLLEDGERENTRIES.LIST")
                            ' The last ledger entry is skipped as a row because it supplies
                            ' DEBITTO and PARENT instead. For example, a voucher with 3 entries
                            ' produces rows for K = 0 and K = 1 only.
                            For K = 0 To dblNode1.length - 2
                                Dim GuID As String = ""

                                ' The key has the form UserID, then "#", then GetUserID's result
                                ' for the voucher's party ledger. It is recomputed for every entry
                                ' even though it depends only on the voucher.
                                GuID = UserID & "#" & GetUserID(dblDoc1.selectSingleNode("VOUCHER/PARTYLEDGERNAME").text, dtRoaster, "LedgerName", UserID)

                                ' Nodes.Find searches all levels by node key. A row is built only
                                ' when some tree node carries this key, so parties missing from
                                ' the tree are dropped silently.
                                Dim partyName As TreeNode() = MainMDIForm.TvCompany.Nodes.Find(GuID, True)
                                If partyName.Length > 0 Then
                                    rowdt = dt.NewRow
                                    For L = 0 To J - 1
                                        ColName = dt.Columns(L).ColumnName
                                        If ColName.ToUpper = "AMOUNT" Or ColName.ToUpper = "LEDGERNAME" Then
                                            ' Val reads the leading number, and Abs removes the
                                            ' sign, so both "-1500.00" and "1500.00" store 1500.
                                            rowdt(L) = IIf(ColName.ToUpper = "AMOUNT", Math.Abs(Val(dblNode1.item(K).selectNodes(ColName).item(0).text)), dblNode1.item(K).selectNodes(ColName).item(0).text)

                                        ElseIf ColName.ToUpper = "PARENT" Then
                                            ' This sends one extra server request per row.
                                            ' ServerIp must be in host:port form. Without a colon,
                                            ' the index 1 lookup throws, and the outer Catch turns
                                            ' the whole call into a False result.
                                            rowdt(L) = GetParent(CmpName, dblNode1.item(dblNode1.length - 1).selectNodes("LEDGERNAME").item(0).text, ServerIp.Split(":"c)(0), ServerIp.Split(":"c)(1))
                                        ElseIf ColName.ToUpper = "TRANSBY" Then
                                            ' The bank fields search the whole voucher, not entry
                                            ' K. So every row from one voucher gets the first
                                            ' transaction type, instrument number and instrument
                                            ' date found.
                                            If xmldoc.item(i).selectNodes("ALLLEDGERENTRIES.LIST/BANKALLOCATIONS.LIST/TRANSACTIONTYPE").length > 0 Then
                                                rowdt(L) = xmldoc.item(i).selectNodes("ALLLEDGERENTRIES.LIST/BANKALLOCATIONS.LIST/TRANSACTIONTYPE").item(0).text
                                            Else
                                                rowdt(L) = ""
                                            End If
                                        ElseIf ColName.ToUpper = "CHNO" Then
                                            If xmldoc.item(i).selectNodes("ALLLEDGERENTRIES.LIST/BANKALLOCATIONS.LIST/INSTRUMENTNUMBER").length > 0 Then
                                                rowdt(L) = xmldoc.item(i).selectNodes("ALLLEDGERENTRIES.LIST/BANKALLOCATIONS.LIST/INSTRUMENTNUMBER").item(0).text
                                            Else
                                                rowdt(L) = ""
                                            End If
                                        ElseIf ColName.ToUpper = "CHDATE" Then
                                            If xmldoc.item(i).selectNodes("ALLLEDGERENTRIES.LIST/BANKALLOCATIONS.LIST/INSTRUMENTDATE").length > 0 Then
                                                rowdt(L) = xmldoc.item(i).selectNodes("ALLLEDGERENTRIES.LIST/BANKALLOCATIONS.LIST/INSTRUMENTDATE").item(0).text
                                            Else
                                                rowdt(L) = ""
                                            End If
                                        ElseIf ColName.ToUpper = "NARRATION1" Then
                                            ' When no narration exists at position K, the lookup
                                            ' fails and the Catch leaves the cell blank instead of
                                            ' aborting the voucher.
                                            Try
                                                rowdt(L) = dblDoc1.getElementsByTagName("ALLLEDGERENTRIES.LIST/NARRATION").item(K).text

                                            Catch ex As Exception
                                                rowdt(L) = ""
                                            End Try

                                        ElseIf ColName.ToUpper = "DEBITTO" Then
                                            rowdt(L) = dblNode1.item(dblNode1.length - 1).selectSingleNode("LEDGERNAME").text

                                        ElseIf ColName.ToUpper = "PARTYLEDGERNAME" Then
                                            rowdt(L) = dblNode1.item(K).selectNodes("LEDGERNAME").item(0).text

                                        ElseIf ColName.ToUpper = "NARRATION" Then
                                            Try
                                                rowdt(L) = xmldoc.item(i).selectNodes(ColName).item(0).text
                                            Catch ex As Exception
                                                rowdt(L) = ""
                                            End Try


                                        ElseIf ColName.ToUpper = "GUID" Then
                                            ' Appending "$" and K gives each row from the same
                                            ' voucher a distinct value, for example "abc$0" and
                                            ' "abc$1".
                                            rowdt(L) = xmldoc.item(i).selectNodes(ColName).item(0).text & "$" & CStr(K)
                                        Else
                                            ' Any other column is read as the first child of that
                                            ' name on the voucher. If the voucher lacks that
                                            ' child, the exception reaches the outer Catch and the
                                            ' whole call returns False.
                                            rowdt(L) = xmldoc.item(i).selectNodes(ColName).item(0).text

                                        End If

                                    Next
                                    ' J - 2 is the NARRATION1 column, so only entries whose
                                    ' ledger-entry narration is blank are added to the table.
                                    If rowdt(J - 2).ToString = "" Then dt.Rows.Add(rowdt)

                                End If
                            Next
                            ' Processing stops after the voucher at index 100, so at most 101
                            ' vouchers are read per call.
                            If i = 100 Then Exit For
                        Next
                    End If

                Else
                    ' strout is appended to rather than replaced, so any text the caller passed in
                    ' stays in front of the parse error.
                    strout = strout & "Parse Error: " & .parseError.reason & .parseError.srcText
                    Exit Function
                End If
            End With

            GetPartyVch = True
            strout = ""
            Exit Function
        Catch ex As Exception
            GetPartyVch = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try
    End Function

    ''' <summary>
    ''' Gets the $Parent of the ledger whose $Name equals the encoded LedgerName. It returns the
    ''' first cell of the first row, or "" when PullData fails or finds nothing. A non-numeric
    ''' TallyPort makes CInt throw to the caller.
    ''' </summary>
    Public Function GetParent(ByVal CmpName As String, ByVal LedgerName As String, ByVal ServiceIP As String, ByVal TallyPort As String) As String
        Dim dt As New DataTable
        Dim ElmeTro As String = ""
        If PullData(CmpName, "Ledger", ServiceIP, "$Parent", "$Name=""" & ConverToEncode(LedgerName) & """", dt, ElmeTro, "", "", CInt(TallyPort)) Then
            If dt.Rows.Count > 0 Then
                Return dt.Rows(0).Item(0).ToString
            Else
                Return ""
            End If

        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Builds a filter of the form $SelectField = "FieldValue" on TableName. It is True when at
    ''' least one row comes back, and False when none do or when PullData fails.
    ''' </summary>
    Public Function IsExist(ByVal CmpName As String, ByVal TableName As String, ByVal SelectField As String, ByVal FieldValue As String, ByVal ServiceIP As String, ByVal TallyPort As String) As Boolean
        Dim dt As New DataTable
        Dim ElmeTro As String = ""
        If PullData(CmpName, TableName, ServiceIP, SelectField, "$" & SelectField & "=""" & ConverToEncode(FieldValue) & """", dt, ElmeTro, "", "", CInt(TallyPort)) Then
            If dt.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If

        Else
            Return False
        End If

    End Function

End Module
