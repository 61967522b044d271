' Part of the stand-in for the Busy accounting program (replaces its voucher and master posting).
' Stores masters and vouchers given as XML (the shapes ElmeTro builds for SaveMasterFromXML and
' SaveVchFromXML) and gives a voucher back as XML (the shape ElmeTro reads from GetVchXML).
' Amounts in Tran2.Value1: debit negative, credit positive (ElmeTro shows a negative balance as Dr).
Imports System.Data.SQLite
Imports System.Globalization

''' <summary>
''' SaveMasters and SaveVoucher each open their own connection from the given CompanyStore and write
''' inside one transaction that commits only at the end, so a thrown check leaves nothing stored.
''' SaveVoucher turns a voucher into signed account lines, either from balanced AccEntries or from
''' the party, the main account, the item amounts and the bill sundries. It then writes one Tran1
''' header, one Tran2 row per line, the narrations, and the raw ItemEntries and BillSundries XML.
''' VoucherXml joins those tables back together and rebuilds AccEntries from the Tran2 signs, while
''' ClosingBalance sums the same Tran2 values up to a date. Names are turned into codes through
''' CompanyStore.MasterCode, and a name that is not found raises an exception rather than creating a
''' master.
''' </summary>
Public Module Books
    Public Const GroupType As Integer = 1
    Public Const AccountType As Integer = 2
    Public Const ItemType As Integer = 6
    Public Const BillSundryType As Integer = 9
    Public Const SalePurchaseType As Integer = 14

    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    ''' <summary>Saves each element of xml (e.g. &lt;Account&gt;&lt;Name/&gt;&lt;ParentGroup/&gt;&lt;/Account&gt;,
    ''' one or more) as a master of that type; all or none.</summary>
    Public Sub SaveMasters(store As CompanyStore, masterType As Integer, xml As String)
        Dim masters As XElement = XElement.Parse("<Masters>" & xml & "</Masters>")
        If Not masters.Elements().Any() Then Throw New FormatException("No master in the XML.")
        Using cn As SQLiteConnection = store.Connect(), tx As SQLiteTransaction = cn.BeginTransaction()
            For Each m As XElement In masters.Elements()
                Dim name As String = Text(m, "Name")
                If name = "" Then Throw New FormatException("Master without Name.")
                If CompanyStore.MasterCode(cn, masterType, name) <> 0 Then Throw New InvalidOperationException(name & " already exists.")
                Dim group As String = Text(m, "ParentGroup")
                If group = "" AndAlso masterType = AccountType Then Throw New FormatException("Account " & name & " without ParentGroup.")
                Dim parent As Long = 0
                If group <> "" Then
                    parent = CompanyStore.MasterCode(cn, GroupType, group)
                    If parent = 0 Then Throw New InvalidOperationException("Group " & group & " not found.")
                End If
                CompanyStore.AddMaster(cn, 0, name, masterType, parent)
            Next
            tx.Commit()
        End Using
    End Sub

    ''' <summary>Saves one voucher and returns its VchCode. Account lines come from AccEntries
    ''' (AmountType 1 = debit, 2 = credit; they must balance) or, for Sale/SaleReturn/Purchase/
    ''' PurchaseReturn without them, from MasterName1 (party), MasterName2 (sales or purchase
    ''' account or type), the items and the bill sundries.</summary>
    Public Function SaveVoucher(store As CompanyStore, vchType As Integer, vch As XElement) As Long
        Dim vchDate As String = CompanyStore.IsoDate(Text(vch, "Date"))
        Dim series As String = Text(vch, "VchSeriesName")
        Dim info As XElement = vch.Element("VchOtherInfoDetails")
        Using cn As SQLiteConnection = store.Connect(), tx As SQLiteTransaction = cn.BeginTransaction()
            Dim lines As New List(Of KeyValuePair(Of Long, Double))
            Dim party, main As Long
            Dim total As Double
            Dim accEntries As XElement = vch.Element("AccEntries")
            If accEntries IsNot Nothing AndAlso accEntries.Elements("AccDetail").Any() Then
                For Each d As XElement In accEntries.Elements("AccDetail")
                    Dim amount As Double = Number(d, "AmtMainCur")
                    Select Case Text(d, "AmountType")
                        Case "1" : lines.Add(New KeyValuePair(Of Long, Double)(Account(cn, Text(d, "AccountName")), -amount)) : total += amount
                        Case "2" : lines.Add(New KeyValuePair(Of Long, Double)(Account(cn, Text(d, "AccountName")), amount))
                        Case Else : Throw New FormatException("AmountType must be 1 (debit) or 2 (credit).")
                    End Select
                Next
                If Math.Round(lines.Sum(Function(l) l.Value), 2) <> 0 Then Throw New InvalidOperationException("Debit and credit totals differ.")
                party = lines(0).Key
            Else
                ' The party is debited on a sale (or purchase return) and credited on a purchase (or sale return).
                Dim sign As Integer
                Select Case vch.Name.LocalName
                    Case "Sale", "PurchaseReturn" : sign = 1
                    Case "Purchase", "SaleReturn" : sign = -1
                    Case Else : Throw New FormatException(vch.Name.LocalName & " needs AccEntries.")
                End Select
                party = Account(cn, Text(vch, "MasterName1"))
                main = MainAccount(cn, Text(vch, "MasterName2"))
                Dim items As IEnumerable(Of XElement) = vch.Elements("ItemEntries").Elements("ItemDetail")
                If Not items.Any() Then Throw New FormatException("Voucher without items.")
                Dim itemTotal As Double = 0
                For Each item As XElement In items
                    If CompanyStore.MasterCode(cn, ItemType, Text(item, "ItemName")) = 0 Then Throw New InvalidOperationException("Item " & Text(item, "ItemName") & " not found.")
                    itemTotal += If(Text(item, "Amt") <> "", Number(item, "Amt"), Number(item, "Qty") * Number(item, "Price"))
                Next
                lines.Add(New KeyValuePair(Of Long, Double)(main, sign * itemTotal))
                total = itemTotal
                For Each bs As XElement In vch.Elements("BillSundries").Elements("BSDetail")
                    ' A sundry posts to the account of its name; I1 = 0 makes it subtract (a discount).
                    Dim name As String = Text(bs, "BSName")
                    Dim sundry As DataTable = CompanyStore.Query(cn, "SELECT I1 FROM Master1 WHERE MasterType = @p0 AND Name = @p1", BillSundryType, name)
                    If sundry.Rows.Count = 0 Then Throw New InvalidOperationException("Bill sundry " & name & " not found.")
                    Dim amount As Double = Math.Abs(Number(bs, "Amt")) * If(CLng(sundry.Rows(0)(0)) = 0, -1, 1)
                    lines.Add(New KeyValuePair(Of Long, Double)(Account(cn, name), sign * amount))
                    total += amount
                Next
                lines.Insert(0, New KeyValuePair(Of Long, Double)(party, -sign * total))
            End If

            Dim vchNo As String = Text(vch, "VchNo")
            If vchNo = "" Then vchNo = CStr(CLng(CompanyStore.Scalar(cn, "SELECT COUNT(*) + 1 FROM Tran1 WHERE VchType = @p0", vchType)))
            CompanyStore.Execute(cn, "INSERT INTO Tran1 (VchType, VchKind, Date, VchNo, Series, MasterCode1, MasterCode2, Value1) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7)",
                                 vchType, vch.Name.LocalName, vchDate, vchNo, If(series = "", "Main", series), party, main, Math.Round(total, 2))
            Dim vchCode As Long = cn.LastInsertRowId
            For i As Integer = 0 To lines.Count - 1
                CompanyStore.Execute(cn, "INSERT INTO Tran2 (VchCode, SrNo, RecType, MasterCode1, Value1, Date, VchType, VchNo) VALUES (@p0, @p1, 1, @p2, @p3, @p4, @p5, @p6)",
                                     vchCode, i + 1, lines(i).Key, Math.Round(lines(i).Value, 2), vchDate, vchType, vchNo)
            Next
            CompanyStore.Execute(cn, "INSERT INTO VchOtherInfo (VchCode, Narration1, Narration2) VALUES (@p0, @p1, @p2)",
                                 vchCode, Text(info, "Narration1"), Text(info, "Narration2"))
            CompanyStore.Execute(cn, "INSERT INTO VchDetail (VchCode, ItemEntries, BillSundries) VALUES (@p0, @p1, @p2)",
                                 vchCode, Outer(vch.Element("ItemEntries")), Outer(vch.Element("BillSundries")))
            tx.Commit()
            Return vchCode
        End Using
    End Function

    ''' <summary>The voucher as XML (root Sale, SaleReturn, Journal, ... as it was saved), or "" when
    ''' there is no voucher with that code.</summary>
    Public Function VoucherXml(store As CompanyStore, vchCode As Long) As String
        Using cn As SQLiteConnection = store.Connect()
            Dim head As DataTable = CompanyStore.Query(cn,
                "SELECT t.VchType, t.VchKind, t.Date, t.VchNo, t.Series, t.Value1, IFNULL(p.Name, '') AS Party, IFNULL(m.Name, '') AS Main, " &
                "IFNULL(o.Narration1, '') AS Narration1, IFNULL(o.Narration2, '') AS Narration2, IFNULL(d.ItemEntries, '') AS ItemEntries, " &
                "IFNULL(d.BillSundries, '') AS BillSundries FROM Tran1 t LEFT JOIN Master1 p ON p.Code = t.MasterCode1 " &
                "LEFT JOIN Master1 m ON m.Code = t.MasterCode2 LEFT JOIN VchOtherInfo o ON o.VchCode = t.VchCode " &
                "LEFT JOIN VchDetail d ON d.VchCode = t.VchCode WHERE t.VchCode = @p0", vchCode)
            If head.Rows.Count = 0 Then Return ""
            Dim h As DataRow = head.Rows(0)
            Dim vch As New XElement(CStr(h("VchKind")),
                New XElement("VchSeriesName", h("Series")),
                New XElement("Date", Date.ParseExact(CStr(h("Date")), "yyyy-MM-dd", Inv).ToString("dd-MM-yyyy", Inv)),
                New XElement("VchType", h("VchType")),
                New XElement("VchNo", h("VchNo")))
            If CStr(h("Party")) <> "" Then vch.Add(New XElement("MasterName1", h("Party")))
            If CStr(h("Main")) <> "" Then vch.Add(New XElement("MasterName2", h("Main")))
            vch.Add(New XElement("tmpVchCode", vchCode),
                    New XElement("tmpTotalAmt", CDbl(h("Value1")).ToString("0.00", Inv)),
                    New XElement("BillingDetails", New XElement("tmpVchCode", vchCode)),
                    New XElement("VchOtherInfoDetails", New XElement("Narration1", h("Narration1")), New XElement("Narration2", h("Narration2"))))
            If CStr(h("ItemEntries")) <> "" Then vch.Add(XElement.Parse(CStr(h("ItemEntries"))))
            If CStr(h("BillSundries")) <> "" Then vch.Add(XElement.Parse(CStr(h("BillSundries"))))
            Dim accEntries As New XElement("AccEntries")
            For Each l As DataRow In CompanyStore.Query(cn,
                    "SELECT t.SrNo, a.Name, t.Value1, IFNULL(g.Name, '') AS GroupName FROM Tran2 t JOIN Master1 a ON a.Code = t.MasterCode1 " &
                    "LEFT JOIN Master1 g ON g.Code = a.ParentGrp WHERE t.VchCode = @p0 AND t.RecType = 1 ORDER BY t.SrNo", vchCode).Rows
                Dim value As Double = CDbl(l("Value1"))
                accEntries.Add(New XElement("AccDetail",
                    New XElement("SrNo", l("SrNo")),
                    New XElement("AccountName", l("Name")),
                    New XElement("AmountType", If(value < 0, 1, 2)),
                    New XElement("AmtMainCur", Math.Abs(value).ToString("0.00", Inv)),
                    New XElement("tmpGroupName", l("GroupName"))))
            Next
            vch.Add(accEntries)
            Return vch.ToString(SaveOptions.DisableFormatting)
        End Using
    End Function

    ''' <summary>Closing balance of an account up to a date (dd-MM-yyyy), debit negative, "0.00" form.</summary>
    Public Function ClosingBalance(store As CompanyStore, accountCode As Long, asOn As String) As String
        Dim onDate As String = CompanyStore.IsoDate(asOn)
        Using cn As SQLiteConnection = store.Connect()
            If CompanyStore.Scalar(cn, "SELECT Code FROM Master1 WHERE Code = @p0 AND MasterType = @p1", accountCode, AccountType) Is Nothing Then
                Throw New InvalidOperationException("Account " & accountCode & " not found.")
            End If
            Dim sum As Object = CompanyStore.Scalar(cn, "SELECT IFNULL(SUM(Value1), 0) FROM Tran2 WHERE RecType = 1 AND MasterCode1 = @p0 AND Date <= @p1", accountCode, onDate)
            Return Math.Round(Convert.ToDouble(sum), 2).ToString("0.00", Inv)
        End Using
    End Function

    Private Function Account(cn As SQLiteConnection, name As String) As Long
        If name = "" Then Throw New FormatException("Account name missing.")
        Dim code As Long = CompanyStore.MasterCode(cn, AccountType, name)
        If code = 0 Then Throw New InvalidOperationException("Account " & name & " not found.")
        Return code
    End Function

    ''' <summary>MasterName2: an account, or a sale/purchase type (MasterType 14) posting to the
    ''' account its ParentGrp names.</summary>
    Private Function MainAccount(cn As SQLiteConnection, name As String) As Long
        Dim code As Long = CompanyStore.MasterCode(cn, AccountType, name)
        If code <> 0 OrElse name = "" Then Return Account(cn, name)
        Dim linked As Object = CompanyStore.Scalar(cn, "SELECT a.Code FROM Master1 t JOIN Master1 a ON a.Code = t.ParentGrp AND a.MasterType = @p0 " &
                                                   "WHERE t.MasterType = @p1 AND t.Name = @p2", AccountType, SalePurchaseType, name)
        If linked Is Nothing Then Throw New InvalidOperationException("Account " & name & " not found.")
        Return CLng(linked)
    End Function

    ''' <summary>The trimmed text of a child element, "" when missing.</summary>
    Private Function Text(parent As XElement, name As String) As String
        If parent Is Nothing Then Return ""
        Dim e As XElement = parent.Element(name)
        Return If(e Is Nothing, "", e.Value.Trim())
    End Function

    Private Function Number(parent As XElement, name As String) As Double
        Dim t As String = Text(parent, name)
        If t = "" Then Return 0
        Dim v As Double
        If Not Double.TryParse(t, NumberStyles.Float, Inv, v) Then Throw New FormatException(name & " is not a number: " & t)
        Return v
    End Function

    Private Function Outer(e As XElement) As String
        Return If(e Is Nothing, "", e.ToString(SaveOptions.DisableFormatting))
    End Function
End Module
