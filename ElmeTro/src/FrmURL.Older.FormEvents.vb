' Handles the form's window events: raising it on activation, hiding the splash on click, closing
' the xmpp connection and hiding the form on close, and keyboard shortcuts for tabs and panels.
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports System.Diagnostics.Process

Partial Public Class FrmURL
    Inherits System.Windows.Forms.Form


    Private Sub FrmTally_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        BringWindowToTop(Me.Handle)

    End Sub

    Private Sub FrmTally_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click

        Splash.Visible = False

    End Sub

    Private Sub FrmQuery_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Holding Ctrl cancels the close, but the connection below is still closed and the form
        ' still hidden.
        If My.Computer.Keyboard.CtrlKeyDown Then e.Cancel = True

        xmpp.Close()

        Me.Hide()

    End Sub

    Private Sub FrmQuery_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Try

            If e.KeyCode = Keys.Escape Then
                ' The friend list must copy the inbox width before that panel is zeroed, so it
                ' takes over the freed space.
                If Me.TabControl1.SelectedTab.Name = "tbMessage" Then
                    Me.pnlFriendList.Width = Me.pnlInboxMessage.Width
                    Me.pnlInboxMessage.Width = 0
                    Me.pnlSendMessage.Width = 0
                End If
            ElseIf e.KeyCode = Keys.F4 And e.Modifiers = Keys.Control Then
                Me.TabControl1.SelectTab(Me.tbSent)
            ElseIf e.KeyCode = Keys.F5 And e.Modifiers = Keys.Control Then
                Me.TabControl1.SelectTab(Me.tbMessage)
            End If

        Catch ex As Exception

        End Try

    End Sub


End Class
