' Describes a menu action bound in WPF: a title, a command name and a separator flag.
' ChooseCommand forwards the command name to the application controller when invoked.
Imports System.Windows.Input
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
Public Class UIActionBase
	Inherits NotifyPropertyChanged

	Protected _title As String
	Private _command As String
	Private _isSeparator As Boolean

    Public Property Title As String
        Get
            Return _title
        End Get
        Set(value As String)
            _title = value
            OnPropertyChanged("Title")
        End Set
    End Property

	''' <summary>
	''' Unlike Title, setting Command or IsSeparator raises no change notification.
	''' </summary>
	Public Property Command As String
		Get
			Return _command
		End Get
		Set(value As String)
			_command = value
		End Set
	End Property

	Public Property IsSeparator As Boolean
		Get
			Return _isSeparator
		End Get
		Set(value As Boolean)
			_isSeparator = value
		End Set
	End Property

	Public ReadOnly Property ChooseCommand As ICommand
		Get
			' A new RelayCommand is built on each read. It ignores its parameter and passes the
			' Command value current when it executes.
			Return New CreditorClaims.RelayCommand(New System.Action(Of Object)(Sub(i) AMABaseController.Instance.DoCommand(Command)))
		End Get
	End Property

	Public Sub New(source As UIBase.Action, Optional separator As Boolean = False)
		Title = source.Title
		Command = source.Command
		IsSeparator = separator
	End Sub

	Public Sub New(caption As String, commandName As String, Optional separator As Boolean = False)
		Title = caption
		Command = commandName
		IsSeparator = separator
	End Sub

	''' <summary>
	''' This is an empty hook, and UCOfflineMenuState.Refresh calls it on each item.
	''' </summary>
	Public Overridable Sub Refresh()

	End Sub

End Class

End Namespace
