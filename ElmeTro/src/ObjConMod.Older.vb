Imports agsXMPP
Imports System.Data.OleDb
Imports System.Math
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography

Imports agsXMPP.protocol
Imports agsXMPP.protocol.client

Partial Module ObjConMod

    ''' <summary>
    ''' Holds shared chat-connection state and helper routines for signing into an XMPP server,
    ''' checking for a running process, encrypting text with a password-derived Rijndael key, and
    ''' rendering a sales invoice as HTML. OpenConn replaces the shared xmpp connection and waits
    ''' for it to authenticate, so code that uses xmpp or jidSender should run after OpenConn
    ''' returns True. GetSalesMessage gets one company row and one party row through PullData. It
    ''' then joins fixed markup with those rows and with comma-separated item and tax lists into one
    ''' page. EncryptWithKey works on its own and returns Base64 text.
    ''' </summary>
    Public Srvr As String = "xmpp.example"
    ''' <summary>
    ''' Appended to the user ID in OpenConn to form the sender's full JID.
    ''' </summary>
    Public UseSrvr As String = "@xmpp.example"
    Public ApiUrl As String = "http://api.service.example/traveller.aspx"

    ''' <summary>
    ''' Built once when the module loads, from Srvr and the module-level PortNo. OpenConn swaps in a
    ''' new instance, and because the variable is WithEvents, any Handles-bound event handlers move
    ''' to the new instance.
    ''' </summary>
    Public WithEvents xmpp As New agsXMPP.XmppClientConnection(Srvr, PortNo)

    Public p As New agsXMPP.protocol.client.Presence(ShowType.chat, "Online")

    ''' <summary>
    ''' No return type is declared, so the Boolean comes back as Object. The name is compared
    ''' case-insensitively with Process.ProcessName, which carries no file extension. The loop
    ''' visits every process without exiting early, and any exception while listing processes yields
    ''' False.
    ''' </summary>
    Public Function GetAllProcess(ByVal ProcessName As String)
        Dim RetVal As Boolean = False
        Try
            For Each myProcess As Process In Process.GetProcesses()
                If ProcessName.ToUpper = myProcess.ProcessName.ToUpper Then
                    RetVal = True
                End If
            Next
        Catch ex As Exception
            RetVal = False
        End Try
        Return RetVal
    End Function

    Public Function OpenConn(ByVal UserID As String, ByVal Pwd As String) As Boolean
        Dim i As Integer = 0
        Dim RetVal As Boolean = False

        ' The sender JID is formed as the user ID followed by UseSrvr, so UserID must be the bare
        ' account name.
        jidSender = New Jid(UserID & UseSrvr)
        ' Every call starts from a fresh connection object, so any previous session object is no
        ' longer referenced through xmpp.
        xmpp = New XmppClientConnection(Srvr, PortNo)
        With xmpp
            .Status = "Online"
            .Priority = 5
            .AutoResolveConnectServer = True
            .AutoRoster = True
            .RegisterAccount = False

            .Show = ShowType.chat
        End With


        ' Settings above must be applied before Open, since they shape the login and presence sent
        ' with it.
        xmpp.Open(UserID, Pwd)
        ' Polls Authenticated 21 times at 500 ms intervals, blocking the calling thread for up to
        ' about 10.5 seconds. The loop exits as soon as login succeeds.
        For i = 0 To 20
            System.Threading.Thread.Sleep(500)
            If xmpp.Authenticated = True Then
                Exit For
            End If
        Next

        ' Only the state at the end of the wait counts: a login that completes after the last poll
        ' still returns False.
        If xmpp.Authenticated = False Then
            RetVal = False
        Else
            RetVal = True
        End If

        Return RetVal

    End Function


    ''' <summary>
    ''' Decryption must use the same salt, IV, hash name, iteration count and 256-bit key size, or
    ''' it will not recover the text. Because the salt and IV are fixed, the same text and key
    ''' always give the same Base64 output.
    ''' </summary>
    Public Function EncryptWithKey(ByVal plainText As String, ByVal key As String) As String
        Dim RetVal As String
        Dim Salc As String = "SALT_PLACEHOLDER"
        Dim IV As String = "@1B2c3D4e5F6g7H8"
        Dim HSA As String = "SHA1"
        Dim iterationCount As Integer = 1
        Dim password As String = key
        Dim SAB As Byte()
        Dim iBAs As Byte()
        Dim IBA As Byte()
        Dim Res As Byte()
        Dim kes As Integer = 256
        ' The IV string is 16 ASCII characters, giving 16 bytes, which matches RijndaelManaged's
        ' default 128-bit block size that CBC mode requires.
        IBA = System.Text.Encoding.ASCII.GetBytes(IV)
        SAB = System.Text.Encoding.ASCII.GetBytes(Salc)
        iBAs = System.Text.Encoding.UTF8.GetBytes(plainText)
        Dim PDB As New PasswordDeriveBytes(password, SAB, HSA, iterationCount)
        ' 256 / 8 gives 32, so 32 derived bytes form a 256-bit key. The Double result is converted
        ' implicitly to Integer.
        Dim keyBytes As Byte() = PDB.GetBytes(kes / 8)
        Dim symmetricKey As New RijndaelManaged()
        symmetricKey.Mode = CipherMode.CBC

        Dim encryptor As ICryptoTransform = symmetricKey.CreateEncryptor(keyBytes, IBA)

        Dim memoryStream As New MemoryStream

        Dim cryptoStream As CryptoStream = New CryptoStream(memoryStream, encryptor, CryptoStreamMode.Write)

        cryptoStream.Write(iBAs, 0, iBAs.Length)
        ' FlushFinalBlock pads and writes the last block. The stream is read only after this call,
        ' otherwise the final block would be missing from Res.
        cryptoStream.FlushFinalBlock()

        Res = memoryStream.ToArray
        memoryStream.Close()
        cryptoStream.Close()
        RetVal = Convert.ToBase64String(Res)

        Return RetVal
    End Function



    ''' <summary>
    ''' Returns an empty string if either lookup fails, if either lookup does not return exactly one
    ''' row, or if any exception occurs while the HTML is built. Item, rate, quantity, unit, amount
    ''' and tax arguments are comma-separated lists matched by index. The PortNo parameter hides the
    ''' module-level PortNo inside this function.
    ''' </summary>
    Public Function GetSalesMessage(ByVal CompanyName As String, ByVal ServerIp As String, ByVal PortNo As String, ByVal PartyName As String, ByVal InvoiceNo As String, ByVal vdate As String, ByVal DeliveryNote As String, ByVal ModeofPayment As String, ByVal SupplierRefNo As String, ByVal OtherRef As String, ByVal BuyerOrderNo As String, ByVal OrderDate As String, ByVal GRNo As String, ByVal DeliveryNoteDate As String, ByVal DispatchedThrough As String, ByVal Destination As String, ByVal TermsOfDelivery As String, ByVal AryItem As String, ByVal AryRate As String, ByVal AryBatchName As String, ByVal AryQty As String, ByVal AryUnit As String, ByVal AryAmount As String, ByVal AryTaxName As String, ByVal AryTaxRate As String, ByVal AryTaxAmount As String, ByVal TotalAmount As String) As String
        Dim returnVal As String = ""

        Dim dtCompany As New DataTable("dtCompanyDetail")
        Dim dtParty As New DataTable("dtPartyDetail")

        Dim errStr As String = ""
        Dim n As Integer = 0


        ' The company name, encoded, selects the data source for both lookups. The company table
        ' is filtered on its own name, and the ledger table is filtered on the party name.
        If PullData(ConverToEncode(CompanyName), "company", ServerIp, "$Name,$Address,$StateName,$CountryName,$PinCode,$Email,$website,$PhoneNumber", " $Name='" & ConverToEncode(CompanyName) & "'", dtCompany, errStr, "", "", PortNo) = False Then
            Return returnVal
        End If

        If PullData(ConverToEncode(CompanyName), "ledger", ServerIp, "$Name,$Address,$StateName,$CountryName,$PinCode,$Email,$website,$PhoneNumber", " $Name='" & ConverToEncode(PartyName) & "'", dtParty, errStr, "", "", PortNo) = False Then
            Return returnVal
        End If

        ' Both tables must hold exactly one row, because the markup below reads only Rows(0).
        If dtCompany.Rows.Count <> 1 Or dtParty.Rows.Count <> 1 Then
            Return returnVal
        End If

        Try

            ' vdate is expected as yyyyMMdd and is rearranged to dd-MM-yyyy. A value shorter than
            ' eight characters makes Substring throw, which the outer Catch turns into an empty
            ' result.
            returnVal = "<html><head><meta http-equiv='Content-Language' content='en-us'>" & _
            "<meta http-equiv='Content-Type' content='text/html; charset=windows-1252'>" & _
            "<meta name='viewport' content='width=device-width, initial-scale=1'>" & _
            "<title></title><style type=text/css>body {	margin:auto}" & _
            "*, *:before, *:after {	box-sizing: border-box;}.info {" & _
            "	width:95%;	max-width:1024px;	height:auto;	overflow:hidden;	margin:0 auto;" & _
            "	border-top:1px solid #ccc;	border-right:1px solid #ccc;	border-left:1px solid #ccc;" & _
            "	font-size:12px;	font-family:arial;}.info:last-child {	border-bottom:1px solid #ccc;}" & _
            ".info_inside {	padding:7px;}.info p {	margin:2px 0px;}" & _
            ".info_left, .info_right {	width:50%;	height:auto;	float:left;	padding:7px;}" & _
            ".info_left {	border-right:1px solid #ccc;}" & _
            ".sn, .desc, .qty, .rt, .amt {	float:left;	padding:5px;	margin:0px;	height:auto;	min-height:30px;" & _
            "	overflow:hidden;	border-right:1px solid #ccc;	line-height:18px;}.sn {	width:10%;}" & _
            ".desc {	width:31%;}.qty {	width:14%;}.rt {	width: 20%;	word-wrap: break-word;}" & _
            ".amt {	width:25%;	border-right:none;	word-wrap: break-word;}" & _
            "@media only screen and (min-device-width : 320px) and (max-device-width : 400px) {" & _
            ".info { font-size:10px;}}@media only screen and (min-device-width : 401px) and (max-device-width : 767px) {}" & _
            "</style></head><body><p style='text-align:center; margin:20px 0px 5px 0px;font-size:14px;'><strong>TAX INVOICE</strong></p>" & _
            "<div class='info'>	<div class='info_inside'>		" & _
            "<p style='color:#508602;font-size:13px;'><strong>" & dtCompany.Rows(0)("$Name").ToString & "</strong></p>" & _
            "		<p>" & dtCompany.Rows(0)("$Address").ToString & ", " & dtCompany.Rows(0)("$StateName").ToString & " (" & dtCompany.Rows(0)("$CountryName").ToString & "),</p>" & _
            "		<p>" & dtCompany.Rows(0)("$PhoneNumber").ToString & "</p>" & _
            "		<p>Email. " & dtCompany.Rows(0)("$Email").ToString & "</p>" & _
            "		<p>" & dtCompany.Rows(0)("$Website").ToString & "</p>" & _
            "	</div></div><div class='info'>	<div class='info_inside'>		<p><strong>Buyer :</strong></p>" & _
            "		<p>" & dtParty.Rows(0)("$Name").ToString & "</p>" & _
            "		<p>" & dtParty.Rows(0)("$Address").ToString & ", " & dtParty.Rows(0)("$StateName").ToString & "</p>" & _
            "	</div></div><div class='info'>	<div class='info_left'>" & _
            "		<p><strong>Invoice No. :</strong></p>" & _
            "		<p>" & InvoiceNo & "</p>" & _
            "	</div>	<div class='info_right'>" & _
            "		<p><strong>Date :</strong></p>" & _
            "		<p>" & vdate.Substring(6, 2) & "-" & vdate.Substring(4, 2) & "-" & vdate.Substring(0, 4) & "</p>" & _
            "	</div>	 </div>"

            returnVal += "<div class='info' style='background:#ebfcd2'>	<div class='sn' style='text-align:center;'>" & _
                    "			<p><strong>S.N.</strong></p>	</div>	 " & _
                    "<div class='desc' style='text-align:center;'>		" & _
                    "<p><strong>Description</strong></p>	 </div>	 	 " & _
                    "<div class='qty' style='text-align:center;'>		" & _
                    "<p><strong>Qty.</strong></p>	 </div>	 	 <div class='rt' style='text-align:center;'>		" & _
                    "<p><strong>Rate</strong></p>	 </div>	 	" & _
                    " <div class='amt' style='text-align:center;'>		" & _
                    "<p><strong>Amount</strong></p>	 </div></div><!-- space for data variable  -->"

            Dim ArrIt As String() = AryItem.Split(",")
            Dim ArrRate As String() = AryRate.Split(",")
            Dim ArrUnit As String() = AryUnit.Split(",")
            Dim ArrQty As String() = AryQty.Split(",")
            Dim ArrAmt As String() = AryAmount.Split(",")
            Dim totAmt As Double = 0

            ' The item list drives the rows. An empty item is skipped, but its index still counts
            ' toward the serial numbers, so "A,,B" shows serials 1 and 3.
            For n = 0 To ArrIt.Count - 1
                If ArrIt(n) <> "" Then
                    
                    returnVal += "<div class='info'>	<div class='sn' style='min-height:20px;'>" & _
                    "		<p style='margin-bottom:10px;'>" & n + 1 & ".</p>	 " & _
                    "</div>	 	 <div class='desc' style='min-height:20px;'>		" & _
                    "<p style='margin-bottom:10px;'>" & ArrIt(n) & " </p>	 </div>	 	 " & _
                    "<div class='qty' style='min-height:20px;'>		" & _
                    "<p style='margin-bottom:10px;'>"
                    ' A missing quantity or unit entry throws before anything is appended, so both
                    ' are left blank together instead of ending the whole invoice.
                    Try
                        returnVal += ArrQty(n) & " " & ArrUnit(n)
                    Catch ex As Exception
                        returnVal += ""
                    End Try
                    returnVal += "</p> 	 </div>	 	" & _
                        " <div class='rt' style='min-height:20px;'>		" & _
                        "<p style='margin-bottom:10px;'>"
                    Try
                        returnVal += ArrRate(n)
                    Catch ex As Exception
                        returnVal += ""
                    End Try

                    returnVal += "</p>	 	" & _
                        " </div>	 	" & _
                        " <div class='amt' style='min-height:20px;'>		" & _
                        "<p style='margin-bottom:10px;text-align:right'>"

                    Try
                        ' Val reads the leading number from the text, so "12.50" adds 12.5 and
                        ' non-numeric text adds 0. A missing entry throws before the sum changes,
                        ' so amounts "100,25.5" add up to 125.5.
                        totAmt += Val(ArrAmt(n))
                        returnVal += ArrAmt(n)
                    Catch ex As Exception
                        returnVal += ""
                    End Try

                    returnVal += "</p>	 </div></div>"

                End If

            Next
            ' The Grand Total is the sum of item amounts only, shown with two decimals: 125.5
            ' appears as 125.50.
            returnVal += "<!-- footer  --><div class='info'  style='background:#ebfcd2'>" & _
                    "	 <div class='sn' style='border-right-color:#ebfcd2'></div>	" & _
                    " <div class='desc' style='border-right-color:#ebfcd2'>		<p><strong>Grand Total</strong></p>	" & _
                    " </div>	 	 <div class='qty'> </div>	 	" & _
                    " <div class='rt'></div>	 	" & _
                    " <div class='amt'>		" & _
                    "<p style=' text-align:right'><strong>" & Format(totAmt, "0.00") & "</strong></p>	" & _
                    " </div></div>"

            Dim ArrTaxName As String() = AryTaxName.Split(",")
            Dim ArrTaxRate As String() = AryTaxRate.Split(",")
            Dim ArrTaxAmt As String() = AryTaxAmount.Split(",")

            ' Splitting AryTaxName again gives the same count as ArrTaxName. Missing rate or
            ' amount entries are left blank, as with the items.
            For n = 0 To AryTaxName.Split(",").Count - 1
                If ArrTaxName(n) <> "" Then

                    returnVal += "<div class='info'>	<div class='sn' style='border-right-color:#fff'></div>	" & _
                    " <div class='desc' style='border-right-color:#fff'>		" & _
                    "<p>" & ArrTaxName(n) & "</p>	 </div>	 	" & _
                    " <div class='qty'></div>	 	" & _
                    " <div class='rt'>		 <p><strong>"
                    Try
                        ' Tax rates and amounts are shown exactly as given and are not added to
                        ' any total.
                        returnVal += ArrTaxRate(n)
                    Catch ex As Exception
                        returnVal += ""
                    End Try
                    returnVal += "</strong></p>	 </div>	 	" & _
                        " <div class='amt' style=' text-align:right'>		" & _
                        "<p><strong>"

                    Try
                        returnVal += ArrTaxAmt(n)
                    Catch ex As Exception
                        returnVal += ""
                    End Try


                    returnVal += "</strong></p>	 </div></div>"

                End If
            Next

            ' The Net Total shows the TotalAmount argument as given. It is not computed from the
            ' grand total and the tax lines.
            returnVal += "<div class='info' style='margin-bottom:30px;'>	<div class='sn' style='border-right-color:#fff'></div>	" & _
                " <div class='desc' style='border-right-color:#fff'>		<p><strong>Net Total</strong></p>	 " & _
                "</div>	 	 <div class='qty'></div>	 	 <div class='rt'>		 	 </div>	 	" & _
                " <div class='amt' style=' text-align:right'>		<p><strong>" & TotalAmount & "</strong></p>	 " & _
                "</div></div> </body></html>"
        Catch ex As Exception
            returnVal = ""
        End Try

        Return returnVal

    End Function

End Module
