' Code-behind for the login form: it creates its own LoginState as DataContext and turns button
' clicks and keys into Close, Accept and ShowSettings events for the host to handle. LoadData must
' be called after construction to fill the user list, show the login panel and focus the password
' box.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace OBVEVO.UI

  Partial Public Class FormLoginUI

    Public Delegate Sub CloseEventHandler()
    Public Event Close As CloseEventHandler

    Public Delegate Sub AcceptEventHandler(login As String, passwordHash As String)
    Public Event Accept As AcceptEventHandler

    Public Delegate Sub ShowSettingsEventHandler()
    Public Event ShowSettings As ShowSettingsEventHandler

    Private ReadOnly Property State() As LoginState
      Get
        Return CType(DataContext, LoginState)
      End Get
    End Property

    Public Sub New()
      InitializeComponent()
      DataContext = New LoginState()
    End Sub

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
    ''' Escape closes and Enter accepts from anywhere in the form, matching the Close and Accept
    ''' buttons.
    ''' </summary>
    Private Sub MeKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
      If e.Key = Key.Escape Then
        OnClose()
      End If
      If e.Key = Key.Enter Then
        OnAccept()
      End If
    End Sub

    Private Sub Close_Click(sender As Object, e As RoutedEventArgs)
      OnClose()
    End Sub

    Private Sub Accept_Click(sender As Object, e As RoutedEventArgs)
      OnAccept()
    End Sub

    Private Sub Settings_Click(sender As Object, e As RoutedEventArgs)
      OnShowSettings()
    End Sub

    Private Sub OnClose()
      RaiseEvent Close()
    End Sub

    Private Sub OnAccept()
      ' Only the hash of the typed password is passed on, and the login may be Nothing when no
      ' user is selected.
      RaiseEvent Accept(State.SelectedUser, Common.Util.ComputeHashValue(PART_Password.Password))
    End Sub

    Private Sub OnShowSettings()
      RaiseEvent ShowSettings()
    End Sub

  End Class

End Namespace
