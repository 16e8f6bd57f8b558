' Swallows mouse-up while the bound UIAction is disabled, so the MouseUp never reaches handlers
' below.
Imports System.Windows.Input

Namespace OBVEVO.UI

  Partial Public Class UCFilterNew
    Inherits UCActionBase

    Public Sub New()
      InitializeComponent()
    End Sub

    Private Sub Me_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseUp
      If TypeOf DataContext Is UIAction Then
        e.Handled = Not CType(DataContext, UIAction).IsEnabled
      End If
    End Sub

  End Class

End Namespace
