Imports Newtonsoft.Json
Imports agsXMPP
Imports agsXMPP.protocol.client
Imports System.Threading.Thread
Imports System.Data.SqlClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmTally
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each Friend WithEvents field holds one of the form's controls. WithEvents is what lets a
    ''' Handles clause, such as those on the Zed sales search handlers in this class, attach to the
    ''' control's events. Assigning a new instance to one of these fields at run time unhooks the
    ''' handlers from the old control and hooks them to the new one.
    ''' </summary>
    Friend WithEvents pnlSaleReport As System.Windows.Forms.Panel
    ''' <summary>
    ''' Another FlexCell.Grid, with the same API rules as gvZedItemDetail.
    ''' </summary>
    Friend WithEvents gvSaleReport As FlexCell.Grid
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Friend WithEvents btSaleReport As System.Windows.Forms.Button
    Friend WithEvents Button20 As System.Windows.Forms.Button
    Friend WithEvents txtVoucherNumberSalesOutbox As System.Windows.Forms.TextBox
    Friend WithEvents Panel18 As System.Windows.Forms.Panel
    Friend WithEvents Panel17 As System.Windows.Forms.Panel
    Friend WithEvents chkAsk As System.Windows.Forms.CheckBox
    Friend WithEvents cmbBank As System.Windows.Forms.ComboBox
    Friend WithEvents lblBank As System.Windows.Forms.Label
    Friend WithEvents lblNarration As System.Windows.Forms.Label
    Friend WithEvents Panel15 As System.Windows.Forms.Panel
    Friend WithEvents txtNarration As System.Windows.Forms.TextBox
    Friend WithEvents txtVDelete As System.Windows.Forms.Button
    Friend WithEvents txtPostLater As System.Windows.Forms.Button
    Friend WithEvents BtPostVoucher As System.Windows.Forms.Button
    ''' <summary>
    ''' Being a MaskedTextBox, its Text includes the mask's literal characters under the default
    ''' TextMaskFormat. Any parse of Text therefore sees the separators as well as the digits.
    ''' </summary>
    Friend WithEvents txtVdate As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblPostType As System.Windows.Forms.Label
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents lblVoucherType As System.Windows.Forms.Label
    Friend WithEvents lblPartyName As System.Windows.Forms.Label
    Friend WithEvents lblVDate As System.Windows.Forms.Label
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents LvVoucherTypeList As System.Windows.Forms.ListView
    ''' <summary>
    ''' The IMEI verification handler, Button28_Click, makes this button visible before it sends its
    ''' request. It stays visible even when that request throws or the service returns "FAILED".
    ''' </summary>
    Friend WithEvents Button19 As System.Windows.Forms.Button
    Friend WithEvents ChkMatchQtyZed As System.Windows.Forms.CheckBox
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents cmbLedgerName As System.Windows.Forms.ComboBox
    Friend WithEvents btSelectLedger As System.Windows.Forms.Button
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents lblVoucherTypeString As System.Windows.Forms.Label
    Friend WithEvents Button32 As System.Windows.Forms.Button
    Friend WithEvents PnlRejectStatus As System.Windows.Forms.Panel
    Friend WithEvents txtRejectReason As System.Windows.Forms.TextBox
    Friend WithEvents Panel19 As System.Windows.Forms.Panel
    Friend WithEvents Button33 As System.Windows.Forms.Button
    Friend WithEvents Panel21 As System.Windows.Forms.Panel
    Friend WithEvents Panel20 As System.Windows.Forms.Panel
    Friend WithEvents LvExpImageList As System.Windows.Forms.ListView
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Panel22 As System.Windows.Forms.Panel
    Friend WithEvents Button22 As System.Windows.Forms.Button
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents txtExpInboxAmount As System.Windows.Forms.TextBox
    Friend WithEvents cmbExpInboxLedgerName As System.Windows.Forms.ComboBox
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Button34 As System.Windows.Forms.Button
    Friend WithEvents Button35 As System.Windows.Forms.Button
    Friend WithEvents pnlpicProof As System.Windows.Forms.Panel
    Friend WithEvents picProof As System.Windows.Forms.PictureBox
    Friend WithEvents Button21 As System.Windows.Forms.Button
    Friend WithEvents cmbExpInboxGroupHead As System.Windows.Forms.ComboBox
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents btUpdateCompName As System.Windows.Forms.Button
    Friend WithEvents txtCompName As System.Windows.Forms.TextBox
    Friend WithEvents Panel23 As System.Windows.Forms.Panel
    Friend WithEvents ChkMultiplePurchaseLedger As System.Windows.Forms.CheckBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents cmbGodownNameInbox As System.Windows.Forms.ComboBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents CmbPurchaseLedger As System.Windows.Forms.ComboBox
    Friend WithEvents cmbVoucherTypePurchase As System.Windows.Forms.ComboBox
    Friend WithEvents lblItemDescSalesInbox As System.Windows.Forms.Label
    Friend WithEvents lblGodownNameSalesInbox As System.Windows.Forms.Label
    Friend WithEvents lblBatchNameSalesInbox As System.Windows.Forms.Label
    Friend WithEvents lblItemAmountSalesInbox As System.Windows.Forms.Label
    Friend WithEvents lblTaxParentInbox As System.Windows.Forms.Label
    Friend WithEvents lblTaxAmountInbox As System.Windows.Forms.Label
    Friend WithEvents lblTaxRateInbox As System.Windows.Forms.Label
    Friend WithEvents lblTaxNameInbox As System.Windows.Forms.Label
    Friend WithEvents lblUnitInbox As System.Windows.Forms.Label
    Friend WithEvents lblRateInbox As System.Windows.Forms.Label
    Friend WithEvents lblQtyInbox As System.Windows.Forms.Label
    Friend WithEvents lblItemInbox As System.Windows.Forms.Label
    ''' <summary>
    ''' Like txtVdate, this is a MaskedTextBox, so reading Text gives the literals along with the
    ''' typed characters unless TextMaskFormat is changed.
    ''' </summary>
    Friend WithEvents txtVDateSalesInbox As System.Windows.Forms.MaskedTextBox
    Friend WithEvents GUIDSalesInbox As System.Windows.Forms.Label
    Friend WithEvents lblPostTypeSalesInbox As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents lblVoucherTypeSalesInbox As System.Windows.Forms.Label
    Friend WithEvents lblPartyNameSalesInbox As System.Windows.Forms.Label
    Friend WithEvents lblVDateSalesInbox As System.Windows.Forms.Label
    Friend WithEvents Button36 As System.Windows.Forms.Button
    Friend WithEvents Panel24 As System.Windows.Forms.Panel
    Friend WithEvents ChkBatchToItemDesc As System.Windows.Forms.CheckBox
    Friend WithEvents ChkItemDescConvertBatch As System.Windows.Forms.CheckBox
    Friend WithEvents lblNetAmountInbox As System.Windows.Forms.Label
    Friend WithEvents txtVDeleteSalesInbox As System.Windows.Forms.Button
    Friend WithEvents chkAskSalesInbox As System.Windows.Forms.CheckBox
    Friend WithEvents txtPostLaterSalesInbox As System.Windows.Forms.Button
    Friend WithEvents BtPostVoucherSalesInbox As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtNarrationSalesInbox As System.Windows.Forms.TextBox
    Friend WithEvents Panel25 As System.Windows.Forms.Panel
    ''' <summary>
    ''' Despite the Lv prefix this is a FlexCell.Grid, not a ListView. ListView members such as
    ''' Items and SubItems do not exist on it.
    ''' </summary>
    Friend WithEvents LvVoucherDetailSalesInbox As FlexCell.Grid


    ''' <summary>
    ''' This is an SQLite command even though System.Data.SqlClient is imported. It must be paired
    ''' with an SQLite connection, not a SqlClient one.
    ''' </summary>
    Dim sqlComm As System.Data.SQLite.SQLiteCommand


    ''' <summary>
    ''' A class-level Dim is Private to the form, and a DataTable field starts as Nothing. Code that
    ''' fills or reads it must create the table first, or member access throws
    ''' NullReferenceException.
    ''' </summary>
    Dim DtZedSalesPost As DataTable


#Region "AlterInvoice"

    ''' <summary>
    ''' Only the user32 export is called, so the empty body below never runs. ExactSpelling stops
    ''' the runtime from trying A or W suffixed names, and SetLastError lets
    ''' Marshal.GetLastWin32Error read the failure code after a call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
Private Shared Function BringWindowToTop(ByVal hwnd As IntPtr) As Integer

    End Function
#End Region
    ''' <summary>
    ''' These are private Integer instance fields that read 0 until assigned. Unlike locals in an
    ''' event handler, they keep their values between events on the same form instance.
    ''' </summary>
    Dim mousex As Integer
    Dim mousey As Integer

End Class
