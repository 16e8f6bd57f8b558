' Login-style user control that gives itself a fresh LoginState as its DataContext and forwards
' LoadData to it; its Close button raises the Close event.
Namespace OBVEVO.UI
Public Class FormPreloadUI
    Inherits System.Windows.Controls.UserControl

    Public Event Close()
    Public Event Accept(ByVal login As String, ByVal passwordHash As String)
    Public Event ShowSettings()

    Private ReadOnly Property State() As LoginState
        Get
            ' DirectCast throws InvalidCastException if DataContext has been replaced with an
            ' object that is not a LoginState.
            Return DirectCast(DataContext, LoginState)
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        Me.DataContext = New LoginState
    End Sub

    Public Sub LoadData()
        State.LoadData()
    End Sub

    Private Sub Close_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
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
