' Shows the hint element txtDefault over the search box only while the box is unfocused and empty.
' Focus hides the hint. Losing focus shows it again only if no text was typed. Clicking the
' surrounding border while the hint is visible hides it and moves focus into txtSearch.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace OBVEVO.UI
Partial Public Class UCProcMenuSearch

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub txtSearch_GotFocus(sender As Object, e As RoutedEventArgs)
        UpdateVisibleDefaultSearch(False)
    End Sub

    Private Sub txtSearch_LostFocus(sender As Object, e As RoutedEventArgs)
        UpdateVisibleDefaultSearch(True)
    End Sub

    Private Sub Border_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If txtDefault.Visibility = System.Windows.Visibility.Visible Then
            UpdateVisibleDefaultSearch(False)
            txtSearch.Focus()
        End If
    End Sub

    Private Sub UpdateVisibleDefaultSearch(showDefault As Boolean)
        ' Nothing happens while txtDefault is not yet assigned.
        If (Me.txtDefault Is Nothing) Then Exit Sub

        ' The hint stays collapsed whenever txtSearch holds any text, even after focus is lost.
        If showDefault AndAlso (txtSearch.Text = String.Empty) Then
            txtDefault.Visibility = Visibility.Visible
        Else
            txtDefault.Visibility = Visibility.Collapsed
        End If
    End Sub

End Class
End Namespace
