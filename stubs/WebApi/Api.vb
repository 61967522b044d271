' Stand-in for the program's web API (replaces the vendor's sign-in/account server at ObjConMod.ApiUrl).
' Api: answers one decrypted request (a JSON object with "reqtype") from the data file and gives the
' reply text to encrypt. Field names and reply shapes are the ones the program's callers send and read.
Imports System.Data
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class Api
    Public Property LastStatus As String = ""

    Private ReadOnly data As Store
    Private Shared ReadOnly Rng As New Random()

    Public Sub New(ByVal store As Store)
        data = store
    End Sub

    Public Function Handle(ByVal request As JObject) As String
        Dim reqtype As String = Field(request, "reqtype").ToLowerInvariant()
        Select Case reqtype
            Case "getversion" : Return Reply("OK", JObject.FromObject(data.version))
            Case "reqotp" : Return RequestOtp(Field(request, "email"))
            Case "validotp" : Return ValidateOtp(Field(request, "email"), Field(request, "otpcode"))
            Case "setpasswd" : Return SetPassword(request)
            Case "forgot" : Return Forgot(Field(request, "email"))
            Case "changepasswd" : Return ChangePassword(request)
            Case "chkuser" : Return CheckUser(Field(request, "userid"))
            Case "sendnotification" : Return SendNotification(request)
        End Select

        ' Every other request acts for a signed-in user: userid is the e-mail, passwd the password.
        Dim user As User = data.Authenticate(Field(request, "userid"), Field(request, "passwd"))
        If user Is Nothing Then Return Failed("Invalid user name or password.")
        Select Case reqtype
            Case "country"
                Return Reply("OK", New JObject(New JProperty("countries", JArray.FromObject(data.countries))))
            Case "statelist"
                Dim list = data.states.Where(Function(s) s.countrycode = Field(request, "countrycode"))
                Return Reply("OK", New JObject(New JProperty("states", New JArray(list.Select(Function(s) New JObject(New JProperty("statecode", s.statecode), New JProperty("statename", s.statename)))))))
            Case "citylist"
                Dim list = data.cities.Where(Function(c) c.statecode = Field(request, "statecode"))
                Return Reply("OK", New JObject(New JProperty("cities", New JArray(list.Select(Function(c) New JObject(New JProperty("citycode", c.citycode), New JProperty("cityname", c.cityname)))))))
            Case "chkname" : Return CheckName(user, Field(request, "compname"))
            Case "register" : Return Register(user, request)
            Case "companylist" : Return CompanyList(user)
            Case "friendlistnew" : LastStatus = "XML" : Return FriendList(user)
            Case "companyinfo", "companyname" : Return CompanyInfo(Field(request, "code"))
            Case "addfriend" : Return AddFriend(user, Field(request, "requestid"), Field(request, "friendid"), Field(request, "friendname"))
            Case "delfriend" : Return DeleteFriend(user, Field(request, "requestid"), Field(request, "friendid"))
            Case "updatefriendname" : Return UpdateFriendName(user, Field(request, "requestid"), Field(request, "friendid"), Field(request, "friendname"))
            Case "updateserverip" : Return UpdateServerIp(user, Field(request, "requestid"), Field(request, "ipadd"), Field(request, "portno"))
            Case "updatemobileno" : Return UpdateMobileNo(user, Field(request, "requserid"), Field(request, "mobileno"))
            Case "updatecompname" : Return UpdateCompanyName(user, Field(request, "requserid"), Field(request, "newcompname"))
            Case "generateapikey" : Return GenerateApiKey(user, request, False)
            Case "generateapikeyinternal" : Return GenerateApiKey(user, request, True)
            Case "disableapi" : Return DisableApi(user, Field(request, "fromuserid"), Field(request, "touserid"))
            Case Else : Return Failed("Unknown request type.")
        End Select
    End Function

#Region "Sign-up and sign-in"
    Private Function RequestOtp(ByVal email As String) As String
        If Not LooksLikeEmail(email) Then Return Failed("Invalid e-mail.", New JProperty("isuser", "N"))
        Dim user As User = data.FindUser(email)
        If user IsNot Nothing AndAlso user.verified Then Return Reply("OK", New JObject(New JProperty("isuser", "Y")))
        If user Is Nothing Then
            user = New User With {.email = email.Trim()}
            data.users.Add(user)
        End If
        user.otp = Rng.Next(100000, 1000000).ToString()
        user.otpexpires = DateTime.Now.AddMinutes(30)
        user.otptries = 0
        user.otpok = False
        data.Save()
        Mail.Send(user.email, "OTP", user.otp)
        Return Reply("OK", New JObject(New JProperty("isuser", "N")))
    End Function

    ''' <summary>A wrong code counts a try; the third wrong try, or an old code, ends the OTP.</summary>
    Private Function ValidateOtp(ByVal email As String, ByVal code As String) As String
        Dim user As User = data.FindUser(email)
        If user Is Nothing OrElse user.verified OrElse user.otp = "" Then Return Failed("No OTP is pending for this e-mail.", New JProperty("retry", "3"))
        If DateTime.Now > user.otpexpires Then
            user.otp = ""
            data.Save()
            Return Failed("The OTP has expired.", New JProperty("retry", "3"))
        End If
        If code.Trim() = user.otp Then
            user.otp = ""
            user.otptries = 0
            user.otpok = True
            data.Save()
            Return Reply("OK")
        End If
        user.otptries += 1
        If user.otptries >= 3 Then user.otp = ""
        data.Save()
        Return Failed("Invalid OTP.", New JProperty("retry", user.otptries.ToString()))
    End Function

    ''' <summary>After a good OTP: sets the password and hands out five activation codes (company IDs).</summary>
    Private Function SetPassword(ByVal request As JObject) As String
        Dim user As User = data.FindUser(Field(request, "email"))
        If user Is Nothing OrElse user.verified OrElse Not user.otpok Then Return Failed("Verify the OTP first.")
        Dim password As String = Field(request, "passwd")
        If password.Length < 6 Then Return Failed("The password needs at least 6 characters.")
        user.password = password
        user.verified = True
        user.otpok = False
        user.hdsno = Field(request, "hdsno")
        For i As Integer = 1 To 5
            user.actvcodes.Add(New ActivationCode With {.code = NewCompanyId()})
        Next
        data.Save()
        Mail.Send(user.email, "ElmeTro IDs", String.Join(" ", user.actvcodes.Select(Function(a) a.code)))
        Return Reply("OK")
    End Function

    Private Function Forgot(ByVal email As String) As String
        Dim user As User = data.FindUser(email)
        If user Is Nothing OrElse Not user.verified Then Return Failed("Unknown e-mail.", New JProperty("isuser", "N"))
        Mail.Send(user.email, "Password", user.password)
        Return Reply("OK", New JObject(New JProperty("isuser", "Y")))
    End Function

    Private Function ChangePassword(ByVal request As JObject) As String
        Dim user As User = data.Authenticate(Field(request, "email"), Field(request, "passwd"))
        If user Is Nothing Then Return Failed("Invalid old password.")
        Dim password As String = Field(request, "newpasswd")
        If password.Trim() = "" Then Return Failed("The new password is empty.")
        user.password = password
        data.Save()
        Return Reply("OK")
    End Function

    ''' <summary>Is a custom company ID ("*" and letters or digits) still free?</summary>
    Private Function CheckUser(ByVal id As String) As String
        If Not ValidCustomId(id) Then Return Failed("Use '*' followed by letters or digits.")
        If data.IdTaken(id) Then Return Failed("This ID is already taken.")
        Return Reply("OK")
    End Function
#End Region

#Region "Companies"
    Private Function CheckName(ByVal user As User, ByVal name As String) As String
        If name.Trim() = "" Then Return Failed("Please enter company name.")
        If OwnCompanies(user).Any(Function(c) SameText(c.compname, name)) Then Return Failed("Company already exist.")
        Return Reply("OK")
    End Function

    ''' <summary>
    ''' Registers a company under one of the user's unused activation codes, or under a free custom ID
    ''' ("*name", which also uses up a code). The company's XMPP password is the user's password, as the
    ''' program assumes when it opens the new company; its account is made on the XMPP server.
    ''' </summary>
    Private Function Register(ByVal user As User, ByVal request As JObject) As String
        Dim name As String = Field(request, "compname").Trim()
        If name = "" Then Return Failed("Please enter company name.")
        If OwnCompanies(user).Any(Function(c) SameText(c.compname, name)) Then Return Failed("Company already exist.")
        Dim id As String = Field(request, "actvcode").Trim().ToLowerInvariant()
        Dim code As ActivationCode
        If id.StartsWith("*") Then
            If Not ValidCustomId(id) OrElse data.IdTaken(id) Then Return Failed("This ID is not available.")
            code = user.actvcodes.FirstOrDefault(Function(a) Not a.used)
            If code Is Nothing Then Return Failed("All your activation codes are used.")
        Else
            code = user.actvcodes.FirstOrDefault(Function(a) Not a.used AndAlso SameText(a.code, id))
            If code Is Nothing OrElse data.FindCompany(id) IsNot Nothing Then Return Failed("Invalid activation code.")
        End If

        Dim company As New Company With {
            .userid = id, .owner = user.email, .compname = name, .passwd = user.password,
            .software = If(Field(request, "software") <> "", Field(request, "software"), Field(request, "softtype")),
            .ipaddress = Field(request, "softpath"), .dsn = Field(request, "dsn"), .dsnid = Field(request, "dsnid"),
            .dsnpwd = Field(request, "dsnpwd"), .frmbooksdate = Field(request, "frmbooksdate"),
            .postfromdate = DateTime.Now.ToString("yyyyMM") & "01", .mobileno = Field(request, "mobileno"),
            .contactto = Field(request, "contactto"), .address = Field(request, "address"), .emailid = Field(request, "emailid"),
            .phoneno = Field(request, "phoneno"), .website = Field(request, "website"), .countrycode = Field(request, "countrycode"),
            .statecode = Field(request, "statecode"), .citycode = Field(request, "citycode"), .panno = Field(request, "panno"),
            .tinno = Field(request, "tinno"), .stno = Field(request, "stno"), .isshare = Field(request, "isshare"),
            .clientip = Field(request, "ipaddress"), .macaddress = Field(request, "macaddress")}
        If Xmpp.Enabled AndAlso Not Xmpp.Register(company.userid, company.passwd) Then Return Failed("Unable to create the chat account. Try again.")
        code.used = True
        data.companies.Add(company)
        data.Save()
        Mail.Send(user.email, "Company registered", company.userid & " " & company.compname)
        Return Reply("OK", New JObject(New JProperty("reqno", company.userid)))
    End Function

    ''' <summary>
    ''' The fields AddOnlineCompany takes, per company. MainMDIForm doubles every backslash of this
    ''' reply before parsing, so a '"' (sent as \") would break it; the program strips quotes from every value
    ''' anyway, so they are left out.
    ''' </summary>
    Private Function CompanyList(ByVal user As User) As String
        Dim list As New JArray()
        For Each c As Company In OwnCompanies(user)
            Dim full As JObject = JObject.FromObject(c)
            Dim item As New JObject()
            For Each name As String In {"userid", "compname", "ipaddress", "maxcompanyadd", "allowpaymentvoucher", "allowsalesvoucher",
                                        "software", "dsn", "dsnid", "dsnpwd", "frmbooksdate", "postfromdate", "passwd",
                                        "importfromexcel", "invoiceaddedit", "serverurl", "mobileno"}
                item.Add(name, Field(full, name).Replace("""", ""))
            Next
            list.Add(item)
        Next
        Return Reply("OK", New JObject(New JProperty("companies", list)))
    End Function

    ''' <summary>
    ''' The partners of all the user's companies as the XML of a DataSet (MainMDIForm reads it with
    ''' DataSet.ReadXml into dtRoaster); the schema goes along so an empty list still gives Tables(0).
    ''' </summary>
    Private Function FriendList(ByVal user As User) As String
        Dim table As New DataTable("Table")
        For Each column As String In {"LedgerID", "CompanyID", "LedgerName", "Software", "IsApi", "MobileNo", "RegID"}
            table.Columns.Add(column, GetType(String))
        Next
        For Each c As Company In OwnCompanies(user)
            For Each p As Partner In data.partners.Where(Function(x) SameText(x.companyid, c.userid))
                Dim other As Company = data.FindCompany(p.friendid)
                table.Rows.Add(p.friendid, c.userid, p.name, If(other Is Nothing, "", other.software), p.isapi, If(other Is Nothing, "", other.mobileno), p.regid)
            Next
        Next
        Dim set1 As New DataSet("NewDataSet")
        set1.Tables.Add(table)
        Using writer As New StringWriter()
            set1.WriteXml(writer, XmlWriteMode.WriteSchema)
            Return writer.ToString()
        End Using
    End Function

    ''' <summary>Any company, by ID or mobile number (companyinfo and companyname answer alike).</summary>
    Private Function CompanyInfo(ByVal code As String) As String
        Dim c As Company = data.FindCompanyByCode(code)
        If c Is Nothing Then Return Failed("Invalid ID.")
        Return Reply("OK", New JObject(New JProperty("userid", c.userid), New JProperty("compname", c.compname),
                                       New JProperty("software", c.software), New JProperty("mobileno", c.mobileno)))
    End Function

    Private Function UpdateServerIp(ByVal user As User, ByVal id As String, ByVal address As String, ByVal port As String) As String
        Dim c As Company = data.OwnedCompany(user, id)
        If c Is Nothing Then Return Failed("Not your company.")
        If address.Trim() = "" Then Return Failed("The address is empty.")
        ' Busy sends no port: its address is the whole connection string.
        c.ipaddress = address.Trim() & If(Val(port) > 0, ":" & port.Trim(), "")
        data.Save()
        Return Reply("OK")
    End Function

    Private Function UpdateMobileNo(ByVal user As User, ByVal id As String, ByVal mobile As String) As String
        Dim c As Company = data.OwnedCompany(user, id)
        If c Is Nothing Then Return Failed("Not your company.")
        Dim number As String = mobile.Trim()
        If number.TrimStart("+"c) = "" OrElse Not number.TrimStart("+"c).All(Function(ch) Char.IsDigit(ch)) Then Return Failed("Invalid mobile number.")
        Dim holder As Company = data.FindCompanyByCode(number)
        If holder IsNot Nothing AndAlso holder IsNot c Then Return Failed("This mobile number belongs to another company.")
        c.mobileno = number
        data.Save()
        Return Reply("OK")
    End Function

    Private Function UpdateCompanyName(ByVal user As User, ByVal id As String, ByVal name As String) As String
        Dim c As Company = data.OwnedCompany(user, id)
        If c Is Nothing Then Return Failed("Not your company.")
        If name.Trim() = "" Then Return Failed("Please enter company name.")
        If OwnCompanies(user).Any(Function(x) x IsNot c AndAlso SameText(x.compname, name)) Then Return Failed("Company already exist.")
        c.compname = name.Trim()
        data.Save()
        Return Reply("OK")
    End Function
#End Region

#Region "Partners, API keys, notifications"
    Private Function AddFriend(ByVal user As User, ByVal id As String, ByVal friendId As String, ByVal friendName As String) As String
        Dim own As Company = data.OwnedCompany(user, id)
        If own Is Nothing Then Return Failed("Not your company.")
        Dim other As Company = data.FindCompanyByCode(friendId)
        If other Is Nothing OrElse other Is own Then Return Failed("Invalid partner ID.")
        Dim link As Partner = data.FindPartner(own.userid, other.userid)
        If link Is Nothing Then
            Dim lastId As Integer = If(data.partners.Count = 0, 0, data.partners.Max(Function(p) CInt(Val(p.regid))))
            link = New Partner With {.companyid = own.userid, .friendid = other.userid, .name = other.compname, .regid = (lastId + 1).ToString()}
            data.partners.Add(link)
        End If
        If friendName.Trim() <> "" Then link.name = friendName.Trim()
        data.Save()
        Return Reply("OK")
    End Function

    Private Function DeleteFriend(ByVal user As User, ByVal id As String, ByVal friendId As String) As String
        Dim own As Company = data.OwnedCompany(user, id)
        If own Is Nothing Then Return Failed("Not your company.")
        Dim link As Partner = data.FindPartner(own.userid, friendId)
        If link Is Nothing Then Return Failed("Partner not found.")
        data.partners.Remove(link)
        For Each key As ApiKey In KeysOf(own.userid, link.friendid)
            key.active = False
        Next
        data.Save()
        Return Reply("OK")
    End Function

    Private Function UpdateFriendName(ByVal user As User, ByVal id As String, ByVal friendId As String, ByVal friendName As String) As String
        Dim own As Company = data.OwnedCompany(user, id)
        Dim link As Partner = If(own Is Nothing, Nothing, data.FindPartner(own.userid, friendId))
        If link Is Nothing Then Return Failed("Partner not found.")
        If friendName.Trim() = "" Then Return Failed("The name is empty.")
        link.name = friendName.Trim()
        data.Save()
        Return Reply("OK")
    End Function

    ''' <summary>
    ''' Makes the key that GetHttpResponse accepts: Encrypt("company#partner#serial") with the shared key,
    ''' company being the user's own one of the pair. It is "mailed" (written to the mail log). The
    ''' internal kind may name the same company twice.
    ''' </summary>
    Private Function GenerateApiKey(ByVal user As User, ByVal request As JObject, ByVal internal As Boolean) As String
        Dim own As Company = Nothing, otherId As String = ""
        If Not FindPair(user, Field(request, "fromuserid"), Field(request, "touserid"), own, otherId) Then Return Failed("Not your company.")
        Dim link As Partner = data.FindPartner(own.userid, otherId)
        Dim sameCompany As Boolean = SameText(own.userid, otherId)
        If link Is Nothing AndAlso Not (internal AndAlso sameCompany) Then Return Failed("Partner not connected.")
        If sameCompany Then otherId = own.userid Else otherId = link.friendid
        For Each old As ApiKey In KeysOf(own.userid, otherId)
            old.active = False
        Next
        Dim serial As String = Field(request, "serialno")
        Dim key As New ApiKey With {.companyid = own.userid, .partnerid = otherId, .serialno = serial, .internal = internal,
                                    .apikey = Crypto.Encrypt(own.userid & "#" & otherId & "#" & serial)}
        data.apikeys.Add(key)
        If link IsNot Nothing AndAlso Not sameCompany Then link.isapi = "Y"
        data.Save()
        Mail.Send(user.email, "API key " & own.userid & " -> " & otherId, key.apikey)
        Return Reply("OK")
    End Function

    Private Function DisableApi(ByVal user As User, ByVal fromId As String, ByVal toId As String) As String
        Dim own As Company = Nothing, otherId As String = ""
        If Not FindPair(user, fromId, toId, own, otherId) Then Return Failed("Not your company.")
        Dim link As Partner = data.FindPartner(own.userid, otherId)
        Dim keys As List(Of ApiKey) = KeysOf(own.userid, otherId)
        If link Is Nothing AndAlso keys.Count = 0 Then Return Failed("Partner not connected.")
        If link IsNot Nothing Then link.isapi = "N"
        For Each key As ApiKey In keys
            key.active = False
        Next
        data.Save()
        Return Reply("OK")
    End Function

    ''' <summary>Sent by a company (its ID and XMPP password) to a partner; kept in the data file and logged.</summary>
    Private Function SendNotification(ByVal request As JObject) As String
        Dim sender As Company = data.FindCompany(Field(request, "userid"))
        If sender Is Nothing OrElse sender.passwd <> Field(request, "passwd") Then Return Failed("Invalid user name or password.")
        Dim receiver As Company = data.FindCompanyByCode(Field(request, "receiveraccid"))
        If receiver Is Nothing Then Return Failed("Invalid receiver.")
        data.notifications.Add(New Notification With {.fromid = sender.userid, .toid = receiver.userid, .message = Field(request, "message")})
        data.Save()
        Mail.Send(receiver.owner, "Notification from " & sender.userid & " to " & receiver.userid, Field(request, "message"))
        Return Reply("OK")
    End Function

    ''' <summary>Which of the two IDs is the user's company (the other is the partner).</summary>
    Private Function FindPair(ByVal user As User, ByVal a As String, ByVal b As String, ByRef own As Company, ByRef otherId As String) As Boolean
        own = data.OwnedCompany(user, a)
        otherId = b
        If own Is Nothing Then
            own = data.OwnedCompany(user, b)
            otherId = a
        End If
        Return own IsNot Nothing
    End Function

    Private Function KeysOf(ByVal companyId As String, ByVal partnerId As String) As List(Of ApiKey)
        Return data.apikeys.Where(Function(k) k.active AndAlso SameText(k.companyid, companyId) AndAlso SameText(k.partnerid, partnerId)).ToList()
    End Function
#End Region

#Region "Helpers"
    Private Function OwnCompanies(ByVal user As User) As IEnumerable(Of Company)
        Return data.companies.Where(Function(c) SameText(c.owner, user.email))
    End Function

    ''' <summary>A new company ID: "et" and six digits, not yet used as a company ID or code.</summary>
    Private Function NewCompanyId() As String
        Dim id As String
        Do
            id = "et" & Rng.Next(100000, 1000000).ToString()
        Loop While data.IdTaken(id)
        Return id
    End Function

    Private Shared Function ValidCustomId(ByVal id As String) As Boolean
        Return id.Length > 1 AndAlso id.StartsWith("*") AndAlso id.Substring(1).All(Function(ch) Char.IsLetterOrDigit(ch))
    End Function

    Private Shared Function LooksLikeEmail(ByVal email As String) As Boolean
        Dim at As Integer = email.Trim().IndexOf("@"c)
        Return at > 0 AndAlso email.Trim().IndexOf("."c, at) > at + 1 AndAlso Not email.Trim().Contains(" ")
    End Function

    Private Shared Function SameText(ByVal a As String, ByVal b As String) As Boolean
        Return String.Equals(Trim(a), Trim(b), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Shared Function Field(ByVal request As JObject, ByVal name As String) As String
        Dim token As JToken = request(name)
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return ""
        Return token.ToString()
    End Function

    Private Function Failed(ByVal message As String, ParamArray extra() As JProperty) As String
        Dim body As New JObject(New JProperty("message", message))
        For Each p As JProperty In extra
            body.Add(p)
        Next
        Return Reply(message, body)
    End Function

    ''' <summary>The reply: "response" first, then the other fields.</summary>
    Private Function Reply(ByVal status As String, Optional ByVal body As JObject = Nothing) As String
        LastStatus = status
        Dim head As String = """response"":" & JsonConvert.ToString(status)
        Dim rest As String = If(body Is Nothing, "{}", body.ToString(Formatting.None))
        Return "{" & head & If(rest = "{}", "}", "," & rest.Substring(1))
    End Function
#End Region
End Class
