' Shows a short notice window with the message passed in Tag. The window stays on top, waits five
' seconds, fades out over five more and then closes itself; Button1 closes it early.
Imports System.Threading

Public Class frmProcess
    Private Delegate Sub UpdateMessage_Delegate(ByVal Message As String)
    Private Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As IntPtr) As Integer
    Private Sub UpdateMessage(ByVal Message As String)
        lblMessage.Text = Message
        ' Matching the form's back color and removing the border makes the label blend into the
        ' window.
        lblMessage.BackColor = Me.BackColor
        lblMessage.BorderStyle = BorderStyle.None
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Hide()
    End Sub

    Private Sub frmProcess_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Turns off the cross-thread control access check for this form.
        CheckForIllegalCrossThreadCalls = False
        Panel1.Height = Me.Height
        Panel1.Width = Me.Width
        Me.TopMost = True
        Me.ShowInTaskbar = False
        If Me.lblMessage.InvokeRequired Then
            Dim d As New UpdateMessage_Delegate(AddressOf UpdateMessage)
            Me.lblMessage.BeginInvoke(d, New Object() {Me.Tag})
        Else
            UpdateMessage(Me.Tag)
        End If
        Application.DoEvents()
        ' The five-second wait and the fade both block in Load. The fade takes ten steps of 0.1
        ' opacity half a second apart, so from 1.0 the form reaches 0 after five more seconds.
        System.Threading.Thread.Sleep(5000)
        For i As Integer = 0 To 9
            Me.Opacity = Me.Opacity - 0.1
            Thread.Sleep(500)
        Next
        Me.Close()

    End Sub

    Private Sub frmProcess_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Win32 BringWindowToTop raises the window each time it is activated, in addition to
        ' TopMost.
        BringWindowToTop(Me.Handle)
    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
