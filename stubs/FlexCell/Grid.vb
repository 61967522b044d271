' Stand-in for the FlexCell grid control (FlexCell.Grid), an outside component that can't be had
' here. It is built on the framework's DataGridView and offers only what ElmeTro's forms and
' ObjConMod call. As the callers use it, row 0 is the header row and column 0 the fixed column:
' grid cell (r, c) with r >= 1 is cell (r - 1, c) of the inner DataGridView, Cell(0, c) is the
' header of column c, and column 0 is a read-only column styled like a header.
' Events fire when the user edits (CellChange) or moves (LeaveCell, RowColChange) and when the
' code moves with SetFocus; changes the code makes to texts, rows or columns raise none.
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms

Public Class Grid
    Inherits UserControl

    ' The arguments of the three grid events; each carries Row and Col (GridCellEventArgs).
    Public Class CellChangeEventArgs
        Inherits GridCellEventArgs
        Public Sub New(row As Integer, col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class LeaveCellEventArgs
        Inherits GridCellEventArgs
        Public Sub New(row As Integer, col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    Public Class RowColChangeEventArgs
        Inherits GridCellEventArgs
        Public Sub New(row As Integer, col As Integer)
            MyBase.New(row, col)
        End Sub
    End Class

    ''' <summary>A cell's text was changed by the user.</summary>
    Public Event CellChange As EventHandler(Of CellChangeEventArgs)
    ''' <summary>The active cell is about to be left; Row and Col name the cell left.</summary>
    Public Event LeaveCell As EventHandler(Of LeaveCellEventArgs)
    ''' <summary>Another cell became active; Row and Col name it.</summary>
    Public Event RowColChange As EventHandler(Of RowColChangeEventArgs)

    Friend ReadOnly View As GridView
    Private ReadOnly cellTypes As New Dictionary(Of Integer, CellTypeEnum)
    Private ReadOnly combos As New Dictionary(Of Integer, GridComboBox)
    Private source As Object
    Private codeChanges As Integer      ' > 0 while the code (not the user) changes the grid
    Private inEvent As Integer          ' > 0 while a grid event is being handled
    Private codeMove As Boolean         ' True while SetFocus moves the active cell
    Private selStart As Integer
    Private borderKind As BorderStyleEnum = BorderStyleEnum.FixedSingle
    Private cellFont As Font
    Private keyGuard As Boolean
    Private lastKey As Object
    Private lastHandled As Boolean
    Private editStartText As String
    Private lastClickTime As Long = -1
    Private lastClickAt As Point

    Public Sub New()
        View = New GridView(Me) With {.Dock = DockStyle.Fill}
        Controls.Add(View)
        Cols = 1
        AddHandler View.CellValueChanged, AddressOf ViewCellValueChanged
        AddHandler View.CellLeave, AddressOf ViewCellLeave
        AddHandler View.CurrentCellChanged, AddressOf ViewCurrentCellChanged
        AddHandler View.EditingControlShowing, AddressOf ViewEditingControlShowing
        AddHandler View.CellBeginEdit, Sub(s, e) editStartText = Convert.ToString(View.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
        AddHandler View.MouseDown, AddressOf AnyMouseDown
        AddHandler View.DataError, Sub(s, e) e.ThrowException = False
    End Sub

    ' ---- size of the grid -------------------------------------------------------------------

    ''' <summary>Number of rows, header row 0 included.</summary>
    <DefaultValue(1)>
    Public Property Rows As Integer
        Get
            Return View.Rows.Count + 1
        End Get
        Set(value As Integer)
            Dim wanted = Math.Max(value, 1) - 1
            codeChanges += 1
            Try
                If View.Rows.Count < wanted Then View.Rows.Add(wanted - View.Rows.Count)
                While View.Rows.Count > wanted
                    View.Rows.RemoveAt(View.Rows.Count - 1)
                End While
            Finally
                codeChanges -= 1
            End Try
        End Set
    End Property

    ''' <summary>Number of columns, fixed column 0 included.</summary>
    <DefaultValue(1)>
    Public Property Cols As Integer
        Get
            Return View.Columns.Count
        End Get
        Set(value As Integer)
            Dim wanted = Math.Max(value, 1)
            codeChanges += 1
            Try
                While View.Columns.Count < wanted
                    View.Columns.Add(NewColumn(View.Columns.Count))
                End While
                While View.Columns.Count > wanted
                    View.Columns.RemoveAt(View.Columns.Count - 1)
                End While
            Finally
                codeChanges -= 1
            End Try
        End Set
    End Property

    Private Function NewColumn(index As Integer) As DataGridViewColumn
        Dim col As New DataGridViewTextBoxColumn With {
            .CellTemplate = New GridTextCell(),
            .SortMode = DataGridViewColumnSortMode.NotSortable,
            .MinimumWidth = 2}
        If index = 0 Then
            col.ReadOnly = True
            col.Frozen = True
            col.Width = 40
            col.DefaultCellStyle.BackColor = SystemColors.Control
            col.DefaultCellStyle.SelectionBackColor = SystemColors.Control
            col.DefaultCellStyle.SelectionForeColor = SystemColors.ControlText
        End If
        Return col
    End Function

    ' ---- cells, columns, rows ---------------------------------------------------------------

    Public Function Cell(row As Integer, col As Integer) As GridCell
        Return New GridCell(Me, row, col)
    End Function

    Public Function Column(col As Integer) As GridColumn
        Return New GridColumn(Me, col)
    End Function

    Public Function Row(index As Integer) As GridRow
        Return New GridRow(Me, index)
    End Function

    ''' <summary>The drop-down list that cells of a ComboBox column offer.</summary>
    Public Function ComboBox(col As Integer) As GridComboBox
        Dim combo As GridComboBox = Nothing
        If Not combos.TryGetValue(col, combo) Then
            combo = New GridComboBox(Me, col)
            combos(col) = combo
        End If
        Return combo
    End Function

    ''' <summary>The active cell (row 1, column 1 while none is active).</summary>
    Public ReadOnly Property ActiveCell As GridCell
        Get
            Dim current = View.CurrentCell
            If current Is Nothing Then Return New GridCell(Me, Math.Min(1, Rows - 1), Math.Min(1, Cols - 1))
            Dim col = current.ColumnIndex
            If col = 0 Then col = Math.Max(NextShownColumn(1), Math.Min(1, Cols - 1))
            Return New GridCell(Me, current.RowIndex + 1, col)
        End Get
    End Property

    Public ReadOnly Property Selection As GridSelection
        Get
            Return New GridSelection(Me)
        End Get
    End Property

    ''' <summary>Deletes data row <paramref name="row"/>; the rows below move up.</summary>
    Public Sub RemoveItem(row As Integer)
        DeleteRow(row)
    End Sub

    ''' <summary>
    ''' Fills the grid from a DataTable (or DataView): data column n shows in grid column n + 1
    ''' under its column name, data row n in grid row n + 1, and column 0 numbers the rows.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property DataSource As Object
        Get
            Return source
        End Get
        Set(value As Object)
            source = value
            Dim table = TryCast(value, DataTable)
            If table Is Nothing AndAlso TypeOf value Is DataView Then table = DirectCast(value, DataView).ToTable()
            If table Is Nothing Then Return
            codeChanges += 1
            Try
                Rows = 1
                Cols = table.Columns.Count + 1
                Rows = table.Rows.Count + 1
                For c = 0 To table.Columns.Count - 1
                    View.Columns(c + 1).HeaderText = table.Columns(c).ColumnName
                Next
                For r = 0 To table.Rows.Count - 1
                    Dim cells = View.Rows(r).Cells
                    cells(0).Value = CStr(r + 1)
                    For c = 0 To table.Columns.Count - 1
                        cells(c + 1).Value = Convert.ToString(table.Rows(r)(c))
                    Next
                Next
            Finally
                codeChanges -= 1
            End Try
        End Set
    End Property

    ' ---- properties the form designers set ----------------------------------------------------

    ''' <summary>Kept for the callers; the inner view always paints.</summary>
    <DefaultValue(True)>
    Public Property AutoRedraw As Boolean = True

    <DefaultValue(GetType(Bitmap), Nothing)>
    Public Property CheckedImage As Bitmap

    <DefaultValue(GetType(Bitmap), Nothing)>
    Public Property UncheckedImage As Bitmap

    Public Shadows Property DefaultFont As Font
        Get
            Return If(cellFont, Font)
        End Get
        Set(value As Font)
            cellFont = value
            View.DefaultCellStyle.Font = value
            View.ColumnHeadersDefaultCellStyle.Font = value
        End Set
    End Property

    Public Property DefaultRowHeight As Short
        Get
            Return CShort(View.RowTemplate.Height)
        End Get
        Set(value As Short)
            View.RowTemplate.Height = value
            For Each r As DataGridViewRow In View.Rows
                r.Height = value
            Next
        End Set
    End Property

    <DefaultValue(True)>
    Public Property GridLiness As Boolean
        Get
            Return View.CellBorderStyle <> DataGridViewCellBorderStyle.None
        End Get
        Set(value As Boolean)
            View.CellBorderStyle = If(value, DataGridViewCellBorderStyle.Single, DataGridViewCellBorderStyle.None)
        End Set
    End Property

    <DefaultValue(True)>
    Public Property MultiSelect As Boolean
        Get
            Return View.MultiSelect
        End Get
        Set(value As Boolean)
            View.MultiSelect = value
        End Set
    End Property

    <DefaultValue(BorderStyleEnum.FixedSingle)>
    Public Shadows Property BorderStyle As BorderStyleEnum
        Get
            Return borderKind
        End Get
        Set(value As BorderStyleEnum)
            borderKind = value
            View.BorderStyle = If(value = BorderStyleEnum.None, Windows.Forms.BorderStyle.None, Windows.Forms.BorderStyle.FixedSingle)
        End Set
    End Property

    Public Property BackColorBkg As Color
        Get
            Return View.BackgroundColor
        End Get
        Set(value As Color)
            View.BackgroundColor = value
        End Set
    End Property

    Public Property BackColorSel As Color
        Get
            Return View.DefaultCellStyle.SelectionBackColor
        End Get
        Set(value As Color)
            View.DefaultCellStyle.SelectionBackColor = value
        End Set
    End Property

    ''' <summary>Back colour of the active cell.</summary>
    Public Property BackColorActiveCellSel As Color

    ''' <summary>Start of the selected text in the active cell (its editor is opened).</summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property SelectionStart As Integer
        Get
            Return selStart
        End Get
        Set(value As Integer)
            selStart = value
            Later(Sub() SelectText(value, -1))
        End Set
    End Property

    ''' <summary>Length of the selected text in the active cell (its editor is opened).</summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property SelectionLength As Integer
        Get
            Dim box = TryCast(View.EditingControl, TextBoxBase)
            If box IsNot Nothing Then Return box.SelectionLength
            Dim combo = TryCast(View.EditingControl, Windows.Forms.ComboBox)
            Return If(combo Is Nothing, 0, combo.SelectionLength)
        End Get
        Set(value As Integer)
            Dim start = selStart
            Later(Sub() SelectText(start, value))
        End Set
    End Property

    ''' <summary>Focuses the cells (not the surrounding control).</summary>
    Public Shadows Function Focus() As Boolean
        Return View.Focus()
    End Function

    ' The grid keeps the size it is given, also with AutoSize set by the designer.
    Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
        Return Size
    End Function

    ' ---- helpers for the cell, column and row objects -----------------------------------------

    Friend Function IsComboColumn(col As Integer) As Boolean
        Dim kind As CellTypeEnum
        Return cellTypes.TryGetValue(col, kind) AndAlso kind = CellTypeEnum.ComboBox
    End Function

    Friend Function GetCellType(col As Integer) As CellTypeEnum
        Dim kind As CellTypeEnum
        cellTypes.TryGetValue(col, kind)
        Return kind
    End Function

    Friend Sub SetCellType(col As Integer, kind As CellTypeEnum)
        cellTypes(col) = kind
    End Sub

    ''' <summary>The inner cell behind grid cell (row, col): a header cell for row 0, Nothing when outside.</summary>
    Friend Function InnerCell(row As Integer, col As Integer) As DataGridViewCell
        If col < 0 OrElse col >= View.Columns.Count OrElse row < 0 OrElse row > View.Rows.Count Then Return Nothing
        If row = 0 Then Return View.Columns(col).HeaderCell
        Return View.Rows(row - 1).Cells(col)
    End Function

    Friend Function InnerColumn(col As Integer) As DataGridViewColumn
        If col < 0 OrElse col >= View.Columns.Count Then Return Nothing
        Return View.Columns(col)
    End Function

    Friend Function GetText(row As Integer, col As Integer) As String
        Dim target = InnerCell(row, col)
        If target Is Nothing Then Return ""
        If row = 0 Then Return View.Columns(col).HeaderText
        If target Is View.CurrentCell AndAlso View.IsCurrentCellInEditMode AndAlso View.EditingControl IsNot Nothing Then
            Return View.EditingControl.Text
        End If
        Return Convert.ToString(target.Value)
    End Function

    Friend Sub SetText(row As Integer, col As Integer, value As String)
        Dim target = InnerCell(row, col)
        If target Is Nothing Then Return
        codeChanges += 1
        Try
            If row = 0 Then
                View.Columns(col).HeaderText = value
            Else
                target.Value = value
                If target Is View.CurrentCell AndAlso View.IsCurrentCellInEditMode AndAlso View.EditingControl IsNot Nothing Then
                    View.EditingControl.Text = value
                End If
            End If
        Finally
            codeChanges -= 1
        End Try
    End Sub

    Friend Function BaseFont(row As Integer) As Font
        If row = 0 Then Return If(View.ColumnHeadersDefaultCellStyle.Font, View.Font)
        Return If(View.DefaultCellStyle.Font, View.Font)
    End Function

    Friend Sub DeleteRow(row As Integer)
        If row < 1 OrElse row > View.Rows.Count Then Return
        codeChanges += 1
        Try
            View.Rows.RemoveAt(row - 1)
        Finally
            codeChanges -= 1
        End Try
    End Sub

    ''' <summary>Makes (row, col) the active cell; column 0 and hidden columns pass to the next shown column.</summary>
    Friend Sub MoveTo(row As Integer, col As Integer, Optional report As Boolean = True)
        If inEvent > 0 Then
            Later(Sub() MoveTo(row, col, report))
            Return
        End If
        If row < 1 OrElse row > View.Rows.Count Then Return
        Dim target = NextShownColumn(Math.Max(col, 1))
        If target < 0 Then Return
        codeMove = report
        Try
            View.CurrentCell = View.Rows(row - 1).Cells(target)
        Catch ex As InvalidOperationException
            ' The view refuses to move while it validates or commits; the cell stays as it is.
        Finally
            codeMove = False
        End Try
    End Sub

    Private Function NextShownColumn(col As Integer) As Integer
        For c = col To View.Columns.Count - 1
            If View.Columns(c).Visible Then Return c
        Next
        Return -1
    End Function

    ' Runs now, or after the current event when a grid event is being handled (the inner view
    ' does not allow the active cell to change inside its own events).
    Private Sub Later(work As Action)
        If inEvent > 0 AndAlso IsHandleCreated Then
            BeginInvoke(work)
        ElseIf inEvent = 0 Then
            work()
        End If
    End Sub

    Private Sub SelectText(start As Integer, length As Integer)
        Dim current = View.CurrentCell
        If current Is Nothing Then Return
        If Not View.IsCurrentCellInEditMode Then
            If current.ReadOnly Then Return
            Try
                View.BeginEdit(False)
            Catch ex As InvalidOperationException
                Return
            End Try
        End If
        Dim box = TryCast(View.EditingControl, TextBoxBase)
        Dim combo = TryCast(View.EditingControl, Windows.Forms.ComboBox)
        Dim textLength = If(View.EditingControl Is Nothing, 0, View.EditingControl.Text.Length)
        start = Math.Max(0, Math.Min(start, textLength))
        If length < 0 Then length = 0
        length = Math.Min(length, textLength - start)
        If box IsNot Nothing Then box.Select(start, length)
        If combo IsNot Nothing Then combo.Select(start, length)
    End Sub

    ' ---- events ---------------------------------------------------------------------------

    ' A move the user makes (the view holds the focus) or one SetFocus asks for raises events.
    Private Function MoveIsReported() As Boolean
        Return codeChanges = 0 AndAlso (codeMove OrElse View.ContainsFocus)
    End Function

    Private Sub ViewCellValueChanged(sender As Object, e As DataGridViewCellEventArgs)
        If codeChanges > 0 OrElse e.RowIndex < 0 Then Return
        If Convert.ToString(View.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) = editStartText Then Return
        Raise(Sub() RaiseEvent CellChange(Me, New CellChangeEventArgs(e.RowIndex + 1, e.ColumnIndex)))
    End Sub

    Private Sub ViewCellLeave(sender As Object, e As DataGridViewCellEventArgs)
        If Not MoveIsReported() OrElse e.RowIndex < 0 OrElse e.ColumnIndex = 0 Then Return
        Raise(Sub() RaiseEvent LeaveCell(Me, New LeaveCellEventArgs(e.RowIndex + 1, e.ColumnIndex)))
    End Sub

    ' The fixed column 0 is never the active cell: the view passes on to the next shown column.
    Private Sub ViewCurrentCellChanged(sender As Object, e As EventArgs)
        Dim current = View.CurrentCell
        If current Is Nothing Then Return
        If current.ColumnIndex = 0 Then
            Dim row = current.RowIndex + 1, byUser = MoveIsReported()
            If IsHandleCreated AndAlso NextShownColumn(1) > 0 Then BeginInvoke(New Action(Sub() MoveTo(row, 1, byUser)))
            Return
        End If
        If Not MoveIsReported() Then Return
        Raise(Sub() RaiseEvent RowColChange(Me, New RowColChangeEventArgs(current.RowIndex + 1, current.ColumnIndex)))
    End Sub

    Private Sub Raise(handler As Action)
        inEvent += 1
        Try
            handler()
        Finally
            inEvent -= 1
        End Try
    End Sub

    ' Keys typed into a cell editor reach the grid's KeyDown and KeyPress as well.
    Private Sub ViewEditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs)
        RemoveHandler e.Control.KeyDown, AddressOf EditorKeyDown
        RemoveHandler e.Control.KeyPress, AddressOf EditorKeyPress
        AddHandler e.Control.KeyDown, AddressOf EditorKeyDown
        AddHandler e.Control.KeyPress, AddressOf EditorKeyPress
        RemoveHandler e.Control.MouseDown, AddressOf AnyMouseDown
        AddHandler e.Control.MouseDown, AddressOf AnyMouseDown
    End Sub

    Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs)
        If HandleKey(e) Then
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    ' A double click is told by time and place: its second click may land in the cell editor
    ' that the first click opened, where the view can't see it.
    Private Sub AnyMouseDown(sender As Object, e As MouseEventArgs)
        If e.Button <> MouseButtons.Left Then Return
        Dim at = DirectCast(sender, Control).PointToScreen(e.Location)
        Dim now As Long = Environment.TickCount
        Dim near = SystemInformation.DoubleClickSize
        If lastClickTime >= 0 AndAlso now - lastClickTime <= SystemInformation.DoubleClickTime AndAlso
           Math.Abs(at.X - lastClickAt.X) <= near.Width AndAlso Math.Abs(at.Y - lastClickAt.Y) <= near.Height Then
            lastClickTime = -1
            OnDoubleClick(EventArgs.Empty)
        Else
            lastClickTime = now
            lastClickAt = at
        End If
    End Sub

    Private Sub EditorKeyPress(sender As Object, e As KeyPressEventArgs)
        ViewKeyPress(e)
    End Sub

    ' Enter and Tab were handled as keys that move; their characters are not passed on.
    Friend Sub ViewKeyPress(e As KeyPressEventArgs)
        If e.KeyChar = ControlChars.Cr OrElse e.KeyChar = ControlChars.Tab Then
            e.Handled = True
            Return
        End If
        Dim handledBefore As Boolean
        If FirstReport(e.KeyChar, handledBefore) Then
            OnKeyPress(e)
            lastHandled = e.Handled
        Else
            e.Handled = handledBefore
        End If
    End Sub

    ' Under Mono one key can reach both the cell editor and the view; the grid reports it once.
    ' A key counts as the same while the message that brought it is being handled.
    Private Function FirstReport(key As Object, ByRef handledBefore As Boolean) As Boolean
        If keyGuard AndAlso Equals(key, lastKey) Then
            handledBefore = lastHandled
            Return False
        End If
        lastKey = key
        lastHandled = False
        keyGuard = True
        If IsHandleCreated Then BeginInvoke(New Action(Sub() keyGuard = False)) Else keyGuard = False
        Return True
    End Function

    ''' <summary>
    ''' Raises KeyDown for a key pressed in the grid. Enter and Tab commit the edit first; when the
    ''' handler neither handles the key nor moves, they move to the next shown cell. F4 opens the
    ''' list of a ComboBox column. Returns True when the key needs no further handling.
    ''' </summary>
    Friend Function HandleKey(e As KeyEventArgs) As Boolean
        Dim handledBefore As Boolean
        If Not FirstReport(e.KeyData, handledBefore) Then Return handledBefore
        lastHandled = RaiseKeyDown(e)
        Return lastHandled
    End Function

    Private Function RaiseKeyDown(e As KeyEventArgs) As Boolean
        Dim isMoveKey = e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Tab
        If isMoveKey AndAlso View.IsCurrentCellInEditMode Then View.EndEdit()
        Dim before = View.CurrentCellAddress
        OnKeyDown(e)
        If e.Handled Then Return True
        If isMoveKey Then
            If View.CurrentCellAddress = before Then MoveNext()
            Return True
        End If
        If e.KeyCode = Keys.F4 AndAlso View.CurrentCell IsNot Nothing AndAlso IsComboColumn(View.CurrentCell.ColumnIndex) Then
            If Not View.IsCurrentCellInEditMode AndAlso Not View.CurrentCell.ReadOnly Then View.BeginEdit(False)
            Dim combo = TryCast(View.EditingControl, Windows.Forms.ComboBox)
            If combo IsNot Nothing Then combo.DroppedDown = Not combo.DroppedDown
            Return True
        End If
        Return False
    End Function

    Private Sub MoveNext()
        Dim current = View.CurrentCell
        If current Is Nothing Then Return
        Dim col = NextShownColumn(current.ColumnIndex + 1)
        If col >= 0 Then
            MoveTo(current.RowIndex + 1, col)
        ElseIf current.RowIndex + 1 < View.Rows.Count Then
            MoveTo(current.RowIndex + 2, 1)
        End If
    End Sub

End Class

''' <summary>Row and column (grid numbering) of the cell a grid event is about.</summary>
Public Class GridCellEventArgs
    Inherits EventArgs

    Public Sub New(row As Integer, col As Integer)
        Me.Row = row
        Me.Col = col
    End Sub

    Public ReadOnly Property Row As Integer
    Public ReadOnly Property Col As Integer
End Class
