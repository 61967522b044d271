' Part of the stand-in for the FlexCell grid control: the DataGridView inside FlexCell.Grid, its
' cell type and the drop-down editor of ComboBox columns.
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>The DataGridView that shows and edits the cells of a Grid.</summary>
Friend Class GridView
    Inherits DataGridView

    Friend ReadOnly Owner As Grid

    Public Sub New(owner As Grid)
        Me.Owner = owner
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        AllowUserToResizeRows = False
        AllowUserToOrderColumns = False
        RowHeadersVisible = False
        EnableHeadersVisualStyles = False
        SelectionMode = DataGridViewSelectionMode.CellSelect
        EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        BackgroundColor = SystemColors.Window
    End Sub

    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If Owner.HandleKey(e) Then Return
        MyBase.OnKeyDown(e)
    End Sub

    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        Owner.ViewKeyPress(e)
        If Not e.Handled Then MyBase.OnKeyPress(e)
    End Sub

    ' Enter and Tab reach the grid as keys (they commit and move) instead of the view's own moves.
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        Dim key = keyData And Keys.KeyCode
        If key = Keys.Enter OrElse key = Keys.Tab Then Return Owner.HandleKey(New KeyEventArgs(keyData))
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    Protected Overrides Function ProcessDataGridViewKey(e As KeyEventArgs) As Boolean
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Tab Then Return Owner.HandleKey(e)
        Return MyBase.ProcessDataGridViewKey(e)
    End Function
End Class

''' <summary>A text cell; in a ComboBox column it is edited with a drop-down list.</summary>
Friend Class GridTextCell
    Inherits DataGridViewTextBoxCell

    Private Function ComboList() As GridComboBox
        Dim view = TryCast(DataGridView, GridView)
        If view Is Nothing OrElse Not view.Owner.IsComboColumn(ColumnIndex) Then Return Nothing
        Return view.Owner.ComboBox(ColumnIndex)
    End Function

    Public Overrides ReadOnly Property EditType As Type
        Get
            If ComboList() IsNot Nothing Then Return GetType(GridComboEditor)
            Return MyBase.EditType
        End Get
    End Property

    Public Overrides Sub InitializeEditingControl(rowIndex As Integer, initialFormattedValue As Object, dataGridViewCellStyle As DataGridViewCellStyle)
        Dim list = ComboList()
        Dim editor = TryCast(DataGridView.EditingControl, GridComboEditor)
        If list Is Nothing OrElse editor Is Nothing Then
            MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
            Return
        End If
        ' The text cell's own set-up would replace the editor with a text box, so it is done here.
        editor.Items.Clear()
        editor.Items.AddRange(list.ItemTexts())
        editor.Text = Convert.ToString(initialFormattedValue)
        list.Editor = editor
    End Sub

    ' Mono draws cell texts with "&" as a mnemonic prefix; doubled, an "&" shows as itself.
    Private Shared ReadOnly OnMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing

    Protected Overrides Sub Paint(graphics As Graphics, clipBounds As Rectangle, cellBounds As Rectangle, rowIndex As Integer,
                                  cellState As DataGridViewElementStates, value As Object, formattedValue As Object, errorText As String,
                                  cellStyle As DataGridViewCellStyle, advancedBorderStyle As DataGridViewAdvancedBorderStyle,
                                  paintParts As DataGridViewPaintParts)
        If OnMono AndAlso TypeOf formattedValue Is String Then formattedValue = CStr(formattedValue).Replace("&", "&&")
        MyBase.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts)
    End Sub
End Class

''' <summary>Editor of the cells of a ComboBox column: a text box with a drop-down list.</summary>
Friend Class GridComboEditor
    Inherits ComboBox
    Implements IDataGridViewEditingControl

    Public Sub New()
        DropDownStyle = ComboBoxStyle.DropDown
    End Sub

    Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
    Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
    Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged

    Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return Text
        End Get
        Set(value As Object)
            Text = Convert.ToString(value)
        End Set
    End Property

    Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return Cursors.Default
        End Get
    End Property

    Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property

    Public Sub ApplyCellStyleToEditingControl(style As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Font = style.Font
        ForeColor = style.ForeColor
        ' A control's BackColor rejects a colour that is not fully opaque unless the control
        ' allows transparent backgrounds, so a translucent cell back colour is skipped and the
        ' editor keeps its own.
        If style.BackColor.A = 255 Then BackColor = style.BackColor
    End Sub

    Public Function EditingControlWantsInputKey(keyData As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        Select Case keyData And Keys.KeyCode
            Case Keys.Left, Keys.Right, Keys.Home, Keys.End, Keys.Delete, Keys.F4
                Return True
            Case Keys.Up, Keys.Down
                Return DroppedDown
            Case Else
                ' Other keys stay with the editor unless the grid wants them itself; Up and Down
                ' move within the list only while it is dropped down, and otherwise go to the
                ' grid.
                Return Not dataGridViewWantsInputKey
        End Select
    End Function

    Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return Text
    End Function

    Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        If selectAll Then Me.SelectAll()
    End Sub

    Protected Overrides Sub OnTextChanged(e As EventArgs)
        MyBase.OnTextChanged(e)
        EditingControlValueChanged = True
        ' Marking the current cell dirty lets the grid treat the typed or chosen text as a pending
        ' edit that it commits when editing ends.
        If EditingControlDataGridView IsNot Nothing Then EditingControlDataGridView.NotifyCurrentCellDirty(True)
    End Sub
End Class
