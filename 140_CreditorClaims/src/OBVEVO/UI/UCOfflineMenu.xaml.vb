' Backs the offline-mode menu: Init creates a UCOfflineMenuState and makes it the DataContext, and
' Refresh forwards to it. The state reads its flags and tooltip live from Settings and the
' controller's workspace state. Its Refresh therefore re-notifies those properties and refreshes
' each menu item so bindings catch up.
Imports System.Windows
Imports System.Windows.Controls
Imports OBVEVO.Common
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
Public Class UCOfflineMenu

	Private _state As UCOfflineMenuState

	Public ReadOnly Property State As UCOfflineMenuState
		Get
			Return _state
		End Get
	End Property

	Public Sub Init()
		_state = New UCOfflineMenuState()
		Me.DataContext = _state
	End Sub

	''' <summary>
	''' Init must run first, because _state is only created there.
	''' </summary>
	Public Sub Refresh()
		_state.Refresh()
	End Sub

End Class

Public Class UCOfflineMenuState
	Inherits NotifyPropertyChanged

	Private _menuItems As List(Of UIActionBase)

	Public ReadOnly Property IsLocalDB As Boolean
		Get
			Return Settings.Instance.IsLocalDB
		End Get
	End Property

	Public ReadOnly Property IsAccessMasterDB As Boolean
		Get
			Return AMAState.IsAccessMasterDB
		End Get
	End Property

	Public ReadOnly Property ToolTip As String
		Get
			' The tooltip text depends only on IsAccessMasterDB.
			Return IIf(AMAState.IsAccessMasterDB, "Перейти в Основной режим", "Автономный режим")
		End Get
	End Property

	Public ReadOnly Property Controller As ManagerProcedureForms.MainController
		Get
			Return AMABaseController.Instance
		End Get
	End Property

	Public ReadOnly Property AMAState As CreditorClaims.WorkspaceState
		Get
			Return Controller.AMAState
		End Get
	End Property

	Public ReadOnly Property MenuItems As List(Of UIActionBase)
		Get
			' The list is built once on first read, and later reads return the same three items.
			If _menuItems Is Nothing Then
				_menuItems = New List(Of UIActionBase)
				_menuItems.Add(New UIActionStatus)
				_menuItems.Add(New UIAction("Переход в основной режим работы…", "ServiceMergeReplica"))
				_menuItems.Add(New UIAction("Переход в основной режим работы без синхронизации…", "ServiceResetReplica"))
			End If
			Return _menuItems
		End Get
	End Property

	Public Sub Refresh()
		For Each item As UIActionBase In MenuItems
			item.Refresh()
		Next
		OnPropertyChanged("ToolTip")
		OnPropertyChanged("IsAccessMasterDB")
		OnPropertyChanged("IsLocalDB")
	End Sub

End Class
End Namespace
