Imports System.Threading

Public Class autoupdate2

#Region "Delegate"
    ''' <summary>
    ''' Delegates used to post label updates back to the UI thread through BeginInvoke when the
    ''' caller runs on another thread.
    ''' </summary>
    Private Delegate Sub ShowUpdateStatus_Delegate(ByVal StrStatus As String)
    Private Delegate Sub VersionChange_Delegate(ByVal StrStatus As String)
#End Region

#Region "Sub Functions"
    ''' <summary>
    ''' Pumps pending window messages before setting the status label, then blocks the calling
    ''' thread for 200 ms so each status stays visible before the next one replaces it.
    ''' </summary>
    Private Sub ShowUpdateStatus(ByVal StrStatus As String)
        Application.DoEvents()
        Me.lblUpdateStatus.Text = StrStatus
        Thread.Sleep(200)
    End Sub

    ''' <summary>
    ''' Same pattern as ShowUpdateStatus, applied to the version label.
    ''' </summary>
    Private Sub VersionChange(ByVal StrStatus As String)
        Application.DoEvents()
        Me.lblVersion.Text = StrStatus
        Thread.Sleep(200)
    End Sub
#End Region

#Region "Laod Event"
    ''' <summary>
    ''' Shows the installed version, then asks the server for the latest one. Splash is shown and
    ''' this form closed whenever no update starts: offline, a non-OK response, no newer version, an
    ''' optional update the user declines, or any exception.
    ''' </summary>
    Private Sub autoupdate2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.lblVersion.Text = "Current Version : " & ObjConMod.AccVersion
            ' The numeric version code is kept in Tag so it can be compared later against the
            ' server's vcode.
            Me.lblVersion.Tag = ObjConMod.VersionCode
            Call ModSocket.SocketMain()

            If ObjConMod.IsInternetOn() = True Then
                If Me.lblVersion.InvokeRequired Then
                    Dim txt_delegate As New VersionChange_Delegate(AddressOf VersionChange)
                    Me.lblVersion.BeginInvoke(txt_delegate, Me.lblVersion.Text)
                Else
                    VersionChange(Me.lblVersion.Text)
                End If

                ' The request is encrypted before posting, and the response is decrypted with the
                ' same key before being parsed as JSON.
                Dim strRequest As String = "{""reqtype"":""getversion""}"
                Dim strResponse As String = ObjConMod.GetWebData(ObjConMod.EncryptWithKey(strRequest, "YOUR_ENCRYPTION_KEY"), ObjConMod.ApiUrl)
                Dim xmlReq As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(ObjConMod.DecryptWithKey(strResponse, "YOUR_ENCRYPTION_KEY"))
                Dim UStatus As String = xmlReq.SelectToken("response").ToString

                ' ToString on a JSON string token keeps its quotes, so they are trimmed first. For
                ' example, "ok" with quotes becomes OK and matches.
                If UStatus.Trim(""""c).ToUpper = "OK" Then
                    Dim VersionCode As Integer = Val(xmlReq.SelectToken("vcode").ToString.Replace("""", ""))
                    Dim VersionName As String = xmlReq.SelectToken("vname").ToString.Replace("""", "")
                    Dim IsRequirdFlag As String = xmlReq.SelectToken("isrequired").ToString.Replace("""", "")
                    ' An update is offered when the displayed name differs and the local code is
                    ' not above the server's. For example, local code 5 against server vcode 5
                    ' with a new vname qualifies, while local 6 against server 5 does not.
                    If ("Current Version : " & VersionName) <> Me.lblVersion.Text And Val(Me.lblVersion.Tag) <= VersionCode Then
                        ' Only "N" makes the update optional. Any other isrequired value skips the
                        ' prompt and goes straight to the update.
                        If IsRequirdFlag = "N" Then
                            If MsgBox("New Version " & VersionName & " of ElmeTro is now available. Do you want to update it.", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                Splash.Show()
                                Me.Close()
                                Exit Sub
                            End If
                        End If
                        Try
                            ' Thread_Update only starts the background download and returns, so
                            ' this form stays open to show progress.
                            Call Thread_Update()
                        Catch ex As Exception
                            If Me.lblUpdateStatus.InvokeRequired Then
                                Dim txt_delegate As New ShowUpdateStatus_Delegate(AddressOf ShowUpdateStatus)
                                Me.lblUpdateStatus.BeginInvoke(txt_delegate, "Unable to download file. Please Check Internet or Give Read/Write Permission.")
                            Else
                                ShowUpdateStatus("Unable to download file. Please Check Internet or Give Read/Write Permission.")
                            End If
                            Environment.Exit(-1)
                        End Try
                    Else
                        Splash.Show()
                        Me.Close()
                    End If
                Else
                    Splash.Show()
                    Me.Close()
                End If
            Else
                Splash.Show()
                Me.Close()
            End If
        Catch ex As Exception
            Splash.Show()
            Me.Close()
        End Try
    End Sub
#End Region

#Region "Thread Updates"
    ''' <summary>
    ''' UpdateStart runs on a lowest-priority thread, leaving the UI thread free to render the
    ''' status text posted back through BeginInvoke.
    ''' </summary>
    Private Sub Thread_Update()
        Try
            Dim UThread As New Thread(AddressOf UpdateStart)
            UThread.Priority = ThreadPriority.Lowest
            UThread.Start()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UpdateStart()
        Dim J As Integer = 0
        Dim url_path As String = "http://www.downloads.example/updates/"
        Dim OutPut As String
        Dim Params As String
        Dim UpdateFile As String = ""

        If IntPtr.Size = 8 Then
            UpdateFile = "ElmeTro.msi"
        Else
            UpdateFile = "ElmeTro.msi"
        End If
        OutPut = "ElmeTro.exe|http://www.downloads.example/updates/|" & UpdateFile & "" 'setup details on server
        Dim wClientObj As Net.WebClient = New Net.WebClient
        Dim UpdateFiles() As String, File_Name As String
        Dim OutPutParts() As String

        Try
            ' After the split, index 0 is the executable, 1 is the base URL and 2 is the file
            ' list. With a single installer name, the "?" split gives a one-element array, so the
            ' loop downloads once.
            OutPutParts = Split(OutPut, "|")
            File_Name = Application.StartupPath & "\" & OutPutParts(0)
            url_path = OutPutParts(1)
            UpdateFiles = Split(OutPutParts(2), "?")
            Params = ""
            OutPut = ""
        Catch ex As Exception
            Exit Sub
        End Try

        Try
            ' Each file is fetched from the base URL plus its name into ObjConMod.LocalFolder. The
            ' 2 s pause lets the progress text, for example "Downloading 1 of 1", appear first.
            For J = 0 To UpdateFiles.Length - 1
                If lblUpdateStatus.InvokeRequired Then
                    Dim txt_delegate As New ShowUpdateStatus_Delegate(AddressOf ShowUpdateStatus)
                    lblUpdateStatus.BeginInvoke(txt_delegate, "Downloading " & J + 1 & " of " & UpdateFiles.Length)
                Else
                    ShowUpdateStatus("Downloading " & J + 1 & " of " & UpdateFiles.Length)
                End If
                Thread.Sleep(2000)
                ' DownloadFile blocks this worker thread and throws on failure. Control then jumps
                ' to the Catch below, and the installer launch is skipped.
                wClientObj.DownloadFile(url_path & UpdateFiles(J), ObjConMod.LocalFolder & "\" & UpdateFiles(J))
            Next

            If lblUpdateStatus.InvokeRequired Then
                Dim txt_delegate As New ShowUpdateStatus_Delegate(AddressOf ShowUpdateStatus)
                lblUpdateStatus.BeginInvoke(txt_delegate, "Copying...")
            Else
                ShowUpdateStatus("Copying...")
            End If
            ' These pauses only give the user time to read each message; no copying work happens
            ' here.
            Thread.Sleep(2000)
            If lblUpdateStatus.InvokeRequired Then
                Dim txt_delegate As New ShowUpdateStatus_Delegate(AddressOf ShowUpdateStatus)
                lblUpdateStatus.BeginInvoke(txt_delegate, "Update Complete. Thanks for update.")
            Else
                ShowUpdateStatus("Update Complete. Thanks for update.")
            End If
            Thread.Sleep(3000)

            ' Process.Start returns once the installer is launched, not when it finishes, so the
            ' Exit that follows ends this application while the installer runs.
            Process.Start(ObjConMod.LocalFolder & "\" & UpdateFile & "", OutPut & Params)
            Environment.Exit(-1)
        Catch ex As Exception
            MsgBox("There was a problem runing the Auto Update." & Chr(13) & "Please Contact [contact info]" & Chr(13) & ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Ends the whole process immediately, including any download thread still in progress.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Environment.Exit(-1)
    End Sub
End Class
