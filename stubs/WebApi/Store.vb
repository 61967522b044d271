' Stand-in for the program's web API (replaces the vendor's sign-in/account server at ObjConMod.ApiUrl).
' Store: the data file (JSON) that holds users, companies, partner links, API keys, notifications and
' the country/state/city lists. Property names are the file's field names.
Imports Newtonsoft.Json

Public Class VersionInfo
    Public Property vcode As String = "33"
    Public Property vname As String = "6.5"
    Public Property isrequired As String = "N"
End Class

Public Class ActivationCode
    Public Property code As String = ""
    Public Property used As Boolean = False
End Class

Public Class User
    Public Property email As String = ""
    Public Property password As String = ""
    Public Property verified As Boolean = False
    Public Property otp As String = ""
    Public Property otpexpires As DateTime = DateTime.MinValue
    Public Property otptries As Integer = 0
    Public Property otpok As Boolean = False
    Public Property hdsno As String = ""
    Public Property actvcodes As New List(Of ActivationCode)
End Class

Public Class Company
    Public Property userid As String = ""
    Public Property owner As String = ""
    Public Property compname As String = ""
    Public Property passwd As String = ""
    Public Property software As String = ""
    Public Property ipaddress As String = ""
    Public Property dsn As String = ""
    Public Property dsnid As String = ""
    Public Property dsnpwd As String = ""
    Public Property frmbooksdate As String = ""
    Public Property postfromdate As String = ""
    Public Property serverurl As String = ""
    Public Property mobileno As String = ""
    Public Property maxcompanyadd As String = "5"
    Public Property allowpaymentvoucher As String = "Y"
    Public Property allowsalesvoucher As String = "Y"
    Public Property importfromexcel As String = "N"
    Public Property invoiceaddedit As String = "N"
    Public Property contactto As String = ""
    Public Property address As String = ""
    Public Property emailid As String = ""
    Public Property phoneno As String = ""
    Public Property website As String = ""
    Public Property countrycode As String = ""
    Public Property statecode As String = ""
    Public Property citycode As String = ""
    Public Property panno As String = ""
    Public Property tinno As String = ""
    Public Property stno As String = ""
    Public Property isshare As String = ""
    Public Property clientip As String = ""
    Public Property macaddress As String = ""
End Class

''' <summary>A partner link as one company sees it: companyid lists friendid under the name.</summary>
Public Class Partner
    Public Property companyid As String = ""
    Public Property friendid As String = ""
    Public Property name As String = ""
    Public Property isapi As String = "N"
    Public Property regid As String = ""
End Class

Public Class ApiKey
    Public Property companyid As String = ""
    Public Property partnerid As String = ""
    Public Property serialno As String = ""
    Public Property apikey As String = ""
    Public Property internal As Boolean = False
    Public Property active As Boolean = True
    Public Property created As DateTime = DateTime.Now
End Class

Public Class Notification
    Public Property fromid As String = ""
    Public Property toid As String = ""
    Public Property message As String = ""
    Public Property time As DateTime = DateTime.Now
End Class

Public Class Country
    Public Property countrycode As String = ""
    Public Property countryname As String = ""
End Class

Public Class State
    Public Property statecode As String = ""
    Public Property statename As String = ""
    Public Property countrycode As String = ""
End Class

Public Class City
    Public Property citycode As String = ""
    Public Property cityname As String = ""
    Public Property statecode As String = ""
End Class

Public Class Store
    Public Property version As New VersionInfo
    Public Property users As New List(Of User)
    Public Property companies As New List(Of Company)
    Public Property partners As New List(Of Partner)
    Public Property apikeys As New List(Of ApiKey)
    Public Property notifications As New List(Of Notification)
    Public Property countries As New List(Of Country)
    Public Property states As New List(Of State)
    Public Property cities As New List(Of City)

    <JsonIgnore> Public Property FilePath As String = ""

    Public Shared Function Load(ByVal path As String) As Store
        Dim settings As New JsonSerializerSettings With {.ObjectCreationHandling = ObjectCreationHandling.Replace}
        Dim data As Store = JsonConvert.DeserializeObject(Of Store)(File.ReadAllText(path), settings)
        If data Is Nothing Then data = New Store
        data.FilePath = path
        Return data
    End Function

    ''' <summary>Writes the whole store to a temporary file first, so a crash never leaves half a file.</summary>
    Public Sub Save()
        Dim temp As String = FilePath & ".tmp"
        File.WriteAllText(temp, JsonConvert.SerializeObject(Me, Formatting.Indented))
        If File.Exists(FilePath) Then File.Delete(FilePath)
        File.Move(temp, FilePath)
    End Sub

    Public Function FindUser(ByVal email As String) As User
        Return users.FirstOrDefault(Function(u) String.Equals(u.email, Trim(email), StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>The user whose e-mail and password match and who has set a password; else Nothing.</summary>
    Public Function Authenticate(ByVal email As String, ByVal password As String) As User
        Dim u As User = FindUser(email)
        If u Is Nothing OrElse Not u.verified OrElse u.password = "" OrElse u.password <> password Then Return Nothing
        Return u
    End Function

    Public Function FindCompany(ByVal userid As String) As Company
        Return companies.FirstOrDefault(Function(c) String.Equals(c.userid, Trim(userid), StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>A company by its ID, or by its mobile number when the code is a number such as +919800000000.</summary>
    Public Function FindCompanyByCode(ByVal code As String) As Company
        Dim found As Company = FindCompany(code)
        If found IsNot Nothing Then Return found
        Dim wanted As String = Digits(code)
        If wanted.Length < 6 OrElse wanted.Length <> code.Trim().TrimStart("+"c).Length Then Return Nothing
        Return companies.FirstOrDefault(Function(c) Digits(c.mobileno) = wanted)
    End Function

    Public Function OwnedCompany(ByVal owner As User, ByVal userid As String) As Company
        Dim c As Company = FindCompany(userid)
        If c Is Nothing OrElse Not String.Equals(c.owner, owner.email, StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Return c
    End Function

    Public Function FindPartner(ByVal companyid As String, ByVal friendid As String) As Partner
        Return partners.FirstOrDefault(Function(p) String.Equals(p.companyid, companyid, StringComparison.OrdinalIgnoreCase) AndAlso
                                           String.Equals(p.friendid, friendid, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>True when the ID is taken by a company or handed out as an activation code.</summary>
    Public Function IdTaken(ByVal id As String) As Boolean
        If FindCompany(id) IsNot Nothing Then Return True
        Return users.Any(Function(u) u.actvcodes.Any(Function(a) String.Equals(a.code, id, StringComparison.OrdinalIgnoreCase)))
    End Function

    Private Shared Function Digits(ByVal text As String) As String
        Return New String((If(text, "")).Where(Function(ch) Char.IsDigit(ch)).ToArray())
    End Function
End Class
