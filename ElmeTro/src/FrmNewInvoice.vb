' Holds the controls and shared state of an invoice-entry window. The controls cover a header
' (voucher type, number and date, party and ledger), grids for items, taxes and batches, and a
' footer with narration and totals. The constructor builds the controls through
' InitializeComponent, and Dispose releases the designer's component container. Class-level
' DataTables, a registry key and an SQLite connection hold state shared by the form's methods.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Microsoft.Win32
Imports System.Data.SQLite

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmNewInvoice
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base class is still disposed even if disposing the
        ' components throws.
        Try
            ' The container is disposed only on an explicit Dispose call, not during finalization.
            ' It can be Nothing when no designer component needed one.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Base disposal releases the window handle and the child controls.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods attach to these controls' events through Handles clauses.
    ''' </summary>
    Friend WithEvents PnlInvoice As System.Windows.Forms.Panel
    Friend WithEvents pnlSalesHeader As System.Windows.Forms.Panel
    Friend WithEvents cmbVoucherType As System.Windows.Forms.ComboBox
    Friend WithEvents lblVouhcerType As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtVoucherNo As System.Windows.Forms.ComboBox
    Friend WithEvents txtVoucherDateOld As System.Windows.Forms.MaskedTextBox
    Friend WithEvents lblVDateInbox As System.Windows.Forms.Label
    Friend WithEvents CmbLedgerName As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CmbPartyName As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PnlSalesFooter As System.Windows.Forms.Panel
    Friend WithEvents txtRefNo As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PnlItemMain As System.Windows.Forms.Panel
    Friend WithEvents PnlDescription As System.Windows.Forms.Panel
    ''' <summary>
    ''' The FlexCell.Grid controls hold the tabular parts of the invoice: item descriptions, item
    ''' details, taxes and batches.
    ''' </summary>
    Friend WithEvents gvItemDesc As FlexCell.Grid
    Friend WithEvents PnlTotalMid As System.Windows.Forms.Panel
    Friend WithEvents lblTotalAmount As System.Windows.Forms.Label
    Friend WithEvents lblDescCount As System.Windows.Forms.Label
    Friend WithEvents pnlItemDetailInner As System.Windows.Forms.Panel
    Friend WithEvents PnlTaxDetail As System.Windows.Forms.Panel
    Friend WithEvents gvTaxDetail As FlexCell.Grid
    Friend WithEvents GvItemDetail As FlexCell.Grid
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblTaxes As System.Windows.Forms.Label
    Friend WithEvents lblNetAmount As System.Windows.Forms.Label
    Friend WithEvents PnlFooteLeft As System.Windows.Forms.Panel
    Friend WithEvents txtNarration As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PnlSave As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents PnlBatchDetail As System.Windows.Forms.Panel
    Friend WithEvents gvBatchDetail As FlexCell.Grid
    Friend WithEvents lblInvoiceTypeAddEdit As System.Windows.Forms.Label
    Friend WithEvents lblGuid As System.Windows.Forms.Label
    Friend WithEvents lblMasterID As System.Windows.Forms.Label
    Friend WithEvents lblVoucherNumber As System.Windows.Forms.Label
    Friend WithEvents lblXmlOut As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblServerUrl As System.Windows.Forms.Label
    Friend WithEvents lblAccID As System.Windows.Forms.Label
    Friend WithEvents pnlLoading As System.Windows.Forms.Panel
    Friend WithEvents lblLoading As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents txtVoucherDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button

    ''' <summary>
    ''' Each DataTable is created empty along with the form instance, so it is never Nothing before
    ''' use.
    ''' </summary>
    Dim StrOut As String = ""
    Dim DtItems As New DataTable
    Dim DtTaxes As New DataTable
    Dim DtGodown As New DataTable
    ''' <summary>
    ''' glbHeight has no initializer, so it also starts at 0, the Integer default.
    ''' </summary>
    Dim glbWidth As Integer = 0, glbHeight As Integer
    ''' <summary>
    ''' regKey stays Nothing until something assigns it.
    ''' </summary>
    Public regKey As RegistryKey
    ''' <summary>
    ''' The connection is built from dbConnection when the instance is created, so dbConnection must
    ''' already hold a valid connection string. Constructing an SQLiteConnection does not open it.
    ''' </summary>
    Dim TrustUrl As String = "", sqlCon As New SQLiteConnection(dbConnection)

    ''' <summary>
    ''' Field initializers run before this body, so the tables and the connection exist before
    ''' InitializeComponent creates the controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
