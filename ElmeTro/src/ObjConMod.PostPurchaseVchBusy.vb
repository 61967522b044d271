Partial Module ObjConMod

    ''' <summary>
    ''' Posts a purchase received from a partner into Busy: the party (MasterName1), the purchase
    ''' ledger (MasterName2), one ItemDetail per item of the comma lists and one bill sundry per tax or
    ''' expense ledger, in the series VoucherType. Dates come as yyyyMMdd. Item, ledger and narration
    ''' texts come already XML-encoded (ConverToEncode). Returns False with the reason in a message box.
    ''' </summary>
    Public Function PostPurchaseVchBusy(ByVal CmpName As String, ByVal PartyName As String, ByVal ItemName As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal LedgerName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByVal NetAmount As String, ByVal ServerIp As String, ByVal TallyPort As String, ByVal Narration As String, ByVal vDate As String, ByVal MsgID As String, ByVal TaxParent As String, ByVal ItemAmount As String, ByVal BatchName As String, ByVal GodownName As String, ByVal Address1 As String, ByVal Address2 As String, ByVal StateName As String, ByVal PinCode As String, ByVal TinNo As String, ByVal ItemDesc As String, ByVal PurchaseLedger As String, ByVal VoucherType As String, ByVal DefaultGodown As String, ByVal DescToBatch As Boolean, ByVal ItemUnit As String, ByVal BatchToDesc As Boolean, ByRef FI As Object) As Boolean
        Dim strout As String = ""
        Try
            ' A party new to the books is made under Sundry Creditors first, as the Tally post does.
            If IsExistBusy(CmpName, "Master1", "Name", "'" & PartyName.Replace("'", "''") & "'", ServerIp, " and MasterType=2", FI) = False AndAlso ExecuteMasterXMLInBusy(ServerIp, "<Account><Name>" & System.Security.SecurityElement.Escape(PartyName) & "</Name><ParentGroup>Sundry Creditors</ParentGroup></Account>", strout, 2, FI) = False Then
                MsgBox(strout)
                Return False
            End If
            Dim Items() As String = ItemName.TrimEnd(","c).Split(","c)
            Dim Qtys() As String = Qty.Split(","c)
            Dim Rates() As String = Rate.Split(","c)
            Dim Amounts() As String = ItemAmount.Split(","c)
            Dim Ledgers() As String = LedgerName.TrimEnd(","c).Split(","c)
            Dim TaxAmounts() As String = TaxAmount.Split(","c)
            Dim Units() As String = Unit.Split(","c)
            Dim xmlstr As String = "<Purchase><VchSeriesName>" & System.Security.SecurityElement.Escape(If(VoucherType.Trim = "", "Main", VoucherType.Trim)) & "</VchSeriesName><Date>" & vDate.Substring(6, 2) & "-" & vDate.Substring(4, 2) & "-" & vDate.Substring(0, 4) & "</Date><VchType>2</VchType>"
            xmlstr &= "<MasterName1>" & System.Security.SecurityElement.Escape(PartyName) & "</MasterName1><MasterName2>" & System.Security.SecurityElement.Escape(PurchaseLedger) & "</MasterName2>"
            xmlstr &= "<VchOtherInfoDetails><Narration1>" & Narration & "</Narration1></VchOtherInfoDetails><ItemEntries>"
            For cnt As Integer = 0 To Items.Length - 1
                If Items(cnt).Trim <> "" Then
                    xmlstr &= "<ItemDetail><SrNo>" & cnt + 1 & "</SrNo><ItemName>" & Items(cnt).Trim & "</ItemName><UnitName>" & If(cnt < Units.Length, System.Security.SecurityElement.Escape(Units(cnt).Trim), "") & "</UnitName><Qty>" & Val(Qtys(cnt)) & "</Qty><Price>" & Format(Val(Rates(cnt)), "0.00") & "</Price><Amt>" & Format(Val(Amounts(cnt)), "0.00") & "</Amt></ItemDetail>"
                End If
            Next
            xmlstr &= "</ItemEntries><BillSundries>"
            For cnt As Integer = 0 To Ledgers.Length - 1
                If Ledgers(cnt).Trim <> "" Then
                    xmlstr &= "<BSDetail><SrNo>" & cnt + 1 & "</SrNo><BSName>" & Ledgers(cnt).Trim & "</BSName><Amt>" & Format(Val(TaxAmounts(cnt)), "0.00") & "</Amt></BSDetail>"
                End If
            Next
            xmlstr &= "</BillSundries></Purchase>"
            If ExecuteVoucherXMLInBusy(ServerIp, xmlstr, strout, 2, FI) Then Return True
            MsgBox(strout)
        Catch ex As Exception
            MsgBox("Check Busy Software. There is some problem.")
        End Try
        Return False
    End Function
End Module
