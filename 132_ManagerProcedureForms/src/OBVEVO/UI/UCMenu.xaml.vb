' Hosts a UCMenuState as the data context and runs the bound action's ChooseCommand when a menu
' item is released.
Imports OBVEVO.Common
Imports log4net

Namespace OBVEVO.UI
    Class UCMenu



        Private _state As UCMenuState

        Public ReadOnly Property State As UCMenuState
            Get
                Return _state
            End Get
        End Property

        ''' <summary>
        ''' Must be called before Refresh, which uses _state.
        ''' </summary>
        Public Sub Init()
            _state = New UCMenuState()
            Me.DataContext = _state
        End Sub

        Public Sub Refresh()
            _state.Refresh()
        End Sub


        Private Sub UCMenuItem_PreviewMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
            e.Handled = True

            CType(CType(sender, UCMenuItem).DataContext, UIAction).ChooseCommand.Execute(Nothing)
        End Sub
    End Class
End Namespace
