' Provides a base class that raises PropertyChanged for a given property name, and a combo-box
' item built on it. The item's Id and Title setters store the value and then notify bound views.
' IsCurrent is read-only to bindings and changes only through SetIsCurrent, which also notifies.
Imports System.ComponentModel

Namespace OBVEVO.UI

Public Class NotifyPropertyChanged
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Sub OnPropertyChanged(name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

End Class

Public Class ComboBoxItem
    Inherits NotifyPropertyChanged

    Private _id As Guid
    Private _title As String
    Private _isCurrent As Boolean

    Public Property Id As Guid
        Get
            Return _id
        End Get
        Set(value As Guid)
            _id = value
            OnPropertyChanged("Id")
        End Set
    End Property

    Public Property Title As String
        Get
            Return _title
        End Get
        Set(value As String)
            _title = value
            OnPropertyChanged("Title")
        End Set
    End Property

    Public ReadOnly Property IsCurrent As Boolean
        Get
            Return _isCurrent
        End Get
    End Property

    ''' <summary>
    ''' Sets the fields directly, so building an item raises no PropertyChanged.
    ''' </summary>
    Public Sub New (itemTitle As String, itemId As Guid)
        _title = itemTitle
        _id = itemId
    End Sub

    ''' <summary>
    ''' Called with no argument, it clears the flag.
    ''' </summary>
    Public Sub SetIsCurrent(Optional current As Boolean = False)
        _isCurrent = current
        OnPropertyChanged("IsCurrent")
    End Sub

End Class

End Namespace
