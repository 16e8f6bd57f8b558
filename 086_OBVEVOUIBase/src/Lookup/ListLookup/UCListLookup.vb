' Wraps a combo box listing rows loaded from a LookupFilter, optionally preceded by an empty entry
' and followed by a create-new entry when the filter allows it. Init or
' InitDeptorAccountsWithOutClose stores the display settings and fills the list; the second also
' drops closed accounts and, given an account type, rows of other types. Picking the create-new
' entry opens the filter's dialog. On OK the list is refilled by the same fill routine as before
' and the newly appeared row is selected; on cancel the former index is restored. Selected hands
' the chosen row to listeners, and SelectChange forwards every index change.
Imports OBVEVO.Common.CS.UI.Grids
Imports System.ComponentModel

Namespace Lookup.ListLookup
Public Class UCListLookup
    Public Event Selected(ByVal row As System.Data.DataRow)
    Public Event SelectChange(ByVal sender As Object, ByVal e As EventArgs)
    Private _FilterOfLookup As LookupFilter
    ''' <summary>
    ''' Snapshot of the entries taken just before a refill that follows object creation;
    ''' SetPreviousValue compares the refilled list against it.
    ''' </summary>
    Private _ItemsList As List(Of ListItemLookup)
    Dim _formatTitle As String
    Dim _columnsFormatTitle As String()
    ''' <summary>
    ''' Last index seen by SelectedIndexChanged, restored when the create-new dialog is cancelled.
    ''' </summary>
    Dim prevItemIndex As Integer = -1
    Dim _addEmptyItem As Boolean
    ''' <summary>
    ''' A value of -1 means no account-type filtering; only RefreshData_Deptor reads it.
    ''' </summary>
    Dim accountType As Integer = -1
    ''' <summary>
    ''' True after InitDeptorAccountsWithOutClose, so a refill after creating an object keeps the
    ''' same filtering.
    ''' </summary>
    Dim _withOutClose As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    '''сделано прокси-свойство потому, что в SmartUIStyle присутствует почему-то 
    ''' спрятанное свойство .SelectedItem, которе зачем-то вызывает обновление
    ''' SelectedRow Для UCListLookup который {GridView}; в конце-концов приводит 
    ''' к обновлению Grid’a, и при этом некорректно обновляет грид, что приводи 
    ''' к некорректной работе формы, из окна которой был вызван данный UCListLookup.
    ''' </summary>
    Public ReadOnly Property SelectedItem() As System.Data.DataRow
        Get
            ' Callers must make sure an entry is selected. The empty and create-new entries are
            ' built with Nothing as their row.
            Return DirectCast(Me.cbItemsList.SelectedItem, ListItemLookup).Item
        End Get
    End Property

    Public ReadOnly Property ComboBox() As System.Windows.Forms.ComboBox
        Get
            Return Me.cbItemsList
        End Get
    End Property

    ''' <summary>
    ''' Read-only makes the combo a drop-down list with no free typing. columnsFormatTitle must be
    ''' an array; an empty one means entries are formatted from the filter's first column only. The
    ''' list is filled at once.
    ''' </summary>
    Public Sub Init(ByVal filter As LookupFilter, ByVal read_only As Boolean, ByVal formatTitle As String, _
                                   ByVal columnsFormatTitle As String(), Optional ByVal addEmptyItem As Boolean = False, _
                                   Optional ByVal accountType As Integer = -1)
        _FilterOfLookup = filter
        _formatTitle = formatTitle
        _columnsFormatTitle = columnsFormatTitle
        _addEmptyItem = addEmptyItem
        Me.accountType = accountType
        _withOutClose = False
        If read_only Then
            Me.cbItemsList.DropDownStyle = ComboBoxStyle.DropDownList
        Else
            Me.cbItemsList.DropDownStyle = ComboBoxStyle.DropDown
        End If
        RefreshData()
    End Sub

    Public Sub SetEmpty()
        SetValue(String.Empty, Nothing)
        Me.cbItemsList.SelectedIndex = -1
    End Sub

#Region " SetValue() "

    Public Sub SetValue(ByVal valueText As String)
        SetValue(valueText, Nothing)
    End Sub

    Public Sub SetValue(ByVal valueText As String, ByVal valueTag As Object)
        Me.Tag = valueTag
        Me.cbItemsList.Text = valueText
    End Sub

#End Region

    ''' <summary>
    ''' Entries always follow a fixed order: the optional empty entry at index 0, one entry per
    ''' loaded row, then the create-new entry last. SetPreviousValue relies on that last position.
    ''' </summary>
    Private Sub RefreshData()
        cbItemsList.Items.Clear()
        If _addEmptyItem Then
            cbitemslist.Items.Add(New ListItemLookup(Nothing, Nothing, String.Empty) With {.IsEmptyRow = True})
        End If
        For Each row As DataRow In _FilterOfLookup.LoadData.Rows
            If _columnsFormatTitle.Count = 0 Then
                cbItemsList.Items.Add(New ListItemLookup(row, New String() {_FilterOfLookup.Columns(0).FieldName}, _formatTitle))
            Else
                cbItemsList.Items.Add(New ListItemLookup(row, _columnsFormatTitle, _formatTitle))
            End If
        Next
        If _FilterOfLookup.IsCreateNewObject Then
            cbItemsList.Items.Add(New ListItemLookup(Nothing, Nothing, String.Empty) With {.IsNewObject = True})
        End If
    End Sub

    Public Sub InitDeptorAccountsWithOutClose(ByVal filter As LookupFilter, ByVal read_only As Boolean, ByVal formatTitle As String, _
                                   ByVal columnsFormatTitle As String(), Optional ByVal addEmptyItem As Boolean = False, _
                                   Optional ByVal accountType As Integer = -1)
        _FilterOfLookup = filter
        _formatTitle = formatTitle
        _columnsFormatTitle = columnsFormatTitle
        _addEmptyItem = addEmptyItem
        Me.accountType = accountType
        _withOutClose = True
        If read_only Then
            Me.cbItemsList.DropDownStyle = ComboBoxStyle.DropDownList
        Else
            Me.cbItemsList.DropDownStyle = ComboBoxStyle.DropDown
        End If
        RefreshData_Deptor()
    End Sub

    ''' <summary>
    ''' Same layout as RefreshData, but a row is kept only when is_close is false and, if
    ''' accountType is not -1, when its account_type text equals accountType or is DBNull. Example:
    ''' accountType 2 keeps open rows whose type is 2 or null and drops type 3. The table needs
    ''' is_close, and account_type when filtering by type.
    ''' </summary>
    Private Sub RefreshData_Deptor()
        cbItemsList.Items.Clear()
        If _addEmptyItem Then
            cbitemslist.Items.Add(New ListItemLookup(Nothing, Nothing, String.Empty) With {.IsEmptyRow = True})
        End If
        For Each row As DataRow In _FilterOfLookup.LoadData.Rows
            If _columnsFormatTitle.Count = 0 Then
                If accountType <> -1 Then
                    If Not (row("is_close")) AndAlso (row("account_type").ToString.Equals(accountType.ToString) OrElse row("account_type") Is DBNull.Value) Then
                        cbItemsList.Items.Add(New ListItemLookup(row, New String() {_FilterOfLookup.Columns(0).FieldName}, _formatTitle))
                    End If
                Else
                    If Not row("is_close") Then
                        cbItemsList.Items.Add(New ListItemLookup(row, New String() {_FilterOfLookup.Columns(0).FieldName}, _formatTitle))
                    End If
                End If
            Else


                If accountType <> -1 Then
                    If Not (row("is_close")) AndAlso (row("account_type").ToString.Equals(accountType.ToString) OrElse row("account_type") Is DBNull.Value) Then
                        cbItemsList.Items.Add(New ListItemLookup(row, _columnsFormatTitle, _formatTitle))
                    End If
                Else
                    If Not row("is_close") Then
                        cbItemsList.Items.Add(New ListItemLookup(row, _columnsFormatTitle, _formatTitle))
                    End If
                End If
            End If

        Next
        If (_FilterOfLookup.IsCreateNewObject) Then
            cbItemsList.Items.Add(New ListItemLookup(Nothing, Nothing, String.Empty) With {.IsNewObject = True})
        End If
    End Sub

    ''' <summary>
    ''' Selects the first real entry that has no counterpart in _ItemsList, comparing every filter
    ''' column as equal values or as both DBNull; that entry is the row the dialog just added. If
    ''' none differs, it falls back to Count - 2, the entry just before the trailing create-new one
    ''' (index 3 of 5 entries).
    ''' </summary>
    Private Sub SetPreviousValue()
        For Each item As ListItemLookup In cbItemsList.Items.Cast(Of ListItemLookup).Where(Function(li) Not li.IsNewObject And Not li.IsEmptyRow)
            If (Not _ItemsList.Any(Function(i As ListItemLookup) _
                                       _FilterOfLookup.Columns.All(Function(x) (Not i.IsEmptyRow AndAlso Not IsDBNull(Item.Item(x.FieldName)) AndAlso Not IsDBNull(i.Item(x.FieldName)) AndAlso Item.Item(x.FieldName) = i.Item(x.FieldName)) OrElse (Not i.IsEmptyRow AndAlso IsDBNull(Item.Item(x.FieldName)) AndAlso IsDBNull(i.Item(x.FieldName)))))) Then
                cbItemsList.SelectedItem = item
                Exit For
            End If
        Next
        If cbItemsList.SelectedIndex = -1 Then
            cbItemsList.SelectedIndex = cbItemsList.Items.Count - 2
        End If
    End Sub

    ''' <summary>
    ''' Keeps every entry except the create-new one, the empty entry included; the match in
    ''' SetPreviousValue never pairs with empty entries.
    ''' </summary>
    Private Function GetList() As List(Of ListItemLookup)
        Return cbItemsList.Items.Cast(Of Object).Where(Function(item) Not item.IsNewObject).Select(Function(item) item).Cast(Of ListItemLookup).ToList
    End Function

    ''' <summary>
    ''' Runs only on user commits. For a create-new pick with a dialog, OK takes a snapshot,
    ''' refills, reselects and then raises Selected for the new selection. Any other result restores
    ''' prevItemIndex and raises nothing. If the filter supplies no dialog, Selected is raised for
    ''' the create-new entry itself.
    ''' </summary>
    Private Sub cbItemsList_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbItemsList.SelectionChangeCommitted
        If cbItemsList.SelectedItem IsNot Nothing Then
            If DirectCast(cbItemsList.SelectedItem, ListItemLookup).IsNewObject Then
                Dim frm = _FilterOfLookup.CreateDialogNewObject
                If frm IsNot Nothing Then
                    Dim result As System.Windows.Forms.DialogResult = frm.ShowDialog(Me)
                    frm.Dispose()
                    If result = System.Windows.Forms.DialogResult.OK Then
                        _ItemsList = GetList()
                        If _withOutClose Then RefreshData_Deptor() Else RefreshData()
                        SetPreviousValue()
                    Else
                        cbItemsList.SelectedIndex = prevItemIndex
                        Exit Sub
                    End If

                End If

            End If
            RaiseEvent Selected(DirectCast(cbItemsList.SelectedItem, ListItemLookup).Item)
        End If
    End Sub

    ''' <summary>
    ''' The create-new entry is drawn in underlined blue and all others in the state's fore colour.
    ''' The highlighted entry also gets a tooltip with its text wrapped, shown at the entry's
    ''' bottom-right corner. Index -1 draws only the background and the focus rectangle.
    ''' </summary>
    Private Sub cbItemsList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbItemsList.DrawItem
        e.DrawBackground()
        If e.Index >= 0 Then
            Dim li As ListItemLookup = DirectCast(cbItemsList.Items.Item(e.Index), ListItemLookup)
            If li.IsNewObject Then
                Using underlineFont As New Font(cbItemsList.Font, FontStyle.Underline)
                    e.Graphics.DrawString(li.ToString, underlineFont, Brushes.Blue, e.Bounds)
                End Using
            Else
                Using foreBrush As New SolidBrush(e.ForeColor)
                    e.Graphics.DrawString(li.ToString, cbItemsList.Font, foreBrush, e.Bounds)
                End Using
            End If
            If ((e.State And DrawItemState.Selected) = DrawItemState.Selected) Then
                Dim selectedItemText As String = cbItemsList.GetItemText(cbItemsList.Items(e.Index))
                ToolTip1.Show((setLineBreak(selectedItemText)), cbItemsList, e.Bounds.Right, e.Bounds.Bottom)
            End If
        End If
        e.DrawFocusRectangle()
    End Sub

    ''' <summary>
    ''' Text under 80 characters is returned unchanged. Longer text is split on whitespace and
    ''' packed greedily, so a word longer than 80 stays whole on its own line, and the last line
    ''' keeps a trailing space.
    ''' </summary>
    Private Function setLineBreak(ByVal single_line_text As String) As String
        Dim multiline_text As New System.Text.StringBuilder
        If single_line_text.Length < 80 Then
            multiline_text.Append(single_line_text)
        Else
            Dim text_words As String() = single_line_text.Split()
            Dim multiline_sentence As New System.Text.StringBuilder

            For Each word As String In text_words
                If multiline_sentence.Length > 0 Then
                    ' The length includes the line's trailing space. Example: a 78-character line
                    ' plus a 5-letter word gives 83, so the line is emitted and the word starts
                    ' the next one.
                    If multiline_sentence.Length + word.Length > 80 Then
                        multiline_text.Append(multiline_sentence.ToString.Trim).Append(vbCrLf)
                        multiline_sentence = New System.Text.StringBuilder
                    End If
                End If
                multiline_sentence.Append(word)
                multiline_sentence.Append(" ")
            Next
            multiline_text.Append(multiline_sentence)
        End If
        Return multiline_text.ToString()
    End Function

    ''' <summary>
    ''' Records every index change, programmatic ones included, so that a cancelled create-new
    ''' dialog can return to it.
    ''' </summary>
    Private Sub cbItemsList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbItemsList.SelectedIndexChanged
        prevItemIndex = cbItemsList.SelectedIndex
        RaiseEvent SelectChange(sender, e)
    End Sub

    ''' <summary>
    ''' Mirrors the combo text into the control's own Text, so hosts reading Text see the current
    ''' entry or the typed value.
    ''' </summary>
    Private Sub cbItemsList_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbItemsList.TextChanged
        Me.Text = Me.cbItemsList.Text
    End Sub

    ''' <summary>
    ''' Shows the current text wrapped. The tooltip is hidden again on mouse leave and when the
    ''' drop-down closes, which also clears tooltips shown while items were drawn.
    ''' </summary>
    Private Sub cbItemsList_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbItemsList.MouseHover
        ToolTip1.Show((setLineBreak(cbItemsList.Text)), cbItemsList)
    End Sub

    Private Sub cbItemsList_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbItemsList.MouseLeave
        ToolTip1.Hide(cbItemsList)
    End Sub

    Private Sub cbItemsList_DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbItemsList.DropDownClosed
        ToolTip1.Hide(cbItemsList)
    End Sub

End Class
End Namespace
