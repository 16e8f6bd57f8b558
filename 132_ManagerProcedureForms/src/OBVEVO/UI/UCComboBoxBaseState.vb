' Keeps the current item of a custom combo box and the items it chooses from. The base class
' stores the current item, flags it, and raises both a property change and OnChangeCurrentItem.
' The generic class fills an observable collection from a list and picks the starting item by
' index or by a remembered Id.
Imports System.Collections.ObjectModel

Namespace OBVEVO.UI

  Public MustInherit Class UCComboBoxBaseState
    Inherits NotifyPropertyChanged

    Public Event OnChangeCurrentItem As ChangeCurrentItem
    Private _currentItem As ComboBoxItem

    Public MustOverride Sub LoadItems(items As System.Collections.IList, Optional index As Integer = -1)

    Public Overridable Property CurrentItem() As ComboBoxItem
      Get
        Return _currentItem
      End Get
      Set(value As ComboBoxItem)
        ' The setter only flags the new item; clearing the flag on other items is left to Refresh.
        _currentItem = value
        If _currentItem IsNot Nothing Then
          _currentItem.SetIsCurrent(True)
        End If
        Me.OnPropertyChanged("CurrentItem")
        RaiseEvent OnChangeCurrentItem()
      End Set
    End Property

  End Class

  Public Class UCComboBoxState(Of T As ComboBoxItem)
    Inherits UCComboBoxBaseState

    Private _currentItemId As Guid
    Private _currentItem As T
    Private _items As ObservableCollection(Of T)

    Public ReadOnly Property CurrentItemT() As T
      Get
        If CurrentItem IsNot Nothing Then
          Return CType(CurrentItem, T)
        Else
          Return Nothing
        End If
      End Get
    End Property

    Public Property Items() As ObservableCollection(Of T)
      Get
        Return _items
      End Get
      Set(value As ObservableCollection(Of T))
        _items = value
      End Set
    End Property

    Public Sub New(items As List(Of T), currentItemId As Guid)
      ' The Id must be stored before LoadItems, since SetCurrentItem reads it to find the starting
      ' item.
      _currentItemId = currentItemId
      LoadItems(CType(items, System.Collections.IList))
    End Sub

    Public Overrides Sub LoadItems(items As System.Collections.IList, Optional index As Integer = -1)
      _items = New ObservableCollection(Of T)()
      For Each item As T In items
        item.SetIsCurrent(False)
        _items.Add(item)
      Next
      SetCurrentItem(index)
      OnPropertyChanged("Items")
    End Sub

    Private Sub SetCurrentItem(Optional index As Integer = -1)
      ' With index -1, the item whose Id matches the stored one is chosen, else the first item; an
      ' empty list leaves CurrentItem as Nothing, and an index outside the list throws.
      If index = -1 Then
        CurrentItem = _items.FirstOrDefault(Function(item) item.Id = _currentItemId)
        If CurrentItem Is Nothing AndAlso _items.Count > 0 Then
          CurrentItem = _items(0)
        End If
      Else
        CurrentItem = _items(index)
      End If
    End Sub

    Public Sub Refresh()
      If CurrentItem IsNot Nothing Then
        For Each item As T In _items
          item.SetIsCurrent(item.Id = CurrentItem.Id)
        Next
      End If
    End Sub

  End Class

End Namespace
