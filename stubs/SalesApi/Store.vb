' Stand-in for the Zed sales service (the program's PnlZedSalesLogin.Tag / PnlVoucherTypeUpdate.Tag /
' JalroRias addresses) and the IMEI trust service (TrustUrl, a company's serverurl).
' Store: the data file (JSON): sales users, parties (sale codes), IMEIs and the sales posted.
Imports Newtonsoft.Json

Public Class SalesUser
    Public Property loginid As String = ""
    Public Property password As String = ""
    Public Property userid As String = ""
    Public Property accountid As String = ""
    Public Property partycode As String = ""
    Public Property authkey As String = ""
End Class

Public Class Party
    Public Property code As String = ""
    Public Property name As String = ""
End Class

''' <summary>One handset: its SKU, the box it came in, who holds it, and whether it was sold to a customer.</summary>
Public Class Imei
    Public Property imei As String = ""
    Public Property skucode As String = ""
    Public Property boxno As String = ""
    Public Property partycode As String = ""
    Public Property sold As Boolean = False
    Public Property invoiceno As String = ""
End Class

Public Class SaleItem
    Public Property skucode As String = ""
    Public Property imei As New List(Of String)
End Class

''' <summary>A sale (or sale return) posted to the Zed service by an account.</summary>
Public Class ZedSale
    Public Property accountid As String = ""
    Public Property saletype As String = ""
    Public Property salecode As String = ""
    Public Property invoicenumber As String = ""
    Public Property invoicedate As String = ""
    Public Property items As New List(Of SaleItem)
End Class

''' <summary>A customer invoice whose IMEIs were submitted to the trust service.</summary>
Public Class TrustSale
    Public Property invoiceno As String = ""
    Public Property invoicedate As String = ""
    Public Property partyname As String = ""
    Public Property imei As New List(Of String)
End Class

Public Class Store
    Public Property users As New List(Of SalesUser)
    Public Property parties As New List(Of Party)
    Public Property imeis As New List(Of Imei)
    Public Property sales As New List(Of ZedSale)
    Public Property trustsales As New List(Of TrustSale)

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

    Public Function FindImei(ByVal number As String) As Imei
        Return imeis.FirstOrDefault(Function(i) i.imei = Trim(number))
    End Function

    Public Function FindParty(ByVal code As String) As Party
        Return parties.FirstOrDefault(Function(p) String.Equals(p.code, Trim(code), StringComparison.OrdinalIgnoreCase))
    End Function
End Class
