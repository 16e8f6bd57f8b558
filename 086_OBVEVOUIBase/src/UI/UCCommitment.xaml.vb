' Provides a searchable, editable combo box of commitments loaded from CommitmentBO.GetAll. Init
' must run first: it stores column titles, a lookup filter and a vote-text flag, then LoadData
' fills both the combo and treeCommitment, a full copy used to restore entries that a search
' removed. The combo always ends with a sentinel item flagged IsNewObject, and selecting it opens
' the filter's dialog for adding an entry and reloads on OK. Typing, and Delete or Back, set
' IsTextInput so that text changes filter the items through SearchText, while other text changes
' restore the full list.
Imports System.Windows.Controls
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase.Lookup


Namespace UI
Public Class UCCommitment

    'Дерева для хранения неизменяемого списка документов
    Private treeCommitment As List(Of SelectCommitment) = New List(Of SelectCommitment)
    'Открыт ли список
    Private isOpenSearch As Boolean = False
    'Ввели ли мы что-нибудь не из списка
    Private IsTextInput As Boolean = False
    'Запоминаем первоначальную высоту, после отработке формы увеличения справочника
    Private MaxHeight As Double
    'Запоминаем выбранный ранее вид, после отработке формы увеличения справочника
    Private selectedCommitmentOld As SelectCommitment = Nothing
    'Запоминаем индекс предыдущего выбранного пункта для обработки вызова справочника в увеличении
    Private idxSelect As Integer = -1

    ''' <summary>
    ''' Exposes the inner combo so that callers can bind to it or read its selection directly.
    ''' </summary>
    Public ReadOnly Property ComboBox As ComboBox
        Get
            Return cbSearch
        End Get
    End Property

    Private columnsTitle As String()
    ''' <summary>
    ''' Supplies the dialog that is shown when the sentinel item is chosen.
    ''' </summary>
    Private filter As LookupFilter

    ''' <summary>
    ''' Виден ли текст голосования
    ''' </summary>
    Private voteTextIsVisible As Boolean

    Public Sub Init(columnsTitle As String(), filter As LookupFilter, voteTextIsVisible As Boolean)
        Me.columnsTitle = columnsTitle
        Me.filter = filter
        Me.voteTextIsVisible = voteTextIsVisible
        LoadData()
    End Sub

    Public Sub SetText(valueText As String)
        cbSearch.Text = valueText
        ' Matches by the item's ToString, so the first item whose display text equals the given
        ' text is selected; if none matches, the text stays and the selection is left unchanged.
        Dim selectItem = From item In cbSearch.Items.Cast(Of Object) Where cbSearch.Text = item.ToString() Select item
        Dim res = DirectCast(selectItem.FirstOrDefault(), SelectCommitment)
        If Not IsNothing(res) Then
            cbSearch.SelectedItem = res
            cbSearch.IsDropDownOpen = False
        End If
    End Sub

    'Загружаем все элементы
    Private Sub LoadData()
        'Создаем датасет со всеми элементами
        Dim ds As CommitmentDS = CommitmentBO.GetAll()

        'Очищаем комбобокс
        cbSearch.Items.Clear()
        Dim dvAll As DataView = ds.Tables(0).DefaultView

        For Each row As DataRowView In dvAll
            SetItem(row.Row)
        Next

        'Запоминаем старое выделение
        For Each item As SelectCommitment In cbSearch.Items
            Dim commOld = item
            Dim find = treeCommitment.Where(Function(n) n.CommitmentName = commOld.CommitmentName).FirstOrDefault()
            If IsNothing(find) Then
                selectedCommitmentOld = commOld
                Exit For
            End If
        Next
        ' Rebuilt after the comparison above so that it mirrors the freshly loaded data.
        treeCommitment.Clear()

        'Заполняем дерево
        For Each row As DataRowView In dvAll
            SetTreeCommitment(row.Row)
        Next
        SetItem(Nothing)
        'Устанавливаем фокус
        cbSearch.Focus()
        'Запоминаем высоту
        MaxHeight = cbSearch.MaxDropDownHeight

    End Sub

    'Добавляем запись в список
    Private Sub SetItem(row As DataRow)
        If row Is Nothing Then
            cbSearch.Items.Add(New SelectCommitment() With {.IsNewObject = True})
        Else
            cbSearch.Items.Add(New SelectCommitment(row, columnsTitle, voteTextIsVisible))
        End If
    End Sub

    'Заполняем дерево
    Private Sub SetTreeCommitment(row As DataRow)
        treeCommitment.Add(New SelectCommitment(row, columnsTitle, voteTextIsVisible))
    End Sub

    'Обработка событий контрола
    Private Sub SearchText()
        ' The search is a trimmed, case-insensitive substring match.
        Dim search As String = Trim(txtSearch.Text.ToLower)

        'Удаляем элементы
        For Each item In cbSearch.Items.Cast(Of Object).ToList()
            Dim itemName = DirectCast(item, SelectCommitment)
            If Not itemName.ToString().ToLower().Contains(search) AndAlso Not itemName.IsNewObject Then
                cbSearch.Items.Remove(item)
            End If
        Next

        'Удаляем последнее пустое значение 
        cbSearch.Items.RemoveAt(cbSearch.Items.Count - 1)

        ' Re-adds matching entries that an earlier search had removed, skipping any whose text is
        ' already present; for example, with Alpha and Beta and a search of "al", Beta is removed,
        ' Alpha stays, and the sentinel follows.
        For Each item In treeCommitment
            Dim add As Boolean = True
            Dim find = (From subItem In cbSearch.Items.Cast(Of Object) Where subItem.ToString() = item.ToString()).FirstOrDefault()
            If find Is Nothing Then
                add = True
            Else
                add = False
            End If
            If item.ToString().ToLower().Contains(search) Then
                If add Then
                    cbSearch.Items.Add(item)
                End If
            End If
        Next
        'Добавляем новую запись
        SetItem(Nothing)
    End Sub

    Private Sub Combo_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbSearch.SelectionChanged
        ' Reaching the sentinel opens the add dialog; if the filter returns no dialog, the code
        ' falls through and the sentinel's index is remembered.
        If Not cbSearch.SelectedItem Is Nothing AndAlso DirectCast(cbSearch.SelectedItem, SelectCommitment).IsNewObject = True Then
            IsTextInput = False
            'Увеличиваем справочник, если есть для этого возможность
            Using frm = filter.CreateDialogNewObject()
            If Not frm Is Nothing Then
                'Отрабатываем добавление нового значения
                If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    LoadData()
                    ' Selects the entry that LoadData found to be new.
                    cbSearch.SelectedItem = selectedCommitmentOld
                    selectedCommitmentOld = Nothing
                Else
                    ' On cancel, the previous selection is restored, and the early exit keeps
                    ' idxSelect at its old value.
                    cbSearch.SelectedIndex = idxSelect
                    Exit Sub
                End If
            End If
            End Using
        End If
        ' Remembered so that a cancelled add can return to this selection.
        idxSelect = cbSearch.SelectedIndex
    End Sub

    Private Sub cbSearch_Click(sender As Object, e As Windows.RoutedEventArgs)
        ' Uses the state recorded in PreviewMouseDown, so a click that just opened the list keeps
        ' it open and a click on an open list closes it.
        cbSearch.IsDropDownOpen = isOpenSearch
    End Sub

    Private Sub cbSearch_PreviewMouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles cbSearch.PreviewMouseDown
        If cbSearch.IsDropDownOpen = False AndAlso cbSearch.Items.Count > 0 Then
            cbSearch.IsDropDownOpen = True
            isOpenSearch = True
        Else
            isOpenSearch = False
        End If
    End Sub

    Private Sub cbSearch_PreviewTextInput(sender As System.Object, e As System.Windows.Input.TextCompositionEventArgs) Handles cbSearch.PreviewTextInput
        IsTextInput = True
    End Sub

    Private Sub cbSearch_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Delete OrElse e.Key = System.Windows.Input.Key.Back Then
            IsTextInput = True
        End If
    End Sub

    Private Sub txtSearch_TextChanged(sender As System.Object, e As System.Windows.Controls.TextChangedEventArgs)
        If IsTextInput Then
            ' Once the typed text no longer equals the selected item, the selection is cleared so
            ' that filtering can run.
            If Not cbSearch.SelectedItem Is Nothing AndAlso cbSearch.SelectedItem.ToString() <> txtSearch.Text Then
                cbSearch.SelectedIndex = -1
            End If
            If cbSearch.SelectedItem Is Nothing Then
                SearchText()
            End If
            If cbSearch.Items.Count = 0 Then
                ' With nothing to show, the drop-down shrinks to the combo's own height.
                cbSearch.MaxDropDownHeight = cbSearch.ActualHeight
            Else
                cbSearch.MaxDropDownHeight = MaxHeight
                If Not cbSearch.IsDropDownOpen Then
                    cbSearch.IsDropDownOpen = True
                End If
            End If
        Else
            ' The full list is entries plus the sentinel, so a count no larger than treeCommitment
            ' means a search trimmed it; for example, with 5 entries and 3 items shown, the 3
            ' missing entries are re-added before the sentinel, giving 6.
            If cbSearch.Items.Count > 0 AndAlso cbSearch.Items.Count <= treeCommitment.Count Then
                cbSearch.Items.RemoveAt(cbSearch.Items.Count - 1)
                For Each item In treeCommitment
                    Dim find = (From subItem In cbSearch.Items.Cast(Of Object) Where subItem.ToString() = item.ToString()).FirstOrDefault()
                    If find Is Nothing Then
                        cbSearch.Items.Add(item)
                    End If
                Next
                'Добавляем новую запись
                SetItem(Nothing)
            End If
        End If
        ' Refocuses the template's editable text box and moves the caret to the end, so that
        ' typing continues after the list changes.
        Dim tb = TryCast(cbSearch.Template.FindName("PART_EditableTextBox", cbSearch), TextBox)
        If Not tb Is Nothing Then
            tb.Focus()
            tb.SelectionStart = tb.Text.Length
        End If
    End Sub

    End Class
End Namespace
