' Holds an id and title for a combo box entry and notifies bindings when either changes. IsCurrent
' changes only through SetIsCurrent, which clears it when called with no argument.
Imports System.ComponentModel

Namespace OBVEVO.UI
Public Class ComboBoxItem
	Inherits NotifyPropertyChanged

	Private _id As Guid

	Public Property Id As Guid
		Get
			Return _id
		End Get
		Set(value As Guid)
			_id = value
			OnPropertyChanged("Id")
		End Set
	End Property

	Private _title As String

	Public Property Title As String
		Get
			Return _title
		End Get
		Set(value As String)
			_title = value
			OnPropertyChanged("Title")
		End Set
	End Property

	Private _isCurrent As Boolean

	Public ReadOnly Property IsCurrent As Boolean
		Get
			Return _isCurrent
		End Get
	End Property

	''' <summary>
	''' Assigns the fields directly, so no change notifications fire during construction.
	''' </summary>
	Public Sub New(ByVal caption As String, ByVal itemId As Guid)
		_title = caption
		_id = itemId
	End Sub
	Public Sub SetIsCurrent(Optional i As Boolean = False)
		_isCurrent = i
		OnPropertyChanged("IsCurrent")
	End Sub
End Class
End Namespace
