' Reads the current user's saved voucher inbox file and turns each stored line into a row of the
' voucher inbox list. Each line's second comma-separated field is decrypted with ShKey and parsed
' as JSON. The "vtype" value picks one of four branches: Payment, EXP, Sales or Purchase. Each
' branch reshapes fields for the receiving side and hands them to ListViewVoucherInboxAddItem,
' either directly or through BeginInvoke when called off the UI thread.
Imports Newtonsoft.Json.Linq

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    Private Sub LoadVoucher()
        Try
            ' The inbox path is the user ID, encoded by ObjConMod.FileNameEncode, plus
            ' "VoucherInbox.txt" inside LocalFolder. If the file does not exist, the method adds
            ' nothing and shows no message.
            Dim FileName As String = LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text) & "VoucherInbox.txt"
            Dim rCount As Integer = 0
            If System.IO.File.Exists(FileName) = True Then
                Using file As New System.IO.StreamReader(FileName)
                ' Peek returns -1 only at end of stream, so every line is read in order. The Using
                ' block closes the reader even when a later Exit Sub or exception leaves the loop
                ' early.
                While file.Peek <> -1
                    rCount = rCount + 1
                    Dim sStr As String = file.ReadLine()
                    Dim MsgArr() As String = sStr.Split(",")
                    ' Lines whose first comma-separated field is empty are skipped. Only field 1
                    ' holds the voucher payload, so the encrypted text must not itself contain a
                    ' comma.
                    If MsgArr(0).ToString <> "" Then
                        MsgArr(0) = ObjConMod.DecryptWithKey(MsgArr(0), ShKey)

                        Dim json As JObject = JObject.Parse(ObjConMod.DecryptWithKey(MsgArr(1), ShKey))
                        Dim Vtype As String = json.SelectToken("vtype").ToString
                        ' The vtype string has any double quotes stripped before comparison.
                        ' "Payment Voucher" is folded into "Payment" so both spellings take the
                        ' same branch.
                        Vtype = Replace(Vtype, Chr(34), "").ToString
                        Dim msgid As String = ""
                        msgid = json.SelectToken("msgid").ToString
                        ' Commas in the message ID become "$". This cleaned value is passed only
                        ' by the Payment branch; the other branches pass the raw "msgid" token.
                        msgid = Replace(Replace(msgid, Chr(34), ""), ",", "$")
                        If Vtype = "Payment Voucher" Then Vtype = "Payment"

                        Dim BatchName As String = ""
                        Dim GodownName As String = ""
                        Dim ItemDesc As String = ""

                        ' All three optional fields share one Try. SelectToken returns Nothing for
                        ' a missing key, so calling ToString throws. If "batchname" is absent,
                        ' godown and item description also stay empty even when present.
                        Try
                            BatchName = json.SelectToken("batchname").ToString
                            GodownName = json.SelectToken("godownname").ToString
                            ItemDesc = json.SelectToken("itemdesc").ToString
                        Catch ex As Exception

                        End Try


                        ' Payment vouchers are shown as Receipts for the recipient. Only the vtype
                        ' and narration are flipped; amount, ledger, cheque and party fields pass
                        ' through unchanged.
                        If Vtype = "Payment" Then
                            Dim vNumber As String = ""
                            Try
                                ' The voucher number is optional. Quotes are removed and doubled
                                ' backslashes collapsed, so a missing key just leaves it empty.
                                vNumber = json.SelectToken("vouchernumber").ToString.Replace(Chr(34), "").Replace("\\", "\")
                            Catch ex As Exception

                            End Try

                            ' A Payment voucher with a blank "eledger" is silently skipped.
                            If Trim(json.SelectToken("eledger").ToString.Replace(Chr(34), "")) <> "" Then
                                With LvVoucherInbox
                                    Dim vdate2 As String = json.SelectToken("vdate").ToString.Replace(Chr(34), "")
                                    ' vdate is expected as digits yyyymmdd: characters 0–3 are the
                                    ' year, 4–5 the month and 6–7 the day. Month digits "03" give
                                    ' MonthName(3) = "March", so the display form becomes
                                    ' day-March-year. A value shorter than eight characters throws
                                    ' and ends the whole load through the outer Catch.
                                    vdate2 = vdate2.Substring(6, 2) & "-" & MonthName(Val(vdate2.Substring(4, 2))) & "-" & vdate2.Substring(0, 4)
                                    ' Off the UI thread, the add is queued with BeginInvoke and
                                    ' the loop continues without waiting. On the UI thread it runs
                                    ' immediately.
                                    If LvVoucherDetail.InvokeRequired Then
                                        Dim dl As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                        ' Narration first has "Payment" replaced case-sensitively,
                                        ' then is uppercased, then "PAID" becomes "RECEIVED". The
                                        ' 22 arguments must stay in the same order as the direct
                                        ' call below.
                                        Me.LvVoucherDetailSales.BeginInvoke(dl, msgid, json.SelectToken("from"), Replace(json.SelectToken("vtype"), "Payment", "Receipt"), json.SelectToken("vdate"), json.SelectToken("amount"), json.SelectToken("currency"), json.SelectToken("eledger"), Replace(Replace(json.SelectToken("narration"), "Payment", "Receipt").ToUpper, "PAID", "RECEIVED"), json.SelectToken("parent"), json.SelectToken("transby"), json.SelectToken("chno"), json.SelectToken("chdate"), vdate2, "", "", "", json.SelectToken("fromparty"), BatchName, GodownName, ItemDesc, "", vNumber)
                                    Else
                                        ListViewVoucherInboxAddItem(msgid, json.SelectToken("from"), Replace(json.SelectToken("vtype"), "Payment", "Receipt"), json.SelectToken("vdate"), json.SelectToken("amount"), json.SelectToken("currency"), json.SelectToken("eledger"), Replace(Replace(json.SelectToken("narration"), "Payment", "Receipt").ToUpper, "PAID", "RECEIVED"), json.SelectToken("parent"), json.SelectToken("transby"), json.SelectToken("chno"), json.SelectToken("chdate"), vdate2, "", "", "", json.SelectToken("fromparty"), BatchName, GodownName, ItemDesc, "", vNumber)
                                    End If
                                End With
                            End If
                        ElseIf Vtype.ToUpper = "EXP" Then
                            Dim imgurl As String = ""
                            Try
                                ' Backslashes are stripped from the image URL, which is passed
                                ' only for EXP vouchers. Every other branch passes an empty string
                                ' in that position.
                                imgurl = json.SelectToken("imgurl").ToString.Replace("\", "")
                            Catch ex As Exception

                            End Try

                            If Trim(json.SelectToken("eledger").ToString.Replace(Chr(34), "")) <> "" Then
                                With LvVoucherInbox
                                    ' The sender's ledger ID in "from" is looked up in dtRoaster
                                    ' for this user's company. The first match's LedgerName is
                                    ' displayed instead of the raw ID.
                                    Dim drLedger As DataRow() = dtRoaster.Select("CompanyID='" & txtUserID.Text & "' and LedgerID='" & json.SelectToken("from").ToString.Replace(Chr(34), "") & "'")
                                    ' No matching ledger exits the entire method, not just this
                                    ' line. Remaining lines in the file are never read.
                                    If drLedger.Length = 0 Then Exit Sub
                                    Dim amount As Double = 0
                                    ' "amount" may be a comma-separated list that is summed. For
                                    ' example, "100, 250.5" gives 350.5, shown as "350.50". Val
                                    ' returns 0 for non-numeric parts, so those add nothing.
                                    Dim AmtArr() As String = json.SelectToken("amount").ToString.Replace(Chr(34), "").Split(",")
                                    Try
                                        For i As Integer = 0 To AmtArr.Length - 1
                                            amount += Val(AmtArr(i).Trim)
                                        Next
                                    Catch ex As Exception

                                    End Try
                                    Dim vNumber As String = ""
                                    Try
                                        vNumber = json.SelectToken("vouchernumber").ToString.Replace(Chr(34), "").Replace("\\", "\")
                                    Catch ex As Exception

                                    End Try


                                    Dim vdate2 As String = json.SelectToken("vdate").ToString.Replace(Chr(34), "")
                                    vdate2 = vdate2.Substring(6, 2) & "-" & MonthName(Val(vdate2.Substring(4, 2))) & "-" & vdate2.Substring(0, 4)

                                    If LvVoucherDetail.InvokeRequired Then
                                        Dim dl As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                        ' EXP rows pass the formatted total as the amount and the
                                        ' original amount list in the fourteenth position. The raw
                                        ' "from" ID goes where other branches put "fromparty".
                                        Me.LvVoucherDetailSales.BeginInvoke(dl, json.SelectToken("msgid").ToString, drLedger(0)("LedgerName"), "Exp", json.SelectToken("vdate").ToString, Format(amount, "0.00"), json.SelectToken("currency").ToString, json.SelectToken("eledger").ToString, json.SelectToken("narration").ToString, json.SelectToken("parent").ToString, json.SelectToken("transby").ToString, json.SelectToken("chno").ToString, json.SelectToken("chdate").ToString, vdate2, json.SelectToken("amount").ToString, "", "", json.SelectToken("from"), BatchName, GodownName, ItemDesc, imgurl, vNumber)
                                    Else
                                        ListViewVoucherInboxAddItem(json.SelectToken("msgid").ToString, drLedger(0)("LedgerName"), "Exp", json.SelectToken("vdate").ToString, Format(amount, "0.00"), json.SelectToken("currency").ToString, json.SelectToken("eledger").ToString, json.SelectToken("narration").ToString, json.SelectToken("parent").ToString, json.SelectToken("transby").ToString, json.SelectToken("chno").ToString, json.SelectToken("chdate").ToString, vdate2, json.SelectToken("amount").ToString, "", "", json.SelectToken("from"), BatchName, GodownName, ItemDesc, imgurl, vNumber)
                                    End If
                                End With
                            End If

                        ElseIf Vtype = "Sales" Then
                            Dim PVchNo As String = ""
                            Try
                                PVchNo = json.SelectToken("vouchernumber").ToString.Replace(Chr(34), "").Replace("\\", "\")
                            Catch ex As Exception

                            End Try


                            Dim vdate3 As String = json.SelectToken("vdate").ToString.Replace(Chr(34), "")
                            vdate3 = vdate3.Substring(6, 2) & "-" & MonthName(Val(vdate3.Substring(4, 2))) & "-" & vdate3.Substring(0, 4)

                            If LvVoucherInbox.InvokeRequired Then
                                Dim dl As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                Me.LvVoucherInbox.BeginInvoke(dl, json.SelectToken("msgid"), json.SelectToken("from"), Replace(json.SelectToken("vtype"), "Sales", "Purchase"), json.SelectToken("vdate"), json.SelectToken("netamount"), json.SelectToken("item"), json.SelectToken("qty"), Replace(Replace(json.SelectToken("narration"), "Sales", "Purchase").ToUpper, "SOLD", "PURCHASED"), json.SelectToken("unit"), json.SelectToken("rate"), json.SelectToken("taxname"), json.SelectToken("taxamount"), vdate3, json.SelectToken("taxrate"), json.SelectToken("taxparent"), json.SelectToken("itemamount"), json.SelectToken("fromparty"), BatchName, GodownName, ItemDesc, "", PVchNo)
                            Else
                                ListViewVoucherInboxAddItem(json.SelectToken("msgid"), json.SelectToken("from"), Replace(json.SelectToken("vtype"), "Sales", "Purchase"), json.SelectToken("vdate"), json.SelectToken("netamount"), json.SelectToken("item"), json.SelectToken("qty"), Replace(Replace(json.SelectToken("narration"), "Sales", "Purchase").ToUpper, "SOLD", "PURCHASED"), json.SelectToken("unit"), json.SelectToken("rate"), json.SelectToken("taxname"), json.SelectToken("taxamount"), vdate3, json.SelectToken("taxrate"), json.SelectToken("taxparent"), json.SelectToken("itemamount"), json.SelectToken("fromparty"), BatchName, GodownName, ItemDesc, "", PVchNo)

                            End If
                        ElseIf Vtype = "Purchase" Then
                            Dim PVchNo As String = ""
                            Try
                                PVchNo = json.SelectToken("vouchernumber").ToString.Replace(Chr(34), "").Replace("\\", "\")
                            Catch ex As Exception

                            End Try


                            Dim vdate3 As String = json.SelectToken("vdate").ToString.Replace(Chr(34), "")
                            vdate3 = vdate3.Substring(6, 2) & "-" & MonthName(Val(vdate3.Substring(4, 2))) & "-" & vdate3.Substring(0, 4)

                            If LvVoucherInbox.InvokeRequired Then
                                Dim dl As New ListViewVoucherInboxAddItem_Delegate(AddressOf ListViewVoucherInboxAddItem)
                                Me.LvVoucherInbox.BeginInvoke(dl, json.SelectToken("msgid"), json.SelectToken("from"), Replace(json.SelectToken("vtype"), "Sales", "Purchase"), json.SelectToken("vdate"), json.SelectToken("netamount"), json.SelectToken("item"), json.SelectToken("qty"), Replace(Replace(json.SelectToken("narration"), "Purchase", "Sales").ToUpper, "PURCHASED", "SOLD"), json.SelectToken("unit"), json.SelectToken("rate"), json.SelectToken("taxname"), json.SelectToken("taxamount"), vdate3, json.SelectToken("taxrate"), json.SelectToken("taxparent"), json.SelectToken("itemamount"), json.SelectToken("fromparty"), BatchName, GodownName, ItemDesc, "", PVchNo)
                            Else
                                ListViewVoucherInboxAddItem(json.SelectToken("msgid"), json.SelectToken("from"), Replace(json.SelectToken("vtype"), "Sales", "Purchase"), json.SelectToken("vdate"), json.SelectToken("netamount"), json.SelectToken("item"), json.SelectToken("qty"), Replace(Replace(json.SelectToken("narration"), "Purchase", "Sales").ToUpper, "PURCHASED", "SOLD"), json.SelectToken("unit"), json.SelectToken("rate"), json.SelectToken("taxname"), json.SelectToken("taxamount"), vdate3, json.SelectToken("taxrate"), json.SelectToken("taxparent"), json.SelectToken("itemamount"), json.SelectToken("fromparty"), BatchName, GodownName, ItemDesc, "", PVchNo)
                            End If
                        End If

                    End If
                End While
                End Using
            End If

        Catch ex As Exception
            ' Any failure, including decryption, JSON parsing, a missing required key or a short
            ' date, shows the message and stops loading. Rows already handed to
            ' ListViewVoucherInboxAddItem are not removed.
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
