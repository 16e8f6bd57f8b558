' Code-behind for one section tile in the compact panel and for its action items. Both take their
' state from DataContext and turn clicks into command strings passed to the main controller's
' DoCommand.
Imports System.Windows
Imports System.Windows.Input
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
Public Class PanelSectionMini

    Private ReadOnly Property State As AMASection
        Get
            ' DataContext is expected to be an AMASection, bound from the navigation state.
            Return Me.DataContext
        End Get
    End Property

    ''' <summary>
    ''' Процедура запуска команды раздела
    ''' </summary>
    Private Sub Section_MouseUp(sender As Object, e As MouseButtonEventArgs)
        UIBase.AMABaseController.Instance.DoCommand(State.Command)
    End Sub

    ''' <summary>
    ''' The clicked element's own DataContext carries the chosen action. Clicks whose source is not
    ''' a Control, or whose context is not a UIActionBase, are ignored.
    ''' </summary>
    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)
        If e IsNot Nothing AndAlso e.OriginalSource IsNot Nothing Then
            Dim control = TryCast(e.OriginalSource, Controls.Control)
            If control IsNot Nothing AndAlso control.DataContext IsNot Nothing Then
                Dim action = TryCast(control.DataContext, UIActionBase)
                If action IsNot Nothing Then
                    UIBase.AMABaseController.Instance.DoCommand(action.Command)
                End If
            End If
        End If
    End Sub

End Class
Public Class UCActionItemSimple

    Private ReadOnly Property State As UIActionBase
        Get
            Return Me.DataContext
        End Get
    End Property

End Class
End Namespace
