''' <summary>
''' A DataGrid column that shows a cell's text and edits it through a drop-down list of a table's
''' rows. The list shows the column displayColumn of the table and writes the column valueColumn
''' into the cell.
''' </summary>
Public Class DataGridComboBoxColumnStyle
    Inherits DataGridColumnStyle

    ''' <summary>
    ''' Hidden until Edit places it over a cell. Its isInEditOrNavigateMode flag stays True from
    ''' Edit until the user picks an item, and Commit writes to the cell only when the flag is
    ''' False.
    ''' </summary>
    Private WithEvents combo As New DataGridComboBox

    Public Sub New(ByVal table As DataTable, ByVal displayColumn As Integer, ByVal valueColumn As Integer)
        combo.DropDownStyle = ComboBoxStyle.DropDownList
        combo.Visible = False
        ' A BindingContext of its own keeps the list's current position apart from other controls
        ' bound to the same table through the form's context, so picking an item moves no other
        ' control's current row.
        combo.BindingContext = New BindingContext
        combo.DataSource = table
        combo.DisplayMember = table.Columns(displayColumn).ColumnName
        combo.ValueMember = table.Columns(valueColumn).ColumnName
    End Sub

    Protected Overrides Sub SetDataGridInColumn(ByVal value As DataGrid)
        MyBase.SetDataGridInColumn(value)
        ' The combo is added only once to the grid's controls, so the bounds Edit gets, given in
        ' grid coordinates, place it over the cell.
        If combo.Parent IsNot value Then value.Controls.Add(combo)
    End Sub

    Protected Overloads Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        combo.isInEditOrNavigateMode = True
        ' The combo is hidden before the selection is set, so the SelectedIndexChanged this raises
        ' finds it invisible and is not taken as the user's choice.
        combo.Visible = False
        combo.SelectedValue = CellText(source, rowNum)
        combo.Bounds = bounds
        combo.Enabled = Not [readOnly]
        combo.Visible = cellIsVisible
        If cellIsVisible Then combo.Focus()
    End Sub

    ' A choice in the shown list starts the edit; Commit then writes it into the cell.
    Private Sub combo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles combo.SelectedIndexChanged
        If combo.Visible Then
            combo.isInEditOrNavigateMode = False
            ColumnStartedEditing(combo)
        End If
    End Sub

    Protected Overrides Function Commit(ByVal dataSource As CurrencyManager, ByVal rowNum As Integer) As Boolean
        ' With no choice made since Edit, or no item selected, the cell keeps its value. True is
        ' returned either way, so the grid always accepts the commit.
        If Not combo.isInEditOrNavigateMode AndAlso combo.SelectedIndex >= 0 Then
            SetColumnValueAtRow(dataSource, rowNum, combo.SelectedValue)
        End If
        combo.isInEditOrNavigateMode = True
        combo.Visible = False
        Return True
    End Function

    Protected Overrides Sub Abort(ByVal rowNum As Integer)
        combo.isInEditOrNavigateMode = True
        combo.Visible = False
    End Sub

    Protected Overrides Sub ConcedeFocus()
        combo.Visible = False
    End Sub

    Private Function CellText(ByVal source As CurrencyManager, ByVal rowNum As Integer) As String
        Dim value As Object = GetColumnValueAtRow(source, rowNum)
        ' DBNull and Nothing both give the column's NullText, which Edit then tries to select and
        ' Paint draws.
        If IsDBNull(value) OrElse value Is Nothing Then Return NullText
        Return value.ToString
    End Function

    Protected Overrides Function GetMinimumHeight() As Integer
        ' Rows are kept at least as tall as the drop-down, so it covers the cell when shown.
        Return combo.PreferredHeight
    End Function

    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal value As Object) As Integer
        Return combo.PreferredHeight
    End Function

    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal value As Object) As Size
        Return New Size(Width, combo.PreferredHeight)
    End Function

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer)
        Paint(g, bounds, source, rowNum, False)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
        Paint(g, bounds, source, rowNum, New SolidBrush(DataGridTableStyle.BackColor), New SolidBrush(DataGridTableStyle.ForeColor), alignToRight)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        g.FillRectangle(backBrush, bounds)
        ' This draws the cell's stored value, the valueColumn text, not the displayColumn text the
        ' list shows for it.
        g.DrawString(CellText(source, rowNum), DataGridTableStyle.DataGrid.Font, foreBrush, RectangleF.op_Implicit(bounds))
    End Sub

End Class
