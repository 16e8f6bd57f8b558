' Backs the offline-mode menu. The control creates its state in Init and binds to it, and later
' Refresh calls are passed on to that state. The state's flags and tooltip are read live from
' Settings and the controller's workspace state, so they raise no change notification of their
' own. Refresh raises it for them after refreshing each menu item.
Imports System.Windows.Controls
Imports System.Collections.Generic

Imports OBVEVO.UIBase
Imports OBVEVO.Common
Imports ManagerProcedureForms

Namespace OBVEVO.UI

Partial Public Class UCOfflineMenu
    Inherits UserControl

    Private _state As UCOfflineMenuState

    Public ReadOnly Property State As UCOfflineMenuState
        Get
            Return _state
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub Init()
        _state = New UCOfflineMenuState()
        DataContext = _state
    End Sub

    ''' <summary>
    ''' Init must have run first, because _state is Nothing until then.
    ''' </summary>
    Public Sub Refresh()
        _state.Refresh
    End Sub
End Class

Public Class UCOfflineMenuState
    Inherits NotifyPropertyChanged

    Private _menuItems As List(Of UIActionBase)

    #Region "Поля"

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
            ' Shows the hint for returning to the main mode when the workspace uses the access
            ' master database, and the offline-mode label otherwise.
            Return IIf(AMAState.IsAccessMasterDB, "Перейти в Основной режим", "Автономный режим")
        End Get
    End Property

    Public ReadOnly Property Controller As MainController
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
            ' Built once on first read and then cached, so every Refresh reaches the same status
            ' item and two command actions.
            If _menuItems Is Nothing Then
                _menuItems = New List(Of UIActionBase)
                _menuItems.Add(New UIActionStatus)
                _menuItems.Add(New UIAction("Переход в основной режим работы…", "ServiceMergeReplica"))
                _menuItems.Add(New UIAction("Переход в основной режим работы без синхронизации…", "ServiceResetReplica"))
            End If
            Return _menuItems
        End Get
    End Property

    #End Region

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
