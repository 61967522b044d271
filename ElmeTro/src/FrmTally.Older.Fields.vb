' Holds the form's XMPP connection and chat presence, along with its designer constructor and
' disposal.
Imports System.Data.SQLite
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports agsXMPP
Imports Microsoft.Office.Interop
Imports agsXMPP.protocol.client

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    Dim jidSender As New Jid("")
    ''' <summary>
    ''' Field initializers run before the body of New, so this connection is built before
    ''' InitializeComponent runs.
    ''' </summary>
    Public xmpp As New XmppClientConnection(Srvr, PortNo)
    Dim p As New agsXMPP.protocol.client.Presence(ShowType.chat, "Online")
    Dim ShKey As String = "SHARED_KEY_PLACEHOLDER"

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Being in Finally, base disposal still runs even if components.Dispose throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
