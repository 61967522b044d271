Imports System.Web
Imports System.Xml
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Text
Imports System.Security.Cryptography
Partial Module ObjConMod
    ''' <summary>
    ''' Passphrase that GetHttpResponse hands to DecryptWithKey when it checks the apikey field of
    ''' an incoming request; changing it stops every key encrypted under the old value from
    ''' matching.
    ''' </summary>
    Public Const encKey As String = "ENCRYPTION_KEY_PLACEHOLDER"
    ''' <summary>
    ''' Takes a JSON request and returns an XML-wrapped status string. It first checks in dtRoaster
    ''' that sender and receiver are connected, then decrypts the apikey and compares it with the
    ''' from/to fields. Finally it passes the request, based on vtype, to the open form whose Name
    ''' equals the sender. Errors inside the inner Try come back as &lt;RESPONSE&gt;Invalid
    ''' Request&lt;/RESPONSE&gt;. JSON that cannot be parsed comes back as &lt;ERROR&gt;Invalid
    ''' Request&lt;/ERROR&gt;.
    ''' </summary>
    Public Function GetHttpResponse(ByVal sRequest As String) As String
        Dim sresponse As String = ""
        Dim Apikey As String
        Try
            ' A malformed body throws here and goes to the outer catch. So does a missing key
            ' below, because SelectToken yields Nothing and the ToString call then throws.
            Dim jo As JObject = JObject.Parse(sRequest)
            Dim strsndername As String
            Dim strrcvername As String
            Dim VoucherId As String
            Dim strvchtype As String
            ' Every double-quote character is stripped from each value's text, so values that are
            ' themselves JSON objects lose their quotes as well.
            VoucherId = jo.SelectToken("id").ToString().Replace("""", "")
            strvchtype = jo.SelectToken("vtype").ToString().Replace("""", "")
            strsndername = jo.SelectToken("from").ToString().Replace("""", "")
            strrcvername = jo.SelectToken("to").ToString().Replace("""", "")
            Apikey = jo.SelectToken("apikey").ToString().Replace("""", "")
            Try
                ' Bad Base64 or a key that fails decryption throws into the inner catch. The
                ' caller then gets Invalid Request rather than Invalid Apikey.
                Dim checkapikey As String = DecryptWithKey(Apikey, encKey)
                ' The decrypted key must contain at least three '#'-separated parts. For example,
                ' "A#B#x" passes for from "A" and to "B"; only the first two parts are checked.
                Dim apiarr = checkapikey.Split("#"c)
                ' A request where sender and receiver are equal skips the connection lookup and
                ' goes straight to the key check.
                If strsndername <> strrcvername Then
                    ' Single quotes are doubled so a name such as O'Neil stays inside the
                    ' DataTable.Select string literal. Only the first matching row is looked at.
                    Dim dr = dtRoaster.Select("CompanyID='" & strsndername.Replace("'", "''") & "' and LedgerID='" & strrcvername.Replace("'", "''") & "'")
                    If dr.Length = 0 Then
                        sresponse = "Party not connected with company"
                        ' Jumping to ifcon1 skips the key check and dispatch, but the message is
                        ' still wrapped in <RESPONSE>.
                        GoTo ifcon1
                    Else
                        ' Only the exact value "N" blocks the request; any other IsApi value lets
                        ' it through.
                        If dr(0)("IsApi") = "N" Then
                            sresponse = "Api permission is disabled."
                            GoTo ifcon1
                        End If
                    End If
                End If
                ' With fewer than three parts, sresponse is still empty, so the reply is
                ' <RESPONSE></RESPONSE>.
                If apiarr.Length >= 3 Then
                    If apiarr(0) = strsndername And apiarr(1) = strrcvername Then
                        ' The voucher type is the default reply. An unmatched vtype such as
                        ' "JOURNAL", or no open FrmTally, returns <RESPONSE>JOURNAL</RESPONSE>.
                        sresponse = strvchtype
                        ' The ODBC and URL types pass the detail and remark text to
                        ' SendMessageFromSocket. PAYMENT, RECEIPT, SALES and PURCHASE pass the
                        ' whole JObject to PostVoucherFromSocket. All type comparisons ignore
                        ' case.
                        If strvchtype.ToUpper = "ODBC" Then
                            Dim xmlstr As String
                            Dim Response As Boolean
                            Dim remark As String
                            xmlstr = jo.SelectToken("detail").ToString().Replace("""", "")
                            remark = jo.SelectToken("remark").ToString().Replace("""", "")
                            ' OpenForms is indexed by form Name. If no form has the sender's name,
                            ' the lookup gives Nothing, the Tag access throws, and the inner catch
                            ' returns Invalid Request.
                            Dim collection As FormCollection = Application.OpenForms
                            ' Dispatch only happens while at least one FrmTally is open, even when
                            ' the sender's own form is an FrmODBC or FrmURL.
                            If collection.OfType(Of FrmTally).Any Then
                                ' The form's Tag decides which class it is cast to. A Tag that
                                ' does not match the form's real class makes CType throw, which
                                ' ends in Invalid Request.
                                If collection(strsndername).Tag.ToString().ToUpper = "TALLY" Then
                                    With CType(collection(strsndername), FrmTally)
                                        .Label12.Text = sRequest & " is sending to " & strrcvername
                                        ' Response starts as False and is read after the call.
                                        ' True gives Success; anything else gives Failed.
                                        .SendMessageFromSocket(strsndername, strrcvername, xmlstr, Response, strvchtype, remark, VoucherId)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                ElseIf collection(strsndername).Tag.ToString().ToUpper = "ODBC" Then
                                    With CType(collection(strsndername), FrmODBC)
                                        .Label2.Text = sRequest & " is sending to " & strrcvername
                                        .SendMessageFromSocket(strsndername, strrcvername, xmlstr, Response, strvchtype, remark, VoucherId)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                ElseIf collection(strsndername).Tag.ToString().ToUpper = "URL" Then
                                    With CType(collection(strsndername), FrmURL)
                                        .Label2.Text = sRequest & " is sending to " & strrcvername
                                        .SendMessageFromSocket(strsndername, strrcvername, xmlstr, Response, strvchtype, remark, VoucherId)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                Else
                                    sresponse = "Invalid Sender"
                                End If
                            End If
                        ElseIf strvchtype.ToUpper = "URL" Then
                            Dim xmlstr As String
                            Dim Response As Boolean
                            Dim remark As String
                            xmlstr = jo.SelectToken("detail").ToString().Replace("""", "")
                            remark = jo.SelectToken("remark").ToString().Replace("""", "")
                            Dim collection As FormCollection = Application.OpenForms
                            If collection.OfType(Of FrmTally).Any Then
                                If collection(strsndername).Tag.ToString().ToUpper = "TALLY" Then
                                    With CType(collection(strsndername), FrmTally)
                                        .Label12.Text = sRequest & " is sending to " & strrcvername
                                        .SendMessageFromSocket(strsndername, strrcvername, xmlstr, Response, strvchtype, remark, VoucherId)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                ElseIf collection(strsndername).Tag.ToString().ToUpper = "ODBC" Then
                                    With CType(collection(strsndername), FrmODBC)
                                        .Label2.Text = sRequest & " is sending to " & strrcvername
                                        .SendMessageFromSocket(strsndername, strrcvername, xmlstr, Response, strvchtype, remark, VoucherId)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                ElseIf collection(strsndername).Tag.ToString().ToUpper = "URL" Then
                                    With CType(collection(strsndername), FrmURL)
                                        .Label2.Text = sRequest & " is sending to " & strrcvername
                                        .SendMessageFromSocket(strsndername, strrcvername, xmlstr, Response, strvchtype, remark, VoucherId)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                Else
                                    sresponse = "Invalid Sender"
                                End If
                            End If
                        ElseIf strvchtype.ToUpper = "PAYMENT" Then
                            Dim Response As Boolean
                            Dim collection As FormCollection = Application.OpenForms
                            If collection.OfType(Of FrmTally).Any Then
                                If collection(strsndername).Tag.ToString().ToUpper = "TALLY" Then
                                    With CType(collection(strsndername), FrmTally)
                                        .Label12.Text = sRequest & " is sending to " & strrcvername
                                        .PostVoucherFromSocket(jo, Response)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                ElseIf collection(strsndername).Tag.ToString().ToUpper = "ODBC" Then
                                    With CType(collection(strsndername), FrmODBC)
                                        .Label2.Text = sRequest & " is sending to " & strrcvername
                                        .PostVoucherFromSocket(jo, Response)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                ElseIf collection(strsndername).Tag.ToString().ToUpper = "URL" Then
                                    With CType(collection(strsndername), FrmURL)
                                        .Label2.Text = sRequest & " is sending to " & strrcvername
                                        .PostVoucherFromSocket(jo, Response)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                Else
                                    sresponse = "Invalid Sender"
                                End If
                            End If
                        ElseIf strvchtype.ToUpper = "RECEIPT" Then
                            Dim Response As Boolean
                            Dim collection As FormCollection = Application.OpenForms
                            If collection.OfType(Of FrmTally).Any Then
                                If collection(strsndername).Tag.ToString().ToUpper = "TALLY" Then
                                    With CType(collection(strsndername), FrmTally)
                                        .Label12.Text = sRequest & " is sending to " & strrcvername
                                        .PostVoucherFromSocket(jo, Response)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                ElseIf collection(strsndername).Tag.ToString().ToUpper = "ODBC" Then
                                    With CType(collection(strsndername), FrmODBC)
                                        .Label2.Text = sRequest & " is sending to " & strrcvername
                                        .PostVoucherFromSocket(jo, Response)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                ElseIf collection(strsndername).Tag.ToString().ToUpper = "URL" Then
                                    With CType(collection(strsndername), FrmURL)
                                        .Label2.Text = sRequest & " is sending to " & strrcvername
                                        .PostVoucherFromSocket(jo, Response)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                Else
                                    sresponse = "Invalid Sender"
                                End If
                            End If
                        ElseIf strvchtype.ToUpper = "SALES" Or strvchtype.ToUpper = "PURCHASE" Then
                            Dim Response As Boolean
                            Dim collection As FormCollection = Application.OpenForms
                            If collection.OfType(Of FrmTally).Any Then
                                If collection(strsndername).Tag.ToString().ToUpper = "TALLY" Then
                                    With CType(collection(strsndername), FrmTally)
                                        .Label12.Text = sRequest & " is sending to " & strrcvername
                                        .PostVoucherFromSocket(jo, Response)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                ElseIf collection(strsndername).Tag.ToString().ToUpper = "ODBC" Then
                                    With CType(collection(strsndername), FrmODBC)
                                        .Label2.Text = sRequest & " is sending to " & strrcvername
                                        .PostVoucherFromSocket(jo, Response)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                ElseIf collection(strsndername).Tag.ToString().ToUpper = "URL" Then
                                    With CType(collection(strsndername), FrmURL)
                                        .Label2.Text = sRequest & " is sending to " & strrcvername
                                        .PostVoucherFromSocket(jo, Response)
                                        If Response = True Then
                                            sresponse = "Success"
                                        Else
                                            sresponse = "Failed"
                                        End If
                                    End With
                                Else
                                    sresponse = "Invalid Sender"
                                End If
                            End If
                        End If
                    Else
                        sresponse = "Invalid Apikey."
                    End If
                End If
            Catch ex As Exception
                ' Covers decryption failures, missing forms, bad casts and exceptions thrown by
                ' the form methods.
                sresponse = "Invalid Request"
            End Try
' Reached both by normal flow and by the GoTo jumps above, so every inner outcome is wrapped the
' same way.
ifcon1:
            sresponse = "<RESPONSE>" & sresponse & "</RESPONSE>"
        Catch ex As Exception
            ' Only failures outside the inner Try land here, such as unparsable JSON or a missing
            ' id, vtype, from, to or apikey field.
            sresponse = "<ERROR>Invalid Request</ERROR>"
        End Try
        Return sresponse
    End Function
    ''' <summary>
    ''' Builds a Ledger Vouchers export request in HTML format and sends it through RTSlink to
    ''' ServerIp. It returns the raw response text, or a fixed message when nothing comes back or an
    ''' exception is raised.
    ''' </summary>
    Public Function GetLedgerDetail(ByVal CmpName As String, ByVal LedgerName As String, ByVal ServerIp As String, ByVal PortNo As Integer, Optional ByVal FrmDate As String = "", Optional ByVal ToDate As String = "") As String
        GetLedgerDetail = ""
        Try
            Dim RTS As New RTSlinkDLL.RTSlink
            ' Init must run before Send on each new RTSlink instance.
            RTS.Init("YOUR_RTSLINK_KEY")
            Dim bs As String
            ' Each static variable is added only when its argument is non-empty. Values are joined
            ' in as they are, so any XML-special characters must already be escaped by the caller.
            bs = "<ENVELOPE><HEADER><TALLYREQUEST>Export Data</TALLYREQUEST></HEADER>" & _
            "<BODY><EXPORTDATA><REQUESTDESC><STATICVARIABLES>" & _
                                            IIf(CmpName = "", "", "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>") & _
                                            IIf(FrmDate = "", "", "<SVFROMDATE>" & FrmDate & "</SVFROMDATE>") & _
                                            IIf(ToDate = "", "", "<SVTODATE>" & ToDate & "</SVTODATE>") & _
                                            IIf(LedgerName = "", "", "<LEDGERNAME>" & LedgerName & "</LEDGERNAME>") & _
                                            "<SVEXPORTFORMAT>$$SysName:HTML</SVEXPORTFORMAT>" & _
                                            "</STATICVARIABLES>" & _
                                            "<REPORTNAME>Ledger Vouchers</REPORTNAME>" & _
                                            "</REQUESTDESC>" & _
                                            "</EXPORTDATA>" & _
                                            "</BODY>" & _
                                            "</ENVELOPE>"
            ' Whatever Send returns here is replaced in both branches below, so the result always
            ' comes from GetResponse.
            GetLedgerDetail = RTS.Send(bs, ServerIp)
            ' An empty response is taken to mean the server or the company is not open.
            If RTS.GetResponse = "" Then
                GetLedgerDetail = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            Else
                GetLedgerDetail = RTS.GetResponse
            End If
        Catch ex As Exception
            GetLedgerDetail = "Tally and Selected Company should be open. Please Check Again."
        End Try
        GetLedgerDetail = GetLedgerDetail
    End Function
    ''' <summary>
    ''' Decrypts Base64 text with AES-CBC. The 256-bit key is derived from the passphrase and a
    ''' fixed salt through PasswordDeriveBytes with one SHA1 pass. The IV is fixed and the output is
    ''' decoded as UTF-8. Bad Base64 throws FormatException, and a wrong key usually fails the
    ''' padding check and throws CryptographicException.
    ''' </summary>
    Public Function DecryptWithKey(ByVal cipherText As String, ByVal key As String) As String
        ' A '+' in Base64 often arrives as a space after URL or form decoding, so spaces are
        ' turned back into '+' before decoding.
        cipherText = cipherText.Replace(" ", "+")

        ' Get the Salt
        Dim saltStringBytes As Byte() = Encoding.ASCII.GetBytes("SALT_PLACEHOLDER")

        ' Get the CipherText
        Dim cipherBytes As Byte() = Convert.FromBase64String(cipherText)

        ' Get the Key from the Password and Salt (SHA1, 1 iteration)
        Dim pdb As New PasswordDeriveBytes(key, saltStringBytes, "SHA1", 1)

        ' Get the bytes for the encryption key (256 bits, 8 bits per byte)
        Dim keyBytes() As Byte = pdb.GetBytes(CInt(256 / 8))

        ' Get the IV from the IVKey (AES block size is 128 bits, 16 bytes) (IVKey = "@1B2c3D4e5F6g7H8")
        Dim ivStringBytes As Byte() = Encoding.ASCII.GetBytes("@1B2c3D4e5F6g7H8")

        ' Create uninitialized Rijndael Managed Encryption Object
        Dim symmetricKey As New RijndaelManaged
        ' Padding is left at the RijndaelManaged default (PKCS7), which the decryptor removes from
        ' the output.
        symmetricKey.Mode = CipherMode.CBC

        ' Create a Decryptor from the Key and IV
        Dim decryptor As ICryptoTransform = symmetricKey.CreateDecryptor(keyBytes, ivStringBytes)

        ' Create Streams for de-serialization
        Dim memStream As New IO.MemoryStream(cipherBytes)
        ' Reading through the CryptoStream decrypts cipherBytes as they are consumed from the
        ' memory stream.
        Dim cryptoStream As New CryptoStream(memStream, decryptor, CryptoStreamMode.Read)

        ' Create output buffer to hold decrypted bytes
        Dim plainText As Byte() = New Byte(cipherBytes.Length) {}

        ' Perform Stream to Object de-serialization
        Dim plainTextLength = cryptoStream.Read(plainText, 0, plainText.Length)

        ' Clean up streams
        memStream.Close()
        ' Closing the CryptoStream also disposes the transform it wraps.
        cryptoStream.Close()

        ' Only plainTextLength bytes are decoded. Padding makes the plaintext shorter than
        ' cipherBytes, so the buffer of Length+1 elements always holds it.
        Return Encoding.UTF8.GetString(plainText, 0, plainTextLength)

    End Function
    ''' <summary>
    ''' Fetches the Voucher Register for one voucher type and party ledger and rebuilds dt with one
    ''' String column per name in SelectFields. It adds one row for every ledger entry whose
    ''' LEDGERNAME equals LedgerName, ignoring case. It returns True with strout empty when it
    ''' completes, and False with a message on any exception or empty response.
    ''' </summary>
    Public Function GetPayRecVch(ByVal CmpName As String, ByVal SelectFields As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal LedgerName As String, ByRef dt As DataTable, ByRef strout As String, ByVal FrmDate As String, ByVal ToDate As String) As Boolean
        GetPayRecVch = False
        Dim Bclist As MSXML2.IXMLDOMNodeList
        Dim Bc As MSXML2.IXMLDOMNode
        Dim strArray() As String
        Dim itemIndex As Integer
        Dim j As Integer
        Dim clmIndex As Integer
        Try
            ' Both rows and columns are cleared, so repeated calls rebuild the schema from
            ' SelectFields. dt must not be Nothing; if it is, the catch returns False.
            dt.Rows.Clear()
            dt.Columns.Clear()
            Dim RTS As New RTSlinkDLL.RTSlink
            RTS.Init("YOUR_RTSLINK_KEY")
            itemIndex = 0
            j = 0
            clmIndex = 0
            Dim ret As Long = 0
            Dim sb As String
            sb = "<ENVELOPE><HEADER><TALLYREQUEST>Export Data</TALLYREQUEST></HEADER>" & _
            "<BODY><EXPORTDATA><REQUESTDESC><STATICVARIABLES>" & _
                                            IIf(CmpName = "", "", "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>") & _
                                            IIf(FrmDate = "", "", "<SVFROMDATE>" & FrmDate & "</SVFROMDATE>") & _
                                            IIf(ToDate = "", "", "<SVTODATE>" & ToDate & "</SVTODATE>") & _
                                            IIf(LedgerName = "", "", "<PARTYLEDGERNAME>" & LedgerName & "</PARTYLEDGERNAME>") & _
                                            "<SHOWCREATEDBY>YES</SHOWCREATEDBY>" & _
                                            IIf(VoucherType = "", "", "<VOUCHERTYPENAME>" & VoucherType & "</VOUCHERTYPENAME>") & _
                                            "</STATICVARIABLES>" & _
                                            "<REPORTNAME>Voucher Register</REPORTNAME>" & _
                                            "</REQUESTDESC>" & _
                                            "</EXPORTDATA>" & _
                                            "</BODY>" & _
                                            "</ENVELOPE>"
            ret = RTS.Send(sb, ServerIp)
            ' On an empty response the function returns False, leaving dt cleared with no columns.
            If RTS.GetResponse = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            End If
            ' Names are not trimmed, so "DATE, AMOUNT" yields a column " AMOUNT" that matches no
            ' element. A duplicate name makes Columns.Add throw, and the call returns False. Split
            ' always returns at least one element.
            strArray = SelectFields.Split(",")
            If strArray.Length > 0 Then
                For itemIndex = 0 To strArray.Length - 1
                    dt.Columns.Add(strArray(itemIndex), GetType(String))
                Next
            End If
            Dim xmlDoc As New MSXML2.DOMDocument30Class()
            With xmlDoc
                ' async False makes loadXML finish before returning; resolveExternals False stops
                ' external DTDs and entities being fetched.
                .async = False
                .resolveExternals = False
                If .loadXML(RTS.GetResponse()) Then
                    ' If this path is absent, rootNode is Nothing and the nodeName access throws,
                    ' so the call returns False.
                    Dim rootNode As MSXML2.IXMLDOMNode = xmlDoc.selectSingleNode("/ENVELOPE/BODY/IMPORTDATA/REQUESTDATA/TALLYMESSAGE")
                    Dim rootElem As MSXML2.IXMLDOMElement = CType(rootNode, MSXML2.IXMLDOMElement)
                    strout = "Root node: " & rootElem.nodeName & vbNewLine & vbNewLine
                    ' getElementsByTagName finds VOUCHER elements at any depth, in document order.
                    Dim nl As MSXML2.IXMLDOMNodeList = xmlDoc.getElementsByTagName("VOUCHER")
                    Dim ColumnName As String = ""
                    If nl.length > 0 Then
                        For itemIndex = 0 To nl.length - 1
                            Dim ndomDoc As New MSXML2.DOMDocument30Class()
                            ndomDoc.async = False
                            ' Each voucher is reloaded into its own document so the ledger-entry
                            ' search below covers only that voucher.
                            ndomDoc.loadXML(nl.Item(itemIndex).xml)
                            Bc = ndomDoc.selectSingleNode("/VOUCHER")
                            Bclist = ndomDoc.getElementsByTagName("ALLLEDGERENTRIES.LIST")
                            For j = 0 To Bclist.length - 1
                                ' A voucher with two entries for the same ledger adds two rows. An
                                ' entry with no LEDGERNAME child throws, and the call ends with
                                ' False.
                                If Bclist.Item(j).selectNodes("LEDGERNAME").Item(0).text.ToUpper = LedgerName.ToUpper Then
                                    Dim rows As DataRow = dt.NewRow
                                    For clmIndex = 0 To dt.Columns.Count - 1
                                        ColumnName = dt.Columns(clmIndex).ColumnName
                                        ' AMOUNT and LEDGERNAME come from the matched entry; every
                                        ' other column comes from a child of the voucher element.
                                        ' With "DATE,VOUCHERNUMBER,AMOUNT", DATE and VOUCHERNUMBER
                                        ' are voucher children and AMOUNT is the entry's. The
                                        ' case-insensitive test only picks the source; selectNodes
                                        ' still uses the column name exactly as written.
                                        If ColumnName.ToUpper = "AMOUNT" Or ColumnName.ToUpper = "LEDGERNAME" Then
                                            rows(clmIndex) = Bclist.Item(j).selectNodes(ColumnName).Item(0).text
                                        Else
                                            ' A missing child element throws, so the call returns
                                            ' False; rows added before that stay in dt.
                                            rows(clmIndex) = nl.Item(itemIndex).selectNodes(ColumnName).Item(0).text
                                        End If
                                    Next
                                    dt.Rows.Add(rows)
                                End If
                            Next
                        Next
                    End If
                Else
                    ' This message is cleared below, so on a parse failure the caller sees True
                    ' with columns but no rows.
                    strout = strout & "Parse Error: " & xmlDoc.parseError.reason & xmlDoc.parseError.srcText
                End If
                xmlDoc = Nothing
            End With
            GetPayRecVch = True
            strout = ""
        Catch ex As Exception
            ' Any exception gives False and the fixed message, whatever the cause.
            GetPayRecVch = False
            strout = "Tally and Selected Company should be open. Please Check Again."
        End Try
    End Function
    ''' <summary>
    ''' Converts text for XML by first undoing up to two levels of &amp;amp;, then escaping every
    ''' '&amp;' as &amp;amp;. It then removes every period and encodes apostrophes as &amp;apos;.
    ''' For example, "A&amp;amp;amp;B's Co." becomes "A&amp;amp;B&amp;apos;s Co".
    ''' </summary>
    Public Function ConverToEncode(ByVal Str As String) As String
        Try
            Str = Replace(Str, "&amp;", "&")
            Str = Replace(Str, "&amp;", "&")
            Str = Replace(Str, "&", "&amp;")
            Str = Replace(Str, ".", "")
            Str = Replace(Str, "&apos;", "'")
            Str = Replace(Str, "'", "&apos;")
            Return Str
        Catch ex As Exception
            Return Str
        End Try
    End Function
    ''' <summary>
    ''' Reverses only &amp;amp; and &amp;apos;; periods removed by ConverToEncode are not restored.
    ''' For example, "A&amp;amp;B&amp;apos;s Co" becomes "A&amp;B's Co".
    ''' </summary>
    Public Function ConverToDecode(ByVal Str As String) As String
        Try
            ' &amp; is handled first, so "&amp;apos;" becomes "&apos;" and then "'".
            Str = Replace(Str, "&amp;", "&")
            Str = Replace(Str, "&apos;", "'")
            Return Str
        Catch ex As Exception
            Return Str
        End Try
    End Function
End Module
