' State classes and an item control for a custom combo box. UCComboBoxState keeps typed items in
' an observable collection and picks the current one by index or by a remembered id. The base
' class stores the current item, flags it as current and raises OnChangeCurrentItem. Each
' UCComboBoxItem expects its Tag to hold the state and its DataContext to hold its item, and on
' mouse-up it makes that item current.
Imports System.Collections.ObjectModel
Imports System.Windows.Input

Namespace OBVEVO.UI
Public MustInherit Class UCComboBoxBaseState
    Inherits NotifyPropertyChanged

    Public Event OnChangeCurrentItem As ChangeCurrentItem
    Private _currentItem As ComboBoxItem


    Public Overridable Property CurrentItem As ComboBoxItem
        Get
            Return Me._currentItem
        End Get
        Set(ByVal value As ComboBoxItem)
            ' Only the new item gets flagged. The previous one keeps its flag until LoadItems or
            ' Refresh recomputes the flags.
            Me._currentItem = value
            If value IsNot Nothing Then
                value.SetIsCurrent(True)
            End If
            OnPropertyChanged("CurrentItem")
            RaiseEvent OnChangeCurrentItem()
        End Set
    End Property


    Public MustOverride Sub LoadItems(ByVal items As IList, Optional ByVal index As Integer = -1)
End Class

Public Class UCComboBoxState(Of T As ComboBoxItem)
    Inherits UCComboBoxBaseState

    Private _currentItemId As Guid
    Private _currentItem As T

    Public Sub New(ByVal items As List(Of T), ByVal selectedId As System.Guid)
        Me._currentItemId = selectedId
        LoadItems(items, -1)

    End Sub


    Public ReadOnly Property CurrentItemT As T
        Get
            If CurrentItem IsNot Nothing Then
                Return CType(CurrentItem, T)
            End If
            Return Nothing
        End Get
    End Property

    Public Overrides Sub LoadItems(ByVal items As System.Collections.IList, Optional ByVal index As Integer = -1)
        ' _Items is the backing field of the auto-property Items, so a new collection replaces the
        ' old one, and bindings learn of it through the notification after the loop.
        _Items = New ObservableCollection(Of T)()
        ' Each element of the untyped list is cast to T, so an element of another type throws
        ' InvalidCastException.
        For Each value As T In items
            value.SetIsCurrent(False)
            _Items.Add(value)
        Next
        SetCurrentItem(index)
        OnPropertyChanged("Items")
    End Sub

    ''' <summary>
    ''' With -1, this looks for the id given to the constructor, falls back to the first item, and
    ''' leaves Nothing when the list is empty. Any other index is used directly and throws if it is
    ''' out of range.
    ''' </summary>
    Private Sub SetCurrentItem(Optional ByVal index As Integer = -1)
        If index = -1 Then
            CurrentItem = CType(_Items.FirstOrDefault(Function(item) item.Id = _currentItemId), T)
            If CurrentItem Is Nothing AndAlso _Items.Count > 0 Then
                CurrentItem = CType(_Items(0), T)
            End If
        Else
            CurrentItem = CType(_Items(index), T)
        End If
    End Sub

    Public Property Items As ObservableCollection(Of T)

    ''' <summary>
    ''' This resets every item's flag by comparing Ids with the current item, and does nothing while
    ''' there is no current item.
    ''' </summary>
    Public Sub Refresh()
        If CurrentItem IsNot Nothing Then
            For Each item As T In _Items
                item.SetIsCurrent(item.Id = CurrentItem.Id)
            Next
        End If
    End Sub
End Class

Public Partial Class UCComboBoxItem

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Me_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseUp
        If TypeOf sender Is UCComboBoxItem Then
            Dim control As UCComboBoxItem = DirectCast(sender, UCComboBoxItem)
            ' DirectCast throws if Tag holds some other type. A Nothing Tag or DataContext just
            ' skips the selection.
            Dim state As UCComboBoxBaseState = DirectCast(control.Tag, UCComboBoxBaseState)
            Dim item As ComboBoxItem = DirectCast(control.DataContext, ComboBoxItem)
            If state IsNot Nothing AndAlso item IsNot Nothing Then
                state.CurrentItem = item
            End If
        End If

    End Sub
End Class
End Namespace
