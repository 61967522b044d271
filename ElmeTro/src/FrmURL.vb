' Declares the fields and controls of a Windows Forms window, plus the state it shares with the
' rest of the class: an agsXMPP client connection, a chat presence and a set of data tables. Field
' initializers run in declaration order when an instance is built, before the constructor calls
' InitializeComponent. So the server and port values from ObjConMod are read first, and only then
' is the connection created from them. Dispose releases the designer's component container and
' then always runs the base form's cleanup.
Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports agsXMPP
Imports agsXMPP.net
Imports agsXMPP.Collections
Imports agsXMPP.protocol.extensions.offline
Imports agsXMPP.protocol.Base
Imports agsXMPP.protocol.client
Imports agsXMPP.Xml
Imports agsXMPP.Xml.Dom
Imports agsXMPP.protocol.iq.roster
Imports agsXMPP.protocol.iq.vcard
Imports agsXMPP.protocol.iq.disco
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.IO.stream
Imports Newtonsoft.Json


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmURL
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets event handlers that use Handles clauses bind to these fields, and assigning
    ''' a new control to one of them moves those handlers to it. Friend makes them reachable from
    ''' other code in the same assembly.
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

#Region "Variable & Constant"
    ''' <summary>
    ''' Win32 user32 call that takes a window handle and returns nonzero on success.
    ''' </summary>
    Private Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As IntPtr) As Integer
    Dim jidSender As New agsXMPP.Jid("")

    ''' <summary>
    ''' These three must stay declared above xmpp. Initializers run top to bottom, so moving them
    ''' below would build the connection from Nothing and port 0.
    ''' </summary>
    Dim Srvr As String = ObjConMod.Srvr
    Dim UseSrvr As String = ObjConMod.UseSrvr
    Dim PortNo As Integer = ObjConMod.PortNo
    ''' <summary>
    ''' Built once per form instance with the server and port copied above. Its constructor stores
    ''' them without connecting. It is Public so code outside the form can reach the same
    ''' connection.
    ''' </summary>
    Public xmpp As New agsXMPP.XmppClientConnection(Srvr, PortNo)

    Dim outMessage As String = "Hello!"
    ''' <summary>
    ''' A single presence object with show type chat and status text "Online", created with the form
    ''' and kept for the form's lifetime.
    ''' </summary>
    Dim p As New agsXMPP.protocol.client.Presence(agsXMPP.protocol.client.ShowType.chat, "Online")
    Dim p2 As String = ""
    Dim JidRecv As String = ""
    Dim stThraed As String = "N"
    ''' <summary>
    ''' Each table starts with a name but no columns or rows. Being fields, they keep their contents
    ''' for as long as the form exists and are shared by all of the class's members.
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
    ''' Both widths start at 0 until other code in the class assigns them.
    ''' </summary>
    Dim pnlfriendListWidth As Integer = 0
    Dim ipadd As String = ""
    Dim ListViewWidth As Integer = 0

#End Region

    ''' <summary>
    ''' By this point the field initializers above have already run, so xmpp and the tables exist
    ''' before any control is created.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' The container is only touched on an explicit Dispose, where disposing is True. It is
            ' skipped during finalization, and when the designer placed no components, components
            ' is Nothing.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Runs on both paths, so the form's handle and child controls are released whatever
            ' the value of disposing.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
