' A small WPF navigation panel bound to a PanelNavigateWPFState built from the SectionCatalog
' sections. A mouse-up asks the shared controller to show the left panel.
Namespace OBVEVO.UI
Partial Public Class PanelNavigateMini
    Public State As PanelNavigateWPFState

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' State and DataContext are replaced together, so bindings and the public State field refer to
    ''' the same object. The catalog is queried with Nothing as the id.
    ''' </summary>
    Public Sub SetSections(Sections() As AMASection)
        State = New PanelNavigateWPFState(CreditorClaims.SectionCatalog.GetSections(Nothing))
        Me.DataContext = State
    End Sub

    ''' <summary>
    ''' Builds a new state for the given id, rebinds it, and then calls Refresh on the new state.
    ''' </summary>
    Public Sub RefreshView(Id As Guid)
        State = New PanelNavigateWPFState(CreditorClaims.SectionCatalog.GetSections(Id))
        Me.DataContext = State
        State.Refresh()
    End Sub

    Private Sub View_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        OBVEVO.UIBase.AMABaseController.Instance.DoCommand("ShowLeftPanel")
    End Sub

End Class
End Namespace
