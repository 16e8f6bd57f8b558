' Shows the placeholder text txtDefault over the search box only while the box is unfocused and
' empty. Clicking the border while the placeholder shows hides it and moves focus into the box.
Imports System.Windows

Namespace OBVEVO.UI
Public Class UCProcMenuSearch

    Private Sub txtSearch_GotFocus(sender As Object, e As RoutedEventArgs)
        UpdateVisibleDefaultSearch(False)
    End Sub

    Private Sub txtSearch_LostFocus(sender As Object, e As RoutedEventArgs)
        UpdateVisibleDefaultSearch(True)
    End Sub

    Private Sub Border_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If txtDefault.Visibility = Windows.Visibility.Visible Then
            UpdateVisibleDefaultSearch(False)
            txtSearch.Focus()
        End If

    End Sub

    Private Sub UpdateVisibleDefaultSearch(visible As Boolean)
        If txtDefault Is Nothing = False Then
            ' The placeholder returns on focus loss only if nothing was typed; any entered text
            ' keeps it collapsed.
            If (visible = True AndAlso txtSearch.Text = String.Empty) Then
                txtDefault.Visibility = Windows.Visibility.Visible
            Else
                txtDefault.Visibility = Windows.Visibility.Collapsed
            End If
        End If

    End Sub
End Class
End Namespace
