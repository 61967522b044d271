' Stand-in for the IMEI trust service (TrustUrl: the company's serverurl from the web API), as
' ObjConMod.CheckIMEI, GetBoxIMEI and SaveIMEIinvoice post to it: a JSON body with "reqtype" at the
' address itself, a JSON answer with "response".
'   validimei  {"imei"}                                   -> response OK, skucode, available Y/N; unknown: FAILED
'   boxinfo    {"boxno"}                                  -> response = the box's unsold IMEIs "1,2,3", skucode; else FAILED
'   submitsale {"imei":"1,2","invoicedate","partyname","invoiceno"} -> OK (IMEIs sold); a repeated invoice replaces the earlier one
Imports Newtonsoft.Json.Linq

Public Class Trust
    Private ReadOnly data As Store

    Public Sub New(ByVal store As Store)
        data = store
    End Sub

    Public Function Handle(ByVal request As JObject) As Answer
        Select Case CStr(request("reqtype")).ToLowerInvariant()
            Case "validimei" : Return CheckImei(CStr(request("imei")))
            Case "boxinfo" : Return BoxInfo(CStr(request("boxno")))
            Case "submitsale" : Return SubmitSale(request)
            Case Else : Return Failed("Unknown request type.")
        End Select
    End Function

    ''' <summary>The program looks for "Y" or "N" (quoted) anywhere in the answer; no other value may be Y or N.</summary>
    Private Function CheckImei(ByVal number As String) As Answer
        Dim handset As Imei = data.FindImei(If(number, ""))
        If handset Is Nothing Then Return Failed("Invalid IMEI.")
        Return Answer.Json(200, New JObject(New JProperty("response", "OK"), New JProperty("skucode", handset.skucode),
                                            New JProperty("available", If(handset.sold, "N", "Y"))))
    End Function

    ''' <summary>The program reads the box's IMEIs from "response" itself and splits it on commas.</summary>
    Private Function BoxInfo(ByVal box As String) As Answer
        Dim inBox = data.imeis.Where(Function(i) i.boxno <> "" AndAlso String.Equals(i.boxno, Trim(box), StringComparison.OrdinalIgnoreCase) AndAlso Not i.sold).ToList()
        If inBox.Count = 0 Then Return Failed("Invalid box or no IMEI left in it.")
        Return Answer.Json(200, New JObject(New JProperty("response", String.Join(",", inBox.Select(Function(i) i.imei))),
                                            New JProperty("skucode", inBox(0).skucode)))
    End Function

    ''' <summary>Marks the invoice's IMEIs sold; nothing changes unless every IMEI is known and unsold.</summary>
    Private Function SubmitSale(ByVal request As JObject) As Answer
        Dim invoice As String = Trim(CStr(request("invoiceno")))
        If invoice = "" Then Return Failed("Invoice number is missing.")
        Dim numbers As List(Of String) = If(CStr(request("imei")), "").Split(","c).Select(Function(n) n.Trim()).Where(Function(n) n <> "").Distinct().ToList()
        If numbers.Count = 0 Then Return Failed("No IMEI in the invoice.")
        Dim earlier As TrustSale = data.trustsales.FirstOrDefault(Function(s) s.invoiceno = invoice)
        For Each number As String In numbers
            Dim handset As Imei = data.FindImei(number)
            If handset Is Nothing Then Return Failed("IMEI " & number & " is not known.")
            If handset.sold AndAlso handset.invoiceno <> invoice Then Return Failed("IMEI " & number & " is already sold.")
        Next
        If earlier IsNot Nothing Then
            For Each number As String In earlier.imei
                Dim handset As Imei = data.FindImei(number)
                If handset IsNot Nothing Then handset.sold = False : handset.invoiceno = ""
            Next
            data.trustsales.Remove(earlier)
        End If
        For Each number As String In numbers
            Dim handset As Imei = data.FindImei(number)
            handset.sold = True
            handset.invoiceno = invoice
        Next
        data.trustsales.Add(New TrustSale With {.invoiceno = invoice, .invoicedate = CStr(request("invoicedate")), .partyname = CStr(request("partyname")), .imei = numbers})
        data.Save()
        Return Answer.Json(200, New JObject(New JProperty("response", "OK"), New JProperty("count", numbers.Count.ToString())))
    End Function

    Private Shared Function Failed(ByVal message As String) As Answer
        Return Answer.Json(200, New JObject(New JProperty("response", "FAILED"), New JProperty("message", message)))
    End Function
End Class
