' Provides a WPF combo box that narrows its item list as the user types, with an add-item entry
' and a placeholder. DataSource and DisplayMember build a list of display strings kept
' index-aligned with the items. Typing queues a filter request, and a thread-pool worker applies
' only the newest one, handing the result back to the UI thread through the Dispatcher. One lock
' object guards the items, the display strings, the request queue and the worker flag. Choosing
' the last combo item raises CreateItemClicked instead of keeping that selection.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace Lookup.FilterableLookup
  ''' <summary>
  ''' Interaction logic for UCFilterableCombobox.xaml
  ''' </summary>
  Partial Public Class UCFilterableCombobox

    ''' <summary>
    ''' Guards _dataSource, _dataSourceDisplayMemberPath, _requests and _lock, which both the UI
    ''' thread and the filter worker touch.
    ''' </summary>
    Private ReadOnly dataSourceLocker As New Object

    Public Sub New()

      ' This call is required by the designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private _dataSource As List(Of Object)
    ''' <summary>
    ''' Display strings in the same order as _dataSource, so index i of one matches index i of the
    ''' other; filtering and text lookup rely on this.
    ''' </summary>
    Private _dataSourceDisplayMemberPath As List(Of String) 'facilitates the lookup based on DisplayMember 
    Public Property DataSource As IEnumerable(Of Object)
      Get
        Return _dataSource
      End Get
      Set(ByVal value As IEnumerable(Of Object))
        ' Nothing is ignored, and the current items stay in place.
        If value Is Nothing Then Exit Property
        SyncLock dataSourceLocker
          'Clear the requests queue if the value is modified
          _requests.Clear()
          ' Clearing the queue and the flag drops filters pending for the old items, and the full
          ' new set is shown.
          _lock = False
          _dataSource = value.ToList
          _dataSourceDisplayMemberPath = ReadDataSourceDisplayMemberPaths(_dataSource)
          cmbCollection.Collection = _dataSource
        End SyncLock
      End Set
    End Property

    Private Function ReadDataSourceDisplayMemberPaths(ByVal dataSource As IEnumerable(Of Object)) As List(Of String)
      If dataSource Is Nothing Then
        Return Nothing
      End If

      Dim res As New List(Of String)
      Dim i As Object
      For Each i In dataSource
        Dim value = GetObjectDisplayMemberValue(i)
        res.Add(value)
      Next
      Return res
    End Function

    ''' <summary>
    ''' Resolves DisplayMember by reflection as a public property or field; for any other member
    ''' kind, no match or no DisplayMember it falls back to ToString, and Nothing gives an empty
    ''' string.
    ''' </summary>
    Private Function GetObjectDisplayMemberValue(ByVal o As Object) As String
      If o Is Nothing Then
        Return String.Empty
      End If

      If Not String.IsNullOrEmpty(DisplayMember) Then
        Dim members = o.GetType.GetMember(DisplayMember)
        If members.Length > 0 Then
          Select Case members(0).MemberType
            Case Reflection.MemberTypes.Property
              Dim info = o.GetType.GetProperty(DisplayMember)
              If info Is Nothing Then Exit Select
              Return Convert.ToString(info.GetValue(o, Nothing))

            Case Reflection.MemberTypes.Field
              Dim info = o.GetType.GetField(DisplayMember)
              If info Is Nothing Then Exit Select
              Return Convert.ToString(info.GetValue(o))
          End Select
        End If
      End If

      'Return the decsription of the object or its ToString method result as fallback
      Return o.ToString
    End Function

    Private _displayMember As String
    Public Property DisplayMember As String
      Get
        Return _displayMember
      End Get
      Set(ByVal value As String)
        SyncLock dataSourceLocker
          _displayMember = value
          cmbSearch.DisplayMemberPath = value
          ' Display strings depend on the member name, so they are rebuilt whenever it changes.
          _dataSourceDisplayMemberPath = ReadDataSourceDisplayMemberPaths(_dataSource)
        End SyncLock
      End Set
    End Property

    Public Property Text As String
      Get
        Return cmbSearch.Text
      End Get
      Set(ByVal value As String)
        ' Selecting the matching item first lets a known display string set the selection as well
        ' as the text; empty text leaves the selection alone.
        If Not String.IsNullOrEmpty(value) Then
          SetCmbSearchSelectedIndexForText(value)
        End If
        If cmbSearch.Text <> value Then
          cmbSearch.Text = value
          ComboBoxTextBox.Text = value
        End If
      End Set
    End Property

    Public Sub SetTextAndResetFilter(text As String)
      Me.Text = text
      ResetFilter()
    End Sub

    ''' <summary>
    ''' Selects the first item whose display string equals text; if none matches, the selection is
    ''' unchanged.
    ''' </summary>
    Private Sub SetCmbSearchSelectedIndexForText(ByVal text As String)
      Dim length As Integer = _dataSourceDisplayMemberPath.Count - 1
      Dim iDx As Integer
      For iDx = 0 To length
        If _dataSourceDisplayMemberPath.Item(iDx) = text Then
          cmbSearch.SelectedItem = _dataSource.Item(iDx)
          Exit For
        End If
      Next

    End Sub

    Public Sub ResetFilter()
      SetFilterText(String.Empty)
    End Sub

    Public Sub RefreshFilter()
      SetFilterText()
    End Sub

    Public ReadOnly Property Value As Object
      Get
        Return cmbSearch.SelectedValue
      End Get
    End Property

    Public Property BtnAddItemText As String
      Get
        Return CStr(btnAddItem.Content)
      End Get
      Set(ByVal value As String)
        btnAddItem.Content = value
      End Set
    End Property

    Public Property PlaceHolder As String
      Get
        Return txtPlaceholder.Text
      End Get
      Set(ByVal value As String)
        txtPlaceholder.Text = value
      End Set
    End Property

    Private ReadOnly Property ComboBoxTextBox As TextBox
      Get
        ' TryCast yields Nothing when the template part isn't found or isn't a TextBox.
        Return TryCast(cmbSearch.Template.FindName("PART_EditableTextBox", cmbSearch), TextBox)
      End Get
    End Property

    Public Event CreateItemClicked As System.Action

#Region "Create Item"

    Private Sub RaiseEventCreateItemButtonClicked()
      ResetState()
      RaiseEvent CreateItemClicked()
    End Sub

    ''' <summary>
    ''' The last combo item is treated as the add-item entry; with no selection this is False.
    ''' </summary>
    Private Function IsAddButtonSelected() As Boolean
      If cmbSearch.SelectedIndex = -1 Then Return False
      Return cmbSearch.SelectedIndex = cmbSearch.Items.Count - 1
    End Function

    Private Sub ResetState()
      cmbSearch.SelectedItem = Nothing
      cmbSearch.SelectedIndex = -1
      Text = Nothing
      btnAddItem.IsHitTestVisible = False
      btnAddItem.IsHitTestVisible = True
    End Sub

#End Region

#Region "Load Entries Collection"

    Private Sub SetFilterText()
      SetFilterText(cmbSearch.Text)
    End Sub

    ''' <summary>
    ''' Starts a worker only when none is scheduled; while _lock is True, later calls just add to
    ''' the queue for that worker to pick up.
    ''' </summary>
    Private Sub SetFilterText(text As String)
      SyncLock dataSourceLocker
        _requests.Enqueue(text)
        If _lock = True Then Exit Sub
        _lock = True
      End SyncLock
      ThreadPool.QueueUserWorkItem(AddressOf ApplyFilter)
    End Sub

    Private _lock As Boolean = False
    Private _requests As New Queue(Of String)

    ''' <summary>
    ''' Runs on a thread pool thread. If "a", "ab" and "abc" are queued before it takes the lock,
    ''' only "abc" is filtered. The result is assigned on the UI thread through BeginInvoke, since
    ''' controls can't be touched here.
    ''' </summary>
    Private Sub ApplyFilter()
      Do
        SyncLock dataSourceLocker
          If _requests.Count > 0 Then
            _lock = True
            Dim latestRequest As String = String.Empty
            'discard all but the latest filter request
            While _requests.Count > 0
              latestRequest = _requests.Dequeue()
            End While
            Dim filtered = ReadFilteredDataSource(latestRequest)
            Dispatcher.BeginInvoke(Sub() cmbCollection.Collection = filtered)
          End If
        End SyncLock
      Loop While HasRequests()

      ' Clears the flag when the queue is empty, or schedules another pass if a request arrived
      ' after the loop's last check.
      SyncLock dataSourceLocker
        _lock = _requests.Count > 0
        If _lock Then ThreadPool.QueueUserWorkItem(AddressOf ApplyFilter)
      End SyncLock
    End Sub

    Private Function HasRequests() As Boolean
      SyncLock dataSourceLocker
        Return _requests.Count > 0
      End SyncLock
    End Function

    Private Function ReadFilteredDataSource(ByVal [pattern] As String) As List(Of Object)
      ' An empty pattern shows every item.
      If String.IsNullOrEmpty([pattern]) OrElse _dataSourceDisplayMemberPath Is Nothing Then
        Return _dataSource
      End If

      'gather the indices whose values match the pattern
      Dim indices As New List(Of Object)
      Dim length As Integer = _dataSourceDisplayMemberPath.Count - 1
      Dim idx As Integer
      For idx = 0 To length
        If Equals(_dataSourceDisplayMemberPath.Item(idx), [pattern]) Then
          indices.Add(_dataSource.Item(idx))
        End If
      Next

      Return indices
    End Function

    ''' <summary>
    ''' Case-insensitive substring match: pattern "an" matches "Banana" because IndexOf returns 1;
    ''' empty display strings never match.
    ''' </summary>
    Private Function Equals(ByVal value As String, ByVal [pattern] As String) As Boolean
      If String.IsNullOrEmpty(value) Then Return False
      If String.IsNullOrEmpty([pattern]) Then Return False

      Return value.IndexOf([pattern], StringComparison.OrdinalIgnoreCase) <> -1
    End Function

    Public Event TextChanged As EventHandler

    ''' <summary>
    ''' Refilters when nothing is selected or the typed text differs from the selected item's
    ''' display string, so picking an item doesn't narrow the list to it; TextChanged is raised
    ''' either way.
    ''' </summary>
    Private Sub cmbSearch_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)
      If cmbSearch.SelectedItem Is Nothing Then
        SetFilterText()
      ElseIf cmbSearch.SelectedIndex <> -1 Then
        If GetObjectDisplayMemberValue(cmbSearch.SelectedItem) <> cmbSearch.Text Then
          SetFilterText()
        End If
      End If

      RaiseEvent TextChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub cmbSearch_PreviewTextInput(ByVal sender As Object, ByVal e As TextCompositionEventArgs)
      ' Typing opens the drop-down so the filtered items are visible.
      cmbSearch.IsDropDownOpen = True
    End Sub

    Private _prevSelectedItem As Object = Nothing
    ''' <summary>
    ''' Picking the add-item entry disables the button, puts back the previous selection and raises
    ''' CreateItemClicked; otherwise the button is enabled only while the drop-down is open.
    ''' </summary>
    Private Sub cmbSearch_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
      If IsAddButtonSelected() Then
        btnAddItem.IsEnabled = False
        cmbSearch.SelectedItem = _prevSelectedItem
        RaiseEventCreateItemButtonClicked()
      Else
        btnAddItem.IsEnabled = cmbSearch.IsDropDownOpen
      End If
      _prevSelectedItem = cmbSearch.SelectedItem
    End Sub

    Private Sub cmbSearch_DropDownOpened(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSearch.DropDownOpened
      btnAddItem.IsEnabled = True
    End Sub

    Private Sub cmbSearch_DropDownClosed(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSearch.DropDownClosed
      btnAddItem.IsEnabled = False
    End Sub

#End Region


  End Class

  Public Class StringEmptyVisibilityConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
      ' Shows the placeholder when the bound value is Nothing or empty text; Hidden keeps its
      ' layout space otherwise.
      If value Is Nothing OrElse value.ToString = String.Empty Then Return Visibility.Visible
      Return Visibility.Hidden
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
      Throw New NotImplementedException
    End Function
  End Class
End Namespace
