' Menu item control that, on preview mouse-up, marks the event handled when its bound UIAction is
' disabled.
Namespace OBVEVO.UI


Partial Class UCMenuItem
    Inherits UCActionBase

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Me_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles MyBase.PreviewMouseUp
        If Me.DataContext IsNot Nothing AndAlso TypeOf Me.DataContext Is UIAction Then
            e.Handled = Not CType(Me.DataContext, UIAction).IsEnabled
        End If
    End Sub
End Class
End Namespace
