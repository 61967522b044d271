Imports System.Data.SQLite
Imports agsXMPP.net
Imports agsXMPP.protocol.client
Imports agsXMPP
Imports agsXMPP.protocol.iq.roster
Imports System.Windows.Forms
Imports agsXMPP.protocol
Imports agsXMPP.protocol.iq
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

Partial Module ObjConMod
    ''' <summary>
    ''' Assigned from a numeric literal, so implicit conversion stores the Double 6.5 as its string
    ''' form and the field holds "6.5".
    ''' </summary>
    Public AccVersion As String = 6.5
    Public VersionCode As String = "33"
    Public Srvr As String = "chat.vendor.example"
    Public PortNo As Integer = 5222
    Public UseSrvr As String = "@chat.vendor.example"
    Public ApiUrl As String = "http://api.vendor.example/traveller.aspx"
    Public InternetHost As String = "www.google.com"
    ''' <summary>
    ''' Declared WithEvents so any Handles clauses bound to it follow whichever connection object is
    ''' assigned. OpenConn replaces this instance on each call.
    ''' </summary>
    Public WithEvents xmpp As New XmppClientConnection(Srvr, PortNo)
    ''' <summary>
    ''' OpenConn sets this to the user name joined with UseSrvr, which gives a full address for the
    ''' signed-in account.
    ''' </summary>
    Dim jidSender As New Jid("")
    Public p As New Presence(ShowType.chat, "Online")
    ''' <summary>
    ''' The Register form fills these with the signed-in email and password after a login or after
    ''' setting a password, so other code can reuse them.
    ''' </summary>
    Public GlobleEMail As String = ""
    Public GloblePass As String = ""
    Public dtRoaster As New DataTable()
    ''' <summary>
    ''' Folder under the machine-wide application data directory, so every user of the computer
    ''' shares it rather than having one per user.
    ''' </summary>
    Public LocalFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\ElmeTro"
    Public Const encKey As String = "YOUR_ENCRYPTION_KEY"
    Public UpdateTreeDelegate As UpdateTree


    ''' <summary>
    ''' Walks the full process list and reports whether any process has the given name, comparing
    ''' case-insensitively by upper-casing both sides. The name must omit ".exe" because
    ''' Process.ProcessName does. No return type is declared, so the Boolean comes back as Object.
    ''' Any failure while listing processes yields False instead of an exception.
    ''' </summary>
    Public Function IsProcessRunning(ByVal ProcessName As String)
        Dim mChk = False
        Try
            Dim mProcs As Process() = Process.GetProcesses()
            Dim mProc As Process
            Dim counter As Integer
            For counter = 0 To mProcs.Length - 1
                mProc = mProcs(counter)
                ' There is no early exit, so the loop keeps scanning after a match. mChk only ever
                ' moves from False to True, so several matching processes give the same answer as
                ' one.
                If ProcessName.ToUpper = mProc.ProcessName.ToUpper Then
                    mChk = True
                End If
            Next
        Catch ex As Exception
            mChk = False
        End Try
        Return mChk
    End Function
    ''' <summary>
    ''' Opens a fresh XMPP session and blocks the calling thread until it authenticates or about ten
    ''' seconds pass. It returns True only when authenticated. Because it sleeps in a loop, calling
    ''' it from the UI thread freezes the window for up to that time.
    ''' </summary>
    Public Function OpenConn(ByVal UserID As String, ByVal Pwd As String) As Boolean
        Dim attCount As Integer = 0
        OpenConn = False
        jidSender = New Jid(UserID & UseSrvr)
        ' The old connection is closed before it is replaced, so its session ends before the new
        ' client takes over the shared xmpp field.
        If xmpp IsNot Nothing Then
            xmpp.Close()
        End If
        ' Assigning to the WithEvents field moves any Handles-bound event handlers from the old
        ' client to this new one.
        xmpp = New XmppClientConnection(Srvr, PortNo)
        With xmpp
            .Status = "Online" : .Priority = 5
            .AutoResolveConnectServer = True
            .AutoRoster = True
            .RegisterAccount = False
            .Show = ShowType.chat
        End With
        ' Open only starts the login. Authenticated turns True later, which is why the loop below
        ' polls for it.
        xmpp.Open(UserID, Pwd)
        attCount = 0
        ' Checks 21 times (0 to 20) with 500 ms sleeps, so the wait is capped at about 10.5
        ' seconds. It leaves as soon as Authenticated is seen, and attCount ends equal to the
        ' number of failed checks.
        For ji = 0 To 20
            System.Threading.Thread.Sleep(500)
            If xmpp.Authenticated = True Then
                Exit For
            End If
            attCount = attCount + 1
        Next
        ' On timeout the unfinished connection is closed so a later OpenConn starts clean. The
        ' caller just sees False.
        If xmpp.Authenticated = False Then
            xmpp.Close()
            OpenConn = False
        Else
            OpenConn = True
        End If
    End Function

    Public DtOnlineCompany As New DataTable("DtOnlineCompany")

    Public IsOnline As String = "N"
    Public appName As String = "ElmeTro"
    ''' <summary>
    ''' One shared SQLite connection, created without a connection string, so one must be set on it
    ''' before it is opened.
    ''' </summary>
    Public SqlConn As New SQLiteConnection()
    ''' <summary>
    ''' Replaces each "*" with "þ" so the name can be used where Windows forbids "*" in file names,
    ''' and FileNameDecode reverses it. For example, "Q*1" becomes "Qþ1". A Nothing input makes
    ''' Replace throw, and the empty Catch then returns Nothing unchanged.
    ''' </summary>
    Public Function FileNameEncode(ByVal strName As String) As String
        Dim mRefVal = strName
        Try
            mRefVal = strName.Replace("*", "þ")
        Catch ex As Exception

        End Try
        Return mRefVal
    End Function
    ''' <summary>
    ''' Reverses FileNameEncode by turning each "þ" back into "*". A name that already held a real
    ''' "þ" before encoding comes back with "*" there, so the round trip is exact only for names
    ''' without "þ".
    ''' </summary>
    Public Function FileNameDecode(ByVal strName As String) As String
        Dim mRefVal = strName
        Try
            mRefVal = strName.Replace("þ", "*")
        Catch ex As Exception

        End Try
        Return mRefVal
    End Function
    ''' <summary>
    ''' Encrypts UTF-8 text with Rijndael in CBC mode and returns Base64. The key argument is
    ''' stretched into 32 key bytes by PasswordDeriveBytes with the fixed salt, SHA1 and one
    ''' iteration, and the IV is fixed. The same text and key therefore always give the same output,
    ''' and reading it back requires the identical salt, hash, iteration count, key size and IV.
    ''' </summary>
    Public Function EncryptWithKey(ByVal plainText As String, ByVal key As String) As String


        Dim passPhrase As String = key
        Dim saltValue As String = "YOUR_SALT_VALUE"
        Dim hashAlgorithm As String = "SHA1"
        Dim passwordIterations As Integer = 1
        Dim initVector As String = "@1B2c3D4e5F6g7H8"
        Dim keySize As Integer = 256
        Dim initVectorBytes As Byte()
        ' The IV string is 16 ASCII characters, giving 16 bytes, which matches Rijndael's default
        ' 128-bit block. A different length would make CreateEncryptor throw.
        initVectorBytes = Encoding.ASCII.GetBytes(initVector)
        Dim saltValueBytes As Byte()
        saltValueBytes = Encoding.ASCII.GetBytes(saltValue)
        Dim plainTextBytes As Byte()
        plainTextBytes = Encoding.UTF8.GetBytes(plainText)
        Dim password As PasswordDeriveBytes
        password = New PasswordDeriveBytes(passPhrase, saltValueBytes, hashAlgorithm, passwordIterations)
        Dim keyBytes As Byte()
        ' 256 / 8 is the Double 32 here, converted implicitly to the Integer that GetBytes takes,
        ' so 32 key bytes (256 bits) are produced.
        keyBytes = password.GetBytes(keySize / 8)
        Dim symmetricKey As RijndaelManaged
        symmetricKey = New RijndaelManaged()
        ' Padding stays at the default PKCS7, so output is always whole 16-byte blocks. For
        ' example, 20 bytes of text become 32 bytes, which Base64 turns into 44 characters, and
        ' empty text still yields one block.
        symmetricKey.Mode = CipherMode.CBC
        Dim encryptor As ICryptoTransform
        Dim memoryStream As MemoryStream
        memoryStream = New MemoryStream()
        Dim cryptoStream As CryptoStream
        Dim cipherTextBytes As Byte()
        encryptor = symmetricKey.CreateEncryptor(keyBytes, initVectorBytes)

        cryptoStream = New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)
        cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length)
        ' FlushFinalBlock writes the last padded block into the MemoryStream. Reading the stream
        ' before this call would lose that block.
        cryptoStream.FlushFinalBlock()
        cipherTextBytes = memoryStream.ToArray()
        memoryStream.Close()
        cryptoStream.Close()
        Dim cipherText As String
        cipherText = Convert.ToBase64String(cipherTextBytes)
        Return cipherText
    End Function
    ''' <summary>
    ''' Builds an HTML tax invoice as a single string. It first fetches the seller company and the
    ''' buyer ledger through PullData, then writes the header, buyer, invoice number and date, an
    ''' item table, tax rows and totals. Item and tax columns arrive as comma-separated strings
    ''' matched by position. The PortNo parameter hides the module's Integer PortNo inside this
    ''' function, so the string passed in is what PullData receives.
    ''' </summary>
    Public Function GetSalesMessage(ByVal CompanyName As String, ByVal ServerIp As String, ByVal PortNo As String, ByVal PartyName As String, ByVal InvoiceNo As String, ByVal vdate As String, ByVal DeliveryNote As String, ByVal ModeofPayment As String, ByVal SupplierRefNo As String, ByVal OtherRef As String, ByVal BuyerOrderNo As String, ByVal OrderDate As String, ByVal GRNo As String, ByVal DeliveryNoteDate As String, ByVal DispatchedThrough As String, ByVal Destination As String, ByVal TermsOfDelivery As String, ByVal AryItem As String, ByVal AryRate As String, ByVal AryBatchName As String, ByVal AryQty As String, ByVal AryUnit As String, ByVal AryAmount As String, ByVal AryTaxName As String, ByVal AryTaxRate As String, ByVal AryTaxAmount As String, ByVal TotalAmount As String) As String
        Dim disText As String = ""

        Dim dtCmpDetail As New DataTable("dtCompanyDetail")
        Dim dtPartyDetail As New DataTable("dtPartyDetail")
        Dim mTmpPath As String = ""
        Dim ind As Integer = 0
        ' Both lookups pass the encoded company name as the first argument. Here the filter
        ' matches $Name against the encoded company name in single quotes, and the result lands in
        ' dtCmpDetail. A False return ends the function with "".
        If PullData(ConverToEncode(CompanyName), "company", ServerIp, "$Name,$Address,$StateName,$CountryName,$PinCode,$Email,$website,$PhoneNumber", " $Name='" & ConverToEncode(CompanyName) & "'", dtCmpDetail, mTmpPath, "", "", PortNo, "") = False Then
            Return disText
        End If
        ' Uses the same field list, but the filter matches the party name, still under the
        ' company's name, and the result goes to dtPartyDetail.
        If PullData(ConverToEncode(CompanyName), "ledger", ServerIp, "$Name,$Address,$StateName,$CountryName,$PinCode,$Email,$website,$PhoneNumber", " $Name='" & ConverToEncode(PartyName) & "'", dtPartyDetail, mTmpPath, "", "", PortNo, "") = False Then
            Return disText
        End If
        ' This reads as (Count = 1) = False, meaning Count is not 1. Zero matches or duplicate
        ' matches in either table give an empty result rather than picking a row.
        If dtCmpDetail.Rows.Count = 1 = False Or dtPartyDetail.Rows.Count = 1 = False Then
            Return disText
        End If
        Try
            ' vdate must be at least 8 characters in YYYYMMDD order, and it is printed as
            ' DD-MM-YYYY. A shorter string throws, and the outer Catch empties the result. The
            ' website column is read as "$Website" although the field list says "$website";
            ' DataTable column lookup falls back to a case-insensitive match when no exact one
            ' exists.
            disText = "<html>" & _
 "<head>" & _
 "<meta http-equiv='Content-Language' content='en-us'>" & _
 "<meta http-equiv='Content-Type' content='text/html; charset=windows-1252'>" & _
 "<meta name='viewport' content='width=device-width, initial-scale=1'>" & _
 "<title></title>" & _
 "<style type=text/css>" & _
 "body {" & _
    "	margin:auto" & _
    "}" & _
    "" & _
 "*, *:before, *:after {" & _
    "	box-sizing: border-box;" & _
    "}" & _
    "" & _
 ".info {" & _
    "	width:95%;" & _
    "	max-width:1024px;" & _
    "	height:auto;" & _
    "	overflow:hidden;" & _
    "	margin:0 auto;" & _
    "	border-top:1px solid #ccc;" & _
    "	border-right:1px solid #ccc;" & _
    "	border-left:1px solid #ccc;" & _
    "	font-size:12px;" & _
    "	font-family:arial;" & _
    "}" & _
    "" & _
 ".info:last-child {" & _
    "	border-bottom:1px solid #ccc;" & _
    "}" & _
    "" & _
 ".info_inside {" & _
    "	padding:7px;" & _
    "}" & _
    "" & _
 ".info p {" & _
    "	margin:2px 0px;" & _
    "}" & _
    "" & _
 ".info_left, .info_right {" & _
    "	width:50%;" & _
    "	height:auto;" & _
    "	float:left;" & _
    "	padding:7px;" & _
    "}" & _
    "" & _
 ".info_left {" & _
    "	border-right:1px solid #ccc;" & _
    "}" & _
    "" & _
 ".sn, .desc, .qty, .rt, .amt {" & _
    "	float:left;" & _
    "	padding:5px;" & _
    "	margin:0px;" & _
    "	height:auto;" & _
    "	min-height:30px;" & _
    "	overflow:hidden;" & _
    "	border-right:1px solid #ccc;" & _
    "	line-height:18px;" & _
    "}" & _
    "" & _
 ".sn {" & _
    "	width:10%;" & _
    "}" & _
    "" & _
 ".desc {" & _
    "	width:31%;" & _
    "}" & _
    "" & _
 ".qty {" & _
    "	width:14%;" & _
    "}" & _
    "" & _
 ".rt {" & _
    "	width: 20%;" & _
    "	word-wrap: break-word;" & _
    "}" & _
    "" & _
 ".amt {" & _
    "	width:25%;" & _
    "	border-right:none;" & _
    "	word-wrap: break-word;" & _
    "}" & _
    "" & _
 "@media only screen and (min-device-width : 320px) and (max-device-width : 400px) {" & _
 ".info { font-size:10px;}" & _
    "}" & _
    "" & _
 "@media only screen and (min-device-width : 401px) and (max-device-width : 767px) {" & _
    "}" & _
    "</style>" & _
    "</head>" & _
    "" & _
    "<body>" & _
    "<p style='text-align:center; margin:20px 0px 5px 0px;font-size:14px;'><strong>TAX INVOICE</strong></p>" & _
    "<div class='info'>" & _
    "	<div class='info_inside'>" & _
    "		<p style='color:#508602;font-size:13px;'><strong>" & dtCmpDetail.Rows(0)("$Name").ToString & "</strong></p>" & _
    "		<p>" & dtCmpDetail.Rows(0)("$Address").ToString & ", " & dtCmpDetail.Rows(0)("$StateName").ToString & " (" & dtCmpDetail.Rows(0)("$CountryName").ToString & "),</p>" & _
    "		<p>" & dtCmpDetail.Rows(0)("$PhoneNumber").ToString & "</p>" & _
    "		<p>Email. " & dtCmpDetail.Rows(0)("$Email").ToString & "</p>" & _
    "		<p>" & dtCmpDetail.Rows(0)("$Website").ToString & "</p>" & _
    "	</div>" & _
    "</div>" & _
    "" & _
    "<div class='info'>" & _
    "	<div class='info_inside'>" & _
    "		<p><strong>Buyer :</strong></p>" & _
    "		<p>" & dtPartyDetail.Rows(0)("$Name").ToString & "</p>" & _
    "		<p>" & dtPartyDetail.Rows(0)("$Address").ToString & ", " & dtPartyDetail.Rows(0)("$StateName").ToString & "</p>" & _
    "	</div>" & _
    "</div>" & _
    "" & _
    "<div class='info'>" & _
    "	<div class='info_left'>" & _
    "		<p><strong>Invoice No. :</strong></p>" & _
    "		<p>" & InvoiceNo & "</p>" & _
    "	</div>" & _
    "	<div class='info_right'>" & _
    "		<p><strong>Date :</strong></p>" & _
    "		<p>" & vdate.Substring(6, 2) & "-" & vdate.Substring(4, 2) & "-" & vdate.Substring(0, 4) & "</p>" & _
    "	</div>" & _
    "	 " & _
    "</div>"
            ' Header row of the item table. The widths of the five column classes (10, 31, 14, 20
            ' and 25 percent) add up to 100, so a row fits on one line.
            disText += "<div class='info' style='background:#ebfcd2'>" & _
"	<div class='sn' style='text-align:center;'>" & _
    "			<p><strong>S.N.</strong></p>" & _
    "	</div>" & _
    "	 <div class='desc' style='text-align:center;'>" & _
    "		<p><strong>Description</strong></p>" & _
    "	 </div>" & _
    "	 	 <div class='qty' style='text-align:center;'>" & _
    "		<p><strong>Qty.</strong></p>" & _
    "	 </div>" & _
    "	 	 <div class='rt' style='text-align:center;'>" & _
    "		<p><strong>Rate</strong></p>" & _
    "	 </div>" & _
    "	 	 <div class='amt' style='text-align:center;'>" & _
    "		<p><strong>Amount</strong></p>" & _
    "	 </div>" & _
    "</div>"

            disText += "<!-- space for data variable  -->"
            ' The five lists are split separately, and entry i of each belongs to item i. A value
            ' that itself contains a comma shifts every later entry of its list.
            Dim mryItem = AryItem.Split(",")
            Dim mryRate = AryRate.Split(",")
            Dim mryUnit = AryUnit.Split(",")
            Dim mryQty = AryQty.Split(",")
            Dim mryAmount() = AryAmount.Split(",")
            Dim GrandTotal As Double = 0
            ' Items with an empty name are skipped, but ind still advances, so serial numbers
            ' follow positions. For example, items "A,,B" print as 1. and 3.
            For ind = 0 To mryItem.Count - 1
                If mryItem(ind) = "" = False Then
                    disText += "<div class='info'>" & _
    "	<div class='sn' style='min-height:20px;'>" & _
    "		<p style='margin-bottom:10px;'>" & (ind + 1) & ".</p>" & _
    "	 </div>" & _
    "	 	 <div class='desc' style='min-height:20px;'>" & _
    "		<p style='margin-bottom:10px;'>" & mryItem(ind) & " </p>" & _
    "	 </div>" & _
    "	 	 <div class='qty' style='min-height:20px;'>" & _
    "		<p style='margin-bottom:10px;'>"
                    ' If the qty or unit list is shorter, this throws IndexOutOfRangeException.
                    ' Catching it leaves the cell blank instead of aborting the whole invoice; the
                    ' rate and amount cells below work the same way.
                    Try
                        disText += mryQty(ind) & " " & mryUnit(ind)
                    Catch ex As Exception
                        disText += ""
                    End Try
                    disText += "</p> " & _
    "	 </div>" & _
    "	 	 <div class='rt' style='min-height:20px;'>" & _
    "		<p style='margin-bottom:10px;'>"
                    Try
                        disText += mryRate(ind)
                    Catch ex As Exception
                        disText += ""
                    End Try
                    disText += "</p>" & _
    "	 	 </div>" & _
    "	 	 <div class='amt' style='min-height:20px;'>" & _
    "		<p style='margin-bottom:10px;text-align:right'>"
                    Try
                        ' GrandTotal adds Val of each shown amount. Val reads the leading number,
                        ' so "150.50" adds 150.5 and "abc" adds 0. Val runs before the append, so
                        ' a missing entry adds to neither the total nor the text.
                        GrandTotal += Val(mryAmount(ind))
                        disText += mryAmount(ind)
                    Catch ex As Exception
                        disText += ""
                    End Try
                    disText += "</p>" & _
    "	 </div>" & _
"</div>"


                End If
            Next

            ' Grand Total is the sum of item amounts only, without taxes, formatted to two
            ' decimals. For example, 150.5 plus 20 shows "170.50".
            disText += "<!-- footer  -->" & _
"<div class='info'  style='background:#ebfcd2'>" & _
    "	 <div class='sn' style='border-right-color:#ebfcd2'></div>" & _
    "	 <div class='desc' style='border-right-color:#ebfcd2'>" & _
    "		<p><strong>Grand Total</strong></p>" & _
    "	 </div>" & _
    "	 	 <div class='qty'> </div>" & _
    "	 	 <div class='rt'></div>" & _
    "	 	 <div class='amt'>" & _
    "		<p style=' text-align:right'><strong>" & Format(GrandTotal, "0.00") & "</strong></p>" & _
    "	 </div>" & _
"</div>"
            Dim mryTaxName = AryTaxName.Split(",")
            Dim mryTaxRate = AryTaxRate.Split(",")
            Dim mryTaxAmount = AryTaxAmount.Split(",")
            ' Tax rows use the same position matching as items. Rows with an empty tax name are
            ' skipped, and missing rate or amount entries print blank.
            For ind = 0 To AryTaxName.Split(",").Count - 1
                If mryTaxName(ind) = "" = False Then
                    disText += "<div class='info'>" & _
    "	<div class='sn' style='border-right-color:#fff'></div>" & _
    "	 <div class='desc' style='border-right-color:#fff'>" & _
    "		<p>" & mryTaxName(ind) & "</p>" & _
    "	 </div>" & _
    "	 	 <div class='qty'></div>" & _
    "	 	 <div class='rt'>" & _
    "		 <p><strong>"
                    Try
                        disText += mryTaxRate(ind)
                    Catch ex As Exception
                        disText += ""
                    End Try
                    disText += "</strong></p>" & _
    "	 </div>" & _
    "	 	 <div class='amt' style=' text-align:right'>" & _
    "		<p><strong>"
                    Try
                        disText += mryTaxAmount(ind)
                    Catch ex As Exception
                        disText += ""
                    End Try
                    disText += "</strong></p>" & _
    "	 </div>" & _
"</div>"
                End If
            Next
            ' Net Total prints TotalAmount exactly as passed in. It is not computed from
            ' GrandTotal and the tax amounts, so the caller has to supply a figure that matches
            ' them.
            disText += "<div class='info' style='margin-bottom:30px;'>" & _
    "	<div class='sn' style='border-right-color:#fff'></div>" & _
    "	 <div class='desc' style='border-right-color:#fff'>" & _
    "		<p><strong>Net Total</strong></p>" & _
    "	 </div>" & _
    "	 	 <div class='qty'></div>" & _
    "	 	 <div class='rt'>" & _
    "		 	 </div>" & _
    "	 	 <div class='amt' style=' text-align:right'>" & _
    "		<p><strong>" & TotalAmount & "</strong></p>" & _
    "	 </div>" & _
"</div>" & _
" </body>" & _
"</html>"
        Catch ex As Exception
            ' Any exception while building throws away the partial HTML, so callers get either a
            ' complete page or "".
            disText = ""
        End Try
        Return disText
    End Function
End Module
