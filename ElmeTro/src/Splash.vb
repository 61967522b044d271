' Runs the startup check: it stops if another process with the same name is running, hides itself
' from the taskbar, and exits unless IsInternetOn reports a connection; otherwise it shows a
' status, pauses five seconds and calls Main.
Imports System.IO.File
Imports System.Threading
Public NotInheritable Class Splash
    Dim splashForm As Splash

    Public Sub Splash_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        ' The current process is counted too, so a length above one means another copy is already
        ' running.
        If System.Diagnostics.Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            MessageBox.Show("Another Instance of this ElmeTro is already running. Close that first and restart ElmeTro.", "Multiple Instances Forbidden", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Environment.Exit(-1)
        End If

        Control.CheckForIllegalCrossThreadCalls = False
        Me.ShowInTaskbar = False
        Me.Visible = True
        Call CheckInternetAndStart()
    End Sub

    Public Sub CheckInternetAndStart()

        If IsInternetOn() = False Then
            MsgBox("Sorry! Internet is not working. Please check internet and restart ElmeTro.")
            Environment.Exit(-1)
        Else
            lblAppStatus.Text = "Loading Companies..."
            Thread.Sleep(5000)
            Call Main()
        End If
    End Sub
End Class
