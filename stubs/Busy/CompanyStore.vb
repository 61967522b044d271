' Part of the stand-in for the Busy accounting program (replaces its company databases).
' One company = one SQLite file <folder>/<company code>/company.sqlite, holding the tables the
' callers' SQL reads: Company, Master1, Help1, Tran1, Tran2, VchOtherInfo (and VchDetail, the
' item and bill-sundry part of each voucher as XML). The folder is the data path (Access mode)
' or the server field (SQL-server mode) of ElmeTro's connection string.
Imports System.Data.SQLite
Imports System.Globalization
Imports System.Text.RegularExpressions

Public Class CompanyStore
    Public Const FileName As String = "company.sqlite"

    Public ReadOnly FilePath As String
    ''' <summary>True when the callers speak Access SQL (* and ? as LIKE wildcards).</summary>
    Public ReadOnly AccessSyntax As Boolean

    Public Sub New(filePath As String, accessSyntax As Boolean)
        Me.FilePath = filePath
        Me.AccessSyntax = accessSyntax
    End Sub

    ''' <summary>A folder named by the host (backslashes allowed; relative to the current directory).</summary>
    Public Shared Function HostFolder(path As String) As String
        Dim p As String = If(path, "").Trim().Replace("\"c, "/"c)
        If p = "" Then Throw New ArgumentException("No data folder given.")
        Return IO.Path.GetFullPath(p)
    End Function

    Public Shared Function CompanyFile(folder As String, compCode As String) As String
        If String.IsNullOrWhiteSpace(compCode) Then Throw New ArgumentException("No company code given.")
        Return IO.Path.Combine(HostFolder(folder), compCode.Trim(), FileName)
    End Function

    Public Function Connect() As SQLiteConnection
        Dim cn As New SQLiteConnection("Data Source=" & FilePath & ";FailIfMissing=True;Default Timeout=30")
        cn.Open()
        Return cn
    End Function

    Public Function Query(sql As String, ParamArray args() As Object) As DataTable
        Using cn As SQLiteConnection = Connect()
            Return Query(cn, sql, args)
        End Using
    End Function

    Public Shared Function Query(cn As SQLiteConnection, sql As String, ParamArray args() As Object) As DataTable
        Using cmd As SQLiteCommand = Command(cn, sql, args), da As New SQLiteDataAdapter(cmd)
            Dim t As New DataTable()
            da.Fill(t)
            Return t
        End Using
    End Function

    Public Shared Function Execute(cn As SQLiteConnection, sql As String, ParamArray args() As Object) As Integer
        Using cmd As SQLiteCommand = Command(cn, sql, args)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Public Shared Function Scalar(cn As SQLiteConnection, sql As String, ParamArray args() As Object) As Object
        Using cmd As SQLiteCommand = Command(cn, sql, args)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A command whose parameters @p0, @p1, ... take args in order.</summary>
    Private Shared Function Command(cn As SQLiteConnection, sql As String, args() As Object) As SQLiteCommand
        Dim cmd As New SQLiteCommand(sql, cn)
        For i As Integer = 0 To args.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, If(args(i), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>Creates an empty company (tables and the company row); fails if one is there.</summary>
    Public Shared Function Create(folder As String, compCode As String, companyName As String) As CompanyStore
        Dim file As String = CompanyFile(folder, compCode)
        If IO.File.Exists(file) Then Throw New InvalidOperationException("Company " & compCode & " already exists.")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
        SQLiteConnection.CreateFile(file)
        Dim store As New CompanyStore(file, True)
        Using cn As SQLiteConnection = store.Connect()
            Execute(cn, "CREATE TABLE Company (Name TEXT COLLATE NOCASE NOT NULL, Address1 TEXT DEFAULT '', Address2 TEXT DEFAULT '', " &
                    "Address3 TEXT DEFAULT '', Address4 TEXT DEFAULT '', Email TEXT DEFAULT '', TelNo TEXT DEFAULT '')")
            Execute(cn, "CREATE TABLE Master1 (Code INTEGER PRIMARY KEY, Name TEXT COLLATE NOCASE NOT NULL, MasterType INTEGER NOT NULL, " &
                    "ParentGrp INTEGER NOT NULL DEFAULT 0, I1 INTEGER NOT NULL DEFAULT 0, Notes1 TEXT NOT NULL DEFAULT '')")
            Execute(cn, "CREATE TABLE Help1 (Code INTEGER NOT NULL, NameAlias TEXT COLLATE NOCASE NOT NULL, NameOrAlias INTEGER NOT NULL)")
            Execute(cn, "CREATE TABLE Tran1 (VchCode INTEGER PRIMARY KEY AUTOINCREMENT, VchType INTEGER NOT NULL, VchKind TEXT NOT NULL, " &
                    "Date TEXT NOT NULL, VchNo TEXT NOT NULL, Series TEXT NOT NULL DEFAULT 'Main', MasterCode1 INTEGER NOT NULL DEFAULT 0, " &
                    "MasterCode2 INTEGER NOT NULL DEFAULT 0, Value1 REAL NOT NULL DEFAULT 0)")
            Execute(cn, "CREATE TABLE Tran2 (VchCode INTEGER NOT NULL, SrNo INTEGER NOT NULL, RecType INTEGER NOT NULL, MasterCode1 INTEGER NOT NULL, " &
                    "MasterCode2 INTEGER NOT NULL DEFAULT 0, Value1 REAL NOT NULL, Date TEXT NOT NULL, VchType INTEGER NOT NULL, VchNo TEXT NOT NULL, " &
                    "B1 INTEGER NOT NULL DEFAULT 0)")
            Execute(cn, "CREATE TABLE VchOtherInfo (VchCode INTEGER PRIMARY KEY, Narration1 TEXT NOT NULL DEFAULT '', Narration2 TEXT NOT NULL DEFAULT '', " &
                    "PurchaseBillNo TEXT NOT NULL DEFAULT '', PurchaseBillDate TEXT NOT NULL DEFAULT '')")
            Execute(cn, "CREATE TABLE VchDetail (VchCode INTEGER PRIMARY KEY, ItemEntries TEXT NOT NULL DEFAULT '', BillSundries TEXT NOT NULL DEFAULT '')")
            Execute(cn, "INSERT INTO Company (Name) VALUES (@p0)", companyName)
        End Using
        Return store
    End Function

    ''' <summary>Adds a master (and its Help1 name row); code 0 takes the next free code.</summary>
    Public Shared Function AddMaster(cn As SQLiteConnection, code As Long, name As String, masterType As Integer, parentGrp As Long, Optional i1 As Integer = 0) As Long
        If code = 0 Then code = Math.Max(1001L, CLng(Scalar(cn, "SELECT IFNULL(MAX(Code), 0) + 1 FROM Master1")))
        Execute(cn, "INSERT INTO Master1 (Code, Name, MasterType, ParentGrp, I1) VALUES (@p0, @p1, @p2, @p3, @p4)", code, name, masterType, parentGrp, i1)
        Execute(cn, "INSERT INTO Help1 (Code, NameAlias, NameOrAlias) VALUES (@p0, @p1, 1)", code, name)
        Return code
    End Function

    ''' <summary>The code of the master of that type and name, or 0.</summary>
    Public Shared Function MasterCode(cn As SQLiteConnection, masterType As Integer, name As String) As Long
        Dim v As Object = Scalar(cn, "SELECT Code FROM Master1 WHERE MasterType = @p0 AND Name = @p1", masterType, name.Trim())
        Return If(v Is Nothing, 0L, CLng(v))
    End Function

    ' ---- The callers' SQL (Access or SQL-server style) made fit for SQLite ----

    Private Shared ReadOnly HashDate As New Regex("#([^#]*)#")
    Private Shared ReadOnly UCaseCall As New Regex("\bucase\s*\(", RegexOptions.IgnoreCase)
    Private Shared ReadOnly LikeEnd As New Regex("\blike\s*$", RegexOptions.IgnoreCase)
    Private Shared ReadOnly DayMonYear As New Regex("^\d{1,2}-[A-Za-z]{3}-\d{4}$")
    Private Shared ReadOnly SelectTop As New Regex("\bselect\s+(top\s+(\d+))\s", RegexOptions.IgnoreCase)

    ''' <summary>Rewrites what SQLite lacks: #date# and 'dd-MMM-yyyy' dates (to 'yyyy-MM-dd', as
    ''' the tables keep them), ucase(), Access LIKE wildcards, and SELECT TOP n (to LIMIT n).</summary>
    Public Function ToSqlite(sql As String) As String
        Dim parts As List(Of String) = SplitLiterals(sql)
        For i As Integer = 0 To parts.Count - 1
            If parts(i).StartsWith("'") Then
                Dim text As String = parts(i).Substring(1, parts(i).Length - 2)
                If DayMonYear.IsMatch(text) Then
                    parts(i) = "'" & IsoDate(text) & "'"
                ElseIf AccessSyntax AndAlso i > 0 AndAlso LikeEnd.IsMatch(parts(i - 1)) Then
                    parts(i) = "'" & text.Replace("*"c, "%"c).Replace("?"c, "_"c) & "'"
                End If
            Else
                parts(i) = HashDate.Replace(parts(i), Function(m) "'" & IsoDate(m.Groups(1).Value) & "'")
                parts(i) = UCaseCall.Replace(parts(i), "upper(")
            End If
        Next
        Dim result As String = String.Concat(parts)
        Do
            Dim masked As String = MaskLiterals(result)
            Dim m As Match = SelectTop.Match(masked)
            If Not m.Success Then Exit Do
            ' The TOP's select ends where its bracket closes, or at the end.
            Dim depth As Integer = 0
            Dim e As Integer = m.Index + m.Length
            Do While e < masked.Length
                If masked(e) = "("c Then depth += 1
                If masked(e) = ")"c Then
                    If depth = 0 Then Exit Do
                    depth -= 1
                End If
                e += 1
            Loop
            result = result.Insert(e, " LIMIT " & m.Groups(2).Value & " ")
            result = result.Remove(m.Groups(1).Index, m.Groups(1).Length)
        Loop
        Return result
    End Function

    ''' <summary>The SQL cut into plain runs and quoted literals (quotes kept; '' stays inside).</summary>
    Private Shared Function SplitLiterals(sql As String) As List(Of String)
        Dim parts As New List(Of String)
        Dim start As Integer = 0
        Dim i As Integer = 0
        Do While i < sql.Length
            If sql(i) = "'"c Then
                If i > start Then parts.Add(sql.Substring(start, i - start))
                Dim j As Integer = i + 1
                Do While j < sql.Length
                    If sql(j) = "'"c Then
                        If j + 1 < sql.Length AndAlso sql(j + 1) = "'"c Then j += 1 Else Exit Do
                    End If
                    j += 1
                Loop
                If j >= sql.Length Then Throw New ArgumentException("Unclosed quote in SQL: " & sql)
                parts.Add(sql.Substring(i, j - i + 1))
                i = j + 1
                start = i
            Else
                i += 1
            End If
        Loop
        If start < sql.Length Then parts.Add(sql.Substring(start))
        Return parts
    End Function

    Private Shared Function MaskLiterals(sql As String) As String
        Return String.Concat(SplitLiterals(sql).Select(
            Function(p) If(p.StartsWith("'"), "'" & New String("x"c, p.Length - 2) & "'", p)))
    End Function

    Private Shared ReadOnly DateForms As String() = {"d-MMM-yyyy", "d-M-yyyy", "M/d/yyyy", "yyyy-M-d", "yyyyMMdd"}

    ''' <summary>A date as the tables keep it (yyyy-MM-dd) from the forms callers send.</summary>
    Public Shared Function IsoDate(text As String) As String
        Dim d As Date
        If Not Date.TryParseExact(text.Trim(), DateForms, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
            Throw New FormatException("Not a date: " & text)
        End If
        Return d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function
End Class
