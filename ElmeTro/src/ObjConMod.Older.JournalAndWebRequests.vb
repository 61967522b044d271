' Holds helper routines for a client that posts vouchers to an accounting server, talks HTTP and
' XMPP, and fills a roster tree. PostJournalVch builds one XML import envelope that creates
' missing ledgers and then a journal voucher, sends it through RTSlink, and turns the reply into a
' Boolean plus a message in strout. The HTTP routines catch every exception and return the string
' "FAILED", so callers test the returned text rather than catching errors. PostWebData handles
' quoting and GET query building before passing the request to WRequest. Roster nodes reach the
' tree control through an UpdateTree delegate invoked on the control's thread, which then runs
' AddNode.
Imports System.IO.Ports
Imports System
Imports System.IO
Imports Microsoft.Office.Interop
Imports System.Text
Imports System.Security.Cryptography
Imports FlexCell

Imports System.Xml
Imports System.Reflection
Imports System.Net

Imports ElmeTro.ObjConMod

Imports System.Windows
Imports System.Threading
Imports System.Data.SQLite
Imports System.Drawing.Drawing2D
Imports System.Web
Imports RTSlinkDLL.RTSlink
Imports System.Net.Dns
Imports System.Net.Mail
Imports System.Array
Imports RelevantFunctions
Imports System.Data.OleDb
Imports agsXMPP
Imports Newtonsoft
Imports Newtonsoft.Json
Imports agsXMPP.protocol.iq.roster
Imports agsXMPP.Xml.Serialization


Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq.agent
Imports agsXMPP.protocol.iq.auth

Partial Module ObjConMod

    ''' <summary>
    ''' Builds one envelope with ledger-create messages for every missing ledger and party, followed
    ''' by a Journal voucher that debits each listed ledger and credits PartyName with the total.
    ''' Returns True only when the send succeeds and the reply is non-empty with no
    ''' &lt;LINEERROR&gt;; strout then holds the raw reply, otherwise a fixed message. ServerIp must
    ''' be host:port, and a missing port or fewer amounts than ledgers throws, which the Catch turns
    ''' into failure.
    ''' </summary>
    Public Function PostJournalVch(ByVal CmpName As String, ByVal PartyName As String, ByVal PartyParent As String,
                                   ByVal VoucherType As String, ByVal ServerIp As String, ByVal Amount As String,
                                   ByVal LedgerName As String, ByVal LedgerParent As String, ByRef strout As String,
                                   ByVal vDate As String, ByVal MsgID As String, ByVal Narration As String,
                                   ByVal Transby As String, ByVal Chno As String, ByVal chdate As String) As Boolean
        Dim RetItems As String()
        Dim Amt As String()
        Dim PartyAmt As String
        Dim Flg As Integer
        Dim VchInfo As String
        Dim Success As Boolean = False
        Try
            Dim RTS As New RTSlinkDLL.RTSlink()
            RTS.Init("YOUR-RTSLINK-KEY")

            VoucherType = "Receipt"
            Dim LineCount As Long = 0

            ' LedgerName and Amount are parallel comma lists, where the nth amount belongs to the
            ' nth ledger; "Cash, Bank" with "100,50.5" gives two debit lines.
            RetItems = LedgerName.Split(",")
            Amt = Amount.Split(",")

            VchInfo = "<ENVELOPE>" & vbCrLf &
                      "<HEADER>" & vbCrLf &
                      "<TALLYREQUEST>Import Data</TALLYREQUEST>" & vbCrLf &
                      "</HEADER>" & vbCrLf &
                      "<BODY>" & vbCrLf &
                      "<IMPORTDATA>" & vbCrLf &
                      "<REQUESTDESC>" & vbCrLf &
                      "<REPORTNAME>All Masters</REPORTNAME>" & vbCrLf &
                      "<STATICVARIABLES>" & vbCrLf &
                      "     <SVCURRENTCOMPANY>" & XmlText(CmpName) & "</SVCURRENTCOMPANY>" & vbCrLf &
                      "</STATICVARIABLES>" & vbCrLf &
                      "</REQUESTDESC>" & vbCrLf &
                      "<REQUESTDATA>" & vbCrLf & vbCrLf & vbCrLf &
                      "<!-- Create Ledger named ""Cash"" if it does not exist -->" & vbCrLf

            ' Each ledger name is trimmed and checked with the host and port split from ServerIp,
            ' and only missing ones get a Create message under LedgerParent.
            For Flg = 0 To RetItems.Length - 1
                LedgerName = RetItems(Flg).Trim
                If Not IsExist(CmpName, "Ledger", "$Name", LedgerName, ServerIp.Split(":")(0).ToString, ServerIp.Split(":")(1).ToString) Then
                    VchInfo += "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf &
                                   "<LEDGER NAME=""" & XmlText(LedgerName) & """ ACTION=""Create"">" & vbCrLf &
                                   "<NAME.LIST>" & vbCrLf &
                                   "<NAME>" & XmlText(LedgerName) & "</NAME>" & vbCrLf &
                                   "</NAME.LIST>" & vbCrLf &
                                   "<PARENT>" & XmlText(LedgerParent) & "</PARENT>" & vbCrLf &
                                   "<ISBILLWISEON>No</ISBILLWISEON>" & vbCrLf &
                                   "<AFFECTSSTOCK>No</AFFECTSSTOCK>" & vbCrLf &
                                   "<OPENINGBALANCE>0</OPENINGBALANCE>" & vbCrLf &
                                   "<USEFORVAT>No </USEFORVAT>" & vbCrLf &
                                   "<TAXCLASSIFICATIONNAME/>" & vbCrLf &
                                   "<TAXTYPE/>" & vbCrLf &
                                   "<RATEOFTAXCALCULATION/>" & vbCrLf &
                                   "</LEDGER>" & vbCrLf &
                                   "</TALLYMESSAGE>"
                End If
            Next

            ' The party ledger is created under PartyParent in the same envelope, ahead of the
            ' voucher that credits it.
            If Not IsExist(CmpName, "Ledger", "$Name", PartyName, ServerIp.Split(":")(0).ToString, ServerIp.Split(":")(1).ToString) Then
                VchInfo += vbCrLf & "<!-- Create Ledger named ""Sample Party"" if it does not exist -->" & vbCrLf &
                                        "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" & vbCrLf &
                                        "<LEDGER NAME=""" & XmlText(PartyName) & """ ACTION=""Create"">" & vbCrLf &
                                        "<NAME.LIST>" & vbCrLf &
                                        "<NAME>" & XmlText(PartyName) & "</NAME>" & vbCrLf &
                                        "</NAME.LIST>" & vbCrLf &
                                        "<PARENT>" & XmlText(PartyParent) & "</PARENT>" & vbCrLf &
                                        "<ISBILLWISEON>No</ISBILLWISEON>" & vbCrLf &
                                        "<AFFECTSSTOCK>No</AFFECTSSTOCK>" & vbCrLf &
                                        "<MOBILENO></MOBILENO>" & vbCrLf &
                                        "<ADDRESS></ADDRESS>" & vbCrLf &
                                        "<OPENINGBALANCE>0</OPENINGBALANCE>" & vbCrLf &
                                        "<USEFORVAT>No </USEFORVAT>" & vbCrLf &
                                        "<TAXCLASSIFICATIONNAME/>" & vbCrLf &
                                        "<TAXTYPE/>" & vbCrLf &
                                        "<RATEOFTAXCALCULATION/>" & vbCrLf &
                                        "</LEDGER>" & vbCrLf & "</TALLYMESSAGE>" & vbCrLf & vbCrLf
            End If

            ' MsgID is used as both REMOTEID and GUID, and vDate goes in unchanged as both the
            ' voucher date and the effective date.
            VchInfo += "<TALLYMESSAGE xmlns:UDF=""TallyUDF"">" &
                                "<VOUCHER REMOTEID=""" & XmlText(MsgID) & """ VCHTYPE=""Journal"" ACTION=""Create"">" & _
                                      "<VOUCHERTYPENAME>Journal</VOUCHERTYPENAME>" &
                                      "<DATE>" & XmlText(vDate) & "</DATE>" &
                                      "<EFFECTIVEDATE>" & XmlText(vDate) & "</EFFECTIVEDATE>" &
                                      "<ISINVOICE>No</ISINVOICE>" &
                                      "<VOUCHERNUMBER>0</VOUCHERNUMBER>" &
                                      "<NARRATION>" & XmlText(Narration) & "</NARRATION>" &
                                      "<GUID>" & XmlText(MsgID) & "</GUID>" &
                                              "<!-- Cash or Bank A/c Debit -->"

            ' Amount is reused as a running total that starts at 0 and is summed with Val in the
            ' loop below.
            Amount = 0

            For Flg = 0 To RetItems.Length - 1
                LedgerName = RetItems(Flg).Trim
                ' PartyAmt fixes two decimals for the bank allocation. The unary minus below
                ' converts it back to a number, so for 50.5 the entry amount is -50.5 while the
                ' allocation shows -50.50. Val gives 0 for text with no leading number.
                PartyAmt = Format(Val(Amt(Flg).Trim), "0.00")
                ' For the example the total goes 0+100 = 100, then 100+50.5 = 150.5.
                Amount = Val(Amount) + Val(Amt(Flg).Trim)
                ' A bank allocation is added only when LedgerParent is exactly "Bank Accounts",
                ' carrying cheque number, date and transaction type. IIf evaluates both branches,
                ' so the allocation text is built either way. Its NAME is the current time to the
                ' millisecond.
                VchInfo += "<ALLLEDGERENTRIES.LIST>" & _
                           "<LEDGERNAME>" & XmlText(LedgerName) & "</LEDGERNAME>" &
                           "<ISDEEMEDPOSITIVE>Yes</ISDEEMEDPOSITIVE>" &
                           "<!-- Negative amount means DEBIT amount -->" & _
                           "<AMOUNT>" & -PartyAmt & "</AMOUNT>" &
                    IIf(LedgerParent = "Bank Accounts",
                    "<BANKALLOCATIONS.LIST><DATE>" & XmlText(chdate) &
                        "</DATE><INSTRUMENTDATE>" & XmlText(chdate) &
                        "</INSTRUMENTDATE><INSTRUMENTNUMBER>" & XmlText(Chno) &
                        "</INSTRUMENTNUMBER><TRANSACTIONTYPE>" & XmlText(Transby) &
                        "</TRANSACTIONTYPE><PAYMENTFAVOURING>" & XmlText(CmpName) &
                        "</PAYMENTFAVOURING><AMOUNT>-" & PartyAmt &
                        "</AMOUNT><PAYMENTMODE>Transacted</PAYMENTMODE><NAME>" &
                        Format(DateTime.Now, "ddMMyyyyHHmmssfff") & "</NAME>" &
                        "</BANKALLOCATIONS.LIST>", "") &
                    "</ALLLEDGERENTRIES.LIST>"
            Next

            ' A single credit line carries the positive total, so 150.5 balances the debits of
            ' -100 and -50.5.
            VchInfo += "<ALLLEDGERENTRIES.LIST>" &
                       " <LEDGERNAME>" & XmlText(PartyName) & "</LEDGERNAME>" &
                       "<ISDEEMEDPOSITIVE>No</ISDEEMEDPOSITIVE>" &
                       "<!-- Postive amount means CREDIT amount -->" &
                       "<AMOUNT>" & Amount & "</AMOUNT>" &
                       "<!-- Specify the Bill against which the cash/cheque is Received -->" &
                       "</ALLLEDGERENTRIES.LIST>" &
               "</VOUCHER>" &
               "</TALLYMESSAGE>" &
                  "</REQUESTDATA>" & vbCrLf &
       "</IMPORTDATA>" & vbCrLf &
   "</BODY>" & vbCrLf &
"</ENVELOPE>"
            LineCount = RTS.Send(VchInfo, ServerIp)
            ' An empty reply or any <LINEERROR> counts as failure, and because Success is still
            ' False the function returns False with the fixed message.
            If RTS.GetResponse = "" Or RTS.GetResponse.Contains("<LINEERROR>") Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            End If
            Success = True
            strout = RTS.GetResponse()

        Catch ex As Exception
            ' Any exception, such as a bad ServerIp, a short amount list or a send error, gives
            ' the same fixed message.
            Success = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try
        Return Success
    End Function


    ''' <summary>
    ''' SecurityElement.Escape turns &amp;, &lt;, &gt;, double quotes and apostrophes into entities,
    ''' so names and narration cannot break the envelope markup.
    ''' </summary>
    Private Function XmlText(ByVal value As String) As String
        Return System.Security.SecurityElement.Escape(value)
    End Function

    ''' <summary>
    ''' Returns the trimmed serial text: "-1" when the drive is not ready, and empty if the lookup
    ''' throws before assigning.
    ''' </summary>
    Public Function GetHDSno() As String
        Dim ss As String = ""
        GetDriveSerialNumber(ss)
        GetHDSno = Trim(ss)
    End Function

    ''' <summary>
    ''' Uses the late-bound FileSystemObject COM object to reach the drive holding the application's
    ''' startup folder.
    ''' </summary>
    Public Function GetDriveSerialNumber(ByRef DriveSerial As String) As Long
        Dim objFSO As Object
        Dim objDrive As Object

        Try
            'create instance of FileSystemObject object
            objFSO = CreateObject("Scripting.FileSystemObject")

            objDrive = objFSO.GetDrive(objFSO.GetDriveName(Application.StartupPath))

            If objDrive.IsReady Then
                'return serial number
                DriveSerial = Math.Abs(objDrive.SerialNumber)
            Else
                DriveSerial = -1

            End If

            objDrive = Nothing
            objFSO = Nothing

            ' The same value is returned as a Long. If anything throws, the error is swallowed and
            ' the function returns its default of 0.
            GetDriveSerialNumber = CLng(DriveSerial)
        Catch ex As Exception
        End Try
    End Function


    ''' <summary>
    ''' Sends xmlstr as a UTF-8 body labelled as form data, with no URL encoding, and returns the
    ''' response body. Any error, including an error status that makes GetResponse throw, yields
    ''' "FAILED", which cannot be told apart from a body that reads FAILED.
    ''' </summary>
    Public Function GetWebData(ByVal xmlstr As String, ByVal Url As String) As String
        Dim strData As String = xmlstr
        Dim strResult As String = ""

        Try
            Dim request As WebRequest =
            WebRequest.Create(Url)
            request.Method = "POST"

            Dim postData As String = strData
            Dim byteArray As Byte() =
            Encoding.UTF8.GetBytes(postData)

            request.ContentType = "application/x-www-form-urlencoded"
            request.ContentLength = byteArray.Length
            Dim dataStream As Stream =
            request.GetRequestStream()
            dataStream.Write(byteArray, 0, byteArray.Length)
            dataStream.Close()

            Dim response As WebResponse =
            request.GetResponse()
            dataStream = response.GetResponseStream()
            Dim reader As New StreamReader(dataStream)
            Dim responseFromServer As String =
            reader.ReadToEnd()
            reader.Close()
            dataStream.Close()
            response.Close()
            strResult = responseFromServer

        Catch ex As Exception
            strResult = "FAILED"
        End Try
        Return strResult
    End Function


    Public Function PostWebData(ByVal postdata As String, ByVal Url As String, Optional ByVal MethodName As String = "POST") As String
        PostWebData = ""
        ' A value serialized as a quoted string has its first and last characters dropped, so
        ' "a=1" in quotes becomes a=1.
        If postdata.StartsWith("""") = True Then
            postdata = postdata.Substring(1, postdata.Length - 2)
        End If

        Try
            ' For exactly "GET", the data moves into the query string after "?", and the empty
            ' body makes WRequest skip writing a request stream.
            If MethodName = "GET" Then
                Url = Url & "?" & postdata
                postdata = ""
            End If
            PostWebData = WRequest(Url, MethodName, postdata)
        Catch ex As Exception
            PostWebData = "FAILED"
        End Try

        PostWebData = PostWebData
    End Function

    ''' <summary>
    ''' Each call gets a fresh cookie container, so cookies set during redirects within this request
    ''' are kept but none carry over to the next call. The timeout is 60 seconds.
    ''' </summary>
    Public Function WRequest(ByVal URL As String, ByVal method As String, ByVal POSTdata As String) As String
        WRequest = ""
        Try
            Dim cookieJar As New System.Net.CookieContainer()
            Dim hwrequest As Net.HttpWebRequest = WebRequest.Create(URL)
            hwrequest.CookieContainer = cookieJar

            hwrequest.Accept = "*/*"
            hwrequest.AllowAutoRedirect = True
            hwrequest.UserAgent = "http_requester/0.1"
            hwrequest.Timeout = 60000
            hwrequest.Method = method
            ' POST switches the user agent to a browser-like string and writes the body.
            If hwrequest.Method = "POST" Then
                hwrequest.ContentType = "application/x-www-form-urlencoded"
                hwrequest.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 6.1; ru; rv:1.9.2.3) Gecko/20100401 Firefox/4.0 (.NET CLR 3.5.30729)"
                Dim encoding As New System.Text.ASCIIEncoding()
                ' ASCII encoding turns any non-ASCII character into '?', so the byte length equals
                ' the character count.
                Dim postByteArray() As Byte = encoding.GetBytes(POSTdata)
                hwrequest.ContentLength = postByteArray.Length
                Dim postStream As IO.Stream = hwrequest.GetRequestStream()
                postStream.Write(postByteArray, 0, postByteArray.Length)
                postStream.Close()
            End If
            Dim hwresponse As HttpWebResponse = hwrequest.GetResponse()
            ' Only status 200 returns the body. Other success codes leave "", and error codes make
            ' GetResponse throw, which ends in "FAILED".
            If hwresponse.StatusCode = HttpStatusCode.OK Then
                Dim responseStream As IO.StreamReader = New IO.StreamReader(hwresponse.GetResponseStream())
                WRequest = responseStream.ReadToEnd()
            End If
            hwresponse.Close()
        Catch ex As Exception
            WRequest = "FAILED"
        End Try
        Return WRequest
    End Function

    ''' <summary>
    ''' Returns True after sending a subscribe presence, but only when the connection is
    ''' authenticated; otherwise it returns False without sending.
    ''' </summary>
    Public Function AddContact(ByVal Accid As String, ByRef axmpp As agsXMPP.XmppClientConnection) As Boolean
        AddContact = False
        Try
            If axmpp.Authenticated = True Then
                Dim PresencePacket As New Presence
                ' The target JID is Accid with UseSrvr appended.
                PresencePacket.To = New Jid(Accid & UseSrvr)
                PresencePacket.Type = PresenceType.subscribe
                axmpp.Send(PresencePacket)
                ' Own presence is re-sent after the subscription request.
                axmpp.SendMyPresence()
                AddContact = True
            End If
        Catch ex As Exception
            AddContact = False
        End Try
    End Function

    ''' <summary>
    ''' Adds a node named "Parent#Node" under the parent found in TvCompany and returns True.
    ''' Returns False when that child already exists, when no parent is found, or when Invoke
    ''' throws.
    ''' </summary>
    Public Function AdRoasterTreeView(ByVal NodeName As String, ByVal NodeText As String, ByVal ParentNodeName As String) As Boolean
        Dim tNode() As TreeNode
        Dim SearchNode As String = String.Empty
        NodeText = Trim(NodeText)
        SearchNode = ParentNodeName.ToUpper()
        ' The parent is looked up by its upper-cased name across all levels, and the first match
        ' is used.
        tNode = MainMDIForm.TvCompany.Nodes.Find(SearchNode, True)
        If tNode.Length > 0 Then
            Dim ExistNodes() As TreeNode
            ' The child key uses the original-case ParentNodeName joined to NodeName with "#".
            ExistNodes = tNode(0).Nodes.Find(ParentNodeName & "#" & NodeName, True)
            If ExistNodes.Length > 0 Then
                Return False
            End If
            Dim tmpnode As New TreeNode
            tmpnode.Name = ParentNodeName & "#" & NodeName
            tmpnode.Text = NodeText
            tmpnode.Tag = NodeText
            UpdateTreeDelegate = New UpdateTree(AddressOf AddNode)
            Try
                ' Invoke runs AddNode on the tree's thread and waits for it; DoEvents then lets
                ' the control repaint.
                MainMDIForm.TvCompany.Invoke(UpdateTreeDelegate, New Object() {tmpnode, tNode(0)})
                AdRoasterTreeView = True
                Application.DoEvents()
            Catch ex As Exception
            End Try
        End If
    End Function
    ''' <summary>
    ''' Target of the UpdateTree delegate; it runs on the tree control's thread and returns the
    ''' added node.
    ''' </summary>
    Public Function AddNode(ByVal nodeName As Object, ByVal CurrentNode As System.Windows.Forms.TreeNode) As System.Windows.Forms.TreeNode
        Return CurrentNode.Nodes.Add(nodeName)
    End Function


    Public Sub CloseForm(ByRef FrmForm As FrmTally)
        FrmForm.CloseCurrentForm()
    End Sub

    ''' <summary>
    ''' Sends an unsubscribe presence to FriendID plus UseSrvr and re-announces own presence. Unlike
    ''' AddContact, it does not check authentication first.
    ''' </summary>
    Public Sub DisconnetUser(ByRef xmpp As XmppClientConnection, ByVal FriendID As String)
        Dim p As New Presence
        p.To = New Jid(FriendID & ObjConMod.UseSrvr)
        p.Type = PresenceType.unsubscribe
        xmpp.Send(p)
        xmpp.SendMyPresence()
    End Sub

    ''' <summary>
    ''' Builds HTML by selecting each character in turn and comparing its formatting with the
    ''' previous one. It opens a new span when color, font family or size changes, and toggles b and
    ''' i tags separately. For "ab" with only b bold, it gives &lt;html&gt;&lt;span
    ''' ...&gt;a&lt;b&gt;b&lt;/b&gt;&lt;/span&gt;&lt;/html&gt;.
    ''' </summary>
    Public Function ConvertToHTML(ByVal Box As RichTextBox) As String
        If Box.Text.Length = 0 Then
            Return ""
        End If

        Dim bold, italic As Boolean
        Dim family As String
        Dim size As Short
        Dim Color As String

        Dim start As Long = 0
        Dim [end] As Long = Box.TextLength
        Dim i As Integer

        ' Get first character formatting.
        Box.[Select](0, 1)
        Dim html As String = "<html>"


        ' already: color==font color, fontname, fontsize (short)
        Color = System.Drawing.ColorTranslator.ToHtml(Box.SelectionColor)

        ' The first character's formatting opens the first span and any bold or italic tag.
        bold = Box.SelectionFont.Bold
        italic = Box.SelectionFont.Italic
        family = Box.SelectionFont.FontFamily.Name
        size = CShort(Box.SelectionFont.Size)

        html &= "<span style=""font-family: " & family & "; font-size: " & size & "pt; color: " & Color & """>"
        If bold = True Then
            html &= "<b>"
        End If

        If italic = True Then
            html &= "<i>"
        End If

        ' &, < and > are escaped so text characters cannot form markup.
        html &= Box.Text.Substring(0, 1).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")

        ' Loop over other characters until new formatting found.
        For i = 2 To Box.Text.Length
            ' Select uses zero-based i-1 while Mid below uses one-based i, so both refer to the
            ' same character.
            Box.[Select](i - 1, 1)
            ' A line feed adds <br> before the character itself, which is still appended.
            If Box.Text.Substring(i - 1, 1) = Convert.ToChar(10) Then
                html &= "<br>"
            End If
            ' A span change does not close open b or i tags, so those tags can cross span
            ' boundaries.
            If System.Drawing.ColorTranslator.ToHtml(Box.SelectionColor) <> Color _
                    Or Box.SelectionFont.FontFamily.Name <> family _
                    Or Box.SelectionFont.Size <> size Then

                html &= "</span><span style=""font-family: " & Box.SelectionFont.FontFamily.Name & "; font-size: " & Box.SelectionFont.Size & "pt; color: " & System.Drawing.ColorTranslator.ToHtml(Box.SelectionColor) & """>"
            End If

            If Box.SelectionFont.Bold <> bold Then
                If Not Box.SelectionFont.Bold Then
                    html &= "</b>"
                Else
                    html &= "<b>"
                End If
            End If

            If Box.SelectionFont.Italic <> italic Then
                If Not Box.SelectionFont.Italic Then
                    html &= "</i>"
                Else
                    html &= "<i>"
                End If
            End If

            html &= Mid(Box.Text, i, 1).Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")

            ' store all properties of current char
            ' to compare with those of next char

            Color = System.Drawing.ColorTranslator.ToHtml(Box.SelectionColor)

            ' The current character's formatting is stored for comparison with the next one.
            bold = Box.SelectionFont.Bold
            italic = Box.SelectionFont.Italic
            family = Box.SelectionFont.FontFamily.Name
            size = CShort(Box.SelectionFont.Size)
        Next i

        ' Any bold or italic tag still open at the end is closed before the span.
        If bold = True Then
            html &= "</b>"
        End If

        If italic = True Then
            html &= "</i>"
        End If

        html &= "</span></html>"

        ' The selection is left covering the whole text, not restored to where it was.
        Box.[Select](CInt(start), CInt([end]))

        Return html
    End Function

    ''' <summary>
    ''' Treats a successful TCP connection to a public web host on port 80 as being online; any
    ''' failure, including name lookup, gives False. The call blocks while connecting.
    ''' </summary>
    Public Function IsInternetOn() As Boolean
        Dim isOnLine As Boolean = False
        Try
            Dim tcpClient As New System.Net.Sockets.TcpClient("www.google.com", 80)
            tcpClient.Close()
            isOnLine = True
        Catch ex As Exception
            isOnLine = False
        End Try
        Return isOnLine
    End Function

    Public Sub Navigate(ByVal address As String, ByRef Wb As WebBrowser)
        If [String].IsNullOrEmpty(address) Then
            Return
        End If

        If address.Equals("about:blank") Then
            Return
        End If

        If Not address.StartsWith("http://") And Not address.StartsWith("https://") Then
            address = "http://" & address
        End If

        Try
            ' A malformed address is silently ignored; other exceptions from Navigate reach the
            ' caller.
            Wb.Navigate(New Uri(address))
        Catch ex As UriFormatException
            Return
        End Try
    End Sub


End Module
