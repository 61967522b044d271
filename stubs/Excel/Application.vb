' Stand-in for Excel (Microsoft.Office.Interop.Excel), a host program that can't be had here.
' It offers only what ObjConMod's GridExportToExcel and ExportToExcel call: a workbook with one
' sheet whose Cells(row, col) hold values, and SaveAs, which writes the cells to the named file
' in a form spreadsheet programs open: an Office Open XML workbook for a ".xlsx" name, comma
' separated values for ".csv", and an XML Spreadsheet 2003 file for any other name (".xls").
Imports System.Globalization
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Xml
Imports System.Xml.Linq

''' <summary>The spreadsheet program: holds the open workbooks.</summary>
Public Class Application
    Public ReadOnly Property Workbooks As Workbooks

    Public Sub New()
        Workbooks = New Workbooks(Me)
    End Sub

    ''' <summary>The workbook added last (Nothing when none is open).</summary>
    Public Property ActiveWorkbook As Workbook

    ''' <summary>Whether Excel asks before it drops unsaved work; nothing here asks, so it is only kept.</summary>
    Public Property DisplayAlerts As Boolean = True

    ''' <summary>Ends the program; open workbooks are dropped unsaved.</summary>
    Public Sub Quit()
        Workbooks.Close()
    End Sub
End Class

Public Class ApplicationClass
    Inherits Application
End Class

Public Class Workbooks
    Private ReadOnly app As Application
    Private ReadOnly open As New List(Of Workbook)

    Friend Sub New(app As Application)
        Me.app = app
    End Sub

    ''' <summary>Opens a new workbook with one empty sheet and makes it the active workbook.</summary>
    Public Function Add(Optional template As Object = Nothing) As Workbook
        ' The template argument is ignored, unlike Excel, which bases the new workbook on the
        ' named template file or sheet-type constant.
        Dim book As New Workbook()
        open.Add(book)
        app.ActiveWorkbook = book
        Return book
    End Function

    Public Sub Close()
        open.Clear()
        app.ActiveWorkbook = Nothing
    End Sub
End Class

''' <summary>
''' Only xlNoChange is defined here, while Excel's enumeration also has xlShared and xlExclusive.
''' </summary>
Public Enum XlSaveAsAccessMode
    xlNoChange = 1
End Enum

Public Class Workbook
    Private ReadOnly sheet As New Worksheet()

    ''' <summary>The workbook's (only) sheet.</summary>
    Public ReadOnly Property ActiveSheet As Object
        Get
            Return sheet
        End Get
    End Property

    ''' <summary>Writes the sheet to Filename; the other arguments are accepted and not needed.</summary>
    Public Sub SaveAs(Filename As Object, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing,
                      Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing,
                      Optional CreateBackup As Object = Nothing, Optional AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange,
                      Optional ConflictResolution As Object = Nothing, Optional AddToMru As Object = Nothing,
                      Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing,
                      Optional Local As Object = Nothing)
        Dim path = CStr(Filename)
        ' The file form follows the extension alone and FileFormat is ignored, unlike Excel, where
        ' FileFormat chooses the form written.
        Select Case IO.Path.GetExtension(path).ToLowerInvariant()
            Case ".xlsx"
                SheetFiles.WriteXlsx(sheet, path)
            Case ".csv"
                SheetFiles.WriteCsv(sheet, path)
            Case Else
                SheetFiles.WriteXmlSpreadsheet(sheet, path)
        End Select
    End Sub
End Class

Public Class Worksheet
    Friend ReadOnly Values As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, Object))

    Public ReadOnly Property Cells As Range
        Get
            Return New Range(Me)
        End Get
    End Property
End Class

''' <summary>The cells of a sheet; Item(row, col) (from 1) reads or sets one cell's value.</summary>
Public Class Range
    Private ReadOnly sheet As Worksheet

    Friend Sub New(sheet As Worksheet)
        Me.sheet = sheet
    End Sub

    ''' <summary>
    ''' Item reads and writes the cell's value itself, unlike Excel, where it returns a one-cell
    ''' Range whose default Value property holds the value.
    ''' </summary>
    Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
        Get
            Dim row As SortedDictionary(Of Integer, Object) = Nothing
            Dim value As Object = Nothing
            If sheet.Values.TryGetValue(CInt(RowIndex), row) Then row.TryGetValue(CInt(ColumnIndex), value)
            Return value
        End Get
        Set(value As Object)
            ' Both indexes must convert to integers, so a column letter such as "A", which Excel
            ' accepts, throws here.
            Dim r = CInt(RowIndex), c = CInt(ColumnIndex)
            If r < 1 OrElse c < 1 Then Throw New ArgumentOutOfRangeException(NameOf(RowIndex), "Rows and columns count from 1.")
            Dim row As SortedDictionary(Of Integer, Object) = Nothing
            If Not sheet.Values.TryGetValue(r, row) Then
                row = New SortedDictionary(Of Integer, Object)
                sheet.Values(r) = row
            End If
            row(c) = value
        End Set
    End Property
End Class

''' <summary>Writes a sheet's cells in the file forms SaveAs offers. Numbers stay numbers; all else is text.</summary>
Friend Module SheetFiles
    ''' <summary>
    ''' A Date or Boolean counts as text here, whereas Excel keeps a Date as a date value and a
    ''' Boolean as a logical TRUE or FALSE.
    ''' </summary>
    Private Function IsNumber(value As Object) As Boolean
        Return TypeOf value Is Integer OrElse TypeOf value Is Long OrElse TypeOf value Is Short OrElse
            TypeOf value Is Double OrElse TypeOf value Is Single OrElse TypeOf value Is Decimal
    End Function

    Private Function NumberText(value As Object) As String
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    Sub WriteCsv(sheet As Worksheet, path As String)
        Dim text As New StringBuilder()
        Dim lastRow = 0
        For Each row In sheet.Values
            For skipped = lastRow + 1 To row.Key - 1
                text.Append(vbCrLf)
            Next
            Dim lastCol = 1
            For Each cell In row.Value
                text.Append(","c, cell.Key - lastCol)
                lastCol = cell.Key
                Dim value = If(IsNumber(cell.Value), NumberText(cell.Value), Convert.ToString(cell.Value))
                If value.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then value = """" & value.Replace("""", """""") & """"
                text.Append(value)
            Next
            text.Append(vbCrLf)
            lastRow = row.Key
        Next
        File.WriteAllText(path, text.ToString(), New UTF8Encoding(True))
    End Sub

    Sub WriteXmlSpreadsheet(sheet As Worksheet, path As String)
        Dim ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
        Dim rows = From row In sheet.Values
                   Select New XElement(ss + "Row", New XAttribute(ss + "Index", row.Key),
                       From cell In row.Value
                       Select New XElement(ss + "Cell", New XAttribute(ss + "Index", cell.Key),
                           New XElement(ss + "Data", New XAttribute(ss + "Type", If(IsNumber(cell.Value), "Number", "String")),
                               If(IsNumber(cell.Value), NumberText(cell.Value), Convert.ToString(cell.Value)))))
        Dim book As New XElement(ss + "Workbook", New XAttribute(XNamespace.Xmlns + "ss", ss.NamespaceName), New XAttribute("xmlns", ss.NamespaceName),
            New XElement(ss + "Worksheet", New XAttribute(ss + "Name", "Sheet1"), New XElement(ss + "Table", rows)))
        Using stream = File.Create(path)
            Save(stream, New XDocument(New XDeclaration("1.0", "UTF-8", Nothing), New XProcessingInstruction("mso-application", "progid=""Excel.Sheet"""), book))
        End Using
    End Sub

    Sub WriteXlsx(sheet As Worksheet, path As String)
        Const rel = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
        Const main = "http://schemas.openxmlformats.org/spreadsheetml/2006/main"
        Const office = "application/vnd.openxmlformats-officedocument.spreadsheetml."
        ' An existing file is replaced without asking, whereas Excel with DisplayAlerts on asks
        ' before overwriting.
        If File.Exists(path) Then File.Delete(path)
        Using zip = ZipFile.Open(path, ZipArchiveMode.Create)
            Part(zip, "[Content_Types].xml",
                 <Types xmlns="http://schemas.openxmlformats.org/package/2006/content-types">
                     <Default Extension="rels" ContentType="application/vnd.openxmlformats-package.relationships+xml"/>
                     <Default Extension="xml" ContentType="application/xml"/>
                     <Override PartName="/xl/workbook.xml" ContentType=<%= office & "sheet.main+xml" %>/>
                     <Override PartName="/xl/worksheets/sheet1.xml" ContentType=<%= office & "worksheet+xml" %>/>
                 </Types>)
            Part(zip, "_rels/.rels",
                 <Relationships xmlns="http://schemas.openxmlformats.org/package/2006/relationships">
                     <Relationship Id="rId1" Type=<%= rel & "/officeDocument" %> Target="xl/workbook.xml"/>
                 </Relationships>)
            Part(zip, "xl/_rels/workbook.xml.rels",
                 <Relationships xmlns="http://schemas.openxmlformats.org/package/2006/relationships">
                     <Relationship Id="rId1" Type=<%= rel & "/worksheet" %> Target="worksheets/sheet1.xml"/>
                 </Relationships>)
            Part(zip, "xl/workbook.xml",
                 <workbook xmlns="http://schemas.openxmlformats.org/spreadsheetml/2006/main"
                     xmlns:r="http://schemas.openxmlformats.org/officeDocument/2006/relationships">
                     <sheets><sheet name="Sheet1" sheetId="1" r:id="rId1"/></sheets>
                 </workbook>)
            Dim data As XNamespace = main
            Dim rows = From row In sheet.Values
                       Select New XElement(data + "row", New XAttribute("r", row.Key),
                           From cell In row.Value Select XlsxCell(data, CellName(row.Key, cell.Key), cell.Value))
            Part(zip, "xl/worksheets/sheet1.xml",
                 New XElement(data + "worksheet", New XElement(data + "sheetData", rows)))
        End Using
    End Sub

    Private Function XlsxCell(data As XNamespace, name As String, value As Object) As XElement
        If IsNumber(value) Then
            Return New XElement(data + "c", New XAttribute("r", name), New XElement(data + "v", NumberText(value)))
        End If
        Return New XElement(data + "c", New XAttribute("r", name), New XAttribute("t", "inlineStr"),
                            New XElement(data + "is", New XElement(data + "t", New XAttribute(XNamespace.Xml + "space", "preserve"), Convert.ToString(value))))
    End Function

    ''' <summary>"A1"-style name of cell (row, col).</summary>
    Function CellName(row As Integer, col As Integer) As String
        Dim letters = ""
        While col > 0
            Dim digit = (col - 1) Mod 26
            letters = ChrW(AscW("A"c) + digit) & letters
            col = (col - 1) \ 26
        End While
        Return letters & CStr(row)
    End Function

    Private Sub Part(zip As ZipArchive, name As String, content As XElement)
        Using stream = zip.CreateEntry(name).Open()
            Save(stream, New XDocument(New XDeclaration("1.0", "UTF-8", "yes"), content))
        End Using
    End Sub

    ' UTF-8 without a byte order mark.
    Private Sub Save(stream As Stream, doc As XDocument)
        Using w = XmlWriter.Create(stream, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False), .Indent = True})
            doc.Save(w)
        End Using
    End Sub
End Module
