' Form-level event handlers: activation raises the window, clicking hides the splash, closing
' shuts the xmpp connection and hides the form, and Escape, Ctrl+F4 and Ctrl+F5 collapse the chat
' panels or switch tabs.
Imports System.Data.OleDB
Imports System.Web.HttpUtility
Imports System.Math
Imports System.Net.Mail
Imports Microsoft.Office.Interop

Partial Public Class FrmURL
    Inherits System.Windows.Forms.Form

    Private Sub FrmURL_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        BringWindowToTop(Me.Handle)
    End Sub
    Private Sub FrmURL_Click(sender As Object, e As System.EventArgs) Handles Me.Click
        Splash.Visible = False
    End Sub

    Private Sub FrmURL_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Holding Ctrl cancels the close, yet the next line still closes xmpp and hides the form
        ' either way.
        If My.Computer.Keyboard.CtrlKeyDown = True Then e.Cancel = True
        xmpp.Close() : Me.Hide()
    End Sub

    Private Sub FrmURL_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            'Close chat panel using Escape
            If e.KeyCode = Keys.Escape Then
                If TabControl1.SelectedTab.Name = "tbMessage" Then
                    ' The friend list takes the inbox width before that width is zeroed, so this
                    ' order matters.
                    pnlFriendList.Width = pnlInboxMessage.Width
                    pnlInboxMessage.Width = 0
                    pnlSendMessage.Width = 0
                End If
            ElseIf e.KeyCode = Keys.F4 AndAlso e.Modifiers = Keys.Control Then
                ' Modifiers must equal Control exactly, so Ctrl+Shift+F4 does nothing.
                TabControl1.SelectTab(tbSent)
            ElseIf e.KeyCode = Keys.F5 AndAlso e.Modifiers = Keys.Control Then
                TabControl1.SelectTab(tbMessage)
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
