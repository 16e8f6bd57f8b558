' Click handling for the filter menu. A click runs the command of the FilterSimple bound to the
' clicked control, except for the "Новый фильтр" entry.
Imports System.Runtime.CompilerServices
Imports OBVEVO.UIBase

Namespace OBVEVO.UI

Public Partial Class PanelFilters

    Private Sub MenuItem_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If e IsNot Nothing AndAlso e.OriginalSource IsNot Nothing Then
            Dim Ctrl = TryCast(e.OriginalSource, System.Windows.Controls.Control)
            If Ctrl IsNot Nothing AndAlso Ctrl.DataContext IsNot Nothing Then
                Dim Filter = TryCast(Ctrl.DataContext, FilterSimple)
                ' The match is by title, so any filter whose title is "Новый фильтр" is skipped as
                ' well.
                If Filter IsNot Nothing AndAlso Filter.Title <> "Новый фильтр" Then
                    AMABaseController.Instance.DoCommand(Filter.Command)
                End If
            End If
        End If
    End Sub

End Class
End Namespace
