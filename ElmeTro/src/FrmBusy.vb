' Declares part of the partial form class FrmBusy: its designer-held controls, a user32 window
' function and a few form-level fields shared by all of the class's methods.
Imports System.Data.OleDb
Imports agsXMPP
Imports agsXMPP.protocol.iq.roster
Imports agsXMPP.protocol.client
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports SelmeLin
Imports System.Windows.Forms.DataFormats
Imports System.Data.SQLite

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmBusy
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods with Handles clauses on these controls be wired to their events
    ''' automatically whenever the field is assigned.
    ''' </summary>
    Friend WithEvents PicLogoZenbenor As System.Windows.Forms.PictureBox
    Friend WithEvents BtZedZenbenor As System.Windows.Forms.Button
    Friend WithEvents BtZedZenbenorClose As System.Windows.Forms.Button
    Friend WithEvents LvVoucherDetailSalesInbox As FlexCell.Grid
    Friend WithEvents Panel20 As System.Windows.Forms.Panel
    Friend WithEvents ChkBatchToItemDesc As System.Windows.Forms.CheckBox
    Friend WithEvents ChkItemDescConvertBatch As System.Windows.Forms.CheckBox
    Friend WithEvents lblNetAmountInbox As System.Windows.Forms.Label
    Friend WithEvents txtVDeleteSalesInbox As System.Windows.Forms.Button
    Friend WithEvents chkAskSalesInbox As System.Windows.Forms.CheckBox
    Friend WithEvents txtPostLaterSalesInbox As System.Windows.Forms.Button
    Friend WithEvents BtPostVoucherSalesInbox As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtNarrationSalesInbox As System.Windows.Forms.TextBox
    Friend WithEvents Button36 As System.Windows.Forms.Button

    'Message Sending 

    Private Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As IntPtr) As Integer
    ''' <summary>
    ''' Kept at form level so several methods can reuse one command object; it is Nothing until
    ''' assigned.
    ''' </summary>
    Dim sqlComm As SQLiteCommand  'sqlite
    ''' <summary>
    ''' Also Nothing until assigned.
    ''' </summary>
    Dim DtZedSalesPost As DataTable
    ''' <summary>
    ''' Both coordinates start at zero and keep their values between event calls.
    ''' </summary>
    Dim mousex As Integer
    Dim mousey As Integer
End Class
