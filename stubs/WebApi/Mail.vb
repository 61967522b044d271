' Stand-in for the program's web API (replaces the vendor's sign-in/account server at ObjConMod.ApiUrl).
' Mail: what the real service would e-mail (OTPs, passwords, IDs, API keys, notifications) is appended
' to a log file instead, one line each: "time | to | subject | text".
Public Module Mail
    Public LogPath As String = "webapi-mail.log"

    Public Sub Send(ByVal toAddress As String, ByVal subject As String, ByVal text As String)
        File.AppendAllText(LogPath, String.Format("{0:yyyy-MM-dd HH:mm:ss} | {1} | {2} | {3}{4}", DateTime.Now, toAddress, subject, text, Environment.NewLine))
    End Sub
End Module
