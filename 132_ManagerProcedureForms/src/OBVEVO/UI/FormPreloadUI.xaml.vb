' Preload form that shares LoginState with the login form: it fills the user list through LoadData
' without showing a login panel or moving focus, and raises Close from its close button.
Imports System.Windows
Imports System.Windows.Controls

Namespace OBVEVO.UI

  Partial Public Class FormPreloadUI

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

    ''' <summary>
    ''' The state comes from the DataContext set in the constructor, so LoadData must follow
    ''' construction.
    ''' </summary>
    Public Sub LoadData()
      State.LoadData()
    End Sub

    Private Sub Close_Click(sender As Object, e As RoutedEventArgs)
      OnClose()
    End Sub

    Private Sub OnClose()
      RaiseEvent Close()
    End Sub

    Private Sub OnShowSettings()
      RaiseEvent ShowSettings()
    End Sub

  End Class

End Namespace
