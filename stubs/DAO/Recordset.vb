' Stand-in for DAO.Recordset, DAO.Fields and DAO.Field (the Access data-access COM library).
' Replaces the recordsets the Busy host program hands back from GetRecordset: a forward list of
' rows taken from a DataTable, with the members ElmeTro calls (RecordCount, MoveFirst, MoveNext,
' EOF, Close, Fields by number or name, Field.Name, Field.Value).

Public Class Recordset
    Private ReadOnly Table As DataTable
    Private Position As Integer
    Private Closed As Boolean
    Private ReadOnly FieldList As Fields

    ''' <summary>A recordset over the rows of table, standing on the first row.</summary>
    Public Sub New(table As DataTable)
        Me.Table = table
        FieldList = New Fields(Me)
    End Sub

    Public ReadOnly Property Fields As Fields
        Get
            Return FieldList
        End Get
    End Property

    Public ReadOnly Property RecordCount As Integer
        Get
            Return Table.Rows.Count
        End Get
    End Property

    ''' <summary>True once the position is past the last row (at once when there is none).</summary>
    Public ReadOnly Property EOF As Boolean
        Get
            Return Position >= Table.Rows.Count
        End Get
    End Property

    ''' <summary>Goes to the first row; like DAO, an empty recordset has no current record.</summary>
    Public Sub MoveFirst()
        If Table.Rows.Count = 0 Then Throw New InvalidOperationException("No current record.")
        Position = 0
    End Sub

    Public Sub MoveNext()
        If EOF Then Throw New InvalidOperationException("No current record.")
        Position += 1
    End Sub

    ''' <summary>Closes the recordset; like DAO, reading it afterwards fails.</summary>
    Public Sub Close()
        Closed = True
    End Sub

    Friend ReadOnly Property Columns As DataColumnCollection
        Get
            If Closed Then Throw New InvalidOperationException("Object invalid or no longer set.")
            Return Table.Columns
        End Get
    End Property

    Friend Function CurrentValue(column As Integer) As Object
        If Closed Then Throw New InvalidOperationException("Object invalid or no longer set.")
        If EOF Then Throw New InvalidOperationException("No current record.")
        Return Table.Rows(Position)(column)
    End Function
End Class

Public Class Fields
    Private ReadOnly Owner As Recordset

    Friend Sub New(owner As Recordset)
        Me.Owner = owner
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Owner.Columns.Count
        End Get
    End Property

    ''' <summary>The field at a number (from 0) or with a name (any case).</summary>
    Default Public ReadOnly Property Item(index As Object) As Field
        Get
            Dim column As Integer
            If TypeOf index Is String Then
                column = Owner.Columns.IndexOf(CStr(index))
                If column < 0 Then Throw New IndexOutOfRangeException("Item not found in this collection: " & CStr(index))
            Else
                column = Convert.ToInt32(index)
                If column < 0 OrElse column >= Count Then Throw New IndexOutOfRangeException("Item not found in this collection: " & column)
            End If
            Return New Field(Owner, column)
        End Get
    End Property
End Class

Public Class Field
    Private ReadOnly Owner As Recordset
    Private ReadOnly Column As Integer

    Friend Sub New(owner As Recordset, column As Integer)
        Me.Owner = owner
        Me.Column = column
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return Owner.Columns(Column).ColumnName
        End Get
    End Property

    ''' <summary>The value in the current row; a database null comes back as DBNull.</summary>
    Public ReadOnly Property Value As Object
        Get
            Return Owner.CurrentValue(Column)
        End Get
    End Property
End Class
