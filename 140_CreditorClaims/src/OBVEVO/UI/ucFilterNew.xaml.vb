' Filter control that swallows mouse-up while its bound UIAction is disabled.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

Namespace OBVEVO.UI
Public Partial Class UCFilterNew
    Inherits UCActionBase
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub Me_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.PreviewMouseUp
        If TypeOf Me.DataContext Is UIAction Then
            ' Handling the tunneling preview event keeps the mouse-up from reaching child elements
            ' while the action is disabled.
            e.Handled = CType(Me.DataContext, UIAction).IsEnabled = False
        End If
    End Sub

End Class
End Namespace
