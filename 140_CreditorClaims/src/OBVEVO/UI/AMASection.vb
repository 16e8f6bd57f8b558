' View models for the navigation panel. Each AMASection describes one section with its command,
' images, actions and two filter rows. Most of its flags are computed on demand from the shared
' WorkspaceState, which every class here reaches through the MainController singleton. These
' computed values raise no change notifications by themselves, so a caller must invoke Refresh
' after the workspace state changes. Refresh re-raises the section's property names and then
' refreshes each action, subdivision and filter item. Subclasses override only IsVisible, and
' filter items decide IsCurrent by matching their Title against the workspace's current named
' filter.
Imports CreditorClaims
Imports OBVEVO.UIBase
Imports GARTARO.Filters.Core


Namespace OBVEVO.UI
	Public Class AMASection
		Inherits NotifyPropertyChanged

#Region "[Свойства]"

		Private _filters As FilterSimple()
		Private _secondfilters As FilterSimple()

		Public Property Name() As String

		Public Property Command() As String

		''' <summary>
		''' Set once by the constructor from imageBackgroundName.
		''' </summary>
		Public ImageBackground As String

		''' <summary>
		''' The constructor does not assign this, so it stays Nothing until a caller sets it.
		''' </summary>
		Public Property Images() As SectionImages

		Public Property ActionSubdivision() As ActionSubdivisionSimple()

		Public Property Actions() As ActionSimple()

		Public ReadOnly Property Filters() As FilterSimple()
			Get
				' Returns a zero-length array when any link of AMAState, ContentView or
				' ContentViewState is missing, or when the first filter row is hidden.
				If IsNothing(AMAState) OrElse IsNothing(AMAState.ContentView) OrElse IsNothing(AMAState.ContentView.ContentViewState) OrElse (AMAState.ContentView.ContentViewState.IsFirstFilterVisible = False) Then Return New FilterSimple() {}
				Return AMAState.ContentView.ContentViewState.Filters
			End Get
		End Property

		Public ReadOnly Property CurrentFilter As UIActionBase
			Get
				' When no first-row filter reports IsCurrent, a placeholder FilterSimple titled
				' "–" (command "Filter.–") is returned so there is still an item to show. For
				' example, with filters A and B and neither matching the workspace filter name,
				' the result is the placeholder.
				Dim current = Filters.FirstOrDefault(Function(filter As FilterSimple) filter.IsCurrent)
				If current Is Nothing Then
					Return New FilterSimple("–")
				Else
					Return current
				End If
			End Get
		End Property

		Public ReadOnly Property SecondFilters() As FilterSimple()
			Get
				' Unlike Filters, this ignores IsFirstFilterVisible, so second-row filters are
				' returned whenever the state chain exists.
				If IsNothing(AMAState) OrElse IsNothing(AMAState.ContentView) OrElse IsNothing(AMAState.ContentView.ContentViewState) Then Return New FilterSimple() {}
				Return AMAState.ContentView.ContentViewState.SecondFilters
			End Get
		End Property

		Public ReadOnly Property CurrentSecondFilter As UIActionBase
			Get
				' Uses the same placeholder fallback as CurrentFilter, but searches the second
				' row.
				Dim current = SecondFilters.FirstOrDefault(Function(filter As FilterSimple) filter.IsCurrent)
				If current Is Nothing Then
					Return New FilterSimple("–")
				Else
					Return current
				End If
			End Get
		End Property

		Public ReadOnly Property ExistSubSection() As Boolean
			Get
				' True when actions, either filter row or subdivisions have content, so one flag
				' can show or hide the whole sub-area.
				Return ExistActions OrElse ExistFilters OrElse ExistSubdivision
			End Get
		End Property
		Public ReadOnly Property ExistActions() As Boolean
			Get
				' Needs a non-empty Actions array and the shared ActionSimple.Visibility flag,
				' which switches actions off for every section at once. The constructor's empty
				' array keeps this False until Actions is assigned.
				Return Not Actions Is Nothing AndAlso Actions.Length > 0 AndAlso ActionSimple.Visibility
			End Get
		End Property

		Public ReadOnly Property ExistFilters() As Boolean
			Get
				Return ExistFirstFilters OrElse ExistSecondFilters
			End Get
		End Property
		Public ReadOnly Property ExistFirstFilters() As Boolean
			Get
				' Gives False when ContentView or its state is missing. Otherwise it needs the
				' first row visible and at least one filter.
				If Not IsNothing(AMAState.ContentView) AndAlso Not IsNothing(AMAState.ContentView.ContentViewState) Then
					Return (AMAState.ContentView.ContentViewState.IsFirstFilterVisible) AndAlso Not Filters Is Nothing AndAlso Filters.Length > 0
				End If
				Return False
			End Get
		End Property
		Public ReadOnly Property ExistSubdivision() As Boolean
			Get
				' Reads the backing field of the ActionSubdivision auto-property directly. Nothing
				' and an empty array both give False.
				If IsNothing(_actionSubdivision) Then Return False
				Return _actionSubdivision.Length > 0
			End Get
		End Property
		Public ReadOnly Property ExistSecondFilters() As Boolean
			Get
				Return Not SecondFilters Is Nothing AndAlso SecondFilters.Length > 0
			End Get
		End Property

		Public ReadOnly Property IsCurrent() As Boolean
			Get
				' Compares Command with the name SectionCatalog maps the workspace's current
				' section to, so the match is on that catalog name, not on the raw current-section
				' value.
				Return Command = CurrentSection
			End Get
		End Property

		''' <summary>
		''' Base sections are always visible. The subclasses below replace this with a workspace or
		''' licence condition.
		''' </summary>
		Public Overridable ReadOnly Property IsVisible() As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' The controller must implement MainController; otherwise the cast throws.
		''' </summary>
		Protected ReadOnly Property AMAState() As WorkspaceState
			Get
				Return CType(AMABaseController.Instance, MainController).AMAState
			End Get
		End Property

		Private ReadOnly Property CurrentSection() As String
			Get
				Return SectionCatalog.GetSectionName(AMAState.CurrentSection)
			End Get
		End Property

#End Region

		Public Sub New(ByVal sectionName As String, ByVal sectionCommand As String, ByVal imageBackgroundName As String)
			Name = sectionName
			Command = sectionCommand
			ImageBackground = imageBackgroundName
			' ReDim with upper bound -1 yields a zero-length array, so Actions is non-null but
			' empty until it is assigned.
			ReDim _actions(-1)
			ReDim _filters(-1)
		End Sub

		Public Sub Refresh()
			' Each computed property is re-announced by name so bindings re-read it, because its
			' value comes from shared state that changes without this object knowing. The strings
			' must match the property names exactly, or the bound value stays stale.
			OnPropertyChanged("IsCurrent")
			OnPropertyChanged("IsVisible")
			OnPropertyChanged("ExistActions")
			OnPropertyChanged("ExistFilters")
			OnPropertyChanged("ExistSubSection")
			OnPropertyChanged("CurrentFilter")
			OnPropertyChanged("ExistFirstFilters")
			OnPropertyChanged("Filters")
			OnPropertyChanged("CurrentSecondFilter")
			OnPropertyChanged("SecondFilters")
			OnPropertyChanged("ExistSecondFilters")
			OnPropertyChanged("ExistSubdivision")
			OnPropertyChanged("ShowAction")
			' Children are refreshed after the section's own notifications. Each child re-raises
			' only IsCurrent, which updates which item is marked current.
			If Not Actions Is Nothing Then
				For Each av As ActionSimple In Actions
					av.Refresh()
				Next
			End If
			If Not ActionSubdivision Is Nothing Then
				For Each av As ActionSubdivisionSimple In ActionSubdivision
					av.Refresh()
				Next
			End If
			' Filters and SecondFilters are re-read here, so the items refreshed are whatever
			' arrays ContentViewState holds at this moment.
			If Not Filters Is Nothing Then
				For Each av As FilterSimple In Filters
					av.Refresh()
				Next
			End If

			If Not SecondFilters Is Nothing Then
				For Each av As FilterSimple In SecondFilters
					av.Refresh()
				Next
			End If
		End Sub

	End Class
	''' <summary>
	''' Section shown only while AMAState.IsBuilderDeptor is true.
	''' </summary>
	Public Class AMASectionBuilder
		Inherits AMASection

		Public Sub New(ByVal sectionName As String, ByVal sectionCommand As String, ByVal imageBackgroundName As String)
			MyBase.New(sectionName, sectionCommand, imageBackgroundName)
		End Sub

		Public Overrides ReadOnly Property IsVisible() As Boolean
			Get
				Return AMAState.IsBuilderDeptor
			End Get
		End Property
	End Class
	''' <summary>
	''' Section hidden while AMAState.IsPhysicalDeptor is true.
	''' </summary>
	Public Class AMASectionNotPhysical
		Inherits AMASection
		Public Sub New(ByVal sectionName As String, ByVal sectionCommand As String, ByVal imageBackgroundName As String)
			MyBase.New(sectionName, sectionCommand, imageBackgroundName)
		End Sub

		Public Overrides ReadOnly Property IsVisible() As Boolean
			Get
				Return Not AMAState.IsPhysicalDeptor
			End Get
		End Property
	End Class
	Public Class AMASectionNotMaxDeptor
		Inherits AMASection
		Public Sub New(ByVal sectionName As String, ByVal sectionCommand As String, ByVal imageBackgroundName As String)
			MyBase.New(sectionName, sectionCommand, imageBackgroundName)
		End Sub
		''' <summary>
		''' Visible only when the licence sets no limit on the number of debtors (MaxDebtors 0).
		''' </summary>
		Public Overrides ReadOnly Property IsVisible() As Boolean
			Get
				Return Launcher.Host.MaxDebtors = 0
			End Get
		End Property
	End Class
	''' <summary>
	''' One command entry in a section. Its IsCurrent compares Command with AMAState.CurrentSection
	''' directly, without the SectionCatalog name mapping that AMASection.IsCurrent applies.
	''' </summary>
	Public Class ActionSimple
		Inherits UIActionBase

		''' <summary>
		''' Defaults to True, so an action shows until ShowAction is cleared.
		''' </summary>
		Private _show As Boolean = True

		''' <summary>
		''' Shared by all instances: setting it False makes ExistActions False for every section.
		''' Bindings only see the change after the sections are refreshed.
		''' </summary>
		Public Shared Visibility As Boolean = True

		Public ReadOnly Property IsCurrent() As Boolean
			Get
				Return Command = AMAState.CurrentSection
			End Get
		End Property

		Protected ReadOnly Property AMAState() As WorkspaceState
			Get
				Return CType(AMABaseController.Instance, MainController).AMAState
			End Get
		End Property

		Public Sub New(ByVal source As Action)
			' Copies Title and Command from the given Action.
			MyBase.New(source.Title, source.Command)
		End Sub

		Public Sub New(ByVal title As String, ByVal command As String)
			MyBase.New(title, command)
		End Sub

		Public Overrides Sub Refresh()
			OnPropertyChanged("IsCurrent")
		End Sub

		Public Property ShowAction() As Boolean
			Get
				Return _show
			End Get
			Set
				_show = Value
				OnPropertyChanged("ShowAction")
			End Set
		End Property
	End Class
	''' <summary>
	''' Adds no behaviour; it is the element type of the separate ActionSubdivision array.
	''' </summary>
	Public Class ActionSubdivisionSimple
		Inherits ActionSimple
		Public Sub New(ByVal source As Action)
			MyBase.New(source)
		End Sub

	End Class

	Public Class SecondFilterSimple
		Inherits FilterSimple

		Public Sub New(ByVal title As String)
			' The command is "SecondFilter." plus the title, so title "Closed" gives
			' "SecondFilter.Closed". This keeps it distinct from a first-row filter with the same
			' title.
			MyBase.New(title, "SecondFilter." & title)
		End Sub

		Protected Overrides ReadOnly Property CurrentFilter() As NamedCustomDBFilter
			Get
				If IsNothing(AMAState) OrElse IsNothing(AMAState.ContentView) OrElse IsNothing(AMAState.ContentView.ContentViewState) Then Return Nothing
				' Matches against the Second part of the current filter, where FilterSimple uses
				' First.
				Return AMAState.ContentView.ContentViewState.CurrentFilter.Second
			End Get
		End Property

	End Class
	Public Class FilterSimple
		Inherits UIActionBase

		Public ReadOnly Property IsCurrent() As Boolean
			Get
				' With no current filter or no state chain, nothing is current.
				If CurrentFilter Is Nothing Then Return False
				Return Title = CurrentFilter.Name
			End Get
		End Property

		Protected Overridable ReadOnly Property CurrentFilter() As NamedCustomDBFilter
			Get
				If IsNothing(AMAState) OrElse IsNothing(AMAState.ContentView) OrElse IsNothing(AMAState.ContentView.ContentViewState) Then Return Nothing
				Return AMAState.ContentView.ContentViewState.CurrentFilter.First
			End Get
		End Property

		Protected ReadOnly Property AMAState() As WorkspaceState
			Get
				Return CType(AMABaseController.Instance, MainController).AMAState
			End Get
		End Property

		Public Sub New(ByVal title As String)

			' Builds the command as "Filter." plus the title, so "Open" gives "Filter.Open" and
			' the placeholder "–" gives "Filter.–".
			Me.New(title, "Filter." & title)
		End Sub

		Public Sub New(ByVal title As String, ByVal command As String)
			MyBase.New(title, command)
		End Sub

		Public Overrides Sub Refresh()
			OnPropertyChanged("IsCurrent")
		End Sub

	End Class
	''' <summary>
	''' Filter entry with an empty title and command.
	''' </summary>
	Public Class FilterSimpleEmpty
		Inherits FilterSimple
		Public Sub New()
			MyBase.New(String.Empty, String.Empty)
		End Sub
	End Class
	''' <summary>
	''' Fixed title with command "FilterEditor". PanelFilters skips items carrying this title, so a
	''' click on it is not dispatched there.
	''' </summary>
	Public Class FilterSimpleNew
		Inherits FilterSimple
		Public Sub New()
			MyBase.New("Новый фильтр", "FilterEditor")
		End Sub
	End Class
	''' <summary>
	''' Resolves three ControlTemplates (normal, active, hover) by key from the Images.xaml resource
	''' dictionary.
	''' </summary>
	Public Class SectionImages

		Private _res_name_no_active As String
		Private _res_name_active As String
		Private _res_name_hover As String

		Private _imgNoActive As System.Windows.Controls.ControlTemplate
		Private _imgActive As System.Windows.Controls.ControlTemplate
		Private _imgHover As System.Windows.Controls.ControlTemplate

		Public ReadOnly Property ImgNoActive() As System.Windows.Controls.ControlTemplate
			Get
				Return GetImg(_res_name_no_active, _imgNoActive)
			End Get
		End Property

		Public ReadOnly Property ImgActive() As System.Windows.Controls.ControlTemplate
			Get
				Return GetImg(_res_name_active, _imgActive)
			End Get
		End Property

		Public ReadOnly Property ImgHover() As System.Windows.Controls.ControlTemplate
			Get
				Return GetImg(_res_name_hover, _imgHover)
			End Get
		End Property

		Private Function GetImg(ByVal resourceName As String, ByVal template As System.Windows.Controls.ControlTemplate) As System.Windows.Controls.ControlTemplate
			' The dictionary is loaded only when the given template is Nothing and a key is set.
			' DirectCast throws if the entry is not a ControlTemplate, and a missing key yields
			' Nothing.
			If template Is Nothing AndAlso Not String.IsNullOrEmpty(resourceName) Then
				Dim dic = DirectCast(System.Windows.Application.LoadComponent(New System.Uri("/common/design-wpf/Images.xaml", System.UriKind.Relative)), System.Windows.ResourceDictionary)
				template = DirectCast(dic(resourceName), System.Windows.Controls.ControlTemplate)
			End If
			Return template
		End Function

		Public Sub New(ByVal imageName As String)
			' The keys derive from one image name: "Debtors" gives "Img_Debtors",
			' "Img_DebtorsActive" and "Img_DebtorsHover".
			_res_name_no_active = String.Format("Img_{0}", imageName)
			_res_name_active = String.Format("Img_{0}Active", imageName)
			_res_name_hover = String.Format("Img_{0}Hover", imageName)
		End Sub

	End Class
End Namespace
