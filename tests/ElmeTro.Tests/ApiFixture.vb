Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Starts the web API stand-in (stubs/WebApi) on a free loopback port with a fresh data file seeded
''' from its seed.json, and points the program's ObjConMod.ApiUrl at it.
''' </summary>
Public Class ApiFixture
    Implements IDisposable
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "elmetro-api-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Url As String
    Private ReadOnly server As Process

    Public Sub New()
        Directory.CreateDirectory(Folder)
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "WebApi.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """ --data """ & Path.Combine(Folder, "data.json") & """ --port " & port & " --probe-port 0")
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        server = Process.Start(info)
        server.StandardOutput.ReadLine()
        Url = "http://127.0.0.1:" & port & "/traveller.aspx"
        ElmeTro.ObjConMod.ApiUrl = Url
    End Sub

    ''' <summary>The text the stand-in wrote to its mail log (OTPs and the like).</summary>
    Public Function MailLog() As String
        Dim file As String = Path.Combine(Folder, "webapi-mail.log")
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    ''' <summary>The text of the last mail of that subject to that address in the mail log.</summary>
    Public Function LastMail(ByVal address As String, ByVal subject As String) As String
        Dim found As Text.RegularExpressions.MatchCollection = Text.RegularExpressions.Regex.Matches(MailLog(), Text.RegularExpressions.Regex.Escape(address) & " \| " & Text.RegularExpressions.Regex.Escape(subject) & " \| (.*)")
        Return found(found.Count - 1).Groups(1).Value.Trim()
    End Function

    ''' <summary>Puts the partner in the company's roster (ObjConMod.dtRoaster) once, with the columns the windows read.</summary>
    Friend Shared Sub AddPartner(ByVal company As String, ByVal partner As String, ByVal name As String)
        Dim roster As DataTable = ElmeTro.ObjConMod.dtRoaster
        For Each col As String In {"LedgerID", "CompanyID", "LedgerName", "Software", "IsApi", "MobileNo", "RegID"}
            If Not roster.Columns.Contains(col) Then roster.Columns.Add(col)
        Next
        If roster.Select("CompanyID='" & company & "' and LedgerID='" & partner & "'").Length = 0 Then
            Dim row As DataRow = roster.NewRow()
            row("LedgerID") = partner : row("CompanyID") = company : row("LedgerName") = name
            roster.Rows.Add(row)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            server.Kill()
        Catch ex As Exception
        End Try
    End Sub
End Class
