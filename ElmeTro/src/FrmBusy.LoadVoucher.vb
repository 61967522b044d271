' Rebuilds the voucher inbox list views from the user's local inbox file. In each line, the second
' comma-separated field decrypts to a JSON voucher. LoadVoucher parses that JSON, branches on its
' vtype and passes one row per voucher to ListViewVoucherInboxAddItem. It calls that method
' directly on the UI thread, or posts it with BeginInvoke from any other thread. Payment, Sales
' and Purchase vouchers are shown as their counterpart types (Receipt, Purchase, Sales), while Exp
' rows are matched against ObjConMod.dtRoaster. Any exception ends the whole load with a message
' box, so one bad line stops every later line.
Imports System.IO
Imports System.Data
Imports agsXMPP
Imports Newtonsoft.Json.Linq

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

#Region " Common Declarations "
#End Region

    ''' <summary>
    ''' Rows are added in file order. Lines whose first field is empty, or whose vtype matches none
    ''' of the branches, add nothing.
    ''' </summary>
    Private Sub LoadVoucher()
        Try
            ' The path depends on txtUserID.Text, so that box must hold the current user before
            ' this runs; if the file does not exist, the lists are left unchanged.
            Dim vfilename As String = ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "VoucherInbox.txt"

            Dim i As Integer = 0
            If File.Exists(vfilename) Then
                Using sr As New StreamReader(vfilename)
                While sr.Peek <> -1
                    i = i + 1
                    Dim ln As String = sr.ReadLine()
                    ' A line with no comma has no lnData(1), so reading the payload throws and
                    ' ends the load through the outer Catch.
                    Dim lnData() As String = ln.Split(",")
                    If lnData(0).ToString <> "" Then
                        lnData(0) = ObjConMod.DecryptWithKey(lnData(0), ShKey)
                        ' Both the first field and the payload are decrypted with ShKey, but only
                        ' the decrypted JSON feeds the rows below.
                        Dim o As JObject = JObject.Parse(ObjConMod.DecryptWithKey(lnData(1), ShKey))
                        Dim vtype As String = o.SelectToken("vtype").ToString
                        vtype = Replace(vtype, """", "")
                        Dim msgid As String = ""
                        ' Only the Payment branch passes this cleaned msgid; the Sales and
                        ' Purchase branches pass the raw msgid token, and Exp passes its unaltered
                        ' text.
                        msgid = o.SelectToken("msgid").ToString : msgid = Replace(Replace(msgid, """", ""), ",", "$")
                        ' This normalised value is used only for choosing a branch. The rows still
                        ' pass the original vtype token, so "Payment Voucher" is shown as "Receipt
                        ' Voucher".
                        If vtype = "Payment Voucher" Then vtype = "Payment"
                        Dim batchname As String = "", godownname As String = ""
                        Dim itemdesc As String = ""
                        ' A missing optional field leaves only that field empty.
                        batchname = If(o.SelectToken("batchname")?.ToString, "")
                        godownname = If(o.SelectToken("godownname")?.ToString, "")
                        itemdesc = If(o.SelectToken("itemdesc")?.ToString, "")
                        If vtype = "Payment" Then
                            Dim vouchernumber As String = ""
                            Try
                                ' A missing vouchernumber makes ToString fail on Nothing, and the
                                ' empty Catch keeps the value "". Doubled backslashes are
                                ' collapsed to one.
                                vouchernumber = o.SelectToken("vouchernumber").ToString.Replace("""", "").Replace("\\", "\")
                            Catch
                            End Try
                            ' A payment with a blank eledger adds no row. A payment with no
                            ' eledger key throws and ends the load.
                            If Trim(o.SelectToken("eledger").ToString.Replace("""", "")) <> "" Then
                                Dim vdate As String = o.SelectToken("vdate").ToString.Replace("""", "")
                                ' vdate must be at least eight characters laid out as yyyyMMdd.
                                ' Characters 6-7 give the day, 4-5 the month number (which
                                ' MonthName turns into a name) and 0-3 the year, producing
                                ' day-MonthName-year. A shorter string throws from Substring.
                                vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                                ' Off the UI thread, the row is posted with BeginInvoke and added
                                ' later without waiting; on the UI thread it is added at once. The
                                ' 22 arguments are positional and must follow
                                ' ListViewVoucherInboxAddItem's parameter order.
                                If LvVoucherDetail.InvokeRequired Then
                                    Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                    ' The payment is shown from the receiver's side. "Payment" in
                                    ' vtype becomes "Receipt", and the narration is replaced,
                                    ' uppercased, then PAID becomes RECEIVED, so "Payment paid"
                                    ' ends as "RECEIPT RECEIVED". The first Replace is
                                    ' case-sensitive, so a lowercase "payment" is only uppercased
                                    ' and left as "PAYMENT".
                                    LvVoucherDetailSales.BeginInvoke(d, New Object() {msgid, o.SelectToken("from"), Replace(o.SelectToken("vtype"), "Payment", "Receipt"), o.SelectToken("vdate"), o.SelectToken("amount"), o.SelectToken("currency"), o.SelectToken("eledger"), Replace(Replace(o.SelectToken("narration"), "Payment", "Receipt").ToUpper(), "PAID", "RECEIVED"), o.SelectToken("parent"), o.SelectToken("transby"), o.SelectToken("chno"), o.SelectToken("chdate"), vdate, "", "", "", o.SelectToken("fromparty"), batchname, godownname, itemdesc, "", vouchernumber})
                                Else
                                    ListViewVoucherInboxAddItem(msgid, o.SelectToken("from"), Replace(o.SelectToken("vtype"), "Payment", "Receipt"), o.SelectToken("vdate"), o.SelectToken("amount"), o.SelectToken("currency"), o.SelectToken("eledger"), Replace(Replace(o.SelectToken("narration"), "Payment", "Receipt").ToUpper(), "PAID", "RECEIVED"), o.SelectToken("parent"), o.SelectToken("transby"), o.SelectToken("chno"), o.SelectToken("chdate"), vdate, "", "", "", o.SelectToken("fromparty"), batchname, godownname, itemdesc, "", vouchernumber)
                                End If

                            End If
                        ElseIf vtype.ToUpper = "EXP" Then
                            Dim imgurl As String = ""
                            Try
                                ' Every backslash is removed from the image URL; a missing imgurl
                                ' leaves it "".
                                imgurl = o.SelectToken("imgurl").ToString.Replace("\", "")
                            Catch
                            End Try
                            If Trim(o.SelectToken("eledger").ToString.Replace("""", "")) <> "" Then
                                ' The sender's ledger must exist in the roster under this user's
                                ' company. Its LedgerName, rather than the raw from value, becomes
                                ' the displayed sender.
                                Dim dr() As DataRow = ObjConMod.dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & o.SelectToken("from").ToString.Replace("""", "") & "'")
                                ' With no roster match, the method returns, so no later line in
                                ' the file is loaded either.
                                If dr.Length = 0 Then Exit Sub
                                Dim TOtalAmt As Double = 0

                                ' amount holds a comma-separated list. Val reads each trimmed part
                                ' and yields 0 for text that does not start with a number, so "10,
                                ' 2.5,x" totals 12.5 and is shown as "12.50".
                                Dim amtsArr() As String = o.SelectToken("amount").ToString.Replace("""", "").Split(",")
                                Try
                                    For iX As Integer = 0 To amtsArr.Length - 1
                                        TOtalAmt = TOtalAmt + Val(amtsArr(iX).Trim)
                                    Next
                                Catch
                                End Try
                                Dim vno As String = ""
                                Try
                                    vno = o.SelectToken("vouchernumber").ToString.Replace("""", "").Replace("\\", "\")
                                Catch
                                End Try
                                Dim vdate As String = o.SelectToken("vdate").ToString.Replace("""", "")
                                vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                                If LvVoucherDetail.InvokeRequired Then
                                    Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                    ' Exp rows put the formatted total in the amount slot, the raw
                                    ' amount list in the fourteenth slot and the sender's ledger
                                    ' id in the seventeenth, where Payment passes fromparty.
                                    LvVoucherDetailSales.BeginInvoke(d, New Object() {o.SelectToken("msgid").ToString, dr(0)("LedgerName"), "Exp", o.SelectToken("vdate").ToString, Format(TOtalAmt, "0.00"), o.SelectToken("currency").ToString, o.SelectToken("eledger").ToString, o.SelectToken("narration").ToString, o.SelectToken("parent").ToString(), o.SelectToken("transby").ToString(), o.SelectToken("chno").ToString(), o.SelectToken("chdate").ToString(), vdate, o.SelectToken("amount").ToString, "", "", o.SelectToken("from"), batchname, godownname, itemdesc, imgurl, vno})
                                Else

                                    ListViewVoucherInboxAddItem(o.SelectToken("msgid").ToString, dr(0)("LedgerName"), "Exp", o.SelectToken("vdate").ToString, Format(TOtalAmt, "0.00"), o.SelectToken("currency").ToString, o.SelectToken("eledger").ToString, o.SelectToken("narration").ToString, o.SelectToken("parent").ToString(), o.SelectToken("transby").ToString(), o.SelectToken("chno").ToString(), o.SelectToken("chdate").ToString(), vdate, o.SelectToken("amount").ToString, "", "", o.SelectToken("from"), batchname, godownname, itemdesc, imgurl, vno)
                                End If

                            End If
                        ElseIf vtype = "Sales" Then
                            Dim vouchernumber As String = ""
                            Try
                                vouchernumber = o.SelectToken("vouchernumber").ToString.Replace("""", "").Replace("\\", "\")
                            Catch
                            End Try
                            Dim vdate As String = o.SelectToken("vdate").ToString.Replace("""", "")
                            ' Uses the same yyyyMMdd layout and conversion as the payment branch.
                            vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                            If LvVoucherInbox.InvokeRequired Then
                                Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                ' Sales vouchers reuse the argument slots for item data: netamount
                                ' goes where Payment puts amount, item and qty where it puts
                                ' currency and eledger, and tax fields fill later slots. The type
                                ' becomes Purchase, and SOLD becomes PURCHASED in the uppercased
                                ' narration. Unlike Payment and Exp, no eledger check gates the
                                ' row.
                                LvVoucherInbox.BeginInvoke(d, New Object() {o.SelectToken("msgid"), o.SelectToken("from"), Replace(o.SelectToken("vtype"), "Sales", "Purchase"), o.SelectToken("vdate"), o.SelectToken("netamount"), o.SelectToken("item"), o.SelectToken("qty"), Replace(Replace(o.SelectToken("narration"), "Sales", "Purchase").ToUpper(), "SOLD", "PURCHASED"), o.SelectToken("unit"), o.SelectToken("rate"), o.SelectToken("taxname"), o.SelectToken("taxamount"), vdate, o.SelectToken("taxrate"), o.SelectToken("taxparent"), o.SelectToken("itemamount"), o.SelectToken("fromparty"), batchname, godownname, itemdesc, "", vouchernumber})
                            Else

                                ListViewVoucherInboxAddItem(o.SelectToken("msgid"), o.SelectToken("from"), Replace(o.SelectToken("vtype"), "Sales", "Purchase"), o.SelectToken("vdate"), o.SelectToken("netamount"), o.SelectToken("item"), o.SelectToken("qty"), Replace(Replace(o.SelectToken("narration"), "Sales", "Purchase").ToUpper(), "SOLD", "PURCHASED"), o.SelectToken("unit"), o.SelectToken("rate"), o.SelectToken("taxname"), o.SelectToken("taxamount"), vdate, o.SelectToken("taxrate"), o.SelectToken("taxparent"), o.SelectToken("itemamount"), o.SelectToken("fromparty"), batchname, godownname, itemdesc, "", vouchernumber)
                            End If

                        ElseIf vtype = "Purchase" Then
                            Dim vouchernumber As String = ""
                            Try
                                vouchernumber = o.SelectToken("vouchernumber").ToString.Replace("""", "").Replace("\\", "\")
                            Catch
                            End Try
                            Dim vdate As String = o.SelectToken("vdate").ToString.Replace("""", "")
                            vdate = vdate.Substring(6, 2) & "-" & MonthName(Val(vdate.Substring(4, 2))) & "-" & vdate.Substring(0, 4)
                            If LvVoucherInbox.InvokeRequired Then
                                Dim d As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                ' Mirrors the Sales branch: Purchase becomes Sales, and PURCHASED
                                ' becomes SOLD in the uppercased narration.
                                LvVoucherInbox.BeginInvoke(d, New Object() {o.SelectToken("msgid"), o.SelectToken("from"), Replace(o.SelectToken("vtype"), "Purchase", "Sales"), o.SelectToken("vdate"), o.SelectToken("netamount"), o.SelectToken("item"), o.SelectToken("qty"), Replace(Replace(o.SelectToken("narration"), "Purchase", "Sales").ToUpper(), "PURCHASED", "SOLD"), o.SelectToken("unit"), o.SelectToken("rate"), o.SelectToken("taxname"), o.SelectToken("taxamount"), vdate, o.SelectToken("taxrate"), o.SelectToken("taxparent"), o.SelectToken("itemamount"), o.SelectToken("fromparty"), batchname, godownname, itemdesc, "", vouchernumber})
                            Else

                                ListViewVoucherInboxAddItem(o.SelectToken("msgid"), o.SelectToken("from"), Replace(o.SelectToken("vtype"), "Purchase", "Sales"), o.SelectToken("vdate"), o.SelectToken("netamount"), o.SelectToken("item"), o.SelectToken("qty"), Replace(Replace(o.SelectToken("narration"), "Purchase", "Sales").ToUpper(), "PURCHASED", "SOLD"), o.SelectToken("unit"), o.SelectToken("rate"), o.SelectToken("taxname"), o.SelectToken("taxamount"), vdate, o.SelectToken("taxrate"), o.SelectToken("taxparent"), o.SelectToken("itemamount"), o.SelectToken("fromparty"), batchname, godownname, itemdesc, "", vouchernumber)
                            End If

                        End If

                    End If

                End While
                End Using

            End If
        Catch ex As Exception
            ' Rows already added, or already posted with BeginInvoke, remain in the lists; lines
            ' after the failing one are never read.
            MsgBox(ex.Message)
        End Try
    End Sub


End Class
