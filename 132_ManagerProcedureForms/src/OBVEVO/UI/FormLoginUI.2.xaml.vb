' Builds the login list for a LoginState view model. On Pro Plus it takes every enterprise user's
' login; otherwise it takes only pro users whose manager record exists and passes the license
' check by full name. Logins are sorted in natural order, and the last saved login is preselected
' when present. Auto-login is read and written straight through Settings, while visibility and
' selection are kept locally and announced through OnPropertyChanged.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows
Imports System.Windows.Documents
Imports System.Text.RegularExpressions
Imports System.Windows.Controls
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace OBVEVO.UI

  Public Class LoginState
    Inherits NotifyPropertyChanged

    Private _isVisibleLogin As Boolean
    Private _users As String()
    Private _selected_user As String

    Public Sub LoadData()
      Dim logins As New List(Of String)
      If Common.Common.g_IsProPlus Then
        logins = (From u In UserBO.GetEnterpriseUsers().User Select u.login).ToList()
      Else
        Dim proUsers = UserBO.GetProUsers()
        For Each user As OBVEVO.Data.UserDS.UserRow In proUsers.User
          Dim manager = ManagerBO.GetById(user.manager_id)
          If manager.Manager.Count > 0 Then
            If CreditorClaims.LicenseManager2.ManagerExists(manager.Manager(0).lastname, manager.Manager(0).middlename, manager.Manager(0).firstname) = True Then
              logins.Add(user.login)
            End If
          End If
        Next
      End If

      ' Digit runs are left-padded to three places only in the sort key, so "user2" compares as
      ' "user002" and sorts before "user10" ("user010"); runs of four or more digits are left as
      ' they are.
      _users = (From login In logins Order By Regex.Replace(login, "\d+", Function(m As Match) m.Value.PadLeft(3, "0"c)) Select login).ToArray
      ' Selection is only restored when the saved login is still in the list; otherwise
      ' SelectedUser keeps its previous value.
      If Users.Contains(Settings.Instance.ALastLogin) Then
        SelectedUser = Settings.Instance.ALastLogin
      End If
      OnPropertyChanged("Users")
    End Sub

    Public Property IsAutoLogin() As Boolean
      Get
        Return Settings.Instance.AIsAutoLogin
      End Get
      Set(ByVal value As Boolean)
        Settings.Instance.AIsAutoLogin = value
        OnPropertyChanged("IsAutoLogin")
      End Set
    End Property

    Public Property IsVisibleLogin() As Boolean
      Get
        Return _isVisibleLogin
      End Get
      Set(ByVal value As Boolean)
        _isVisibleLogin = value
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
        Return ManagerProcedureForms.AppInfo.ProductVersion
      End Get
    End Property

    Public ReadOnly Property Users() As String()
      Get
        Return _users
      End Get
    End Property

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
