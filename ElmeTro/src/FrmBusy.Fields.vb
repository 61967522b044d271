' Holds the construction, disposal and shared state of a Windows Forms form. This includes an XMPP
' client connection built from the server and port held by ObjConMod, a default chat presence,
' named DataTables, Excel OLE DB connection string templates, and authentication and Zed settings.
Imports agsXMPP
Imports agsXMPP.protocol.client

Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base form run its own disposal even if disposing the component
        ' container throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

    Dim LoadInvoiceInPorgress As Boolean = False 'True When Loading Progress is processing
    Dim jidSender As New Jid("")

    ''' <summary>
    ''' Field initializers run in declaration order before the constructor body, so Srvr and PortNo
    ''' must stay above xmpp, which reads them to build its connection.
    ''' </summary>
    Dim Srvr As String = ObjConMod.Srvr
    Dim UseSrvr As String = ObjConMod.UseSrvr
    Dim PortNo As Integer = ObjConMod.PortNo
    Public xmpp As New XmppClientConnection(Srvr, PortNo)

    Dim outMessage As String = "Hello!"
    ''' <summary>
    ''' Presence with show type chat and status text "Online".
    ''' </summary>
    Dim p As New Presence(ShowType.chat, "Online")
    Dim p2 As String = ""
    Dim JidRecv As String = ""

    Dim stThraed As String = "N"
    Dim dt As New DataTable("dt1")
    Dim dt1 As New DataTable("dt2")
    Dim dtBank As New DataTable("dtBank")
    Dim dtItems As New DataTable("dtItems")
    Dim dtUnits As New DataTable("dtUnits")
    Dim dtPayLedger As New DataTable("dtPayLedger")
    Dim dtVoucherType As New DataTable("dtVoucherType")
    Dim dtVoucherTypePurchase As New DataTable("dtVoucherTypePurchase")
    Dim dtTaxesExpenceLedger As New DataTable("dtTaxesExpenceLedger")
    Dim dtPurchaseLedger As New DataTable("dtPurchaseLedger")
    Dim dtGodown As New DataTable("dtGodown")
    Dim dtSalesLedger As New DataTable("dtSalesLedger")
    Dim dtCompany As New DataTable("dtCompany")
    Dim dtCurrency As New DataTable("dtCurrency")
    Dim dtSalesVoucherDetailInbox As New DataTable("dtSalesVoucherDetailInbox")
    Dim ShKey As String = "YOUR_ENCRYPTION_KEY"
    Dim pnlfriendListWidth As Integer = 0
    Dim ipadd As String = ""
    Dim ListViewWidth As Integer = 0
    ''' <summary>
    ''' Templates for String.Format, where {0} takes the workbook path and {1} the header setting.
    ''' This one uses the Jet provider for Excel 8.0 files, and the next uses the ACE provider for
    ''' Excel 12.0 Xml files.
    ''' </summary>
    Dim Excel03ConString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Extended Properties='Excel 8.0;HDR={1}'"
    Dim Excel07ConString As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Extended Properties='Excel 12.0 Xml;HDR={1}'"

    Dim AuthKey As String = ""

    Dim AuthUserID As String = ""
    Dim AuthPWD As String = ""

    '// For Zed
    Dim ZedAccountID As Integer = 0
    Dim ZedUserID As String = ""
    Dim ZedLoginID As String = ""
    Dim ZedApiUrl As String = ""
    Dim ZedSaleFromCode As String = ""

    Dim IsManualFetch As Boolean = False
    Dim Drag_me As Boolean = False
End Class
