Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Xunit

''' <summary>
''' The jobs that run on the outside components' stand-ins (Excel, MSXML2, FlexCell grid, drive serial),
''' each through the program's own code.
''' </summary>
Public Class ComponentTests
    Implements IDisposable
    ''' <summary>
    ''' Each test gets its own folder, and Dispose deletes it recursively without catching errors.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "elmetro-comp-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(folder)
    End Sub

    ' Answers the save dialog the program opens next: types fileName and presses Save, or presses
    ' Cancel when fileName is Nothing. The timer runs in the dialog's own message loop.
    Private Shared Sub AnswerSaveDialog(fileName As String)
        ' The timer must start before the program opens its dialog. Its ticks then run inside the
        ' dialog's modal loop.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                For Each dialog As Form In Application.OpenForms
                    Dim buttons = dialog.Controls.OfType(Of Button)()
                    Dim save = buttons.FirstOrDefault(Function(b) b.Text = "Save")
                    ' Only a form with a Save button counts as the dialog.
                    If save Is Nothing Then Continue For
                    ' The timer is stopped before any click, so the dialog is answered only once.
                    timer.Stop()
                    If fileName Is Nothing Then
                        buttons.First(Function(b) b.Text = "Cancel").PerformClick()
                    Else
                        ' The file-name box is taken as the first control whose type is exactly
                        ' ComboBox in DropDown style; an exact type match skips ComboBox
                        ' subclasses.
                        dialog.Controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                        save.PerformClick()
                    End If
                    ' Returns right after the click, so OpenForms is not iterated further after
                    ' the dialog closes.
                    Return
                Next
            End Sub
        timer.Start()
    End Sub

    ' The rows of the sheet written to file: each row's cell texts in column order.
    Private Shared Function SheetRows(file As String) As List(Of String())
        Dim ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
        ' Reads each Row of the XML Spreadsheet namespace as the values of its Cell elements, in
        ' document order.
        Return XDocument.Load(file).Descendants(ss + "Row").Select(Function(r) r.Elements(ss + "Cell").Select(Function(c) c.Value).ToArray()).ToList()
    End Function

    <Fact>
    Public Sub ExportToExcelWritesHeaderAndItemsWithoutHiddenColumns()
        Dim lv As New ListView()
        lv.Columns.Add("Party", 100)
        ' A zero-width column counts as hidden and is left out, so only Party and Amount are
        ' exported.
        lv.Columns.Add("Key", 0)
        lv.Columns.Add("Amount", 80)
        lv.Items.Add(New ListViewItem({"Acme", "k1", "1180.00"}))
        lv.Items.Add(New ListViewItem({"Bolt & Co", "k2", "25.50"}))
        Dim status As New Label()
        Dim file = Path.Combine(folder, "list.xls")
        AnswerSaveDialog(file)
        Assert.True(ElmeTro.ObjConMod.ExportToExcel(lv, status))
        Assert.Equal("Exported to " & file, status.Text)
        Dim rows = SheetRows(file)
        Assert.Equal({"Party", "Amount"}, rows(0))
        Assert.Equal({"Acme", "1180.00"}, rows(1))
        ' "Bolt & Co" comes back unchanged, showing the ampersand is escaped in the file and read
        ' back as text.
        Assert.Equal({"Bolt & Co", "25.50"}, rows(2))
        Assert.Equal(3, rows.Count)
    End Sub

    <Fact>
    Public Sub ExportToExcelCancelledWritesNothing()
        Dim lv As New ListView()
        lv.Columns.Add("Party", 100)
        lv.Items.Add("Acme")
        Dim status As New Label With {.Text = "idle"}
        ' Pressing Cancel makes the export return False, leaves the status text alone and writes
        ' no file.
        AnswerSaveDialog(Nothing)
        Assert.False(ElmeTro.ObjConMod.ExportToExcel(lv, status))
        Assert.Equal("idle", status.Text)
        Assert.Empty(Directory.GetFiles(folder))
    End Sub

    ' A Tally voucher register answer, as the program keeps it with an invoice (FrmNewInvoice).
    Private Const Fields As String = "LEDGERNAME,DATE,AMOUNT,NARRATION,GUID,VOUCHERNUMBER,PARENT"
    Private Const Answer As String =
        "<ENVELOPE><BODY><IMPORTDATA><REQUESTDATA><TALLYMESSAGE>" &
        "<VOUCHER REMOTEID=""g-1"" ACTION=""Create""><DATE>20240401</DATE><GUID>g-1</GUID><NARRATION>Bolts</NARRATION>" &
        "<REFERENCE>R7</REFERENCE><VOUCHERNUMBER>S-1</VOUCHERNUMBER><MASTERID>42</MASTERID>" &
        "<LEDGERENTRIES.LIST><LEDGERNAME>Acme</LEDGERNAME><AMOUNT>-1180.00</AMOUNT></LEDGERENTRIES.LIST>" &
        "<LEDGERENTRIES.LIST><LEDGERNAME>GST 18%</LEDGERNAME><BASICRATEOFINVOICETAX.LIST><BASICRATEOFINVOICETAX>18</BASICRATEOFINVOICETAX>" &
        "</BASICRATEOFINVOICETAX.LIST><AMOUNT>180.00</AMOUNT></LEDGERENTRIES.LIST>" &
        "<ALLINVENTORYENTRIES.LIST><STOCKITEMNAME>Bolt</STOCKITEMNAME><ACTUALQTY> 10 Nos</ACTUALQTY><RATE>100.00/Nos</RATE><AMOUNT>1000.00</AMOUNT>" &
        "<ACCOUNTINGALLOCATIONS.LIST><LEDGERNAME>Sales</LEDGERNAME></ACCOUNTINGALLOCATIONS.LIST></ALLINVENTORYENTRIES.LIST>" &
        "</VOUCHER></TALLYMESSAGE></REQUESTDATA></IMPORTDATA></BODY></ENVELOPE>"

    <Fact>
    Public Sub GetSingleSalesVchAllParsesAKeptTallyAnswer()
        Dim dt As New DataTable()
        Dim strout As String = ""
        ' The kept answer is passed as the last argument, so the voucher is parsed from that text.
        Assert.True(ElmeTro.ObjConMod.GetSingleSalesVchAll("Co", Fields, "Sales", "127.0.0.1:9000", "", dt, strout, "g-1", Answer))
        Dim row = dt.Rows.Cast(Of DataRow)().Single()
        Assert.Equal("Acme", row("LEDGERNAME"))
        ' The party's -1180.00 becomes "1180": the sign and trailing zeros are dropped.
        Assert.Equal("1180", row("AMOUNT"))
        ' The reference is appended to the narration after ÿ as "Reference No:R7".
        Assert.Equal("BoltsÿReference No:R7", row("NARRATION"))
        Assert.Equal("", row("PARENT"))              ' asked of Tally, which the licence check refuses
        Assert.Equal("GST 18%,", row("TAXNAME"))
        Assert.Equal("18,", row("TAXRATE"))
        Assert.Equal("Bolt,", row("ITEM"))
        ' " 10 Nos" is split into quantity 10 and unit Nos, and the rate keeps the part before
        ' "/Nos". Each list field ends with a comma, one entry per item or tax line.
        Assert.Equal("10,", row("QTY"))
        Assert.Equal("Nos,", row("UNIT"))
        Assert.Equal("100.00,", row("RATE"))
        Assert.Equal("Sales", row("SALESLEDGER"))
        Assert.Equal("42", row("MASTERID"))
    End Sub

    <Fact>
    Public Sub GetSingleSalesVchAllFailsOnAVoucherWithoutGuid()
        Dim dt As New DataTable()
        Dim strout As String = ""
        ' Without a GUID the call fails with the Tally message and adds no row.
        Assert.False(ElmeTro.ObjConMod.GetSingleSalesVchAll("Co", Fields, "Sales", "127.0.0.1:9000", "", dt, strout, "g-1", Answer.Replace("<GUID>g-1</GUID>", "")))
        Assert.Equal("Tally and Selected Company should be open. Please Check Again.", strout)
        Assert.Equal(0, dt.Rows.Count)
    End Sub

    <Fact>
    Public Sub GetSingleSalesVchAllFailsOnAnAnswerCutShort()
        Dim dt As New DataTable()
        Dim strout As String = ""
        ' The first 200 characters are not well-formed XML, so strout begins "Parse Error".
        Assert.False(ElmeTro.ObjConMod.GetSingleSalesVchAll("Co", Fields, "Sales", "127.0.0.1:9000", "", dt, strout, "g-1", Answer.Substring(0, 200)))
        Assert.StartsWith("Parse Error", strout)
        Assert.Equal(0, dt.Rows.Count)
    End Sub

    <Fact>
    Public Sub GetSingleSalesVchAllGivesEachItemItsOwnGodown()
        ' Builds two inventory entries from the one in Answer, each with a godown in a batch
        ' allocation before its accounting allocation.
        Dim first As Integer = Answer.IndexOf("<ALLINVENTORYENTRIES.LIST>")
        Dim entry As String = Answer.Substring(first, Answer.IndexOf("</VOUCHER>") - first)
        Dim batch As String = "<BATCHALLOCATIONS.LIST><GODOWNNAME>{0}</GODOWNNAME></BATCHALLOCATIONS.LIST><ACCOUNTINGALLOCATIONS.LIST>"
        Dim twoItems As String = Answer.Replace(entry, entry.Replace("<ACCOUNTINGALLOCATIONS.LIST>", String.Format(batch, "Shop")) &
                                                      entry.Replace("<ACCOUNTINGALLOCATIONS.LIST>", String.Format(batch, "Main Store")))
        Dim dt As New DataTable()
        Dim strout As String = ""
        Assert.True(ElmeTro.ObjConMod.GetSingleSalesVchAll("Co", Fields, "Sales", "127.0.0.1:9000", "", dt, strout, "g-1", twoItems))
        ' Each item's godowns end with ",", and items are separated by "þ,": "Shop,þ,Main
        ' Store,þ,".
        Assert.Equal("Shop,þ,Main Store,þ,", dt.Rows(0)("GODOWNNAME"))
    End Sub

    <Fact>
    Public Sub ConverToEncodeEscapesTheAmpersandAndKeepsDots()
        ' Only the ampersand becomes &amp;, and dots are kept.
        Assert.Equal("Sharma &amp; Sons Pvt. Ltd. 2.5mm", ElmeTro.ObjConMod.ConverToEncode("Sharma & Sons Pvt. Ltd. 2.5mm"))
    End Sub


    <Fact>
    Public Sub FillGridShowsHeaderSnoAndCellsAndReplacesEarlierRows()
        Dim dt As New DataTable()
        dt.Columns.Add("Party")
        dt.Columns.Add("Amount")
        dt.Rows.Add("Acme", "10")
        dt.Rows.Add("Bolt", "20")
        dt.Rows.Add("Crane", "30")
        Dim grid As New FlexCell.Grid With {.Width = 500}
        ElmeTro.ObjConMod.FillGrid(dt, grid)
        ' Three data rows plus the header give 4 rows. Two columns plus the serial-number column
        ' give 3.
        Assert.Equal(4, grid.Rows)
        Assert.Equal(3, grid.Cols)
        Assert.Equal({"", "Party", "Amount"}, {grid.Cell(0, 0).Text, grid.Cell(0, 1).Text, grid.Cell(0, 2).Text})
        Assert.Equal({"3", "Crane", "30"}, {grid.Cell(3, 0).Text, grid.Cell(3, 1).Text, grid.Cell(3, 2).Text})
        Assert.Equal(50, grid.Column(1).Width)
        dt.Rows.RemoveAt(0)
        dt.Rows.RemoveAt(0)
        ' A second fill replaces the earlier rows, and the serial numbers start again at 1.
        ElmeTro.ObjConMod.FillGrid(dt, grid)
        Assert.Equal(2, grid.Rows)
        Assert.Equal({"1", "Crane"}, {grid.Cell(1, 0).Text, grid.Cell(1, 1).Text})
    End Sub

    <Fact>
    Public Sub GridExportToExcelWritesEveryCellOfTheGrid()
        Dim dt As New DataTable()
        dt.Columns.Add("Party")
        dt.Rows.Add("Acme")
        Dim grid As New FlexCell.Grid()
        ElmeTro.ObjConMod.FillGrid(dt, grid)
        Dim file = Path.Combine(folder, "grid.xls")
        AnswerSaveDialog(file)
        ' The export includes the header row and the serial-number column.
        Assert.True(ElmeTro.ObjConMod.GridExportToExcel(grid, New Label()))
        Dim rows = SheetRows(file)
        Assert.Equal({"", "Party"}, rows(0))
        Assert.Equal({"1", "Acme"}, rows(1))
        Assert.Equal(2, rows.Count)
    End Sub

    <Fact>
    Public Sub GetHDSnoGivesTheSameSerialTwice()
        Dim serial = ElmeTro.ObjConMod.GetHDSno()
        ' The serial has only digits with no leading zero, and it is the same on both calls.
        Assert.Matches("^[1-9][0-9]*$", serial)
        Assert.Equal(serial, ElmeTro.ObjConMod.GetHDSno())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(folder, True)
    End Sub
End Class
