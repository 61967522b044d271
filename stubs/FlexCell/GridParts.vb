' Part of the stand-in for the FlexCell grid control: the cell, column, row, selection and
' drop-down list objects that Grid.Cell, Column, Row, Selection and ComboBox hand out, and the
' enumerations the callers name. Cells outside the grid read as "" and ignore what is set.
Imports System.Collections
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>Cell alignment. The numbers are the ones the callers also pass as plain numbers.</summary>
Public Enum AlignmentEnum
    CenterCenter = 6
    CenterLeft = 10
    RightCenter = 14
    CenterRight = 14
End Enum

Public Enum CellTypeEnum
    TextBox = 0
    ComboBox = 1
End Enum

Public Enum BorderStyleEnum
    None = 0
    FixedSingle = 1
End Enum

Friend Module AlignmentMap
    Function ToContent(value As AlignmentEnum) As DataGridViewContentAlignment
        Select Case value
            Case AlignmentEnum.CenterCenter : Return DataGridViewContentAlignment.MiddleCenter
            Case AlignmentEnum.CenterLeft : Return DataGridViewContentAlignment.MiddleLeft
            Case AlignmentEnum.RightCenter : Return DataGridViewContentAlignment.MiddleRight
            Case Else : Return DataGridViewContentAlignment.NotSet
        End Select
    End Function

    Function FromContent(value As DataGridViewContentAlignment) As AlignmentEnum
        Select Case value
            Case DataGridViewContentAlignment.MiddleCenter : Return AlignmentEnum.CenterCenter
            Case DataGridViewContentAlignment.MiddleRight : Return AlignmentEnum.RightCenter
            Case Else : Return AlignmentEnum.CenterLeft
        End Select
    End Function
End Module

''' <summary>Grid cell (Row, Col); row 0 is the header row.</summary>
Public Class GridCell
    Private ReadOnly grid As Grid

    Friend Sub New(grid As Grid, row As Integer, col As Integer)
        Me.grid = grid
        Me.Row = row
        Me.Col = col
    End Sub

    Public ReadOnly Property Row As Integer
    Public ReadOnly Property Col As Integer

    Public Property Text As String
        Get
            Return grid.GetText(Row, Col)
        End Get
        Set(value As String)
            grid.SetText(Row, Col, value)
        End Set
    End Property

    Private Function Style() As DataGridViewCellStyle
        Dim inner = grid.InnerCell(Row, Col)
        Return If(inner Is Nothing, New DataGridViewCellStyle(), inner.Style)
    End Function

    ''' <summary>Text colour; Color.Empty while none was set.</summary>
    Public Property ForeColor As Color
        Get
            Return Style().ForeColor
        End Get
        Set(value As Color)
            Style().ForeColor = value
        End Set
    End Property

    Public Property BackColor As Color
        Get
            Return Style().BackColor
        End Get
        Set(value As Color)
            Style().BackColor = value
        End Set
    End Property

    Public Property FontBold As Boolean
        Get
            Dim f = Style().Font
            Return f IsNot Nothing AndAlso f.Bold
        End Get
        Set(value As Boolean)
            Dim s = Style()
            Dim f = If(s.Font, grid.BaseFont(Row))
            If f.Bold <> value Then s.Font = New Font(f, If(value, f.Style Or FontStyle.Bold, f.Style And Not FontStyle.Bold))
        End Set
    End Property

    Public Property Alignment As AlignmentEnum
        Get
            Return FromContent(Style().Alignment)
        End Get
        Set(value As AlignmentEnum)
            Style().Alignment = ToContent(value)
        End Set
    End Property

    ''' <summary>A locked cell can't be edited by the user.</summary>
    Public Property Locked As Boolean
        Get
            Dim inner = grid.InnerCell(Row, Col)
            Return inner Is Nothing OrElse Row = 0 OrElse inner.ReadOnly
        End Get
        Set(value As Boolean)
            Dim inner = grid.InnerCell(Row, Col)
            If inner IsNot Nothing AndAlso Row > 0 Then inner.ReadOnly = value
        End Set
    End Property

    ''' <summary>Makes this cell the active cell.</summary>
    Public Sub SetFocus()
        grid.MoveTo(Row, Col)
    End Sub
End Class

''' <summary>Grid column Col; column 0 is the fixed column.</summary>
Public Class GridColumn
    Private ReadOnly grid As Grid
    Private ReadOnly col As Integer

    Friend Sub New(grid As Grid, col As Integer)
        Me.grid = grid
        Me.col = col
    End Sub

    ''' <summary>Width in pixels; 0 hides the column.</summary>
    Public Property Width As Integer
        Get
            Dim inner = grid.InnerColumn(col)
            Return If(inner Is Nothing OrElse Not inner.Visible, 0, inner.Width)
        End Get
        Set(value As Integer)
            Dim inner = grid.InnerColumn(col)
            If inner Is Nothing Then Return
            inner.Visible = value > 0
            If value > 0 Then inner.Width = Math.Max(value, inner.MinimumWidth)
        End Set
    End Property

    Public Property Alignment As AlignmentEnum
        Get
            Dim inner = grid.InnerColumn(col)
            Return If(inner Is Nothing, AlignmentEnum.CenterLeft, FromContent(inner.DefaultCellStyle.Alignment))
        End Get
        Set(value As AlignmentEnum)
            Dim inner = grid.InnerColumn(col)
            If inner IsNot Nothing Then inner.DefaultCellStyle.Alignment = ToContent(value)
        End Set
    End Property

    Public Property Locked As Boolean
        Get
            Dim inner = grid.InnerColumn(col)
            Return inner Is Nothing OrElse inner.ReadOnly
        End Get
        Set(value As Boolean)
            Dim inner = grid.InnerColumn(col)
            If inner IsNot Nothing AndAlso col > 0 Then inner.ReadOnly = value
        End Set
    End Property

    ''' <summary>How the column's cells are edited (kept for the column number, also while the column is not there yet).</summary>
    Public Property CellType As CellTypeEnum
        Get
            Return grid.GetCellType(col)
        End Get
        Set(value As CellTypeEnum)
            grid.SetCellType(col, value)
        End Set
    End Property
End Class

''' <summary>Grid row Index.</summary>
Public Class GridRow
    Private ReadOnly grid As Grid
    Private ReadOnly index As Integer

    Friend Sub New(grid As Grid, index As Integer)
        Me.grid = grid
        Me.index = index
    End Sub

    ''' <summary>Removes the row; the rows below move up.</summary>
    Public Sub Delete()
        grid.DeleteRow(index)
    End Sub
End Class

''' <summary>The selected cells.</summary>
Public Class GridSelection
    Private ReadOnly grid As Grid

    Friend Sub New(grid As Grid)
        Me.grid = grid
    End Sub

    ''' <summary>Removes every row that holds a selected cell (or the active cell's row).</summary>
    Public Sub DeleteByRow()
        Dim view = grid.View
        Dim rows As New SortedSet(Of Integer)
        For Each c As DataGridViewCell In view.SelectedCells
            rows.Add(c.RowIndex)
        Next
        If rows.Count = 0 AndAlso view.CurrentCell IsNot Nothing Then rows.Add(view.CurrentCell.RowIndex)
        For Each r In rows.Reverse()
            grid.DeleteRow(r + 1)
        Next
    End Sub
End Class

''' <summary>The list offered by the cells of a ComboBox column.</summary>
Public Class GridComboBox
    Private ReadOnly grid As Grid
    Private ReadOnly col As Integer
    Private chosen As Integer = -1
    Friend Editor As Windows.Forms.ComboBox

    Friend Sub New(grid As Grid, col As Integer)
        Me.grid = grid
        Me.col = col
    End Sub

    ''' <summary>A DataTable, DataView or any list.</summary>
    Public Property DataSource As Object
    Public Property DisplayMember As String = ""
    Public Property ValueMember As String = ""

    ''' <summary>The texts shown: the DisplayMember column (else the first column) of each row.</summary>
    Friend Function ItemTexts() As Object()
        Dim texts As New List(Of Object)
        Dim view As DataView = Nothing
        If TypeOf DataSource Is DataTable Then view = DirectCast(DataSource, DataTable).DefaultView
        If TypeOf DataSource Is DataView Then view = DirectCast(DataSource, DataView)
        If view IsNot Nothing Then
            Dim field = If(view.Table.Columns.Contains(DisplayMember), DisplayMember, Nothing)
            For Each r As DataRowView In view
                texts.Add(Convert.ToString(If(field Is Nothing, r(0), r(field))))
            Next
        ElseIf TypeOf DataSource Is IEnumerable Then
            For Each item In DirectCast(DataSource, IEnumerable)
                texts.Add(Convert.ToString(item))
            Next
        End If
        Return texts.ToArray()
    End Function

    ''' <summary>
    ''' Index of the first item from <paramref name="start"/> whose text equals
    ''' (<paramref name="exact"/>) or begins with <paramref name="text"/>, case ignored; -1 if none.
    ''' </summary>
    Public Function FindItem(text As String, start As Integer, exact As Boolean) As Integer
        Dim items = ItemTexts()
        For i = Math.Max(start, 0) To items.Length - 1
            Dim item = CStr(items(i))
            If If(exact, String.Equals(item, text, StringComparison.OrdinalIgnoreCase),
                  item.StartsWith(text, StringComparison.OrdinalIgnoreCase)) Then Return i
        Next
        Return -1
    End Function

    ''' <summary>The chosen item; setting it also chooses it in an open editor of the column.</summary>
    Public Property SelectedIndex As Integer
        Get
            If EditorOpen() Then Return Editor.SelectedIndex
            Return chosen
        End Get
        Set(value As Integer)
            chosen = value
            If EditorOpen() AndAlso value < Editor.Items.Count Then Editor.SelectedIndex = value
        End Set
    End Property

    Private Function EditorOpen() As Boolean
        Dim view = grid.View
        Return Editor IsNot Nothing AndAlso view.IsCurrentCellInEditMode AndAlso view.EditingControl Is Editor AndAlso
            view.CurrentCell IsNot Nothing AndAlso view.CurrentCell.ColumnIndex = col
    End Function
End Class
