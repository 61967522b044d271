Imports System.Data.SqlClient
Imports MSXML2
Imports System.Xml
Imports agsXMPP
Imports agsXMPP.Xml
Imports agsXMPP.protocol.client
Imports System.Security.Cryptography
Imports System.Data.OleDb
Imports System.Linq
Imports System.Net.NetworkInformation
Imports System.Data.SQLite
Imports Newtonsoft.Json
Imports System.Web.HttpUtility

Partial Module ObjConMod

#Region "Tally Function"

    Function PullData(ByVal CmpName As String, ByVal TbName As String, ByVal ServerIp As String, ByVal SelectFields As String, ByVal Conditions As String, ByRef dt As DataTable, ByRef strout As String, ByVal FrmDate As String, ByVal ToDate As String, ByVal TallyPort As Integer) As Boolean
        PullData = False
        ' A port of zero falls back to 9000, and that port is joined to ServerIp as "ip:port" for
        ' the send below.
        If Val(TallyPort) = 0 Then
            TallyPort = 9000
        End If
        Try
            ' The caller's table is emptied of both rows and columns, so its schema is rebuilt
            ' from SelectFields on every call.
            dt.Rows.Clear()
            dt.Columns.Clear()
            Dim Flds() As String
            Dim ptmp As New RTSlinkDLL.RTSlink
            Dim SN As Long
            ptmp.Init("RTSLINK-LICENSE-KEY")
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer = 0

            Dim str As String
            ' Only the company name is escaped. SelectFields, TbName and Conditions go into the
            ' SQL text as given. A date is sent only when Val of it is above zero, so an empty
            ' FrmDate or ToDate leaves that variable out.
            str = "<ENVELOPE>" & _
                     "<HEADER>" & _
                        "<TALLYREQUEST>Export Data</TALLYREQUEST>" & _
                     "</HEADER>" & _
                    "<BODY>" & _
                        "<EXPORTDATA>" & _
                           "<REQUESTDESC>" & _
                                 "<REPORTNAME>ODBC Report</REPORTNAME>" & _
                                 "<SQLREQUEST Type='General' Method='SQLExecute'>Select " & SelectFields & " from " & TbName & IIf(Conditions = "", "", " where " & Conditions & "") & "</SQLREQUEST>" & _
                                 "<STATICVARIABLES>" & _
                                  "<SVEXPORTFORMAT>$$SysName:XML</SVEXPORTFORMAT>" & _
                                  IIf(Val(FrmDate) > 0, "<SVFROMDATE>" & FrmDate & "</SVFROMDATE>", "") & _
                                  IIf(Val(ToDate) > 0, "<SVTODATE>" & ToDate & "</SVTODATE>", "") & _
                                  IIf(CmpName = "", "", "<SVCURRENTCOMPANY>" & System.Security.SecurityElement.Escape(CmpName) & "</SVCURRENTCOMPANY>") & _
                                 "</STATICVARIABLES>" & _
                             "</REQUESTDESC>" & _
                                "<REQUESTDATA/>" & _
                            "</EXPORTDATA>" & _
                         "</BODY>" & _
                      "</ENVELOPE>"
            SN = ptmp.Send(str, ServerIp & ":" & TallyPort)

            ' An empty reply is the only sign that the server or the company is not open.
            If ptmp.GetResponse() = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Return False
            End If
            ' The columns are named by the raw field list, so "$Name,$Narration" gives two string
            ' columns, "$Name" and "$Narration", in that order.
            Flds = SelectFields.Split(",")

            If Flds.Length > 0 Then
                For j = 0 To Flds.Length - 1
                    dt.Columns.Add(Flds(j), GetType(String))
                Next
            End If
            Dim m_XML As New DOMDocument30
            With m_XML
                .async = False
                ' Every "&#" is removed before parsing, so a numeric reference such as "&#4;"
                ' reaches the parser as the plain text "4;".
                If .loadXML(ptmp.GetResponse.Replace("&#", "")) Then
                    Dim closingNode As IXMLDOMNode
                    Dim closingElement As IXMLDOMElement
                    Dim Lgdetail As IXMLDOMNodeList

                    ' If RESULTDATA is missing, closingElement is Nothing and reading nodeName
                    ' throws into the Catch.
                    closingNode = m_XML.selectSingleNode("/ENVELOPE/BODY/EXPORTDATARESPONSE/RESULTDATA")
                    closingElement = closingNode
                    strout = "Root node: " & closingElement.nodeName & vbCrLf & vbCrLf

                    ' ROW elements are matched at any depth of the reply.
                    Lgdetail = m_XML.getElementsByTagName("ROW")
                    If (Lgdetail.length > 0) Then
                        Dim nrw As DataRow
                        For i = 0 To Lgdetail.length - 1
                            nrw = dt.NewRow
                            ' After the column loop, j equals Flds.Length, so each row fills every
                            ' column from its COL children by position. A row with fewer COL nodes
                            ' throws, and the whole call fails.
                            For k = 0 To j - 1
                                nrw(k) = Lgdetail.Item(i).selectNodes("COL").Item(k).text
                            Next
                            dt.Rows.Add(nrw)
                        Next
                    End If

                Else
                    strout = strout & "Parse Error: " & .parseError.reason & .parseError.srcText
                    Return False
                End If

            End With
            PullData = True
            ' On success strout is cleared, so only failures leave a message in it.
            strout = ""
        Catch ex As Exception
            PullData = False
            ' Every exception, including a malformed row, reports the same not-open message.
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try
    End Function

    ''' <summary>
    ''' Treats the ledger narration as a comma-separated list of slots. The slot at Position is
    ''' replaced with Status, and the narration is written back with an Alter request.
    ''' </summary>
    Function UpdatePartyStatus(ByVal CmpName As String, ByVal PartyName As String, ByVal Status As String, ByVal ServerIp As String, ByVal Position As Integer, ByRef TallyPort As Integer) As Boolean

        UpdatePartyStatus = False
        Try

            Dim i As Integer = 0
            Dim Str As String
            Dim Newstr As String = ""
            Dim SN As String
            Dim MS As String = ""
            Dim dt As New DataTable
            ' If the lookup fails the function returns False. If it finds no row, dt.Rows(0)
            ' throws and the empty Catch also returns False.
            If PullData(CmpName, "Ledger", ServerIp, "$Name,$Narration", "$Name=""" & ConverToEncode(PartyName) & """", dt, MS, "", "", TallyPort) = False Then
                Exit Function
            Else
                Dim Vch() As String
                ' An empty narration, or one with fewer than 11 fields, is replaced by 11 empty
                ' slots. For example, Position 2 and Status "X" give ",,X,,,,,,,,". A longer
                ' narration keeps all of its fields.
                If dt.Rows(0)(1).ToString = "" Or dt.Rows(0)(1).ToString.Split(",").Length < 11 Then
                    Vch = ",,,,,,,,,,".ToString.Split(",")
                Else
                    Vch = dt.Rows(0)(1).ToString.Split(",")
                End If
                If Vch.Length > 0 Then
                    ' Fields are joined again with commas, and the first one has no leading comma.
                    ' A Position outside 0 to Vch.Length - 1 matches no slot, so the narration is
                    ' written back unchanged.
                    For i = 0 To Vch.Length - 1
                        If i = 0 Then
                            If i = Position Then
                                Newstr = Status
                            Else
                                Newstr = Vch(i).ToString
                            End If
                        ElseIf i > 0 And i <= Vch.Length - 1 Then
                            If i = Position Then
                                Newstr = Newstr & "," & Status
                            Else
                                Newstr = Newstr & "," & Vch(i).ToString
                            End If
                        End If
                    Next
                End If
                Dim pFF As New RTSlinkDLL.RTSlink
                pFF.Init("RTSLINK-LICENSE-KEY")
                Str = "<ENVELOPE>" & _
                        "<HEADER>" & _
                        "<TALLYREQUEST>Import Data</TALLYREQUEST>" & _
                        "</HEADER>" & _
                        "<BODY>" & _
                        "    <IMPORTDATA>" & _
                        "    <REQUESTDESC>" & _
                        "    <REPORTNAME>All Masters</REPORTNAME>" & _
                        "    <STATICVARIABLES>" & _
                        "    <SVCURRENTCOMPANY>" & System.Security.SecurityElement.Escape(CmpName) & "</SVCURRENTCOMPANY>" & _
                        vbTab & "</STATICVARIABLES>" & _
                        "    </REQUESTDESC>" & _
                        "    <REQUESTDATA>" & _
                        "    <TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & _
                        "    <LEDGER NAME=""" & System.Security.SecurityElement.Escape(PartyName) & """ ACTION=""Alter"">" & _
                        "    <NARRATION>" & System.Security.SecurityElement.Escape(Newstr) & "</NARRATION>" & _
                        "    </LEDGER>" & _
                        "    </TALLYMESSAGE>" & _
                        "    </REQUESTDATA>" & _
                        "</IMPORTDATA>" & _
                        "</BODY>" & _
                        "</ENVELOPE>"

                ' TallyPort is used here as given, and zero again means 9000.
                SN = pFF.Send(Str, ServerIp & ":" & IIf(Val(TallyPort) = 0, 9000, TallyPort))
                ' Any non-empty reply counts as success, whatever it says. MS gets the failure
                ' text, but it is not passed back to the caller.
                If pFF.GetResponse() = "" Then
                    MS = "Tally and Selected Company should be open. Please Check Again."
                Else
                    UpdatePartyStatus = True
                End If
            End If

        Catch ex As Exception

        End Try
    End Function

#End Region

End Module
