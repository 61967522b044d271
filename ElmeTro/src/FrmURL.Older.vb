' Holds the designer half of a form that keeps an XMPP client connection, a chat presence, several
' named in-memory tables and a native window call as instance fields. Field initializers run
' before InitializeComponent in the constructor, so the connection and tables already exist when
' the designer builds the controls.
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq.roster
Imports agsXMPP.Xml.Dom
Imports System.Runtime.InteropServices
Imports System.Data.Odbc
Imports System.Drawing.Drawing2D
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmURL
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally makes the base form release its handle even if disposing the component list
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

    Dim jidSender As New Jid("")
    ''' <summary>
    ''' Srvr and PortNo are read once, when each form instance is created.
    ''' </summary>
    Public xmpp As New XmppClientConnection(Srvr, PortNo)

    Dim p As New Presence(ShowType.chat, "Online")

    Dim dt As DataTable = New DataTable("dt1")
    Dim dt1 As DataTable = New DataTable("dt2")
    Dim dtBank As DataTable = New DataTable("dtBank")
    Dim dtItems As DataTable = New DataTable("dtItems")
    Dim dtPayLedger As DataTable = New DataTable("dtPayLedger")
    Dim dtSalesLedger As DataTable = New DataTable("dtSalesLedger")
    Dim dtCompany As DataTable = New DataTable("dtCompany")
    Dim dtCurrency As DataTable = New DataTable("dtCurrency")
    Dim dtSalesVoucherDetailInbox As DataTable = New DataTable("dtSalesVoucherDetailInbox")

    Dim ShKey As String = "YOUR_SHARED_KEY" ' Change by the individual key and keep long for security

    Private Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As IntPtr) As Integer

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
