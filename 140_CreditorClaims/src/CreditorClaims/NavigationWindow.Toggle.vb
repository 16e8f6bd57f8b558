Imports Xceed.DockingWindows

Namespace CreditorClaims
    Partial Public Class NavigationWindow

        ''' <summary>Opens the contracted panel, as SetNavigatePanelVisible(True) of the template form does.</summary>
        Public Sub ShowPanel()
            ApplyState(ToolWindowState.Open)
        End Sub

        ''' <summary>Opens the panel when it is contracted, else contracts it.</summary>
        Public Sub TogglePanel()
            ApplyState(If(State = ToolWindowState.Contracted, ToolWindowState.Open, ToolWindowState.Contracted))
        End Sub

    End Class
End Namespace
