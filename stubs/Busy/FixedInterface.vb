' Stand-in for the Busy accounting program's COM server "Busy2L<version>.CFixedInterface".
' ElmeTro makes it with CreateObject("Busy2L" & version & ".CFixedInterface") and calls it late
' bound; here CreateObject finds the class whose ProgId attribute fits (versions 14 to 17, the
' ones the company registration offers). Companies live in SQLite files (see CompanyStore):
' OpenDB(programPath, dataPath, code) opens <dataPath>/<code>/company.sqlite, OpenCSDB(programPath,
' server, user, password, code) opens <server>/<code>/company.sqlite (the server field names a folder).
Imports System.Runtime.InteropServices

Public MustInherit Class CFixedInterface
    Private Store As CompanyStore

    Public Sub OpenDB(programPath As String, dataPath As String, compCode As String)
        Store = Open(dataPath, compCode, True)
    End Sub

    Public Sub OpenCSDB(programPath As String, server As String, user As String, password As String, compCode As String)
        Store = Open(server, compCode, False)
    End Sub

    Private Shared Function Open(folder As String, compCode As String, accessSyntax As Boolean) As CompanyStore
        Dim file As String = CompanyStore.CompanyFile(folder, compCode)
        If Not IO.File.Exists(file) Then Throw New IO.FileNotFoundException("Company " & compCode & " not found.", file)
        Return New CompanyStore(file, accessSyntax)
    End Function

    Public Sub CloseDB()
        Store = Nothing
    End Sub

    Public Sub CloseCSDB()
        Store = Nothing
    End Sub

    Private Function OpenStore() As CompanyStore
        Dim s As CompanyStore = Store
        If s Is Nothing Then Throw New InvalidOperationException("No company is open.")
        Return s
    End Function

    ''' <summary>Runs a query on the open company.</summary>
    Public Function GetRecordset(sql As String) As DAO.Recordset
        Dim s As CompanyStore = OpenStore()
        Return New DAO.Recordset(s.Query(s.ToSqlite(sql)))
    End Function

    ''' <summary>Runs a query on the open company's own data (its Company row).</summary>
    Public Function GetRecordsetFromCompanyDB(sql As String) As DAO.Recordset
        Return GetRecordset(sql)
    End Function

    Public Function ExecuteQuery(sql As String) As Boolean
        Dim s As CompanyStore = OpenStore()
        Using cn As Data.SQLite.SQLiteConnection = s.Connect()
            CompanyStore.Execute(cn, s.ToSqlite(sql))
        End Using
        Return True
    End Function

    ''' <summary>The companies on a server (a folder of company folders), 1-based, each a
    ''' collection with the keys "Code" and "Name".</summary>
    Public Function GetCompListForCS(server As String, user As String, password As String) As Collection
        Dim list As New Collection()
        For Each dir As String In IO.Directory.GetDirectories(CompanyStore.HostFolder(server)).OrderBy(Function(d) d, StringComparer.OrdinalIgnoreCase)
            Dim file As String = IO.Path.Combine(dir, CompanyStore.FileName)
            If Not IO.File.Exists(file) Then Continue For
            Dim company As New Collection()
            company.Add(IO.Path.GetFileName(dir), "Code")
            company.Add(New CompanyStore(file, False).Query("SELECT Name FROM Company").Rows(0)(0), "Name")
            list.Add(company)
        Next
        Return list
    End Function

    ''' <summary>Closing balance of an account (by its Code) on a date dd-MM-yyyy; debit negative.</summary>
    Public Function GetAccClosingBal(accountCode As String, asOn As String) As String
        Return Books.ClosingBalance(OpenStore(), CLng(accountCode), asOn)
    End Function

    Public Function GetVchXML(vchCode As String) As String
        Return Books.VoucherXml(OpenStore(), CLng(vchCode))
    End Function

    ''' <summary>Saves the masters in xml; False with the reason in err when it can't.</summary>
    Public Function SaveMasterFromXML(masterType As Integer, xml As String, ByRef err As String) As Boolean
        err = ""
        Try
            Books.SaveMasters(OpenStore(), masterType, xml)
            Return True
        Catch ex As Exception
            err = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Saves the voucher in xml; False with the reason in err when it can't.</summary>
    Public Function SaveVchFromXML(vchType As Integer, xml As String, ByRef err As String) As Boolean
        err = ""
        Try
            Books.SaveVoucher(OpenStore(), vchType, XElement.Parse(xml))
            Return True
        Catch ex As Exception
            err = ex.Message
            Return False
        End Try
    End Function
End Class

<ProgId("Busy2L14.CFixedInterface")>
Public Class CFixedInterface14
    Inherits CFixedInterface
End Class

<ProgId("Busy2L15.CFixedInterface")>
Public Class CFixedInterface15
    Inherits CFixedInterface
End Class

<ProgId("Busy2L16.CFixedInterface")>
Public Class CFixedInterface16
    Inherits CFixedInterface
End Class

<ProgId("Busy2L17.CFixedInterface")>
Public Class CFixedInterface17
    Inherits CFixedInterface
End Class
