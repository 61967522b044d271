' Part of the stand-in for the Busy accounting program: creates a demo company to work on.
'   mono Busy.exe demo <folder> [company code] [company name]
' makes <folder>/<code>/company.sqlite (default Comp0001, "Demo Traders") with groups, accounts,
' items, units, bill sundries and, dated up to today, two sales, a sales return and a journal,
' posted through the same voucher code SaveVchFromXML uses. An existing company is left as it is.
Imports System.Data.SQLite
Imports System.Globalization

''' <summary>
''' Main needs the word demo and a folder as its first two arguments, and otherwise writes a usage
''' line and returns 2. It returns 0 both when it creates the company and when the company file is
''' already there. Create makes the empty store, then adds the address row, groups, voucher types,
''' accounts, a purchase type, units, items and bill sundries in one transaction, and commits it
''' before any voucher is saved. The four vouchers get their dates from d, which counts days back
''' from today and writes them as dd-MM-yyyy, so the oldest is two days back.
''' </summary>
Public Module DemoCompany
    Public Function Main(args As String()) As Integer
        If args.Length < 2 OrElse args(0) <> "demo" Then
            Console.Error.WriteLine("usage: Busy.exe demo <folder> [company code] [company name]")
            Return 2
        End If
        Dim code As String = If(args.Length > 2, args(2), "Comp0001")
        Dim name As String = If(args.Length > 3, args(3), "Demo Traders")
        If IO.File.Exists(CompanyStore.CompanyFile(args(1), code)) Then
            Console.WriteLine("Company " & code & " exists; left as it is.")
        Else
            Create(args(1), code, name, Date.Today)
            Console.WriteLine("Created company " & code & " (" & name & ") in " & CompanyStore.HostFolder(args(1)))
        End If
        Return 0
    End Function

    ''' <summary>Creates the demo company with its vouchers dated up to today.</summary>
    Public Sub Create(folder As String, code As String, name As String, today As Date)
        Dim store As CompanyStore = CompanyStore.Create(folder, code, name)
        Using cn As SQLiteConnection = store.Connect(), tx As SQLiteTransaction = cn.BeginTransaction()
            CompanyStore.Execute(cn, "UPDATE Company SET Address1 = 'Shop 4, Market Road', Address2 = 'Maharashtra', Address3 = 'India', " &
                                 "Address4 = '411001', Email = 'accounts@demo-traders.example', TelNo = '020-5550100'")
            ' Groups, with the codes the callers' queries name (102 sales, 112 bank, 118/124/125 taxes and expenses).
            For Each g In {(102, "Sales Accounts"), (103, "Purchase Accounts"), (112, "Bank Accounts"), (113, "Cash-in-hand"),
                           (116, "Sundry Debtors"), (117, "Sundry Creditors"), (118, "Duties & Taxes"),
                           (124, "Expenses (Indirect/Admn.)"), (125, "Expenses (Direct/Mfg.)")}
                CompanyStore.AddMaster(cn, g.Item1, g.Item2, Books.GroupType, 0)
            Next
            ' Voucher types with their series (122 purchase, 123 sales) and a godown.
            CompanyStore.AddMaster(cn, 122, "Purchase", 4, 0)
            CompanyStore.AddMaster(cn, 123, "Sales", 4, 0)
            CompanyStore.AddMaster(cn, 1070, "Main", 5, 122)
            CompanyStore.AddMaster(cn, 1071, "Main", 5, 123)
            CompanyStore.AddMaster(cn, 1076, "Main Store", 11, 0)
            For Each a In {("Sales", 102), ("Purchase", 103), ("State Bank", 112), ("Cash", 113), ("Sharma Traders", 116),
                           ("Gupta Stores", 116), ("Mehta Distributors", 117), ("Output GST", 118), ("Input GST", 118),
                           ("Discount", 124), ("Office Expenses", 124), ("Freight", 125)}
                CompanyStore.AddMaster(cn, 0, a.Item1, Books.AccountType, a.Item2)
            Next
            ' A purchase type posts to the account its ParentGrp names.
            CompanyStore.AddMaster(cn, 0, "Local Purchase", Books.SalePurchaseType, CompanyStore.MasterCode(cn, Books.AccountType, "Purchase"))
            For Each u In {"Nos", "Pcs"}
                CompanyStore.AddMaster(cn, 0, u, 8, 0)
            Next
            For Each i In {"Phone X1", "Charger C2"}
                CompanyStore.AddMaster(cn, 0, i, Books.ItemType, 0)
            Next
            CompanyStore.AddMaster(cn, 0, "Output GST", Books.BillSundryType, 0, 1)
            CompanyStore.AddMaster(cn, 0, "Input GST", Books.BillSundryType, 0, 1)
            CompanyStore.AddMaster(cn, 0, "Discount", Books.BillSundryType, 0, 0)
            tx.Commit()
        End Using

        Dim d As Func(Of Integer, String) = Function(daysAgo) today.AddDays(-daysAgo).ToString("dd-MM-yyyy", CultureInfo.InvariantCulture)
        Books.SaveVoucher(store, 9, XElement.Parse(
            "<Sale><VchSeriesName>Main</VchSeriesName><Date>" & d(2) & "</Date><VchNo>S-1</VchNo>" &
            "<MasterName1>Sharma Traders</MasterName1><MasterName2>Sales</MasterName2>" &
            "<VchOtherInfoDetails><Narration1>Two phones</Narration1></VchOtherInfoDetails><ItemEntries>" &
            "<ItemDetail><ItemName>Phone X1</ItemName><UnitName>Nos</UnitName><Qty>2</Qty><Price>10000</Price><MainUnitPrice>10000</MainUnitPrice>" &
            "<Amt>20000</Amt><MC>Main Store</MC><ItemSerialNoEntries><ItemSerialNoDetail><SerialNo>356938035643809</SerialNo></ItemSerialNoDetail>" &
            "<ItemSerialNoDetail><SerialNo>356938035643817</SerialNo></ItemSerialNoDetail></ItemSerialNoEntries></ItemDetail></ItemEntries>" &
            "<BillSundries><BSDetail><BSName>Output GST</BSName><PercentVal>18</PercentVal><Amt>3600</Amt></BSDetail></BillSundries></Sale>"))
        Books.SaveVoucher(store, 9, XElement.Parse(
            "<Sale><VchSeriesName>Main</VchSeriesName><Date>" & d(1) & "</Date><VchNo>S-2</VchNo>" &
            "<MasterName1>Gupta Stores</MasterName1><MasterName2>Sales</MasterName2>" &
            "<VchOtherInfoDetails><Narration1>Chargers</Narration1></VchOtherInfoDetails><ItemEntries>" &
            "<ItemDetail><ItemName>Charger C2</ItemName><UnitName>Pcs</UnitName><Qty>10</Qty><Price>250</Price><MainUnitPrice>250</MainUnitPrice>" &
            "<Amt>2500</Amt><MC>Main Store</MC><BatchEntries><BatchDetails><BatchNo>B-07</BatchNo><Qty>10</Qty><MainUnitPrice>250</MainUnitPrice>" &
            "</BatchDetails></BatchEntries></ItemDetail></ItemEntries><BillSundries>" &
            "<BSDetail><BSName>Discount</BSName><PercentVal>4</PercentVal><Amt>100</Amt></BSDetail>" &
            "<BSDetail><BSName>Output GST</BSName><PercentVal>18</PercentVal><Amt>432</Amt></BSDetail></BillSundries></Sale>"))
        Books.SaveVoucher(store, 3, XElement.Parse(
            "<SaleReturn><VchSeriesName>Main</VchSeriesName><Date>" & d(0) & "</Date><VchNo>SR-1</VchNo>" &
            "<MasterName1>Gupta Stores</MasterName1><MasterName2>Sales</MasterName2>" &
            "<VchOtherInfoDetails><Narration1>One charger back</Narration1></VchOtherInfoDetails><ItemEntries>" &
            "<ItemDetail><ItemName>Charger C2</ItemName><UnitName>Pcs</UnitName><Qty>1</Qty><Price>250</Price><Amt>250</Amt><MC>Main Store</MC></ItemDetail>" &
            "</ItemEntries><BillSundries><BSDetail><BSName>Output GST</BSName><PercentVal>18</PercentVal><Amt>45</Amt></BSDetail></BillSundries></SaleReturn>"))
        Books.SaveVoucher(store, 16, XElement.Parse(
            "<Journal><VchSeriesName>Main</VchSeriesName><Date>" & d(0) & "</Date><VchType>16</VchType><AccEntries>" &
            "<AccDetail><SrNo>1</SrNo><AccountName>Cash</AccountName><AmountType>2</AmountType><AmtMainCur>500.00</AmtMainCur></AccDetail>" &
            "<AccDetail><SrNo>2</SrNo><AccountName>Office Expenses</AccountName><AmountType>1</AmountType><AmtMainCur>500.00</AmtMainCur></AccDetail>" &
            "</AccEntries></Journal>"))
    End Sub
End Module
