' Shows a list of measure records as UCMeasureItem controls and lets the user sort them by one of
' four keys and filter them by a search phrase. Init or UpdateMeasureList builds one item control
' per MeasureInfo in the BindingSource. SortMeasureList then orders both the full and the filtered
' item lists and numbers the items, and SearchMeasure rebuilds the filtered list that the ListBox
' shows. Edit, delete and mail actions raised by any item reach this control through shared events
' and are forwarded to the parent as events of this control.
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports OBVEVO.Domain.Procedures

Class UCMeasureList
    ''' <summary>
    ''' The parent handles these events; this control only forwards requests and never changes the
    ''' measure data itself.
    ''' </summary>
    Public Event NewMeasureEvent()
    Public Event EditMeasureEvent(item As MeasureInfo)
    Public Event DeleteMeasureEvent(item As MeasureInfo)
    Public Event CloneMeasureEvent(item As MeasureInfo)
    Public Event OpenMailOutPropsEvent(mailID As Guid)
    Public Event OpenNewMailInFormEvent(mailOutID As Guid)
    Public Event OpenMailInPropsEvent(mailInID As Guid)

    ''' <summary>
    ''' Holds every item control in the current sort order; the "№" numbering is taken from this
    ''' list.
    ''' </summary>
    Private Property _measureItemList As List(Of UCMeasureItem)
    ''' <summary>
    ''' Holds the items currently bound to the ListBox: all of them when the search box is empty,
    ''' otherwise only the matches.
    ''' </summary>
    Private Property _filteredMeasureItemList As List(Of UCMeasureItem)
    ''' <summary>
    ''' Remembers the chosen sort key so that UpdateMeasureList can reapply it after a reload.
    ''' </summary>
    Private Property _lastSelectedSortIndex As Integer
    ''' <summary>
    ''' Keeps the MeasureInfo objects so that a number coming from an item event can be mapped back
    ''' to its record.
    ''' </summary>
    Private _measureInfoList As List(Of MeasureInfo)

    Public Sub Init(measureList As BindingSource)
        AddAllHandlers()
        _measureInfoList = New list(Of MeasureInfo)
        If measureList.Count > 0 Then _measureInfoList.AddRange(measureList.List)
        _measureItemList = New List(Of UCMeasureItem)
        Dim counter = 1
        For Each item In measureList
            Dim measureItem As New UCMeasureItem
            measureItem.Init(CType(item, MeasureInfo))
            counter += 1
            _measureItemList.Add(measureItem)
        Next
        LbMeasureList.ItemsSource = _measureItemList
        _filteredMeasureItemList = _measureItemList

        ' The order of these captions must match Case 0 to 3 in SortMeasureList, because the
        ' selected index is used as the sort key.
        CbMeasureSort.Items.Add("Вид меры")
        CbMeasureSort.Items.Add("Дата принятия меры")
        CbMeasureSort.Items.Add("Принятая мера")
        CbMeasureSort.Items.Add("Результат")

        _lastSelectedSortIndex = 0
        CbMeasureSort.SelectedIndex = _lastSelectedSortIndex
    End Sub

    Private Sub BtnNewMeasure_Click(sender As Object, e As Windows.RoutedEventArgs)
        RaiseEvent NewMeasureEvent()
    End Sub

    Private Sub OnEditMeasureEvent(mID As Integer)
        ' First throws InvalidOperationException if no record has this Номер, for example when an
        ' item event arrives after the list was reloaded without that record.
        Dim measureinfo = _measureInfoList.First(Function(x) x.Номер = mID)
        RaiseEvent EditMeasureEvent(measureinfo)
    End Sub

    Private Sub OnDeleteMeasureEvent(mID As Integer)
        Dim measureinfo = _measureInfoList.First(Function(x) x.Номер = mID)
        RaiseEvent DeleteMeasureEvent(measureinfo)
    End Sub

    Private Sub OnOpenMailOutPropsEvent(mailID As Guid)
        RaiseEvent OpenMailOutPropsEvent(mailID)
    End Sub

    Private Sub OnOpenNewMailInFormEvent(mailOutID As Guid)
        RaiseEvent OpenNewMailInFormEvent(mailOutID)
    End Sub

    Private Sub OnOpenMailInPropsEvent(mailInID As Guid)
        RaiseEvent OpenMailInPropsEvent(mailInID)
    End Sub

    Public Sub UpdateMeasureList(measureList As BindingSource)
        ' Clears the lists in place and refills them instead of replacing them with new objects.
        _measureItemList.Clear()
        _filteredMeasureItemList.Clear()
        _measureInfoList.Clear()
        If measureList.Count > 0 Then _measureInfoList.AddRange(measureList.List)
        Dim counter = 1
        For Each item In measureList
            Dim measureItem As New UCMeasureItem
            measureItem.Init(CType(item, MeasureInfo))
            counter += 1
            _measureItemList.Add(measureItem)
            measureItem.UpdateLayout()
        Next

        ' Binds a separate copy of the list, so the ListBox receives a new collection object;
        ' SortMeasureList replaces this binding a few lines later.
        Dim list As New List(Of UCMeasureItem)
        list.AddRange(_measureItemList)
        LbMeasureList.ItemsSource = list
        _filteredMeasureItemList.AddRange(_measureItemList)

        ' Sorting runs before the search so that SearchMeasure, which walks _measureItemList,
        ' produces matches in sorted order.
        SortMeasureList()

        If Not String.IsNullOrEmpty(TextBoxSearch.Text) Then
            SearchMeasure()
        End If
    End Sub

    Private Sub CbMeasureSort_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        _lastSelectedSortIndex = CbMeasureSort.SelectedIndex
        SortMeasureList()
    End Sub

    ''' <summary>
    ''' Sorts the Measure List depends on what is selected in the Combobox
    ''' </summary>
    Private Sub SortMeasureList()
        ' An index outside 0 to 3, such as -1 when nothing is selected, leaves both lists in their
        ' current order but still renumbers them. OrderBy is stable, so items with equal keys keep
        ' their previous relative order.
        Select Case _lastSelectedSortIndex
            Case 0
                _measureItemList = _measureItemList.OrderBy(Function(x) x.MeasureType).ToList
                _filteredMeasureItemList = _filteredMeasureItemList.OrderBy(Function(x) x.MeasureType).ToList
            Case 1
                _measureItemList = SortByMeasureDate(_measureItemList)
                _filteredMeasureItemList = SortByMeasureDate(_filteredMeasureItemList)
            Case 2
                _measureItemList = _measureItemList.OrderBy(Function(x) x.MeasureText).ToList
                _filteredMeasureItemList = _filteredMeasureItemList.OrderBy(Function(x) x.MeasureText).ToList
            Case 3
                _measureItemList = _measureItemList.OrderBy(Function(x) x.MeasureResult).ToList
                _filteredMeasureItemList = _filteredMeasureItemList.OrderBy(Function(x) x.MeasureResult).ToList
        End Select

        ' The numbers follow the full list, so filtered items keep their full-list position. With
        ' five items where only the second and fifth match, the ListBox shows "№ 2" and "№ 5".
        Dim counter = 1
        For Each item In _measureItemList
            item.IndexNumber = "№ " & counter.ToString
            counter += 1
        Next

        LbMeasureList.ItemsSource = _filteredMeasureItemList
    End Sub

    Private Function SortByMeasureDate(items As List(Of UCMeasureItem)) As List(Of UCMeasureItem)
        ' Items without a date come first, ordered by type, and dated items follow in ascending
        ' date order with type as the tie-breaker. For example, undated types "B" and "A" plus two
        ' dated items give A, B, then the earlier date, then the later date. CDate parses with the
        ' current culture and throws InvalidCastException on a non-empty string it cannot read.
        Dim measuresWithoutDate As List(Of UCMeasureItem) = items _
            .Where(Function(x) String.IsNullOrEmpty(x.MeasureDate)) _
            .OrderBy(Function(x) x.MeasureType).ToList
        Dim measuresWithDate As List(Of UCMeasureItem) = items _
            .Where(Function(x) Not String.IsNullOrEmpty(x.MeasureDate)) _
            .OrderBy(Function(x) CDate(x.MeasureDate)) _
            .ThenBy(Function(x) x.MeasureType).ToList

        Dim sum As New List(Of UCMeasureItem)
        sum.AddRange(measuresWithoutDate)
        sum.AddRange(measuresWithDate)

        Return sum
    End Function

    Private Sub TextBoxSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        SearchMeasure()
    End Sub

    Private Sub SearchMeasure()
        ' Mutates the list that may already be bound to the ListBox, which is why Items.Refresh is
        ' called afterwards to make the control re-read its contents.
        _filteredMeasureItemList.Clear()
        Dim searchPhrase = TextBoxSearch.Text.ToLower

        If String.IsNullOrEmpty(searchPhrase) Then
            _filteredMeasureItemList.AddRange(_measureItemList)
            LbMeasureList.ItemsSource = _filteredMeasureItemList
            LbMeasureList.Items.Refresh()
            LbMeasureList.UpdateLayout()
            Exit Sub
        End If

        For Each item In _measureItemList
            ' The match ignores case by lower-casing both sides. The recipient is only checked for
            ' mail items that have a recipient.
            If item.MeasureText.ToLower.Contains(searchPhrase) OrElse
                item.MeasureResult.ToLower.Contains(searchPhrase) OrElse
                (item.IsMail AndAlso Not item.IsEmptyRecipient AndAlso item.MailOutRecipient.ToLower.Contains(searchPhrase)) _
                Then
                _filteredMeasureItemList.Add(item)
            End If
        Next

        LbMeasureList.ItemsSource = _filteredMeasureItemList
        LbMeasureList.Items.Refresh()
        LbMeasureList.UpdateLayout()
    End Sub

    Public Sub SetFocusForLoading()
        LbMeasureList.Focus()
    End Sub

    Public Sub AddAllHandlers()
        ' The events are accessed through the type name, so they are shared. These handlers
        ' receive events from every UCMeasureItem instance and stay attached until
        ' RemoveAllHandlers runs.
        AddHandler UCMeasureItem.EditMeasureEvent, AddressOf OnEditMeasureEvent
        AddHandler UCMeasureItem.DeleteMeasureEvent, AddressOf OnDeleteMeasureEvent
        AddHandler UCMeasureItem.OpenMailOutPropsEvent, AddressOf OnOpenMailOutPropsEvent
        AddHandler UCMeasureItem.OpenNewMailInFormEvent, AddressOf OnOpenNewMailInFormEvent
        AddHandler UCMeasureMailIn.OpenMailInPropsEvent, AddressOf OnOpenMailInPropsEvent
    End Sub

    Public Sub RemoveAllHandlers()
        RemoveHandler UCMeasureItem.EditMeasureEvent, AddressOf OnEditMeasureEvent
        RemoveHandler UCMeasureItem.DeleteMeasureEvent, AddressOf OnDeleteMeasureEvent
        RemoveHandler UCMeasureItem.OpenMailOutPropsEvent, AddressOf OnOpenMailOutPropsEvent
        RemoveHandler UCMeasureItem.OpenNewMailInFormEvent, AddressOf OnOpenNewMailInFormEvent
        RemoveHandler UCMeasureMailIn.OpenMailInPropsEvent, AddressOf OnOpenMailInPropsEvent
    End Sub
End Class
