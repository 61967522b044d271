Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Linq


Partial Module ObjConMod


    ''' <summary>
    ''' Decoding "&amp;amp;" twice before encoding keeps already escaped text from being escaped
    ''' again, e.g. "A &amp;amp;amp; B" becomes "A &amp; B" and then "A &amp;amp; B".
    ''' </summary>
    Public Function ConverToEncode(ByVal Str As String) As String
        Try

            Str = Replace(Str, "&amp;", "&")
            Str = Replace(Str, "&amp;", "&")
            Str = Replace(Str, "&", "&amp;")
            ' Apostrophes get the same decode-then-encode step, so "&apos;" stays a single
            ' "&apos;".
            Str = Replace(Str, "&apos;", "'")
            Str = Replace(Str, "'", "&apos;")


        Catch ex As Exception
            Str = Str

        End Try
        Return Str
    End Function
    ''' <summary>
    ''' Only "&amp;amp;" and "&amp;apos;" are turned back into characters.
    ''' </summary>
    Public Function ConverToDecode(ByVal Str As String) As String
        Try

            Str = Replace(Str, "&amp;", "&")
            Str = Replace(Str, "&apos;", "'")


        Catch ex As Exception
            Str = Str

        End Try
        Return Str
    End Function

    ''' <summary>
    ''' Escapes a value for a JSON string literal built by hand, without the quotes, e.g. a"b becomes a\"b.
    ''' Nothing becomes an empty string. (FrmODBC's and LibMain's own JsonText return the quoted literal.)
    ''' </summary>
    Friend Function JsonText(ByVal s As String) As String
        Dim q As String = Newtonsoft.Json.JsonConvert.ToString(If(s, ""))
        Return q.Substring(1, q.Length - 2)
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value stays one string literal inside a DataTable.Select
    ''' expression. Nothing becomes an empty string.
    ''' </summary>
    Friend Function EscapeFilterValue(ByVal value As String) As String
        Return If(value, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Rewrites userId's VoucherInbox.txt ("id,rest" per line, the id encrypted with key) without
    ''' every line whose decrypted id equals voucherId, ignoring case and double quotes. Lines with
    ''' an empty id are dropped; kept lines keep only their first two fields, CRLF-joined with no
    ''' trailing newline.
    ''' An id that does not decrypt, or a kept line without a comma, throws to the caller.
    ''' </summary>
    Friend Sub RemoveFromVoucherInbox(ByVal userId As String, ByVal key As String, ByVal voucherId As String)
        Dim path As String = LocalFolder & "\" & FileNameEncode(userId) & "VoucherInbox.txt"
        If Not System.IO.File.Exists(path) Then Exit Sub
        Dim wanted As String = voucherId.Replace("""", "").ToUpper
        Dim kept As New List(Of String)
        Using sr As New System.IO.StreamReader(path)
            Do While sr.Peek() <> -1
                Dim parts() As String = sr.ReadLine().Split(","c)
                If parts(0) <> "" Then
                    Dim id As String = DecryptWithKey(parts(0), key)
                    ' Strings.Replace returns Nothing for an empty id, so such a line throws, as before.
                    If Replace(id.ToUpper, """", "").ToUpper <> wanted Then kept.Add(EncryptWithKey(id, key) & "," & parts(1))
                End If
            Loop
        End Using
        ' Like New StreamWriter(path), this overwrites the file as UTF-8 without a BOM.
        System.IO.File.WriteAllText(path, String.Join(vbCrLf, kept))
    End Sub

    ''' <summary>Removes the character references Tally emits that XML 1.0 cannot load (&amp;#4;) and its line-break references.</summary>
    Friend Function StripTallyCharRefs(ByVal xml As String) As String
        Return xml.Replace("&#4;", "").Replace("&#13;", "").Replace("&#10;", "")
    End Function

    ''' <summary>
    ''' Sends an SQL export request to the server and fills dt with one string column per selected
    ''' field, one row per returned ROW.
    ''' </summary>
    Public Function PullData(ByVal CmpName As String, ByVal TbName As String, ByVal ServerIp As String,
                             ByVal SelectFields As String, ByVal Conditions As String, ByRef dt As DataTable, ByRef strout As String, ByVal FrmDate As String, ByVal ToDate As String, ByVal TallyPort As Integer, Optional ByVal SelectPrefix As String = "") As Boolean
        Dim IsExecuted As Boolean = False
        ' A port of 0 falls back to 9000.
        If Val(TallyPort) = 0 Then TallyPort = 9000
        Try

            ' Clearing dt means columns and rows always come from this request alone.
            dt.Rows.Clear()
            dt.Columns.Clear()


            Dim Rts As New RTSlinkDLL.RTSlink
            Rts.Init("YOUR-RTSLINK-LICENSE-KEY")
            Dim i As Integer = 0
            Dim j As Integer = 0
            Dim k As Integer = 0
            Dim Strl As Long = 0
            Dim Inxml As String
            ' An empty Conditions gives no WHERE clause; dates are sent only when Val gives a
            ' value above 0, and the company only when CmpName is not empty.
            Inxml = "<ENVELOPE>" &
                "<HEADER>" &
                "<TALLYREQUEST>Export Data</TALLYREQUEST>" &
             "</HEADER>" &
             "<BODY>" &
             "<EXPORTDATA>" &
              "<REQUESTDESC>" &
                "<REPORTNAME>ODBC Report</REPORTNAME>" &
                "<SQLREQUEST Type='General' Method='SQLExecute'>Select " & SelectPrefix & " " & SelectFields & " from " & TbName & IIf(Conditions = "", "", " where " & Conditions & "") & "</SQLREQUEST>" &
                "<STATICVARIABLES>" &
                    "<SVEXPORTFORMAT>$$SysName:XML</SVEXPORTFORMAT>" &
                    IIf(Val(FrmDate) > 0, "<SVFROMDATE>" & FrmDate & "</SVFROMDATE>", "") &
                    IIf(Val(ToDate) > 0, "<SVTODATE>" & ToDate & "</SVTODATE>", "") &
                    IIf(CmpName = "", "", "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>") &
                "</STATICVARIABLES>" &
             "</REQUESTDESC>" &
              "<REQUESTDATA/>" &
             "</EXPORTDATA>" &
             "</BODY>" &
             "</ENVELOPE>"

            ' XML entity names are case-sensitive, so upper-case "&AMP;" and "&APOS;" are made
            ' lower-case before sending.
            Strl = Rts.Send(Inxml.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp & ":" & TallyPort)
            If Rts.GetResponse() = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Return False
            Else
                Dim xmlDoc As New MSXML2.DOMDocument30Class()
                With xmlDoc
                    .async = False
                    ' A character reference such as "&#4;" names a control character that XML 1.0
                    ' does not allow, so these references are removed before parsing.
                    If .loadXML(StripTallyCharRefs(Rts.GetResponse)) = True Then

                        Dim RowDescree As MSXML2.IXMLDOMNode
                        Dim SingleColumn As MSXML2.IXMLDOMNode

                        Dim ColOrder As String() = Nothing
                        If SelectFields.Trim = "*" Then
                            RowDescree = xmlDoc.selectSingleNode("/ENVELOPE/BODY/EXPORTDATARESPONSE/RESULTDESC/ROWDESC")
                            If ColOrder.Length > 0 Then
                                Dim oList As MSXML2.IXMLDOMNodeList = xmlDoc.getElementsByTagName("ROW")
                                For j = 0 To ColOrder.Length - 1
                                    dt.Columns.Add(ColOrder(j), Type.GetType("System.String"))
                                Next
                            End If
                        Else
                            ' Column names keep any spaces around the commas, and a repeated name
                            ' makes Columns.Add throw.
                            ColOrder = SelectFields.Split(",")
                            If ColOrder.Length > 0 Then
                                For j = 0 To ColOrder.Length - 1
                                    dt.Columns.Add(ColOrder(j), Type.GetType("System.String"))
                                Next
                            End If
                        End If

                        'Check to see if there is Data.
                        RowDescree = xmlDoc.selectSingleNode("/ENVELOPE/BODY/EXPORTDATARESPONSE/RESULTDATA")

                        Dim TheElement As MSXML2.IXMLDOMElement = RowDescree

                        strout = "Root node: " & TheElement.nodeName & vbCrLf & vbCrLf

                        'Grab all the Rows
                        Dim TheNodeList As MSXML2.IXMLDOMNodeList = xmlDoc.getElementsByTagName("ROW")

                        If TheNodeList.length > 0 Then
                            For i = 0 To TheNodeList.length - 1
                                Dim myDR As DataRow = dt.NewRow
                                ' After the column loop, j equals the number of columns; COL nodes
                                ' are matched to columns by position.
                                For k = 0 To j - 1
                                    myDR(k) = TheNodeList.item(i).selectNodes("COL").item(k).text
                                Next
                                dt.Rows.Add(myDR)
                            Next
                        End If
                    Else
                        strout = strout & "Parse Error: " & .parseError.reason & .parseError.srcText
                        Return False
                    End If
                End With
                xmlDoc = Nothing
            End If
            IsExecuted = True
            strout = ""
        Catch ex As Exception
            ' Every failure, including a row with fewer COL nodes than columns, gives the same
            ' message as an empty response.
            IsExecuted = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try
        Return IsExecuted
    End Function


    Public Function UpdateSalesVchStatusBusy(ByVal CmpName As String, ByVal vDate As String, ByVal MasterID As String, ByVal Status As String, ByVal ServerIp As String, ByRef strout As String, ByVal Narration As String, ByVal GUID As String, ByVal LedgerName As String, Optional ByVal VoucherType As String = "Sales") As Boolean
        Dim IsExecuted As Boolean = False
        Try
            IsExecuted = True
        Catch ex As Exception
            IsExecuted = False
            strout = "Please check busy."
        End Try
        Return IsExecuted
    End Function
    Public Function GetPartySalesVchForBusy(ByVal CmpName As String, ByVal SelectFields As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal LedgerName As String, ByRef dt As DataTable, ByRef strout As String, ByVal FrmDate As String, ByVal ToDate As String, ByVal UserID As String, ByRef dtBank As DataTable, ByRef lblLoading As System.Windows.Forms.Label, Optional ByRef IsZedSales As Boolean = False, Optional ByVal PreLoadXMl As String = "", Optional ByRef FI As Object = Nothing) As Boolean
        Dim IsExecuted As Boolean = False
        Try
            dt.Rows.Clear()
            dt.Columns.Clear()
            Dim dtVchType As New DataTable("dtVchType")
            Dim vchType As Integer = 0
            Try
                ' Codes "9" and "3" are passed in place of VoucherType, and a failure in either
                ' call is ignored.
                IsExecuted = GetPartySalesVchBusyAll(CmpName, SelectFields, "9", ServerIp, LedgerName, dt, strout, FrmDate, ToDate, UserID, dtBank, lblLoading, IsZedSales, PreLoadXMl, FI)
            Catch ex As Exception

            End Try
            Try
                ' This runs only when the first call succeeded, so a failure of either call gives
                ' False with its message in strout.
                If IsExecuted Then IsExecuted = GetPartySalesVchBusyAll(CmpName, SelectFields, "3", ServerIp, LedgerName, dt, strout, FrmDate, ToDate, UserID, dtBank, lblLoading, IsZedSales, PreLoadXMl, FI)
            Catch ex As Exception

            End Try
        Catch ex As Exception
            IsExecuted = False
        End Try
        Return IsExecuted
    End Function

End Module
