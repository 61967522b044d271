' ApiAccess picks a registration logo from the prefix of the user ID, then logs in through
' JalroRiasLogin using either credentials already held in the form fields ZedLoginID, AuthPWD and
' JalroRiaFromCode or ones read from the SQLite corporate table. Those fields are shared form
' state: a failed stored-credential login clears them, so the next call queries the table again.
' LoadMessage fills the inbox text box from a per-user, per-receiver message file and scrolls to
' its end.
Imports System.IO
Imports FlexCell.Grid
Imports System.Data.SQLite
Imports System
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Microsoft.Office.Interop
Imports System.Web

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sale-from code held with ZedLoginID and AuthPWD; when all three are non-empty, ApiAccess
    ''' skips the database and logs in directly.
    ''' </summary>
    Dim JalroRiaFromCode As String

    Friend WithEvents btConfigVouchersJalroRias As New System.Windows.Forms.Button
    Friend WithEvents PnlJalroRiasLogin As New System.Windows.Forms.Panel

    ''' <summary>
    ''' The two prefix branches do the same steps with different images. TRUST and ZENBENOR are
    ''' tested first, so an ID such as "JALRORIA7" reaches the second branch, and an ID with neither
    ''' prefix hides the logo.
    ''' </summary>
    Private Sub ApiAccess()
        Dim AccID As String = txtUserID.Text
        Try
            ' ToUpper makes the prefix match case-insensitive, so "trust01" and "Zenbenor9" both
            ' take this branch.
            If AccID.ToUpper.StartsWith("TRUST") Or AccID.ToUpper.StartsWith("ZENBENOR") Then
                PicLogoZenbenor.Visible = True
                PicLogoZenbenor.Enabled = True
                PicLogoZenbenor.Image = My.Resources.registerjalrorias
                PicLogoZenbenor.Tag = "Register"
                ' All three values must be non-empty. On this path the logo keeps the Register
                ' image and tag set above, even when the login succeeds.
                If ZedLoginID <> "" And AuthPWD <> "" And JalroRiaFromCode <> "" Then
                    JalroRiasLogin(ZedLoginID, AuthPWD, JalroRiaFromCode)
                Else
                    btConfigVouchersJalroRias.Visible = True
                    btZedViewReport.Visible = True
                    ' Matching on both account ID and this machine's disk serial from GetHDSno
                    ' means a row saved on another machine is not found. Only the first matching
                    ' row is read.
                    sqlComm = New SQLite.SQLiteCommand("SELECT * FROM corporate WHERE AccID=@AccID and HDDSerial=@HDDSerial", ObjConMod.SqlConn)
                    sqlComm.Parameters.AddWithValue("@AccID", AccID)
                    sqlComm.Parameters.AddWithValue("@HDDSerial", ObjConMod.GetHDSno())
                    Dim xreader As SQLite.SQLiteDataReader = sqlComm.ExecuteReader()
                    ' With no stored row, the Register state set at the start of the branch stays.
                    ' Any error while setting it is ignored.
                    If Not xreader.Read Then
                        Try
                            PicLogoZenbenor.Visible = True
                            PicLogoZenbenor.Image = My.Resources.registerjalrorias
                            PicLogoZenbenor.Tag = "Register"
                        Catch ex As Exception
                        End Try
                        xreader.Close()
                    Else
                        Try
                            ' If any column is DBNull, the assignment throws, the login is skipped
                            ' and the error is shown. The tag stays "Register", and the cached
                            ' fields are cleared.
                            ZedLoginID = xreader.Item("LoginID")
                            AuthPWD = xreader.Item("Pwd")
                            ZedApiUrl = xreader.Item("APIUrl")
                            JalroRiaFromCode = xreader.Item("SaleFromCode")
                            JalroRiasLogin(ZedLoginID, AuthPWD, JalroRiaFromCode)
                            ' The logo switches to "Registered" only if JalroRiasLogin returns
                            ' without throwing.
                            PicLogoZenbenor.Image = My.Resources.registeredjalrorias
                            PicLogoZenbenor.Tag = "Registered"
                        Catch ex As Exception
                            ' Clearing the fields turns the cache test off, so the next call reads
                            ' the corporate table again instead of reusing credentials that just
                            ' failed.
                            ZedLoginID = "" : AuthPWD = "" : JalroRiaFromCode = ""
                            MsgBox(ex.Message)
                        End Try
                        xreader.Close()
                    End If
                End If
            Else
                If AccID.ToUpper.StartsWith("JALRORIA") Then
                    ' Only this branch stores an API base address in the panel's Tag.
                    PnlJalroRiasLogin.Tag = "http://qa.vendor-api.example/DemoAPI/api/user/"
                    PicLogoZenbenor.Visible = True
                    PicLogoZenbenor.Enabled = True
                    PicLogoZenbenor.Image = My.Resources.registerzedaxizsales
                    ' PictureBox1 gets the register image only for JALRORIA IDs.
                    PictureBox1.Image = My.Resources.registerzedaxizsales
                    PicLogoZenbenor.Tag = "Register"
                    ' Same cache rule as the first branch: the login happens without updating the
                    ' logo.
                    If ZedLoginID <> "" And AuthPWD <> "" And JalroRiaFromCode <> "" Then
                        JalroRiasLogin(ZedLoginID, AuthPWD, JalroRiaFromCode)
                    Else
                        btConfigVouchersJalroRias.Visible = True
                        btZedViewReport.Visible = True
                        sqlComm = New SQLite.SQLiteCommand("SELECT * FROM corporate WHERE AccID=@AccID and HDDSerial=@HDDSerial", ObjConMod.SqlConn)
                        sqlComm.Parameters.AddWithValue("@AccID", AccID)
                        sqlComm.Parameters.AddWithValue("@HDDSerial", ObjConMod.GetHDSno())
                        Dim zedreader As SQLite.SQLiteDataReader = sqlComm.ExecuteReader()
                        If Not zedreader.Read Then
                            Try
                                PicLogoZenbenor.Visible = True
                                PicLogoZenbenor.Image = My.Resources.registerzedaxizsales
                                PicLogoZenbenor.Tag = "Register"
                            Catch ex As Exception
                            End Try
                            zedreader.Close()
                        Else
                            Try
                                ZedLoginID = zedreader.Item("LoginID")
                                AuthPWD = zedreader.Item("Pwd")
                                ZedApiUrl = zedreader.Item("APIUrl")
                                JalroRiaFromCode = zedreader.Item("SaleFromCode")
                                JalroRiasLogin(ZedLoginID, AuthPWD, JalroRiaFromCode)
                                PicLogoZenbenor.Image = My.Resources.registeredzaldabexsales
                                PicLogoZenbenor.Tag = "Registered"
                            Catch ex As Exception
                                ZedLoginID = "" : AuthPWD = "" : JalroRiaFromCode = ""
                                MsgBox(ex.Message)
                            End Try
                            zedreader.Close()
                        End If
                    End If
                Else
                    ' IDs with neither prefix hide the configure button and the logo, but
                    ' btZedViewReport keeps whatever visibility it had.
                    btConfigVouchersJalroRias.Visible = False
                    PicLogoZenbenor.Visible = False
                    PicLogoZenbenor.Enabled = False
                End If
            End If
        Catch ex As Exception
            ' Catches errors not handled inside a branch, such as a failing query or reader, and
            ' shows the message.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The file path joins LocalFolder with FileNameEncode of the user ID followed by RcvrID, plus
    ''' "Message.txt". If no such file exists, the inbox text box keeps its current text.
    ''' </summary>
    Private Sub LoadMessage(ByVal RcvrID As String)
        Dim filePath As String = ObjConMod.LocalFolder & "\" & ObjConMod.FileNameEncode(txtUserID.Text & RcvrID) & "Message.txt"
        If File.Exists(filePath) Then
            Dim readFile As New StreamReader(filePath)
            Dim MLine As String = "" : Dim SLine() As String
            ' Peek returns -1 at the end of the stream, so every line is read.
            While readFile.Peek() <> -1
                Dim DMLine As String = readFile.ReadLine()
                ' Only the second field of a split line is kept. For example, "a" & ChrW(248) &
                ' "hi" & ChrW(248) & "x" adds "hi", and a line with no separator is added whole.
                SLine = DMLine.Split(ChrW(248))
                If SLine.Length > 1 Then
                    MLine = MLine & SLine(1) & vbNewLine
                Else
                    MLine = MLine & SLine(0).ToString & vbNewLine
                End If
            End While
            readFile.Close()
            txtInboxMessage.Text = MLine
            ' Moving the caret to the end and scrolling shows the last lines of the file.
            txtInboxMessage.SelectionStart = txtInboxMessage.Text.Length
            txtInboxMessage.ScrollToCaret()
        End If
    End Sub

End Class
