' Stand-in for the program's web API (replaces the vendor's sign-in/account server at ObjConMod.ApiUrl).
' Xmpp: makes a company's chat account on the loopback prosody with
' "prosodyctl --config <cfg> register <userid> <domain> <passwd>" (creates it, or sets its password anew).
Imports System.Diagnostics

Public Module Xmpp
    Public ConfigPath As String = ""
    Public Domain As String = "localhost"

    Public ReadOnly Property Enabled As Boolean
        Get
            Return ConfigPath <> ""
        End Get
    End Property

    Public Function Register(ByVal userid As String, ByVal password As String) As Boolean
        Dim start As New ProcessStartInfo("prosodyctl", String.Join(" ", {"--config", Quote(ConfigPath), "register", Quote(userid), Quote(Domain), Quote(password)}))
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        start.RedirectStandardError = True
        Try
            Using run As Process = Process.Start(start)
                Dim errors = run.StandardError.ReadToEndAsync()
                Dim output As String = run.StandardOutput.ReadToEnd()
                If Not run.WaitForExit(60000) Then
                    run.Kill()
                    Console.WriteLine("xmpp: prosodyctl register " & userid & " timed out")
                    Return False
                End If
                Dim ok As Boolean = run.ExitCode = 0
                Console.WriteLine("xmpp: register " & userid & "@" & Domain & If(ok, " ok", " failed (" & run.ExitCode & "): " & (output & errors.Result).Trim()))
                Return ok
            End Using
        Catch ex As Exception
            Console.WriteLine("xmpp: cannot run prosodyctl: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>Quotes one argument for Mono's argument splitting (shell rules inside double quotes).</summary>
    Private Function Quote(ByVal value As String) As String
        Return """" & value.Replace("\", "\\").Replace("""", "\""").Replace("$", "\$").Replace("`", "\`") & """"
    End Function
End Module
