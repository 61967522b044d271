' Declares the state that the other parts of the FrmTally form share, plus its constructor and
' Dispose. It holds XMPP connection settings copied from ObjConMod, a set of named DataTables for
' ledgers, items, units, vouchers, godowns, company and currency, two Excel OLE DB
' connection-string templates, and authentication fields. All of these fields are filled when the
' form instance is created.
Imports System.Data
Imports FlexCell
Imports System.Data.OleDb

Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    Dim LoadInvoiceInPorgress As Boolean = False

    Dim jidSender As New agsXMPP.Jid("")
    Dim Srvr As String = ObjConMod.Srvr
    Dim UseSrvr As String = ObjConMod.UseSrvr
    Dim PortNo As Integer = ObjConMod.PortNo

    ''' <summary>
    ''' Field initializers run in declaration order, so Srvr and PortNo must stay declared above
    ''' this line. Otherwise the client would be built with Nothing and 0.
    ''' </summary>
    Public xmpp As New agsXMPP.XmppClientConnection(Srvr, PortNo)
    Dim outMessage As String = "Hello!"
    ''' <summary>
    ''' The presence uses the chat show type with the status text "Online".
    ''' </summary>
    Dim p As New agsXMPP.protocol.client.Presence(agsXMPP.protocol.client.ShowType.chat, "Online")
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

    Dim dtExpLedger As New DataTable("dtExpLedger")
    Dim dtExpGroup As New DataTable("dtExpGroup")

    Dim ShKey As String = "YOUR_ENCRYPTION_KEY" 'to encrypt/descript username and Pwd

    Dim pnlfriendListWidth As Integer = 0
    Dim ipadd As String = ""
    Dim ListViewWidth As Integer = 0


    ''' <summary>
    ''' This is a String.Format template: {0} is the file path, {1} is the HDR value (Yes or No for
    ''' a header row), and {2} is IMEX. The Jet provider reads legacy .xls workbooks.
    ''' </summary>
    Private Excel03ConString As String = _
     "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};" & _
      "Extended Properties='Excel 8.0;HDR={1};IMEX={2};ReadOnly=0'"
    ''' <summary>
    ''' This has the same placeholders as the Jet template, but the ACE 12.0 provider targets .xlsx
    ''' workbooks.
    ''' </summary>
    Private Excel07ConString As String = _
     "Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};" & _
      "Extended Properties='Excel 12.0 Xml;HDR={1};IMEX={2};ReadOnly=0'"

    Dim AuthKey As String = ""
    Dim AuthUserID As String = ""
    Dim AuthPWD As String = ""
    Dim ZedAccountID As Integer = 0
    Dim ZedUserID As String = ""
    Dim ZedLoginID As String = ""
    Dim ZedApiUrl As String = ""
    Dim ZedSaleFromCode As String = ""

    Dim IsManualFetch As Boolean = False
    Dim Drag_me As Boolean = False

    'Required by the Windows Form Designer

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block runs the base Dispose even if disposing the designer components
        ' throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
