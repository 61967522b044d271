' Handles window-level events for the form: bringing it to the top on activation, hiding the
' splash on click, and Ctrl+F4 and Ctrl+F5 shortcuts for tab switching. Closing shuts the XMPP
' connection and hides the form.
Imports agsXMPP.protocol.client
Imports agsXMPP
Imports agsXMPP.protocol.iq.roster
Imports ElmeTro.ElmeTro.Class_BusinessLogic
Imports ElmeTro.ElmeTro.Classes.Class_Encrypt
Imports FlexCell
Imports System.Web
Imports System.Web.HttpUtility
Imports System.Xml.XPath
Imports System.Threading.Thread
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports agsXMPP.protocol.extensions.vcardtemp
Imports agsXMPP.protocol.iq.vcard
Imports ElmeTro.ElmeTro.Class_StringFormating
Imports System.Security.Cryptography
Imports RTS

Partial Public Class FrmODBC
    Inherits System.Windows.Forms.Form

    Private Sub FrmODBC_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        BringWindowToTop(Me.Handle)
    End Sub

    Private Sub FrmODBC_Click(sender As Object, e As EventArgs) Handles Me.Click
        Splash.Visible = False
    End Sub

    'Close Form
    Private Sub FrmODBC_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' With Ctrl held the close is cancelled, but the connection is still closed and the form
        ' hidden, so the form stays alive.
        If My.Computer.Keyboard.CtrlKeyDown = True Then
            e.Cancel = True
        End If
        xmpp.Close()
        Me.Hide()
    End Sub

    'Handle Form Actions
    Private Sub FrmODBC_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            If e.KeyCode = Keys.Escape Then
                If TabControl1.SelectedTab.Name = "tbMessage" Then
                    ' The inbox width must be read before it is zeroed on the next line, so the
                    ' friend list takes over the space the inbox used.
                    pnlFriendList.Width = pnlInboxMessage.Width
                    pnlInboxMessage.Width = 0
                    pnlSendMessage.Width = 0
                End If
            ElseIf e.KeyCode = Keys.F4 And e.Modifiers = Keys.Control Then
                TabControl1.SelectTab(tbSent)
            ElseIf e.KeyCode = Keys.F5 And e.Modifiers = Keys.Control Then
                TabControl1.SelectTab(tbMessage)
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
