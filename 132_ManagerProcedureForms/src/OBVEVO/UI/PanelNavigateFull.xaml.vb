' Navigation panel state. PanelNavigateWPFState holds the section list built by SectionCatalog,
' and PanelNavigateFull swaps in a new instance as its DataContext. RefreshView loads the sections
' for a given procedure id and refreshes each one. A mouse-up anywhere on the view issues
' HideLeftPanel.
Imports System.Runtime.CompilerServices
Imports GARTARO.Common
Imports OBVEVO.UIBase
Imports ManagerProcedureForms

Namespace OBVEVO.UI

Public Class PanelNavigateWPFState

    Public Property ListSections As List(Of AMASection)

    Sub New(ByVal sections As AMASection())
        ListSections = sections.ToList
    End Sub

    Public Sub Refresh()
        For Each s As AMASection In _listSections
            s.Refresh()
        Next
    End Sub

End Class
Partial Public Class PanelNavigateFull

    Public State As PanelNavigateWPFState

    Public Sub SetSections(ByVal sections As AMASection())
        ' Builds the state from GetSections(Nothing), without the per-section Refresh that
        ' RefreshView performs.
        State = New PanelNavigateWPFState(SectionCatalog.GetSections(Nothing))
        Me.DataContext = State
    End Sub

    Public Sub RefreshView(ByVal manproc_id As Guid)
        State = New PanelNavigateWPFState(SectionCatalog.GetSections(manproc_id))
        Me.DataContext = State
        State.Refresh()
    End Sub

    Private Sub View_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        AMABaseController.Instance.DoCommand("HideLeftPanel")
    End Sub

End Class
End Namespace
