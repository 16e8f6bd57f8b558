' A compact navigation panel that binds to a PanelNavigateWPFState built from SectionCatalog and
' asks the main controller to open the full left panel when clicked.
Imports System.Windows.Input
Imports ManagerProcedureForms

Namespace OBVEVO.UI
Public Class PanelNavigateMini

    Public State As PanelNavigateWPFState

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub SetSections(sections() As AMASection)
        State = New PanelNavigateWPFState(SectionCatalog.GetSections(Nothing))
        Me.DataContext = State
    End Sub

    Public Sub RefreshView(Data As Guid)
        ' A fresh state is built for the given Guid and Refresh is called so bindings re-read
        ' every derived section property.
        State = New PanelNavigateWPFState(SectionCatalog.GetSections(Data))
        Me.DataContext = State
        State.Refresh()
    End Sub

    Private Sub View_MouseUp(sender As Object, e As MouseButtonEventArgs)
        UIBase.AMABaseController.Instance.DoCommand("ShowLeftPanel")
    End Sub

End Class
End Namespace
