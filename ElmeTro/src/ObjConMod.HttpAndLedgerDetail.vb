' Answers JSON requests passed in as text and pulls ledger reports from Tally. GetHttpResponse
' parses a request and checks the sender and receiver against the dtRoaster table and against the
' decrypted apikey. It then hands the payload to the sender's open form, chosen by that form's
' Tag, and wraps the outcome in a RESPONSE or ERROR element. GetLedgerDetail and
' GetLedgerDetailXML each build a Ledger Vouchers export envelope, send it through an RTSlink
' object to the given server, and return the reply. The XML variant also flattens selected voucher
' fields into a delimited string returned through strout.
Imports System.Xml
Imports System.Net.Mail
Imports System.Data.SQLite
Imports Newtonsoft
Imports System.Data.OleDb
Imports System.Drawing.Printing
Partial Module ObjConMod


    ''' <summary>
    ''' Returns the outcome as "&lt;RESPONSE&gt;text&lt;/RESPONSE&gt;" on every path that gets past
    ''' reading the five header fields. Only a failure before the inner Try yields
    ''' "&lt;ERROR&gt;Invalid Request&lt;/ERROR&gt;", for example unparsable JSON or a missing id,
    ''' vtype, from, to or apikey key.
    ''' </summary>
    Function GetHttpResponse(ByVal sRequest As String) As String
        Dim sMsg As String = ""
        Try
            Dim jsonObj As Newtonsoft.Json.Linq.JObject
            Dim jsonStr As String = sRequest
            jsonObj = Newtonsoft.Json.Linq.JObject.Parse(jsonStr)

            ' A missing key makes SelectToken return Nothing, so ToString throws and the outer
            ' Catch answers with the ERROR form. Every double-quote character is stripped from the
            ' token text.
            Dim id As String = jsonObj.SelectToken("id").ToString().Replace("""", "")
            Dim vtype As String = jsonObj.SelectToken("vtype").ToString().Replace("""", "")
            Dim from As String = jsonObj.SelectToken("from").ToString().Replace("""", "")
            Dim [to] As String = jsonObj.SelectToken("to").ToString().Replace("""", "")

            Dim apikey As String = jsonObj.SelectToken("apikey").ToString().Replace("""", "")

            Try


                ' The decrypted key is expected to hold at least three '#'-separated parts. The
                ' first must match from and the second must match to. Fewer than three parts
                ' leaves sMsg empty, giving "<RESPONSE></RESPONSE>".
                Dim SAptr() As String = DecryptWithKey(apikey, encKey).Split("#")
                Dim str() As DataRow
                ' A party sending to itself skips the roster check. Otherwise the pair must appear
                ' as a CompanyID/LedgerID row, with single quotes doubled so the filter expression
                ' stays well formed.
                If from <> [to] Then
                    str = dtRoaster.Select("CompanyID='" & from.Replace("'", "''") & "' and LedgerID='" & [to].Replace("'", "''") & "'")

                    If str.Length = 0 Then
                        sMsg = "Party not connected with company"
                        ' Jumps past the key check to the wrapping step, producing
                        ' "<RESPONSE>Party not connected with company</RESPONSE>".
                        GoTo RePort
                    End If
                End If


                If SAptr.Length >= 3 Then
                    ' The comparison ignores case and surrounding spaces. For example, a key
                    ' decrypting to "abc #X1#..." matches from "ABC" and to "x1".
                    If SAptr(0).ToUpper.Trim = from.ToUpper.Trim And SAptr(1).ToUpper.Trim = [to].ToUpper.Trim Then
                        ' bm is read after each form call as that call's success flag.
                        Dim bm As Boolean = False
                        ' sMsg starts as the vtype itself, so an unrecognised vtype, or a branch
                        ' that finds no open forms, is echoed back. For example, vtype "Journal"
                        ' returns "<RESPONSE>Journal</RESPONSE>".
                        sMsg = vtype
                        ' vtype is matched without regard to case. ODBC and URL requests forward
                        ' detail and remark as a message, while the voucher types pass the whole
                        ' parsed JSON object on.
                        If vtype.ToUpper = "ODBC" Then
                            ' detail and remark are read only here, so a missing one throws inside
                            ' the inner Try and gives "<RESPONSE>Invalid Request</RESPONSE>".
                            Dim detail = jsonObj.SelectToken("detail").ToString().Replace("""", "")
                            Dim remark = jsonObj.SelectToken("remark").ToString().Replace("""", "")
                            Dim C As System.Windows.Forms.FormCollection = Application.OpenForms
                            ' The sender's window is looked up among the open forms, whatever its
                            ' kind (Tally, ODBC or URL).
                            If C.OfType(Of Form).Any Then
                                ' Item(from) looks the form up by its Name. If no form has that
                                ' name, the Tag access throws and the request ends as "Invalid
                                ' Request".
                                If C.Item(from).Tag.ToString.ToUpper = "TALLY" Then
                                    Dim Tfrm As FrmTally = CType(C.Item(from), FrmTally)
                                    Tfrm.Label12.Text = sRequest & " is sending to " & [to]
                                    ' The status label on the sender's form shows the raw request
                                    ' and its target before the send.
                                    Tfrm.SendMessageFromSocket(from, [to], detail, bm, vtype, remark, id)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                ElseIf C.Item(from).Tag.ToString.ToUpper = "ODBC" Then
                                    Dim Tfrm As FrmODBC = CType(C.Item(from), FrmODBC)
                                    Tfrm.Label2.Text = sRequest & " is sending to " & [to]
                                    Tfrm.SendMessageFromSocket(from, [to], detail, bm, vtype, remark, id)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                ElseIf C.Item(from).Tag.ToString.ToUpper = "URL" Then
                                    Dim Tfrm As FrmURL = CType(C.Item(from), FrmURL)
                                    Tfrm.Label2.Text = sRequest & " is sending to " & [to]
                                    Tfrm.SendMessageFromSocket(from, [to], detail, bm, vtype, remark, id)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                Else
                                    ' An open form whose Tag is none of the handled kinds gets
                                    ' this reply.
                                    sMsg = "Invalid Sender"
                                End If
                            End If
                        ElseIf vtype.ToUpper = "URL" Then
                            ' Handled the same way as ODBC: the message is routed by the sender
                            ' form's kind, not by vtype.
                            Dim detail = jsonObj.SelectToken("detail").ToString().Replace("""", "")
                            Dim remark = jsonObj.SelectToken("remark").ToString().Replace("""", "")
                            Dim C As System.Windows.Forms.FormCollection = Application.OpenForms
                            If C.OfType(Of Form).Any Then
                                If C.Item(from).Tag.ToString.ToUpper = "TALLY" Then
                                    Dim Tfrm As FrmTally = CType(C.Item(from), FrmTally)
                                    Tfrm.Label12.Text = sRequest & " is sending to " & [to]
                                    Tfrm.SendMessageFromSocket(from, [to], detail, bm, vtype, remark, id)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                ElseIf C.Item(from).Tag.ToString.ToUpper = "ODBC" Then
                                    Dim Tfrm As FrmODBC = CType(C.Item(from), FrmODBC)
                                    Tfrm.Label2.Text = sRequest & " is sending to " & [to]
                                    Tfrm.SendMessageFromSocket(from, [to], detail, bm, vtype, remark, id)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                ElseIf C.Item(from).Tag.ToString.ToUpper = "URL" Then
                                    Dim Tfrm As FrmURL = CType(C.Item(from), FrmURL)
                                    Tfrm.Label2.Text = sRequest & " is sending to " & [to]
                                    Tfrm.SendMessageFromSocket(from, [to], detail, bm, vtype, remark, id)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                Else
                                    sMsg = "Invalid Sender"
                                End If
                            End If

                        ElseIf vtype.ToUpper = "PAYMENT" Then
                            ' PAYMENT, RECEIPT, SALES and PURCHASE requests all post the full JSON
                            ' object as a voucher through the sender form.
                            Dim C As System.Windows.Forms.FormCollection = Application.OpenForms
                            If C.OfType(Of Form).Any Then
                                If C.Item(from).Tag.ToString.ToUpper = "TALLY" Then
                                    Dim Tfrm As FrmTally = CType(C.Item(from), FrmTally)
                                    Tfrm.Label12.Text = sRequest & " is sending to " & [to]
                                    Tfrm.PostVoucherFromSocket(jsonObj, bm)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                ElseIf C.Item(from).Tag.ToString.ToUpper = "ODBC" Then
                                    Dim Tfrm As FrmODBC = CType(C.Item(from), FrmODBC)
                                    Tfrm.Label2.Text = sRequest & " is sending to " & [to]
                                    Tfrm.PostVoucherFromSocket(jsonObj, bm)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                ElseIf C.Item(from).Tag.ToString.ToUpper = "URL" Then
                                    Dim Tfrm As FrmURL = CType(C.Item(from), FrmURL)
                                    Tfrm.Label2.Text = sRequest & " is sending to " & [to]
                                    Tfrm.PostVoucherFromSocket(jsonObj, bm)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                Else
                                    sMsg = "Invalid Sender"
                                End If
                            End If
                        ElseIf vtype.ToUpper = "RECEIPT" Then
                            Dim C As System.Windows.Forms.FormCollection = Application.OpenForms
                            If C.OfType(Of Form).Any Then
                                If C.Item(from).Tag.ToString.ToUpper = "TALLY" Then
                                    Dim Tfrm As FrmTally = CType(C.Item(from), FrmTally)
                                    Tfrm.Label12.Text = sRequest & " is sending to " & [to]
                                    Tfrm.PostVoucherFromSocket(jsonObj, bm)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                ElseIf C.Item(from).Tag.ToString.ToUpper = "ODBC" Then
                                    Dim Tfrm As FrmODBC = CType(C.Item(from), FrmODBC)
                                    Tfrm.Label2.Text = sRequest & " is sending to " & [to]
                                    Tfrm.PostVoucherFromSocket(jsonObj, bm)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                ElseIf C.Item(from).Tag.ToString.ToUpper = "URL" Then
                                    Dim Tfrm As FrmURL = CType(C.Item(from), FrmURL)
                                    Tfrm.Label2.Text = sRequest & " is sending to " & [to]
                                    Tfrm.PostVoucherFromSocket(jsonObj, bm)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                Else
                                    sMsg = "Invalid Sender"
                                End If
                            End If
                        ElseIf vtype.ToUpper = "SALES" Or vtype.ToUpper = "PURCHASE" Then
                            Dim C As System.Windows.Forms.FormCollection = Application.OpenForms
                            If C.OfType(Of Form).Any Then
                                If C.Item(from).Tag.ToString.ToUpper = "TALLY" Then
                                    Dim Tfrm As FrmTally = CType(C.Item(from), FrmTally)
                                    Tfrm.Label12.Text = sRequest & " is sending to " & [to]
                                    Tfrm.PostVoucherFromSocket(jsonObj, bm)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                ElseIf C.Item(from).Tag.ToString.ToUpper = "ODBC" Then
                                    Dim Tfrm As FrmODBC = CType(C.Item(from), FrmODBC)
                                    Tfrm.Label2.Text = sRequest & " is sending to " & [to]
                                    Tfrm.PostVoucherFromSocket(jsonObj, bm)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                ElseIf C.Item(from).Tag.ToString.ToUpper = "URL" Then
                                    Dim Tfrm As FrmURL = CType(C.Item(from), FrmURL)
                                    Tfrm.Label2.Text = sRequest & " is sending to " & [to]
                                    Tfrm.PostVoucherFromSocket(jsonObj, bm)
                                    If bm = True Then
                                        sMsg = "Success"
                                    Else
                                        sMsg = "Failed"
                                    End If
                                Else
                                    sMsg = "Invalid Sender"
                                End If
                            End If

                        ElseIf vtype.ToUpper = "MESSAGE" Then
                            Dim F As System.Windows.Forms.FormCollection = Application.OpenForms
                            If F.Item(from).Tag.ToString.ToUpper = "TALLY" Then
                                Dim Tfrm As FrmTally = CType(F.Item(from), FrmTally)
                                Tfrm.Label12.Text = sRequest & " is sending to " & [to]
                                Tfrm.PostVoucherFromSocket(jsonObj, bm)
                                If bm = True Then
                                    sMsg = "Success"
                                Else
                                    sMsg = "Failed"
                                End If
                            ElseIf F.Item(from).Tag.ToString.ToUpper = "BUSY" Then
                                Dim Tfrm As FrmBusy = CType(F.Item(from), FrmBusy)
                                Tfrm.Label2.Text = sRequest & " is sending to " & [to]
                                Tfrm.PostVoucherFromSocket(jsonObj, bm)
                                If bm = True Then
                                    sMsg = "Success"
                                Else
                                    sMsg = "Failed"
                                End If
                            ElseIf F.Item(from).Tag.ToString.ToUpper = "ODBC" Then
                                Dim Tfrm As FrmODBC = CType(F.Item(from), FrmODBC)
                                Tfrm.Label2.Text = sRequest & " is sending to " & [to]
                                Tfrm.PostVoucherFromSocket(jsonObj, bm)
                                If bm = True Then
                                    sMsg = "Success"
                                Else
                                    sMsg = "Failed"
                                End If
                            ElseIf F.Item(from).Tag.ToString.ToUpper = "URL" Then
                                Dim Tfrm As FrmURL = CType(F.Item(from), FrmURL)
                                Tfrm.Label2.Text = sRequest & " is sending to " & [to]
                                Tfrm.PostVoucherFromSocket(jsonObj, bm)
                                If bm = True Then
                                    sMsg = "Success"
                                Else
                                    sMsg = "Failed"
                                End If
                            Else
                                sMsg = "Invalid Sender"
                            End If
                        End If
                    Else
                        ' Reached only when the key has three or more parts but names a different
                        ' sender or receiver.
                        sMsg = "Invalid Apikey."
                    End If
                End If
            Catch ex As Exception
                ' Any exception after the header fields are read is reported inside the RESPONSE
                ' element rather than as an ERROR.
                sMsg = "Invalid Request"
            End Try
RePort:
            ' Both the normal path and the roster-check jump meet here, so every inner outcome
            ' gets the same wrapper.
            sMsg = "<RESPONSE>" & sMsg & "</RESPONSE>"
        Catch ex As Exception
            sMsg = "<ERROR>Invalid Request</ERROR>"
        End Try
        Return sMsg
    End Function


    ''' <summary>
    ''' Returns Tally's Ledger Vouchers report in HTML export format, or a fixed "should be open"
    ''' message when nothing comes back or the call throws.
    ''' </summary>
    Function GetLedgerDetail(ByVal CmpName As String, ByVal LedgerName As String, ByVal ServerIp As String, ByVal PortNo As Integer, Optional FrmDate As String = "", Optional ToDate As String = "") As String
        Dim ChkResp As String = ""
        Try
            ' Init is called before Send; the whole exchange is handled by the RTSlink object.
            Dim Rs As New RTSlinkDLL.RTSlink
            Rs.Init("RTSLINK_KEY_PLACEHOLDER")
            Dim MyData As String
            ' An empty argument drops its tag entirely, so Tally falls back to its own current
            ' company, ledger or period. For example, LedgerName "Cash" with CmpName "" puts only
            ' SVEXPORTFORMAT and LEDGERNAME in the first STATICVARIABLES block.
            MyData = "<ENVELOPE><HEADER><TALLYREQUEST>Export Data</TALLYREQUEST></HEADER><BODY><EXPORTDATA><REQUESTDESC><STATICVARIABLES><SVEXPORTFORMAT>$$SysName:HTML</SVEXPORTFORMAT>" &
            IIf(LedgerName = "", "", "<LEDGERNAME>" & LedgerName & "</LEDGERNAME>") & IIf(CmpName = "", "", "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>") & "</STATICVARIABLES>" &
            "<REPORTNAME>Ledger Vouchers</REPORTNAME>" & "<STATICVARIABLES>" &
            IIf(FrmDate = "", "", "<SVFROMDATE>" & FrmDate & "</SVFROMDATE>") &
            IIf(ToDate = "", "", "<SVTODATE>" & ToDate & "</SVTODATE>") & "</STATICVARIABLES>" &
            "</REQUESTDESC>" & "</EXPORTDATA>" & "</BODY>" & "</ENVELOPE>"
            ' Upper-cased entity references are turned back into the lower-case form XML needs, so
            ' "A &AMP; B" is sent as "A &amp; B". The value Send returns is replaced by
            ' GetResponse below.
            ChkResp = Rs.Send(MyData.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            ' An empty reply is treated as Tally or the company not being open.
            If Rs.GetResponse() = "" Then
                ChkResp = "Tally and Selected Company should be open. Please Check Again."
            Else
                ChkResp = Rs.GetResponse()
                GoTo ExitHandler
            End If
        Catch ex As Exception
            ChkResp = "Tally and Selected Company should be open. Please Check Again."
        End Try
ExitHandler:
        Return ChkResp
    End Function
    ''' <summary>
    ''' Returns the raw XML reply, or "FAILED" when the reply is empty or an exception occurs. When
    ''' a reply arrives, strout receives the flattened voucher fields, or a parse-error text. strout
    ''' is left untouched on the "FAILED" paths.
    ''' </summary>
    Function GetLedgerDetailXML(ByVal CmpName As String, ByVal LedgerName As String, ByVal ServerIp As String, ByVal PortNo As Integer, Optional FrmDate As String = "", Optional ToDate As String = "", Optional ByRef strout As String = "") As String
        Dim ChkResp As String = ""
        Try
            Dim Rs As New RTSlinkDLL.RTSlink
            Dim i As Integer = 0
            Dim tblRows As Integer = 0
            Dim tblCols As Integer = 0
            Dim d As Long = 0
            Rs.Init("RTSLINK_KEY_PLACEHOLDER")
            Dim MyData As String
            ' Same envelope as GetLedgerDetail but in XML format. It also asks Tally to explode
            ' bill details and voucher numbers and to show the running balance, which supplies the
            ' DSPVCHLEDBALANCE and DSPEXPLVCHNUMBER fields read below.
            MyData = "<ENVELOPE><HEADER> <TALLYREQUEST>Export Data</TALLYREQUEST> </HEADER> " & _
                    "<BODY> " & _
                    "<EXPORTDATA> " & _
                    "<REQUESTDESC> " & _
                    "<STATICVARIABLES> " & _
                    "<SVEXPORTFORMAT>$$SysName:xml</SVEXPORTFORMAT>" & _
                    "<DBBILLEXPLODEFLAG>YES</DBBILLEXPLODEFLAG>" & _
                    "<EXPLODEVNUM>YES</EXPLODEVNUM>" & _
                    "<SHOWRUNBALANCE>Yes</SHOWRUNBALANCE>" & _
                    IIf(LedgerName = "", "", "<LEDGERNAME>" & LedgerName & "</LEDGERNAME>") & _
                    IIf(CmpName = "", "", "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>") & _
                    "</STATICVARIABLES>" & _
                    "<REPORTNAME>Ledger Vouchers</REPORTNAME>" & _
                    "<STATICVARIABLES> " & _
                    IIf(FrmDate = "", "", "<SVFROMDATE>" & FrmDate & "</SVFROMDATE>") & _
                    IIf(ToDate = "", "", "<SVTODATE>" & ToDate & "</SVTODATE>") & _
                    "</STATICVARIABLES>" & _
                    "</REQUESTDESC>" & _
                    "</EXPORTDATA>" & _
                    "</BODY>" & _
                    "</ENVELOPE>"
            ' Uses the same entity-case restoration as the HTML variant before sending.
            ChkResp = Rs.Send(MyData.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            If Rs.GetResponse() = "" Then
                ChkResp = "FAILED"
            Else
                ChkResp = Rs.GetResponse()

                Dim strchk As String = ""

                ' async False makes loadXML finish parsing before it returns. resolveExternals
                ' False stops MSXML from fetching external DTDs or entities.
                Dim Doc As New MSXML2.DOMDocument30Class
                With Doc
                    .async = False
                    .resolveExternals = False
                    ' "&#4;" names a character that XML 1.0 forbids, so it is removed (with the
                    ' line breaks) before parsing; other references are decoded by loadXML.
                    If .loadXML(StripTallyCharRefs(ChkResp.ToString).Replace("<NAME>", "<VOUCHERNUMBER>").Replace("</NAME>", "</VOUCHERNUMBER>").Replace("<NAME/>", "<VOUCHERNUMBER/>")) Then
                        strchk = ""
                        ' Only the direct children of the document's first top-level node are
                        ' scanned; nested elements are not visited.
                        If Doc.childNodes.item(0).childNodes.length > 0 Then
                            For i = 0 To Doc.childNodes.item(0).childNodes.length - 1
                                If Doc.childNodes.item(0).childNodes.item(i).nodeName = "DSPVCHDATE" Then
                                    ' Each DSPVCHDATE opens a new record with "þ". The other
                                    ' listed fields follow it with "ÿ", in document order. For
                                    ' example, date D1, account Cash, type Payment and debit 500
                                    ' flatten to "þD1ÿCashÿPaymentÿ500".
                                    strchk = strchk & "þ" & Doc.childNodes.item(0).childNodes.item(i).text
                                ElseIf Doc.childNodes.item(0).childNodes.item(i).nodeName = "DSPVCHLEDACCOUNT" Or Doc.childNodes.item(0).childNodes.item(i).nodeName = "DSPVCHTYPE" Or Doc.childNodes.item(0).childNodes.item(i).nodeName = "DSPVCHDRAMT" Or Doc.childNodes.item(0).childNodes.item(i).nodeName = "DSPVCHCRAMT" Or Doc.childNodes.item(0).childNodes.item(i).nodeName = "DSPVCHLEDBALANCE" Or Doc.childNodes.item(0).childNodes.item(i).nodeName = "DSPEXPLVCHNUMBER" Then
                                    ' Elements not in this list are skipped, so a consumer
                                    ' splitting on the two separators sees only these fields.
                                    strchk = strchk & "ÿ" & Doc.childNodes.item(0).childNodes.item(i).text
                                End If
                            Next
                        End If
                    Else
                        ' The parse reason and the offending source text are appended to whatever
                        ' strout already held, so callers can tell a parse failure from an empty
                        ' result.
                        strchk = strout & "Parse Error: " & .parseError.reason & .parseError.srcText
                    End If
                End With
                ' Drops this code's reference to the COM document before strout is set.
                Doc = Nothing
                strout = strchk
            End If
        Catch ex As Exception
            ' strout keeps whatever value it had when the exception was raised.
            ChkResp = "FAILED"
        End Try
        Return ChkResp
    End Function
End Module
