' Defines the task-pane section group and small item classes used with it. A SectionGroup is built
' from one section. It keeps the section's command and controller and asks the catalog for the
' section's panel actions. It turns those actions into child items and collects the navigation
' items in infoManager, so RefreshChildren can update their visibility. A header click left of a
' 26-pixel strip on the right runs the command, and a click inside the strip goes to the base
' click handling. SetActive sets color, expansion and child refresh, and DefaultExpanded remembers
' the expansion the user chose.
#Region "uses"
Option Strict On
Imports System.ComponentModel
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ExplorerTaskPane
Imports Xceed.SmartUI.Controls.MenuBar
Imports Xceed.SmartUI.Controls.ToolBar
Imports Xceed.SmartUI.UIStyle
Imports OBVEVO.UI

Imports OBVEVO.UIBase
#End Region

Namespace CreditorClaims
Public Class SectionGroup
	Inherits Xceed.SmartUI.Controls.ExplorerTaskPane.Group


	Private mTag As String
	Private mCommand As String
	Private mController As IController
	Private mIsActive As Boolean
	Private mSection As AMASection
	''' <summary>
	''' Panel actions from the catalog. Entries with Children become drop-down tools, Empty actions
	''' become separators and the rest become navigation tasks.
	''' </summary>
	Private ChildSections() As MenuItem2
	Private mDefaultExpanded As Boolean
	Private imgBack As String
	''' <summary>
	''' Only NavigationTask and NavigationMenuItem objects are added here, and RefreshChildren's
	''' two-way cast depends on that.
	''' </summary>
	Private infoManager As ArrayList
	Private components As System.ComponentModel.IContainer

	Protected ReadOnly Property AMAState() As WorkspaceState
		Get
			Return CType(AMABaseController.Instance, MainController).AMAState
		End Get
	End Property
	Public Overrides ReadOnly Property CanBeSelected() As Boolean
		Get
			Return False
		End Get
	End Property
	Public Property DefaultExpanded() As Boolean
		Get
			Return mDefaultExpanded
		End Get
		Set(ByVal Value As Boolean)
			mDefaultExpanded = Value
		End Set
	End Property
	Public ReadOnly Property IsActive() As Boolean
		Get
			Return mIsActive
		End Get
	End Property
	''' <summary>
	''' For the first name tested, this is True when no procedure is selected, or when a debtor
	''' procedure is selected and the debtor is not a builder. For the other listed names, it is
	''' True only when no procedure is selected, and any other section gives False.
	''' UpdateToggleColor grays an inactive group when this is True.
	''' </summary>
	Public ReadOnly Property IsNotActiveEnabled() As Boolean
		Get
			Dim isEnableMode As Boolean

			If (mSection.Name = "Реестр жилых помещений") Then
				isEnableMode = (Not AMAState.IsProcedureSelect) OrElse (AMAState.IsDebtorProcedureSelected AndAlso (Not AMAState.IsBuilderDeptor))
			Else
				isEnableMode = ((mSection.Name = "Анализ" OrElse
				mSection.Name = "Конкурсная масса" OrElse
				mSection.Name = "Делопроизводство" OrElse
				mSection.Name = "Доходы/Расходы" OrElse
				mSection.Name = "Реестр кредиторов" OrElse
				mSection.Name = "Текущие требования" OrElse
				mSection.Name = "Печать документов" OrElse mSection.Name = "Аналитикс") AndAlso
				(Not AMAState.IsProcedureSelect))
			End If
			Return isEnableMode
		End Get
	End Property
	Public ReadOnly Property Command() As String
		Get
			Return mCommand
		End Get
	End Property
	''' <summary>
	''' Looked up by section name on each read. This is separate from the controller passed to the
	''' constructor, which is the one ExecuteCommand uses.
	''' </summary>
	Public ReadOnly Property Controller() As IController
		Get
			Return SectionCatalog.GetControllerInstance(mSection.Name)
		End Get
	End Property
	Public Shadows ReadOnly Property Parent() As SectionTaskPane
		Get
			Return CType(MyBase.ParentSmartControl, SectionTaskPane)
		End Get
	End Property
	
	Public Sub New(ByVal section As AMASection, ByVal controller As IController)
		' Runs the parameterless constructor first, so infoManager exists before LoadChild adds to
		' it.
		MyClass.New()
		Me.Text = section.Name
		mCommand = section.Command
		Me.mController = controller
		mSection = section
		ChildSections = SectionCatalog.GetPanelActions(section.Name)
		Me.imgBack = section.ImageBackground
		LoadChild()
	End Sub
	Protected Overrides Sub PaintItemsBackground(ByVal e As Xceed.SmartUI.SmartPaintEventArgs)
		MyBase.PaintItemsBackground(e)
		' Draws the image as a square in the bottom-right corner, sized by the image height
		' clipped to the bounds. A 64-pixel image in 180x40 bounds is drawn 40x40 at (X+140, Y).
		If (Me.Expanded AndAlso imgBack IsNot Nothing) Then
			Dim img As Image = IconList.GetImage(imgBack)
			Dim size As Int32 = Math.Min(Math.Min(img.Height, e.Bounds.Width), e.Bounds.Height)
			Dim imgX As Int32 = e.Bounds.X + e.Bounds.Width - size
			Dim imgY As Int32 = e.Bounds.Y + e.Bounds.Height - size
			e.Graphics.DrawImage(img, imgX, imgY, size, size)
		End If

	End Sub
	''' <summary>
	''' X position where the 26-pixel strip on the right of the header starts. For a group 200
	''' pixels wide it is 174.
	''' </summary>
	Private ReadOnly Property SplitterLocal() As Int32
		Get
			Return Me.Bounds.Width - 26
		End Get
	End Property

	Private ReadOnly Property SplitterBase() As Int32
		Get
			Dim marginWidth As Int32 = CType(Me.ParentSmartControl, SmartExplorerTaskPane).MarginWidth
			Return SplitterLocal + marginWidth
		End Get
	End Property
	Private Sub group_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
		If (e.X < SplitterLocal AndAlso (Not IsActive)) Then
			Me.Cursor = System.Windows.Forms.Cursors.Hand
		Else
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End If
	End Sub

	Private Sub group_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
		' A click left of the strip runs the section command. A click inside it goes through
		' DoClick as a mouse click, which OnClick lets through.
		If (e.X < SplitterLocal) Then
			ExecuteCommand()
		Else
			DoClick(ClickSource.MouseOrKeyboard)
		End If
	End Sub
	Protected Overrides Sub OnClick(ByVal e As Xceed.SmartUI.SmartItemClickEventArgs)
		' Clicks from other sources are ignored. After base handling, the resulting Expanded state
		' is saved so that SetActive(False) restores it.
		If (e.Source = ClickSource.MouseOrKeyboard) Then
			MyBase.OnClick(e)
			DefaultExpanded = MyBase.Expanded
		End If
	End Sub
	Private Sub LoadChild()
		If (ChildSections IsNot Nothing) Then

			For Each sc As MenuItem2 In ChildSections
				If (sc.Children IsNot Nothing) Then
					Dim tool As New TruncatingMenuTool()
					tool.FitWidthToLayout = True
					tool.Image = IconList.GetImage("folder_open.gif")
					For Each searchObj As MenuItem2 In sc.Children
						Dim item As New NavigationMenuItem(searchObj)
						infoManager.Add(item)
						tool.Items.Add(item)
					Next
					' The tool paints its text from Tag, which holds the second child's text, or the only child's.
					tool.Tag = tool.Items(Math.Min(1, tool.Items.Count - 1)).Text
					Me.Items.Add(tool)
					Continue For
				End If
				If (sc.Command.ActionType = ActionTypes.Empty) Then
					Me.Items.Add(New SeparatorMenuItem())
				Else
					Dim item As New NavigationTask(sc)
					Me.Items.Add(item)
					infoManager.Add(item)
				End If
			Next
		End If
	End Sub

	Public Sub New()
		MyBase.New()
		infoManager = New ArrayList()
		InitializeComponent()
	End Sub
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
	End Sub
	Public Sub ExecuteCommand()
		Cursor = System.Windows.Forms.Cursors.WaitCursor
		mController.DoCommand(mCommand)
		Cursor = System.Windows.Forms.Cursors.Default
	End Sub
	Private Sub UpdateToggleColor()
		' Gray applies only to inactive groups, and an active group is always shown in firebrick.
		If (IsNotActiveEnabled AndAlso (Not mIsActive)) Then
			Me.ForeColor = System.Drawing.SystemColors.GrayText
		Else
			If (mIsActive) Then
				Me.ForeColor = System.Drawing.Color.Firebrick
			Else
				Me.ResetForeColor()
			End If
		End If
	End Sub
	Public Sub SetActive(ByVal isActive As Boolean)
		mIsActive = isActive
		UpdateToggleColor()
		If (isActive) Then
			Me.Expanded = True
		Else
			Me.Expanded = Me.DefaultExpanded
		End If
		RefreshChildren()
	End Sub
	Public Sub RefreshChildren()
		For Each s As SmartItem In infoManager
			If (TypeOf s Is NavigationTask) Then
				CType(s, NavigationTask).RefreshVisibility()
			Else
				CType(s, NavigationMenuItem).RefreshVisibility()
			End If
		Next
	End Sub
End Class

Public Class TaggedMenuItem
	Inherits System.Windows.Forms.MenuItem
	Public Sub New(ByVal name As String, ByVal tagObj As Object)
		MyBase.New(name)
		Me.Tag = tagObj
	End Sub

	Private _tag As Object

	''' <summary>
	''' Overloads hides the inherited Tag, so the value lives in _tag. Code that holds the object as
	''' a base menu type reads the inherited Tag instead.
	''' </summary>
	Public Overloads Property Tag() As Object
		Get
			Return _tag
		End Get
		Set(ByVal Value As Object)
			_tag = Value
		End Set
	End Property
End Class


Public Class TruncatingMenuTool
	Inherits Xceed.SmartUI.Controls.ToolBar.MenuTool
	Public Sub New()
		
	End Sub
	
	''' <summary>
	''' Recomputes Text on every paint by dropping characters from the Tag string until it fits.
	''' With 120-pixel bounds and a 16-pixel image, the text gets 91 pixels. A width of zero or less
	''' leaves the full string.
	''' </summary>
	Protected Overrides Sub PaintForeground(ByVal e As SmartItemPaintEventArgs)

		Dim textWidth As Int32 = e.Bounds.Width() - Me.Image.Size.Width() - 13
		Dim str As String = CStr(Me.Tag)
		While ((str.Length > 0) AndAlso (textWidth > 0) AndAlso (e.Graphics.MeasureString(str, Me.Font).Width > textWidth))
			str = str.Substring(0, str.Length - 1)
		End While
		Me.Text = str
		MyBase.PaintForeground(e)
	End Sub

End Class
Public Class SectionMarkTool
	Inherits Xceed.SmartUI.Controls.ToolBar.Tool
	Public Sub New()
	End Sub
	''' <summary>
	''' Bold text reports less width: a tenth of the width beyond the image is removed, then 12
	''' pixels are added for the mark. A base width of 116 with a 16-pixel image gives 116 - 10 + 12
	''' = 118.
	''' </summary>
	Protected Overrides Function CalculateSize(ByVal graphics As System.Drawing.Graphics, ByVal Font As System.Drawing.Font, ByVal format As System.Drawing.StringFormat) As System.Drawing.Size
		Dim size As System.Drawing.Size = MyBase.CalculateSize(graphics, Font, format)
		If Font.Bold Then
			Dim delta As Int32 = (size.Width - MyBase.ImageSize.Width)
			size.Width = size.Width - CType(delta / 10, Int32)
		End If
		Return New System.Drawing.Size(size.Width + 12, size.Height)
	End Function

	Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
		MyBase.PaintForeground(e)
		' The 5-pixel mark sits 10 pixels in from the right edge, inside the 12 pixels added by
		' CalculateSize.
		Dim sign As Rectangle = New Rectangle(e.Bounds.X + e.Bounds.Width - 10, e.Bounds.Y, 5, e.Bounds.Height)
		CType(e.SmartPaint, Xceed.SmartUI.SmartPaint).DrawThemePart(Xceed.SmartUI.UIStyle.ThemePart.ExplorerBarFolderCollapsedNew, sign)
	End Sub
	
End Class
End Namespace
