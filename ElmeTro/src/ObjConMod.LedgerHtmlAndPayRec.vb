Option Explicit On
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Data.SQLite
Imports System.Data
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Text
Imports System.Xml
Imports System.Runtime.Remoting
Imports System.ComponentModel
Imports System.Environment
Imports FlexCell
Imports System.Math
Imports System.Security.Cryptography
Imports System.Xml.Serialization
Partial Module ObjConMod
    ''' <summary>
    ''' Sends one request for the ledger vouchers report over a new link object, then turns the
    ''' reply into an HTML table. The table is returned through the local strout. "FAILED" is
    ''' returned for an empty reply, an XML parse failure or any exception.
    ''' </summary>
    Public Function GetLedgerDetailHTML(ByVal CmpName As String, ByVal LedgerName As String, ByVal ServerIp As String, ByVal PortNo As Integer, Optional ByVal FrmDate As String = "", Optional ByVal ToDate As String = "", Optional ByVal strout As String = "") As String
        GetLedgerDetailHTML = ""
        Try
            Dim rl As RTSlinkDLL.RTSlink = New RTSlinkDLL.RTSlink
            ' Init runs on each new link object before Send, so no link state is shared between
            ' calls.
            rl.Init("YOUR-RTSLINK-LICENSE-KEY")
            Dim i, j, k As Integer
            Dim customID As Long
            i = 0 : j = 0 : k = 0 : customID = 0
            Dim vXML As String
            ' An empty LedgerName, CmpName, FrmDate or ToDate leaves out its element entirely
            ' rather than sending an empty tag. The values are concatenated as given, without XML
            ' escaping. The dates go in a second STATICVARIABLES block after REQUESTDESC.
            vXML = "<ENVELOPE><HEADER> " & _
                       "<TALLYREQUEST>Export Data</TALLYREQUEST> " & _
                       "</HEADER> " & _
                       "<BODY> " & _
                       "<EXPORTDATA> " & _
                      "<REQUESTDESC> " & _
              "<STATICVARIABLES> " & _
              "<SVEXPORTFORMAT>$$SysName:xml</SVEXPORTFORMAT><DBBILLEXPLODEFLAG>YES</DBBILLEXPLODEFLAG><EXPLODEVNUM>YES</EXPLODEVNUM><SHOWRUNBALANCE>Yes</SHOWRUNBALANCE>" & IIf(LedgerName = "", "", "<LEDGERNAME>" & LedgerName & "</LEDGERNAME>") & IIf(CmpName = "", "", "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>") & "</STATICVARIABLES>" & _
              "<REPORTNAME>Ledger Vouchers</REPORTNAME>" & _
                          "</REQUESTDESC>" & _
                       "<STATICVARIABLES> " & IIf(FrmDate = "", "", "<SVFROMDATE>" & FrmDate & "</SVFROMDATE>") & IIf(ToDate = "", "", "<SVTODATE>" & ToDate & "</SVTODATE>") & "</STATICVARIABLES>" & _
                       "</EXPORTDATA>" & _
                       "</BODY>" & _
                       "</ENVELOPE>"

            ' Only the exact upper-case spellings &AMP; and &APOS; are rewritten to their
            ' lower-case entity forms. The value Send returns is replaced by the response text at
            ' 140.
            GetLedgerDetailHTML = rl.Send(vXML.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)

            ' An empty response means nothing came back, so the function stops with "FAILED"
            ' before any XML parsing.
            If rl.GetResponse() = "" Then
                GetLedgerDetailHTML = "FAILED"
                Exit Function
            End If
            GetLedgerDetailHTML = rl.GetResponse()
            Dim rhtml As String = ""
            Dim objXML As MSXML2.DOMDocument30 = New MSXML2.DOMDocument30Class
            With objXML
                .async = False
                ' async False makes loadXML finish before it returns. Every NAME tag anywhere in
                ' the reply, including the self-closing form, is renamed to VOUCHERNUMBER before
                ' loading. loadXML returns False on malformed text, which leads to the parse-error
                ' branch.
                If .loadXML(StripTallyCharRefs(GetLedgerDetailHTML).Replace("<NAME>", "<VOUCHERNUMBER>").Replace("</NAME>", "</VOUCHERNUMBER>").Replace("<NAME/>", "<VOUCHERNUMBER/>")) = True Then
                    ' A non-empty date is treated as yyyyMMdd and shown as dd-MM-yyyy, so 20240305
                    ' prints as 05-03-2024. A non-empty date shorter than 8 characters throws in
                    ' Substring and ends in the catch. The header ends with an open <tr> that the
                    ' first flushed row fills.
                    rhtml = "<HTML><head><meta name='viewport' content='width=device-width, initial-scale=1, maximum-scale=1'></head><body><Font face=verdana size=2 ><b>Company Name : " & System.Net.WebUtility.HtmlEncode(CmpName) & "<br> Party Name : " & System.Net.WebUtility.HtmlEncode(LedgerName) & "</b><br>From : " & System.Net.WebUtility.HtmlEncode(If(FrmDate = "", "", FrmDate.Substring(6, 2) & "-" & FrmDate.Substring(4, 2) & "-" & FrmDate.Substring(0, 4))) & "<br>To : " & System.Net.WebUtility.HtmlEncode(If(ToDate = "", "", ToDate.Substring(6, 2) & "-" & ToDate.Substring(4, 2) & "-" & ToDate.Substring(0, 4))) & "<br><table width=1200 border=1 cellspacing=0 cellpadding=5 style='border-width:1px;border-style:solid'><tr><td width=20% >Date</td><td width=30% >Particular</td><td width=10% >VoucherType</td><td width=10% >Dr</td><td width=10% >Cr</td><td width=10% >Balance</td><td width=10% >Voucher Number</td></tr><tr>"
                    ' The sm variables hold the cells of the row being built. Each value is
                    ' HTML-encoded when stored, so the flush steps write them without further
                    ' encoding.
                    Dim smDate As String = ""
                    Dim smLedger As String = ""
                    Dim smAmt As String = ""
                    Dim smBalance As String = ""
                    Dim smDr As String = ""
                    Dim smCr As String = ""
                    Dim smVchnumber As String = ""
                    Dim smvchtype As String = ""
                    ' The reply is read as a flat run of sibling nodes under the document's first
                    ' child. Each voucher is a DSPVCHDATE node followed by its field nodes, not a
                    ' nested element.
                    If .childNodes(0).childNodes.length > 0 Then

                        For i = 0 To .childNodes(0).childNodes.length - 1
                            If .childNodes(0).childNodes.item(i).nodeName = "DSPVCHDATE" Then
                                ' A blank date node does not start a new row, so any field nodes
                                ' after it overwrite the current row's values. Within a row, a
                                ' later node of the same name also replaces the earlier value.
                                If .childNodes(0).childNodes.item(i).text.Trim() <> "" Then
                                    ' A non-blank date flushes the row collected so far, with
                                    ' empty cells shown as "-". On the first date nothing has been
                                    ' collected yet, so a row of seven "-" cells is written first.
                                    rhtml = rhtml & "<td>" & IIf(smDate = "", "-", smDate) & "</td>"
                                    rhtml = rhtml & "<td>" & IIf(smLedger = "", "-", smLedger) & "</td>"
                                    rhtml = rhtml & "<td>" & IIf(smvchtype = "", "-", smvchtype) & "</td>"
                                    rhtml = rhtml & "<td>" & IIf(smDr = "", "-", smDr) & "</td>"
                                    rhtml = rhtml & "<td>" & IIf(smCr = "", "-", smCr) & "</td>"
                                    rhtml = rhtml & "<td>" & IIf(smBalance = "", "-", smBalance) & "</td>"
                                    rhtml = rhtml & "<td>" & IIf(smVchnumber = "", "-", smVchnumber) & "</td>"
                                    rhtml = rhtml & "</tr><tr>"
                                    ' The new date is stored and every other cell is reset, so
                                    ' values never carry over from one voucher to the next.
                                    smDate = System.Net.WebUtility.HtmlEncode(.childNodes(0).childNodes.item(i).text)
                                    smLedger = ""
                                    smvchtype = ""
                                    smCr = ""
                                    smDr = ""
                                    smBalance = ""
                                    smVchnumber = ""
                                End If
                            ElseIf .childNodes(0).childNodes.item(i).nodeName = "DSPVCHLEDACCOUNT" Then
                                smLedger = System.Net.WebUtility.HtmlEncode(.childNodes(0).childNodes.item(i).text)
                            ElseIf .childNodes(0).childNodes.item(i).nodeName = "DSPVCHTYPE" Then
                                smvchtype = System.Net.WebUtility.HtmlEncode(.childNodes(0).childNodes.item(i).text)
                            ElseIf .childNodes(0).childNodes.item(i).nodeName = "DSPEXPLVCHNUMBER" Then
                                smVchnumber = System.Net.WebUtility.HtmlEncode(.childNodes(0).childNodes.item(i).text)
                            ElseIf .childNodes(0).childNodes.item(i).nodeName = "DSPVCHDRAMT" Then
                                ' Amount text becomes a display string by one rule. A negative
                                ' value is shown as its absolute value with two decimals and "
                                ' Dr", so "-1500.5" gives "1500.50 Dr". Empty text gives "-".
                                ' Anything else is kept as typed with " Cr", so "200" gives "200
                                ' Cr" and "0" gives "0 Cr".
                                smDr = System.Net.WebUtility.HtmlEncode(IIf(Val(.childNodes(0).childNodes.item(i).text) < 0, Format(Math.Abs(Val(.childNodes(0).childNodes.item(i).text)), "0.00") & " Dr", IIf(.childNodes(0).childNodes.item(i).text = "", "-", .childNodes(0).childNodes.item(i).text & " Cr")))
                            ElseIf .childNodes(0).childNodes.item(i).nodeName = "DSPVCHCRAMT" Then
                                ' The credit column uses the same sign rule as the debit column,
                                ' so a negative credit amount is also labelled Dr.
                                smCr = System.Net.WebUtility.HtmlEncode(IIf(Val(.childNodes(0).childNodes.item(i).text) < 0, Format(Math.Abs(Val(.childNodes(0).childNodes.item(i).text)), "0.00") & " Dr", IIf(.childNodes(0).childNodes.item(i).text = "", "-", .childNodes(0).childNodes.item(i).text & " Cr")))
                            ElseIf .childNodes(0).childNodes.item(i).nodeName = "DSPVCHLEDBALANCE" Then
                                ' The running balance follows the same rule: negative balances
                                ' print as Dr and all others as the raw text with Cr.
                                smBalance = System.Net.WebUtility.HtmlEncode(IIf(Val(.childNodes(0).childNodes.item(i).text) < 0, Format(Math.Abs(Val(.childNodes(0).childNodes.item(i).text)), "0.00") & " Dr", IIf(.childNodes(0).childNodes.item(i).text = "", "-", .childNodes(0).childNodes.item(i).text & " Cr")))

                            End If
                        Next

                        ' The last voucher has no following date node to flush it, so its row is
                        ' written here after the loop.
                        rhtml = rhtml & "<td>" & IIf(smDate = "", "-", smDate) & "</td>"
                        rhtml = rhtml & "<td>" & IIf(smLedger = "", "-", smLedger) & "</td>"
                        rhtml = rhtml & "<td>" & IIf(smvchtype = "", "-", smvchtype) & "</td>"
                        rhtml = rhtml & "<td>" & IIf(smDr = "", "-", smDr) & "</td>"
                        rhtml = rhtml & "<td>" & IIf(smCr = "", "-", smCr) & "</td>"
                        rhtml = rhtml & "<td>" & IIf(smBalance = "", "-", smBalance) & "</td>"
                        rhtml = rhtml & "<td>" & IIf(smVchnumber = "", "-", smVchnumber) & "</td>"
                        rhtml = rhtml & "</tr></table><font></body></html>"
                    End If
                Else
                    ' The parse reason and source text are appended to strout, and "FAILED" is
                    ' returned without any HTML.
                    strout = strout & "Parse Error: " & .parseError.reason & .parseError.srcText
                    Return "FAILED"
                End If
            End With
            objXML = Nothing
            strout = rhtml
        Catch ex As Exception
            ' Any exception, including a bad date in the header, ends the call with "FAILED"
            ' instead of throwing.
            GetLedgerDetailHTML = "FAILED"
            Exit Function
        End Try
        ' strout now holds the HTML built in rhtml, or only the header when the parsed root had no
        ' children.
        Return strout
    End Function
    ''' <summary>
    ''' Base64 text is decrypted with CBC Rijndael, using a key derived from the key argument
    ''' through PasswordDeriveBytes with a fixed salt and IV. The result is read as UTF-8. Nothing
    ''' is caught here, so a bad Base64 string or a failed decryption throws to the caller.
    ''' </summary>
    Public Function DecryptWithKey(ByVal cipherText As String, ByVal key As String) As String
        Dim passPhrase As String = key
        ' can be any string
        Dim saltValue As String = "YOUR_SALT_VALUE"
        ' can be any string
        Dim hashAlgorithm As String = "SHA1"
        Dim passwordIterations As Integer = 1
        ' can be any number
        Dim initVector As String = "@1B2c3D4e5F6g7H8"
        ' must be 16 bytes
        Dim keySize As Integer = 256
        ' can be 192 or 128
        ' Convert strings defining encryption key characteristics into byte arrays.
        ' Let us assume that strings only contain ASCII codes.
        ' If strings include Unicode characters, use Unicode, UTF7, or UTF8
        ' encoding.
        cipherText = cipherText.Replace(" ", "+")
        Dim initVectorBytes As Byte()
        initVectorBytes = System.Text.ASCIIEncoding.ASCII.GetBytes(initVector)
        Dim saltValueBytes As Byte()
        saltValueBytes = System.Text.ASCIIEncoding.ASCII.GetBytes(saltValue)
        ' Convert our ciphertext into a byte array.
        Dim cipherTextBytes As Byte()
        ' Spaces were turned back into '+' before this decode, so Base64 text whose plus signs
        ' became spaces through form or query decoding still converts.
        cipherTextBytes = System.Convert.FromBase64String(cipherText)
        ' First, we must create a password, from which the key will be 
        ' derived. This password will be generated from the specified 
        ' passphrase and salt value. The password will be created using
        ' the specified hash algorithm. Password creation can be done in
        ' one iteration.
        Dim pass As PasswordDeriveBytes
        ' With a fixed salt, SHA1 and one iteration, the same key argument always derives the same
        ' bytes. The encrypting side must use identical parameters for the ciphertext to decrypt.
        pass = New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
        ' Use the password to generate pseudo-random bytes for the encryption
        ' key. Specify the size of the key in bytes (instead of bits).
        Dim keyBytes As Byte()
        ' 256 / 8 gives 32 key bytes, so the cipher runs with a 256-bit key. Its block size stays
        ' at the 128-bit default, which matches the 16-byte IV.
        keyBytes = pass.GetBytes(CInt(keySize / 8))
        Dim symmetricKey As RijndaelManaged = New RijndaelManaged
        ' Create decryptor.
        symmetricKey.Mode = CipherMode.CBC
        Dim decryptor As System.Security.Cryptography.ICryptoTransform
        ' Decryption removes the default PKCS7 padding, so a wrong key or altered ciphertext
        ' normally fails with a CryptographicException.
        decryptor = symmetricKey.CreateDecryptor(keyBytes, initVectorBytes)
        ' Define memory stream which will be used to hold encrypted data.
        Dim memoryStream As MemoryStream
        memoryStream = New MemoryStream(cipherTextBytes)
        ' Define cryptographic stream used to read the decrypted data.
        Dim cryptoStream As System.Security.Cryptography.CryptoStream
        cryptoStream = New CryptoStream(memoryStream, decryptor, System.Security.Cryptography.CryptoStreamMode.Read)
        ' Since at this point we don't know what the size of decrypted data
        ' will be, allocate the buffer long enough to hold ciphertext;
        ' plaintext is never longer than ciphertext.
        Dim plainTextBytes As Byte()
        ' ReDim with the ciphertext length allocates one more element than that length, which is
        ' always enough because removing padding only shortens the data.
        ReDim plainTextBytes(cipherTextBytes.Length)
        Dim decryptedByteCount As Integer
        ' Start decrypting.
        decryptedByteCount = cryptoStream.Read(plainTextBytes, 0, plainTextBytes.Length)
        ' Close both streams.
        memoryStream.Close()
        cryptoStream.Close()
        Dim plainText As String
        ' Convert decrypted data into a string. 
        ' Let us assume that the original plaintext string was UTF8-encoded.
        plainText = System.Text.Encoding.UTF8.GetString(plainTextBytes, 0, decryptedByteCount)
        ' Return decrypted string.
        Return plainText
    End Function
    ''' <summary>
    ''' Fills dt with one row per ledger entry whose name matches LedgerName, across the vouchers in
    ''' the register reply, using the columns named in SelectFields. It returns True with strout set
    ''' to "" on success. On failure it returns False with a message in strout.
    ''' </summary>
    Public Function GetPayRecVch(ByVal CmpName As String, ByVal SelectFields As String, ByVal VoucherType As String, ByVal ServerIp As String, ByVal LedgerName As String, ByRef dt As DataTable, ByRef strout As String, ByVal FrmDate As String, ByVal ToDate As String) As Boolean
        GetPayRecVch = False
        Try
            ' dt is emptied first, so earlier contents are lost even when the call later fails. A
            ' Nothing dt throws here and is reported through the catch.
            dt.Rows.Clear()
            dt.Columns.Clear()
            Dim rl As RTSlinkDLL.RTSlink = New RTSlinkDLL.RTSlink
            rl.Init("YOUR-RTSLINK-LICENSE-KEY")
            Dim i, j, k, l As Integer
            Dim customID As Long
            i = 0 : j = 0 : k = 0 : l = 0 : customID = 0
            Dim vXML As String
            ' Empty filters are left out of the request. SHOWCREATEDBY is always sent, and
            ' PARTYLEDGERNAME and VOUCHERTYPENAME narrow the register when given.
            vXML = "<ENVELOPE>" & _
                      "<HEADER>" & _
                      "<TALLYREQUEST>Export Data</TALLYREQUEST>" & _
                     "</HEADER>" & _
                     "<BODY>" & _
                      "<EXPORTDATA>" & _
                        "<REQUESTDESC>" & _
                         "<STATICVARIABLES>" & IIf(CmpName = "", "", "<SVCURRENTCOMPANY>" & CmpName & "</SVCURRENTCOMPANY>") & IIf(FrmDate = "", "", "<SVFROMDATE>" & FrmDate & "</SVFROMDATE>") & IIf(ToDate = "", "", "<SVTODATE>" & ToDate & "</SVTODATE>") & IIf(LedgerName = "", "", "<PARTYLEDGERNAME>" & LedgerName & "</PARTYLEDGERNAME>") & "<SHOWCREATEDBY>YES</SHOWCREATEDBY>" & IIf(VoucherType = "", "", "<VOUCHERTYPENAME>" & VoucherType & "</VOUCHERTYPENAME>") & "</STATICVARIABLES>" & _
                         "<REPORTNAME>Voucher Register</REPORTNAME>" & _
                        "</REQUESTDESC>" & _
                      "</EXPORTDATA>" & _
                     "</BODY>" & _
                    "</ENVELOPE>"
            customID = rl.Send(vXML.Replace("&AMP;", "&amp;").Replace("&APOS;", "&apos;"), ServerIp)
            ' An empty reply returns False with this message, after dt has already been cleared.
            If rl.GetResponse() = "" Then
                strout = "Tally and Selected Company should be open. Please Check Again."
                Exit Function
            End If

            Dim arr() As String

            ' Names are split on commas without trimming, so "DATE, AMOUNT" yields a column "
            ' AMOUNT" that is later used as a node path. A repeated name throws when the column is
            ' added, and the catch returns False.
            arr = SelectFields.Split(",")
            If arr.Length > 0 Then
                ' When this loop ends, j equals the number of columns. The row loop at 340 relies
                ' on that value.
                For j = 0 To arr.Length - 1
                    dt.Columns.Add(arr(j), GetType(String))
                Next
            End If
            Dim vDoc As MSXML2.DOMDocument30 = New MSXML2.DOMDocument30Class
            With vDoc
                .async = False
                ' This reply is loaded as received, without the NAME renaming used by the ledger
                ' report.
                If .loadXML(rl.GetResponse()) Then
                    Dim objRootList As MSXML2.IXMLDOMNodeList
                    Dim objLastNode As MSXML2.IXMLDOMNode
                    Dim objRoot As MSXML2.IXMLDOMElement
                    ' If the TALLYMESSAGE path is absent, objRoot is Nothing and reading nodeName
                    ' throws, so the call returns False.
                    objRoot = vDoc.selectSingleNode("/ENVELOPE/BODY/IMPORTDATA/REQUESTDATA/TALLYMESSAGE")
                    strout = "Root node: " & objRoot.nodeName & vbCrLf & vbCrLf
                    objRootList = vDoc.getElementsByTagName("VOUCHER[@ACTION='Create']")
                    Dim tvDoc As MSXML2.DOMDocument30
                    Dim tobjRootList As MSXML2.IXMLDOMNodeList
                    Dim pdt As DataRow
                    Dim ledname As String = ""
                    If objRootList.length > 0 Then
                        For i = 0 To objRootList.length - 1
                            ' Each voucher is reloaded into its own document, so the ledger-entry
                            ' search sees only that voucher's entries.
                            tvDoc = New MSXML2.DOMDocument30Class
                            tvDoc.async = False
                            tvDoc.loadXML(objRootList.item(i).xml)
                            objLastNode = tvDoc.selectSingleNode("/VOUCHER")
                            tobjRootList = tvDoc.getElementsByTagName("ALLLEDGERENTRIES.LIST")
                            For l = 0 To tobjRootList.length - 1
                                ' Names are compared without regard to case. An entry with no
                                ' LEDGERNAME child throws and fails the whole call. A voucher
                                ' holding two entries for the ledger produces two rows.
                                If tobjRootList.item(l).selectNodes("LEDGERNAME").item(0).text.ToUpper = LedgerName.ToUpper Then
                                    pdt = dt.NewRow
                                    For k = 0 To j - 1
                                        ledname = dt.Columns(k).ColumnName
                                        ' AMOUNT and LEDGERNAME, in any case, are read from the
                                        ' matching ledger entry, and every other column from the
                                        ' voucher node. With "DATE,AMOUNT", DATE comes from the
                                        ' voucher and AMOUNT from the entry. A missing child node
                                        ' throws and fails the call.
                                        If ledname.ToUpper = "AMOUNT" Or ledname.ToUpper = "LEDGERNAME" Then
                                            pdt(k) = tobjRootList.item(l).selectNodes(ledname).item(0).text
                                        Else
                                            pdt(k) = objRootList.item(i).selectNodes(ledname).item(0).text
                                        End If
                                    Next
                                    dt.Rows.Add(pdt)
                                End If
                            Next
                        Next
                    End If
                Else
                    ' A reply that is not well-formed returns False with the parser's reason
                    ' appended to strout.
                    strout = strout & "Parse Error: " & .parseError.reason & .parseError.srcText
                    Exit Function
                End If
            End With
            vDoc = Nothing
            GetPayRecVch = True
            ' Success clears strout, discarding the root-node text written at 324.
            strout = ""
        Catch ex As Exception
            GetPayRecVch = False
            ' Every exception reports the same text as an empty reply, so a missing field looks
            ' the same as an unreachable server.
            strout = "Tally and Selected Company should be open. Please Check Again."
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Returns Str exactly as given, since the Try block holds no statements.
    ''' </summary>
    Public Function ConverToEncodeBusy(ByVal Str As String) As String
        Try

        Catch ex As Exception
            Str = Str
        End Try
        Return Str
    End Function
End Module
