' Handles form-wide events: activating raises the window and a click hides the splash. Closing
' ends the xmpp connection and hides the form, and holding Ctrl cancels the close. Escape and
' Ctrl+F4/F5 resize the message panels or switch tabs.
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports ODBCTeminologiesAdapter
Imports RTSLink
Imports Newtonsoft.Json

Partial Public Class FrmODBC
    Inherits System.Windows.Forms.Form

    Private Sub FrmTally_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        BringWindowToTop(Me.Handle)
    End Sub

    Private Sub FrmTally_Click(sender As Object, e As System.EventArgs) Handles Me.Click
        Splash.Visible = False
    End Sub

    Private Sub FrmQuery_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If My.Computer.Keyboard.CtrlKeyDown Then
            e.Cancel = True
        End If

        ' This runs even when the close is cancelled, so a close with Ctrl held still ends the
        ' connection and hides the form.
        xmpp.Close()

        Me.Hide()

    End Sub
    Private Sub FrmQuery_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If e.KeyCode = Keys.Escape Then 'Close screen
                If TabControl1.SelectedTab.Name = "tbMessage" Then
                    ' The inbox width is read before it is zeroed; swapping these steps would give
                    ' the friend list zero width.
                    pnlFriendList.Width = pnlInboxMessage.Width
                    pnlInboxMessage.Width = 0
                    pnlSendMessage.Width = 0
                End If
            ElseIf e.KeyCode = Keys.F4 And e.Modifiers = Keys.Control Then
                ' Modifiers must equal Control exactly, so Ctrl+Shift+F4 does nothing.
                TabControl1.SelectTab(tbSent)
            ElseIf e.KeyCode = Keys.F5 And e.Modifiers = Keys.Control Then
                TabControl1.SelectTab(tbMessage)
            End If
        Catch ex As Exception
        End Try
    End Sub


End Class
