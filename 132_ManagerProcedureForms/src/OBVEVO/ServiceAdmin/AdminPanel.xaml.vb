' When the panel loads taller than the screen's work area, its height is clamped to the work area
' height minus 37.
Namespace OBVEVO.ServiceAdmin
    Partial Public Class AdminPanel

        Private Sub UserControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            If System.Windows.SystemParameters.WorkArea.Height < Me.ActualHeight Then
                Me.Height = System.Windows.SystemParameters.WorkArea.Height - 37
            End If
        End Sub

    End Class
End Namespace
