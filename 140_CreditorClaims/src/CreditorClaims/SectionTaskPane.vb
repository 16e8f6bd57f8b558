' Builds and manages the pane of section groups. The constructor loads sections from one of two
' sources, picked by the controller's type, and adds a spacer tool followed by one SectionGroup
' per section. Each group goes into both the pane's Items and groupItems, and the expand, collapse
' and selection helpers walk groupItems. A group counts as current when its Command equals the
' current section's name from the workspace state. The mouse handlers focus the pane when empty
' space or the spacer is clicked.
Option Strict On

Imports OBVEVO.UI
Imports OBVEVO.UIBase
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ExplorerTaskPane

Namespace CreditorClaims
Partial Public Class SectionTaskPane
	''' <summary>
	''' Holds only SectionGroup objects, in load order. The constructor fills it, and the getters
	''' and loops below depend on it being set.
	''' </summary>
	Private groupItems As ArrayList
	
	Private mCurrentGroup As SectionGroup
	Public Sub New()
		InitializeComponent()
		StyleHelper.ApplyStyleHooks(Me)
		LoadDefaultSections()
	End Sub
	''' <summary>
	''' Falls back to the first loaded group when none has been chosen, and stays Nothing when no
	''' sections were loaded.
	''' </summary>
	Public Property CurrentGroup As SectionGroup
		Get
			If mCurrentGroup Is Nothing AndAlso groupItems.Count > 0 Then
				mCurrentGroup = CType(groupItems(0), SectionGroup)
			End If
			Return mCurrentGroup
		End Get
		Set(ByVal Value As SectionGroup)
			mCurrentGroup = Value
		End Set
	End Property
	''' <summary>
	''' Anchor point near the top-right corner of the first item. For a display rectangle at X=0,
	''' Y=10 with width 200, it returns (181, 5).
	''' </summary>
	Public ReadOnly Property PointGlygh() As Point
		Get
			Dim item As SmartItem = Me.Items(0)
			Dim pos As Point = New Point(item.DisplayRectangle.X + item.DisplayRectangle.Width - 19, item.DisplayRectangle.Y - 5)
			Return pos
		End Get
	End Property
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

	''' <summary>
	''' Also clears DefaultExpanded on each group, so a later SetActive(False) leaves the group
	''' collapsed.
	''' </summary>
	Public Sub CollapseAllExceptCurrent()
		Dim isExpand As Boolean
		For Each group As SectionGroup In groupItems
			isExpand = group.Command = CurrentSection
			group.DefaultExpanded = False
			group.Expanded = isExpand
		Next
	End Sub

	Public Sub ExpandAll()
		For Each searchObj As SectionGroup In groupItems
			searchObj.DefaultExpanded = True
			searchObj.Expanded = True
		Next
	End Sub

	''' <summary>
	''' Marks the groups whose Command equals the current section name as active, and the last such
	''' match becomes mCurrentGroup.
	''' </summary>
	Public Sub SelectCurrentSection()
		For Each search As SectionGroup In groupItems
			If search.Command = CurrentSection Then
				search.SetActive(True)
				mCurrentGroup = search
			Else
				search.SetActive(False)
			End If
		Next
		Me.Update()
	End Sub

	Public Sub RefreshCurrentGroup()
		If (Not (mCurrentGroup Is Nothing)) Then
			mCurrentGroup.RefreshChildren()
		End If
	End Sub

	Public Sub ExpandAllGroups()
		For Each search As SectionGroup In groupItems
			search.Expanded = True
			search.DefaultExpanded = True
		Next
	End Sub
	Public Sub CollapseAll()
		For Each search As SectionGroup In groupItems
			search.Expanded = False
			search.DefaultExpanded = False
		Next
	End Sub
	Private isFocus As Boolean = False
	Protected Sub OnMouseUpFocus(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
		If (isFocus) Then
			Me.Focus()
			isFocus = False
		End If
	End Sub

	''' <summary>
	''' Sets the focus request only for clicks on empty space or on the spacer while the pane is
	''' unfocused. OnMouseUpFocus acts on it when the button is released.
	''' </summary>
	Protected Sub OnMouseDownTrack(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
		Dim item As SmartItem = Me.GetItemAtPoint(New Point(e.X, e.Y))
		If (item Is Nothing OrElse TypeOf item Is SpacerTool) Then
			If (Not Me.Focused) Then
				isFocus = True
			End If
		End If
	End Sub
	''' <summary>
	''' Layout is suspended while items are added, so the pane lays out once at the end.
	''' </summary>
	Private Sub LoadAMASections(ByVal sections() As AMASection)
		Me.BeginInit()
		Me.SuspendLayout()
		Dim menuItem As New SpacerTool()
		Me.Items.Add(menuItem)
		groupItems = New ArrayList()
		For Each s As AMASection In sections
			Dim group As New SectionGroup(s, CType(AMABaseController.Instance, IController))
			If (CurrentSection = s.Command) Then
				Me.CurrentGroup = group
				group.SetActive(True)
			Else
				group.SetActive(False)
			End If
			
			Me.Items.Add(group)
			groupItems.Add(group)
		Next
		Me.ResumeLayout(False)
		Me.EndInit()
	End Sub
	Protected Sub LoadDefaultSections()
		If (TypeOf AMABaseController.Instance Is TemplateSectionController) Then
			LoadAMASections(AmaSections.Sections)
		Else
			LoadAMASections(SectionCatalog.GetSections(Nothing))
		End If
	End Sub
	''' <summary>
	''' Filler tool that cannot be selected, reports a fixed 10x8 size and paints no foreground.
	''' </summary>
	Public Class SpacerTool
		Inherits Xceed.SmartUI.Controls.ToolBar.Tool
		Public Sub New()
			Me.FitWidthToLayout = True
		End Sub
		Public Overrides ReadOnly Property CanBeSelected() As Boolean
			Get
				Return False
			End Get
		End Property
		
		Protected Overrides Function CalculateSize(ByVal graphics As System.Drawing.Graphics, ByVal Font As System.Drawing.Font, ByVal format As System.Drawing.StringFormat) As System.Drawing.Size
			Return New Size(10, 8)
		End Function

		Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
		End Sub
	End Class
End Class
End Namespace
