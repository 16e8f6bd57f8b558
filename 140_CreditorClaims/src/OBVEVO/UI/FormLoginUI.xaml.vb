' Login screen whose DataContext is a LoginState that supplies the list of selectable logins. The
' host calls LoadData to fill the list, show the login panel and put focus in the password box.
' Escape or the Close button raises Close. Enter or the Accept button raises Accept with the
' selected login and a hash of the typed password. The Settings button raises ShowSettings, and
' the host acts on all three events. LoginState reads and writes the shared Settings instance for
' the last login and the auto-login flag.
Imports System.Windows.Input
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports CreditorClaims

Namespace OBVEVO.UI
Public Class FormLoginUI
    Inherits System.Windows.Controls.UserControl

    Public Event Close()
    Public Event Accept(ByVal login As String, ByVal passwordHash As String)
    Public Event ShowSettings()

    Private ReadOnly Property State() As LoginState
        Get
            ' Every member that goes through State depends on DataContext still holding the
            ' LoginState set in the constructor; any other object makes the cast throw.
            Return DirectCast(DataContext, LoginState)
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        Me.DataContext = New LoginState
    End Sub

    ''' <summary>
    ''' The list is filled and the panel shown first, and focus is set last, so the user can type
    ''' the password straight away.
    ''' </summary>
    Public Sub LoadData()
        State.LoadData()
        ShowLogin()
        SelectPassword()
    End Sub

    Public Sub ShowLogin()
        State.IsVisibleLogin = True
    End Sub

    Public Sub HideLogin()
        State.IsVisibleLogin = False
    End Sub

    Public Sub SelectPassword()
        PART_Password.Focus()
        PART_Password.SelectAll()
    End Sub

    ''' <summary>
    ''' KeyDown bubbles up from focused children, so these keys work anywhere inside the control;
    ''' the two checks are independent.
    ''' </summary>
    Private Sub MeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.Escape Then
            OnClose()
        End If
        If e.Key = Key.Enter Then
            OnAccept()
        End If
    End Sub

    Private Sub Close_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        OnClose()
    End Sub

    Private Sub Accept_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        OnAccept()
    End Sub

    Private Sub Settings_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        OnShowSettings()
    End Sub

    Private Sub OnClose()
        RaiseEvent Close()
    End Sub

    Private Sub OnAccept()
        ' Only the hash leaves the control, and the plain password stays in the PasswordBox.
        ' SelectedUser can be Nothing if no remembered login matched and the user chose none.
        RaiseEvent Accept(State.SelectedUser, Util.ComputeHashValue(PART_Password.Password))
    End Sub

    Private Sub OnShowSettings()
        RaiseEvent ShowSettings()
    End Sub
End Class

''' <summary>
''' View model for the login screen, holding the filtered login list, the selected login and the
''' panel visibility, and raising change notifications for bindings.
''' </summary>
Public Class LoginState
    Inherits NotifyPropertyChanged
    ''' <summary>
    ''' In enterprise mode every enterprise user's login is listed. Otherwise a pro user is listed
    ''' only when a manager row exists for its manager_id and LicenseManager2.ManagerExists accepts
    ''' that manager's last, middle and first name.
    ''' </summary>
    Public Sub LoadData()

        If Common.Common.g_IsEnterprise Then
            Dim eds As UserDS = UserBO.GetEnterpriseUsers()
            Me._users = eds.User.Select(Function(row) row.login).ToArray()
        Else
            Dim rds As UserDS = UserBO.GetProUsers()
            Dim lstUsers As List(Of String) = New List(Of String)

            For Each user As UserDS.UserRow In rds.User
                ' This runs one manager query per user, and a user whose manager_id finds no row
                ' is left out.
                Dim mds As ManagerDS = ManagerBO.GetById(user.manager_id)
                If mds.Manager.Count > 0 Then
                    If LicenseManager2.ManagerExists(mds.Manager(0).lastname, mds.Manager(0).middlename, mds.Manager(0).firstname) = True Then
                        lstUsers.Add(user.login)
                    End If
                End If
            Next

            Me._users = lstUsers.ToArray()
        End If

        If Common.Common.g_IsEnterprise Then
            Dim eds As UserDS = UserBO.GetEnterpriseUsers()
            Me._users = eds.User.Select(Function(row) row.login).ToArray()
        Else
            Dim rds As UserDS = UserBO.GetProUsers()
            Dim lstUsers As List(Of String) = New List(Of String)

            For Each user As UserDS.UserRow In rds.User
                Dim mds As ManagerDS = ManagerBO.GetById(user.manager_id)
                If mds.Manager.Count > 0 Then
                    If LicenseManager2.ManagerExists(mds.Manager(0).lastname, mds.Manager(0).middlename, mds.Manager(0).firstname) = True Then
                        lstUsers.Add(user.login)
                    End If
                End If
            Next

            Me._users = lstUsers.ToArray()
        End If

        ' The remembered login is preselected only if it survived the filtering; otherwise
        ' SelectedUser keeps whatever value it already had.
        If Users.Contains(Settings.Instance.ALastLogin) Then
            SelectedUser = Settings.Instance.ALastLogin
        End If

        ' Users has no setter, so the change to _users has to be announced here by hand.
        OnPropertyChanged("Users")
    End Sub

    ''' <summary>
    ''' The property has no field of its own; it reads and writes the shared Settings instance, so a
    ''' change persists beyond this object.
    ''' </summary>
    Public Property IsAutoLogin As Boolean
        Get
            Return Settings.Instance.AIsAutoLogin
        End Get
        Set(ByVal value As Boolean)
            Settings.Instance.AIsAutoLogin = value

            OnPropertyChanged("IsAutoLogin")
        End Set
    End Property

    Private _isVisibleLogin As Boolean
    Public Property IsVisibleLogin As Boolean
        Get
            Return Me._isVisibleLogin
        End Get
        Set(ByVal value As Boolean)
            Me._isVisibleLogin = value
            OnPropertyChanged("IsVisibleLogin")
        End Set
    End Property

    Public ReadOnly Property Copyright() As String
        Get
            Return "© 2004-2026 ООО «Образец»"
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            Return AppInfo.ProductVersion
        End Get
    End Property


    ''' <summary>
    ''' This stays Nothing until LoadData runs, and LoadData assigns it on both branches.
    ''' </summary>
    Private _users As String()
    Public ReadOnly Property Users() As String()
        Get
            Return _users
        End Get
    End Property

    Private _selected_user As String
    Public Property SelectedUser() As String
        Get
            Return _selected_user
        End Get
        Set(ByVal value As String)
            _selected_user = value
            OnPropertyChanged("SelectedUser")
        End Set
    End Property

End Class
End Namespace
