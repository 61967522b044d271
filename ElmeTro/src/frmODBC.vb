' Declares the window class that holds the chat, inbox, outbox and notification controls, an XMPP
' client connection and a set of named DataTables used as working state. The connection's server
' and port come from ObjConMod and are read when the form is created. The constructor builds the
' controls, and Dispose releases the components container before the base form cleans up.
Imports agsXMPP
Imports agsXMPP.protocol
Imports agsXMPP.protocol.client
Imports agsXMPP.protocol.iq
Imports agsXMPP.protocol.iq.vcard
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports System.Web

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmODBC
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Controls are declared Friend WithEvents, so Handles clauses anywhere in this partial class
    ''' can attach to their events. Each field is Nothing until it is assigned, so it cannot be used
    ''' before the constructor's InitializeComponent call.
    ''' </summary>
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtPwd As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtIpAdd As System.Windows.Forms.TextBox
    Friend WithEvents pnlBorder As System.Windows.Forms.Panel
    Friend WithEvents LvVoucherDetailSalesInbox As FlexCell.Grid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents CmbCompany As System.Windows.Forms.ComboBox
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tbSent As System.Windows.Forms.TabPage
    Friend WithEvents LvVoucherOutbox As System.Windows.Forms.ListView
    Friend WithEvents tbInbox As System.Windows.Forms.TabPage
    Friend WithEvents LvVoucherInbox As System.Windows.Forms.ListView
    Friend WithEvents tbMessage As System.Windows.Forms.TabPage
    Friend WithEvents pnlInboxMessage As System.Windows.Forms.Panel
    Friend WithEvents pnlSendMessage As System.Windows.Forms.Panel
    Friend WithEvents pnlFriendList As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents btSendMessage As System.Windows.Forms.Button
    Friend WithEvents LvFriendListMessage As System.Windows.Forms.ListView
    Friend WithEvents txtOutboxMessage As System.Windows.Forms.RichTextBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents lblSendToParty As System.Windows.Forms.Label
    Friend WithEvents txtInboxMessage As System.Windows.Forms.RichTextBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel2 As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblCmpName As System.Windows.Forms.Label
    Friend WithEvents cmbStatus As System.Windows.Forms.ComboBox
    Friend WithEvents lblConnectionState As System.Windows.Forms.Label
    Friend WithEvents pnlFooter As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btVerify As System.Windows.Forms.Button
    Friend WithEvents txtAccID As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblPublicToken As System.Windows.Forms.Label
    Friend WithEvents lblPwd As System.Windows.Forms.Label
    Friend WithEvents lblUid As System.Windows.Forms.Label
    Friend WithEvents lblDsnName As System.Windows.Forms.Label
    Friend WithEvents tbNotification As System.Windows.Forms.TabPage
    Friend WithEvents LvNotification As System.Windows.Forms.ListView
    Friend WithEvents pnlAlert As System.Windows.Forms.Panel
    Friend WithEvents lblCompanyName As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents lblAlertMessage As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label

    Dim jidSender As New Jid("")
    Dim Srvr As String = ObjConMod.Srvr
    Dim UseSrvr As String = ObjConMod.UseSrvr
    Dim PortNo As Integer = ObjConMod.PortNo
    ''' <summary>
    ''' Public so code outside the form can reach the same connection instance. It is created once
    ''' per form, using the server and port fields above.
    ''' </summary>
    Public xmpp As XmppClientConnection = New XmppClientConnection(Srvr, PortNo)
    Dim outMessage As String = "Hello!"
    ''' <summary>
    ''' A single presence object with the chat show type and an "Online" status is built here and
    ''' can be reused instead of being rebuilt each time.
    ''' </summary>
    Dim p As Presence = New Presence(ShowType.chat, "Online")
    Dim p2 As String = ""
    Dim JidRecv As String = ""
    ''' <summary>
    ''' stThraed is a string flag that starts as "N".
    ''' </summary>
    Dim stThraed As String = "N"
    ''' <summary>
    ''' A DataTable's TableName is separate from its field name: dt is named "dt1" and dt1 is named
    ''' "dt2". Lookups by TableName must use these strings, not the field names.
    ''' </summary>
    Dim dt As New DataTable("dt1")
    Dim dt1 As New DataTable("dt2")
    Dim dtBank As New DataTable("dtBank")
    Dim dtItems As New DataTable("dtItems")
    Dim dtPayLedger As New DataTable("dtPayLedger")
    Dim dtSalesLedger As New DataTable("dtSalesLedger")
    Dim dtCompany As New DataTable("dtCompany")
    Dim dtCurrency As New DataTable("dtCurrency")
    Dim dtSalesVoucherDetailInbox As New DataTable("dtSalesVoucherDetailInbox")
    Dim ShKey As String = "YOUR_ENCRYPTION_KEY"

    ''' <summary>
    ''' Width fields start at 0 and keep that value until code assigns them.
    ''' </summary>
    Dim pnlfriendListWidth As Integer = 0
    Dim ipadd As String = ""

    Dim ListViewWidth As Integer = 0

    ''' <summary>
    ''' This binds the Win32 BringWindowToTop function in user32. It takes a window handle and
    ''' returns a nonzero value on success.
    ''' </summary>
    Private Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As IntPtr) As Integer

    ''' <summary>
    ''' InitializeComponent must run before any code touches the WithEvents control fields, because
    ''' they are Nothing until then.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes MyBase.Dispose run even if disposing the container throws. The
        ' Nothing check covers forms that have no components container.
        Try
            ' The container is disposed only on an explicit Dispose call (disposing True), not
            ' during finalization.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
