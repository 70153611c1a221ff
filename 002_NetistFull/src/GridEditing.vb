Imports System.ComponentModel
Imports System.Reflection

' Accommodates Mono's DataGridView, which parses the edited text before CellValidating and stores that parse whatever the check does, and neither shows nor parses a combo cell by its items' display text.
Friend Module GridEditing
    ' Set while a grid's check runs on the text as typed, which KeepCheckedText leaves alone.
    Private checkingTyped As Boolean

    ''' <summary>
    ''' Under Mono, lets each grid's own CellValidating check decide what a cell stores, as it does
    ''' on .NET, and shows and stores combo cells by their items.
    ''' </summary>
    Friend Sub Accommodate(ByVal ParamArray grids() As DataGridView)
        If Type.GetType("Mono.Runtime") Is Nothing Then Exit Sub
        For Each dgv In grids
            ' Mono's grid cannot add a row to a bound table: going onto its new row commits an
            ' empty row or fails, and the program quits.
            dgv.AllowUserToAddRows = False
            AddHandler dgv.CellFormatting, AddressOf ShowItemText
            AddHandler dgv.EditingControlShowing, AddressOf SelectHeldItem
            AddHandler dgv.CellValidating, AddressOf KeepCheckedText
            AddHandler dgv.DataError, AddressOf CommitTypedText
        Next
    End Sub

    ' A combo cell shows the display text of the item whose value it holds.
    Private Sub ShowItemText(ByVal sender As Object, ByVal e As DataGridViewCellFormattingEventArgs)
        Dim col = TryCast(CType(sender, DataGridView).Columns(e.ColumnIndex), DataGridViewComboBoxColumn)
        If col Is Nothing Then Exit Sub
        For Each item In CType(ListBindingHelper.GetList(col.DataSource), IEnumerable)
            Dim props = TypeDescriptor.GetProperties(item)
            If Equals(props(col.ValueMember).GetValue(item), e.Value) Then
                e.Value = props(col.DisplayMember).GetValue(item)
                e.FormattingApplied = True
                Exit For
            End If
        Next
    End Sub

    ' A combo editor opens on the item the cell holds.
    Private Sub SelectHeldItem(ByVal sender As Object, ByVal e As DataGridViewEditingControlShowingEventArgs)
        Dim combo = TryCast(e.Control, ComboBox)
        If combo IsNot Nothing Then combo.SelectedValue = CType(sender, DataGridView).CurrentCell.Value
    End Sub

    ' The check saw the typed text already parsed. If it put the stored value back in the editor, the
    ' stored value stays, as on .NET, where the grid parses the editor's text after the check.
    Private Sub KeepCheckedText(ByVal sender As Object, ByVal e As DataGridViewCellValidatingEventArgs)
        Dim dgv = CType(sender, DataGridView)
        If checkingTyped OrElse e.Cancel OrElse TypeOf dgv.EditingControl IsNot TextBox Then Exit Sub
        Dim cell = dgv.CurrentCell
        If dgv.EditingControl.Text = CStr(cell.FormattedValue) AndAlso Not Equals(e.FormattedValue, cell.Value) Then
            e.Cancel = True
            dgv.CancelEdit()
            dgv.Focus()
        End If
    End Sub

    ' The typed text did not parse, or the check could not take its parse: the check runs on the text
    ' as typed, then the cell stores what the check left in the editor ("" as no value), or a combo
    ' the value of its chosen item. The edit then ends; the move that asked for it does not happen.
    Private Sub CommitTypedText(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs)
        Dim dgv = CType(sender, DataGridView)
        If e.Context <> DataGridViewDataErrorContexts.Commit OrElse TypeOf e.Exception Is DataException OrElse Not dgv.IsCurrentCellInEditMode Then Exit Sub
        Dim cell = dgv.CurrentCell
        Dim value As Object
        Dim combo = TryCast(dgv.EditingControl, ComboBox)
        If combo IsNot Nothing Then
            value = If(combo.SelectedValue, DBNull.Value)
        Else
            ' Mono's grid offers no public way to raise CellValidating or make its arguments.
            Dim check = CType(Activator.CreateInstance(GetType(DataGridViewCellValidatingEventArgs), BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {cell.ColumnIndex, cell.RowIndex, dgv.EditingControl.Text}, Nothing), DataGridViewCellValidatingEventArgs)
            checkingTyped = True
            Try
                GetType(DataGridView).GetMethod("OnCellValidating", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(dgv, {check})
            Finally
                checkingTyped = False
            End Try
            If check.Cancel Then Exit Sub
            Dim text = dgv.EditingControl.Text
            If text = CStr(cell.FormattedValue) Then
                value = cell.Value
            ElseIf text = String.Empty Then
                value = DBNull.Value
            Else
                value = cell.ParseFormattedValue(text, cell.InheritedStyle, Nothing, Nothing)
            End If
        End If
        If Not Equals(value, cell.Value) Then
            Try
                cell.Value = value
            Catch ex As DataException
                ' Reported as the .NET grid reports a value the data refuses, and the edit goes on.
                GetType(DataGridView).GetMethod("OnDataError", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(dgv, {False, New DataGridViewDataErrorEventArgs(ex, cell.ColumnIndex, cell.RowIndex, DataGridViewDataErrorContexts.Commit)})
                Exit Sub
            End Try
        End If
        dgv.CancelEdit()
        dgv.Focus()
    End Sub
End Module
