' Declares delegate types for FrmTally, each matching the signature of a sales, voucher,
' friend-list, label or panel update, and defines a comparer that orders ListView rows by the text
' of one chosen column. The comparer works as an IComparer, so it can be given to a ListView as
' its item sorter.
Option Strict Off
Option Explicit On

Imports System.Security.Cryptography
Imports RTSlink
Imports agsXMPP
Imports agsXMPP.Xml.Dom
Imports agsXMPP.protocol
Imports agsXMPP.protocol.client
Imports ElmeTro.CrossCutting
Imports System.Data.OleDb

Partial Public Class FrmTally
    Inherits Form

    ''' <summary>
    ''' The Label parameters are ByRef, so a method bound to this delegate can replace the caller's
    ''' Label variable itself, not only change its properties.
    ''' </summary>
    Private Delegate Sub ListViewSalesDetailAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As Label, ByVal ItemAmount As String)
    Private Delegate Sub ListViewSalesDetailInboxAddItem_Delegate(ByVal Item As String, ByVal Qty As String, ByVal Unit As String, ByVal Rate As String, ByVal TaxName As String, ByVal TaxRate As String, ByVal TaxAmount As String, ByRef lblNetAmount As Label, ByRef lblItemAmount As Label, ByRef lblItemDesc As Label)
    Private Delegate Sub ListViewSalesOutBoxZedSales_Delegate(ByVal Item As String, ByVal Qty As String, ByVal SaleFromCode As String, ByVal SalesToCode As String, ByVal ItemDesc As String, ByVal BatchDetail As String, ByVal VoucherNumber As String)
    Private Delegate Sub ListViewSalesOutboxCount_Delegate(ByVal ItmIdx As Integer, ByVal CntAdd As Integer)
    Private Delegate Sub ListViewVoucherInboxAddItem_Delegate(ByVal TransactionID As String, ByVal NAMEOFACCOUNT As String, ByVal VOUCHERTYPE As String, ByVal vDATE As String, ByVal AMOUNT As String, ByVal CURRENCY As String, ByVal PAYMENTTYPE As String, ByVal NARRATION As String, ByVal VOUCHERGROUP As String, ByVal PAYMENTMODE As String, ByVal CHQNO As String, ByVal CHQDATE As String, ByVal VOUCHERDATE As String, ByVal TAXRATE As String, ByVal TAXPARENT As String, ByVal ITEMAMOUNT As String, ByVal FROMUSER As String, ByVal BATCHNAME As String, ByVal GODOWNNAME As String, ByVal ItemDesc As String, ByVal IMGURL As String, ByVal VoucherNumber As String)
    Private Delegate Sub LoadInvoiceThread_Delegate(ByVal LedgerName As String, ByVal vDate As String, ByVal vToDate As String)
    Private Delegate Sub LvFriendListLoad_Delegate(ByVal LedgerID As String, ByVal LedgerName As String, ByVal Presence As String)
    ''' <summary>
    ''' Thirteen generic string fields are followed by one Integer, so a call must pass a whole
    ''' number last.
    ''' </summary>
    Private Delegate Sub ListViewVoucherOutboxAddItem_Delegate(ByVal fld1 As String, ByVal fld2 As String, ByVal fld3 As String, ByVal fld4 As String, ByVal fld5 As String, ByVal fld6 As String, ByVal fld7 As String, ByVal fld8 As String, ByVal fld9 As String, ByVal fld10 As String,
         ByVal fld11 As String, ByVal fld12 As String, ByVal fld13 As String, ByVal fld14 As Integer)
    Private Delegate Sub SetSelectedNotificationName_Delegate(ByVal StrStatus As String)
    ''' <summary>
    ''' Despite its name, this takes a String by reference rather than a Label.
    ''' </summary>
    Private Delegate Sub UpdateLabelText_Delegate(ByRef lblStatus As String)
    Private Delegate Sub del()
    Private Delegate Sub pnlLoading_Delegate()
    Private Delegate Sub pnlSales_Delegate()
End Class
Friend Class ListViewItemDateComparer
    Implements IComparer
    ''' <summary>
    ''' Zero-based index into SubItems, where index 0 is the item's own text and 1 is the first
    ''' added column.
    ''' </summary>
    Private col As Integer
    Private _sort As SortOrder = SortOrder.Ascending
    ''' <summary>
    ''' A row without the column, such as one added before its subitems, compares as empty text.
    ''' Any sort other than Descending, including SortOrder.None, gives ascending order.
    ''' </summary>
    Public Sub New(ByVal column As Integer, ByVal sort As SortOrder)
        col = column
        _sort = sort
    End Sub
    ''' <summary>
    ''' Orders two rows by column text with String.Compare, which is culture-aware and
    ''' case-sensitive; for example, "Apple" against "Banana" gives a negative result ascending and
    ''' a positive one descending.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim obj1 As String
        Dim obj2 As String
        Dim ans As Integer = -1
        ' DirectCast throws InvalidCastException if either argument is not a ListViewItem.
        obj1 = If(col < DirectCast(x, ListViewItem).SubItems.Count, DirectCast(x, ListViewItem).SubItems(col).Text, "")
        obj2 = If(col < DirectCast(y, ListViewItem).SubItems.Count, DirectCast(y, ListViewItem).SubItems(col).Text, "")
        ans = String.Compare(obj1, obj2)
        ' Flipping the sign reverses the order, and equal texts still give zero, so ties stay ties
        ' in both directions.
        If _sort = SortOrder.Descending Then
            'reverse comparison
            ans *= -1
        End If
        Return ans
    End Function
End Class
