' Provides a WPF search control that filters the rows of a DataSet's first table by typed text and
' shows the matches in a drop-down combo box. Init loads the rows, sorted by the first title
' column, into a master list and into the combo box. Each edit of txtSearch runs OnTextChanged,
' which drops a stale selection, narrows the combo items against the master list and opens the
' drop-down. When the drop-down closes with an item selected, the control raises the two selection
' events with that row. PreviewMouseDown and DropDownClosed share the m_MouseDown flag.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Windows.Controls
Imports System.Windows
Imports OBVEVO.Common.CS.UI.Controls.ComboBoxEx
Imports System.Windows.Input


Public Class UCSelectSearch
    Private m_AllData As System.Data.DataSet
    Private m_formatTitle As String
    Private m_columnsTitle() As String
    ''' <summary>
    ''' This is the master list of every loaded row. Filter uses it to put back items that were
    ''' removed from the combo box.
    ''' </summary>
    Private m_source As List(Of SelectSearch) = New List(Of SelectSearch)
    Private m_MouseDown As Boolean = False
    Private m_maxDropDownHeight As Double

    Public ReadOnly Property ComboBox As ComboBox
        Get
            Return cbSearch
        End Get
    End Property

    'Выбрана строка
    Public Event ChangeSelectItemEvent(ByVal row As DataRow)

    'text поля изменен
    Public Event TextChange()

    'Выбрана строка (выделение, щелчок по строке)
    Public Event SelectItemCommit(ByVal row As DataRow)


    Public Sub Init(ByVal dsItemList As DataSet, ByVal formatTitle As String, ByVal columnsTitle() As String)
        m_AllData = dsItemList
        m_formatTitle = formatTitle
        m_columnsTitle = columnsTitle

        FillList()
    End Sub

    ''' <summary>
    ''' An item is selected only if its text equals the new text exactly, case included. If nothing
    ''' matches, the current selection is left as it was.
    ''' </summary>
    Public Sub SetText(ByVal valueText As String)
        cbSearch.Text = valueText

        For Each i As SelectSearch In cbSearch.Items
            If cbSearch.Text = i.ToString Then
                cbSearch.SelectedItem = i
                cbSearch.IsDropDownOpen = False
                Exit For
            End If
        Next
    End Sub

    Private Sub FillList()
        cbSearch.Items.Clear()
        m_source.Clear()

        Dim dv As DataView = m_AllData.Tables(0).DefaultView
        ' The sort reads m_columnsTitle(0), so at least one title column is required. Rows are
        ' loaded in ascending order of that column.
        dv.Sort = m_columnsTitle(0) & " ASC"

        For Each drv As DataRowView In dv
            AddItem(drv.Row)
        Next

        cbSearch.Focus()
        m_maxDropDownHeight = cbSearch.MaxDropDownHeight
        If (Not String.IsNullOrEmpty(Me.cbSearch.Text)) Then
            OnTextChanged()
        End If
    End Sub

    ''' <summary>
    ''' Each row gets two separate wrappers, so master entries and combo entries are matched by
    ''' their text rather than by reference.
    ''' </summary>
    Private Sub AddItem(ByVal row As DataRow)
        m_source.Add(New SelectSearch(row, m_columnsTitle, m_formatTitle))
        cbSearch.Items.Add(New SelectSearch(row, m_columnsTitle, m_formatTitle))
    End Sub

    Private Sub Filter()
        Dim filterText As String = Trim(txtSearch.Text.ToLower)

        ' The item list is copied first so that removing items does not disturb the loop. Matching
        ' is a case-insensitive substring test, so blank search text keeps every item.
        For Each i As SelectSearch In cbSearch.Items.Cast(Of Object)().ToList
            If Not i.ToString.ToLower.Contains(filterText) Then
                cbSearch.Items.Remove(i)
            End If
        Next

        ' Matching master items whose text is not already shown are appended at the end. After the
        ' list is narrowed and then widened, it may no longer follow the sorted order. An entry
        ' whose text equals one already present is not added again.
        For Each i As SelectSearch In m_source
            Dim add As Boolean = True
            For Each j As SelectSearch In cbSearch.Items
                If j.ToString = i.ToString Then
                    add = False
                    Exit For
                End If
            Next

            If i.ToString.ToLower.Contains(filterText) Then
                If add Then cbSearch.Items.Add(i)
            End If
        Next
    End Sub

    Private Sub txtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        OnTextChanged()
    End Sub

    Private Sub OnTextChanged()
        ' A selection whose text no longer matches the typed text is cleared. This lets the filter
        ' run and TextChange fire in the next step.
        If Not cbSearch.SelectedItem Is Nothing Then
            If cbSearch.SelectedItem.ToString <> txtSearch.Text Then
                cbSearch.SelectedIndex = -1
            End If
        End If

        If cbSearch.SelectedItem Is Nothing Then
            Filter()
            RaiseEvent TextChange()
        End If

        ' With no matches, the drop-down is shrunk to the combo box's own height. Otherwise the
        ' height saved in FillList is restored and the list is opened.
        If cbSearch.Items.Count = 0 Then
            cbSearch.MaxDropDownHeight = cbSearch.ActualHeight
        Else
            cbSearch.MaxDropDownHeight = m_maxDropDownHeight
            If Not cbSearch.IsDropDownOpen Then
                cbSearch.IsDropDownOpen = True
            End If
        End If

        'если не установить фокус на поле ввода, курсор сместится в начало текста
        Dim textBox As TextBox = TryCast(cbSearch.Template.FindName("PART_EditableTextBox", cbSearch), TextBox)
        If Not (textBox Is Nothing) Then
            textBox.Focus()
            textBox.SelectionStart = textBox.Text.Length
        End If
    End Sub

    ''' <summary>
    ''' The list stays open only when the last PreviewMouseDown opened it and set m_MouseDown.
    ''' </summary>
    Private Sub cbSearch_DropDownClosed(sender As Object, e As RoutedEventArgs)
        'для того чтобы скрыть раскрывшийся ComboBox при открытии диалогового окна другой формы
        If Not m_MouseDown Then
            cbSearch.IsDropDownOpen = False
        Else
            cbSearch.IsDropDownOpen = True
        End If
    End Sub

    Private Sub cbSearch_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles cbSearch.PreviewMouseDown
        'флаг для того чтобы раскрывать или нет ComboBox в зависимости откуда была нажата кнопка мыши
        'при открытии данного контрола или в клиентской области (выбрали строку или нажали в не поля ввода)
        If (Not cbSearch.IsDropDownOpen) AndAlso (cbSearch.Items.Count > 0) Then
            cbSearch.IsDropDownOpen = True
            m_MouseDown = True
        Else
            m_MouseDown = False
        End If

    End Sub

    Public Sub SetMailId(ByVal mailId As Guid)
        ' CType expects mail_id to hold a Guid in every row. If no item matches, the selection and
        ' the drop-down are left unchanged.
        Dim fitem As SelectSearch = cbSearch.Items.Cast(Of SelectSearch).FirstOrDefault(Function(itm As SelectSearch) CType(itm.Item("mail_id"), Guid) = mailId)
        If Not fitem Is Nothing Then
            cbSearch.SelectedItem = fitem
            cbSearch.IsDropDownOpen = False
        End If
    End Sub


    ''' <summary>
    ''' Despite its name, this runs when the drop-down closes. It raises SelectItemCommit and then
    ''' ChangeSelectItemEvent with the same row. Closing without a selection raises neither event.
    ''' </summary>
    Private Sub cbSearch_SelectionChanged(sender As System.Object, e As System.EventArgs) Handles cbSearch.DropDownClosed
        If Not cbSearch.SelectedItem Is Nothing Then
            RaiseEvent SelectItemCommit(CType(cbSearch.SelectedItem, SelectSearch).Item)
            RaiseEvent ChangeSelectItemEvent(CType(cbSearch.SelectedItem, SelectSearch).Item)
        End If
    End Sub
End Class
