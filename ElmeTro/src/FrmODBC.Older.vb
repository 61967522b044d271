' Declares part of a Windows Forms class holding an XMPP client connection, several named
' in-memory DataTables and a user32 window call. Field initializers run before the constructor
' body, so the connection and tables exist before InitializeComponent builds the designer
' controls. Dispose releases the designer components, then the base form.
Imports Newtonsoft.Json
Imports JSONConversion
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports agsXMPP.Uri
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq.disco

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmODBC
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are disposed only on an explicit dispose; the Finally still disposes the
            ' base form if this throws.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

    Private jidSender As agsXMPP.Jid = New agsXMPP.Jid("")
    ''' <summary>
    ''' The connection is created at construction from whatever Srvr and PortNo hold at that moment.
    ''' </summary>
    Public xmpp As agsXMPP.XmppClientConnection = New agsXMPP.XmppClientConnection(Srvr, PortNo)
    Dim dt As DataTable = New DataTable("dt1")
    Dim dt1 As DataTable = New DataTable("dt2")
    Dim dtBank As DataTable = New DataTable("dtBank")
    Dim dtItems As DataTable = New DataTable("dtItems")

    Dim dtPayLedger As DataTable = New DataTable("dtPayLedger")
    Dim dtSalesLedger As DataTable = New DataTable("dtSalesLedger")
    Dim dtCompany As DataTable = New DataTable("dtCompany")
    Dim dtCurrency As DataTable = New DataTable("dtCurrency")
    Dim dtSalesVoucherDetailInbox As DataTable = New DataTable("dtSalesVoucherDetailInbox")
    Dim ShKey As String = CStr("YOUR_SHARED_KEY")

    ''' <summary>
    ''' The MarshalAs attribute maps the Win32 BOOL result to a Boolean.
    ''' </summary>
    Private Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As IntPtr) As <MarshalAs(UnmanagedType.Bool)> Boolean
    Private pnlfriendListWidth As Int32 = 0

    Private ListViewWidth As Int32 = 0

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
