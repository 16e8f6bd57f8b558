' Code-behind for the navigation panel. It wraps the sections from SectionCatalog in a
' PanelNavigateWPFState and makes that the DataContext. RefreshView rebuilds the list for a
' content ID and then refreshes every section.
Imports CreditorClaims
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
	Partial Public Class PanelNavigateFull
		Inherits System.Windows.Controls.UserControl

		Public State As PanelNavigateWPFState

		Public Sub New()
			' Этот вызов является обязательным для конструктора.
			InitializeComponent()
		End Sub

		Public Sub SetSections(sections() As AMASection)
			State = New PanelNavigateWPFState(SectionCatalog.GetSections(Nothing))
			Me.DataContext = State
		End Sub

		Public Sub RefreshView(ByVal contentID As System.Guid)
			State = New PanelNavigateWPFState(SectionCatalog.GetSections(contentID))
			Me.DataContext = State
			' Makes each section re-raise its computed properties and cascade the refresh to its
			' items.
			State.Refresh()
		End Sub

		Private Sub View_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
			' A mouse-up anywhere on the panel sends HideLeftPanel to the controller.
			AMABaseController.Instance.DoCommand("HideLeftPanel")
		End Sub

	End Class

	Public Class PanelNavigateWPFState

		Public Property ListSections() As List(Of AMASection)
		Public Sub New(ByVal sections() As AMASection)
			ListSections = sections.ToList
		End Sub

		Public Sub Refresh()
			For Each av In _listSections
				av.Refresh()

			Next
		End Sub

	End Class

End Namespace
