' Runs a window whose navigation panel, size, position, procedure and section are restored from
' Settings.Instance when it loads and written back when it closes. The constructor creates the
' controller and state objects. The Load handler then builds the panel, restores the saved state
' and asks the controller to run the current section name as a command. Clicking the
' procedure-name item sends the SelectProcedure command, and UpdateProcedureName shows the current
' activity item.
Imports OBVEVO.UIBase
Imports Xceed.DockingWindows
Imports OBVEVO.Common
Imports OBVEVO.Analytics

Namespace CreditorClaims
	Public Class ActionTemplateForm
		Implements IView

		Friend WithEvents m_PanelNavigate As NavigationWindow

#Region "IView Members"

		Private mController As MainController = Nothing

		''' <summary>
		''' The setter casts to MainController, so assigning an IController of an unrelated type
		''' throws InvalidCastException; State casts to TemplateState2 the same way.
		''' </summary>
		Public Property Controller() As IController Implements IView.Controller
			Get
				Return mController
			End Get
			Set(ByVal Value As IController)
				mController = CType(Value, MainController)
			End Set
		End Property

		Private mState As TemplateState2 = Nothing

		Public Property State() As IState Implements IView.State
			Get
				Return mState
			End Get
			Set(ByVal Value As IState)
				mState = CType(Value, TemplateState2)
			End Set
		End Property

		Public ReadOnly Property AMAState() As TemplateState2
			Get
				Return mState
			End Get
		End Property

#End Region

		''' <summary>
		''' m_PanelNavigate is only created in the Load handler, so reading this before the form has
		''' loaded dereferences Nothing.
		''' </summary>
		Public ReadOnly Property IsLeftPanelMinimized() As Boolean
			Get
				Return m_PanelNavigate.State = ToolWindowState.Contracted
			End Get
		End Property

		''' <summary>
		''' Default property, so Me(x, y) reads it. True only if the point lies inside the
		''' screen showing this form. With bounds X=0, Width=1920, x must be 0..1919, so a point on
		''' the left or top edge counts as on-screen.
		''' </summary>
		Default Public ReadOnly Property IsInScreen(ByVal x As Integer, ByVal y As Integer) As Boolean
			Get
				Dim screen__1 As Screen = Screen.FromHandle(Me.Handle)

				If x < screen__1.Bounds.X OrElse x >= screen__1.Bounds.X + screen__1.Bounds.Width OrElse y < screen__1.Bounds.Y OrElse y >= screen__1.Bounds.Y + screen__1.Bounds.Height Then
					Return False
				End If

				Return True
			End Get
		End Property

		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			' Text is read after InitializeComponent, so the title set in the designer is what
			' gets sent as the screen name.
			mController = New TemplateSectionController(Me)
			mState = New TemplateState2(Me)

			GoogleAnalytics.Instance().SendScreen(Me.Text)
		End Sub

		Private Sub ProcedureTemplateEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
			Dim state__1 As ToolWindowState
			If Settings.Instance.AShowTplPnl Then
				state__1 = ToolWindowState.Open
			Else
				state__1 = ToolWindowState.Contracted
			End If
			Dim a_width As Integer = Settings.Instance.ALeftTplPnlWidth

			' The panel must exist before InitByLastState and the command below, because Closed
			' later reads its Width and state.
			m_PanelNavigate = New NavigationWindow(Me, pnlRightBody, state__1, a_width)
			m_PanelNavigate.CollapseAllItems()
			InitByLastState()
			' Runs after InitByLastState, so CurrentSection already holds the restored or
			' defaulted section name.
			mController.DoCommand(CType(AMAState, WorkspaceState).CurrentSection)
			UpdateProcedureName()
		End Sub

		Public Sub SetNavigatePanelVisible(ByVal bVisible As Boolean)
			If bVisible Then
				m_PanelNavigate.ApplyState(ToolWindowState.Open)
			Else
				m_PanelNavigate.ApplyState(ToolWindowState.Contracted)
			End If
		End Sub

		Private Sub InitByLastState()
			Me.Width = Settings.Instance.ATplWindowWidth
			Me.Height = Settings.Instance.ATplWindowHeight

			' A saved value of -1 on either coordinate means no saved position. A saved corner is
			' also applied only if it lies on this form's screen. For example, Left=2500 on bounds
			' X=0, Width=1920 fails the check, so the form keeps its default position.
			If Settings.Instance.ATplWindowLeft <> -1 AndAlso Settings.Instance.ATplWindowTop <> -1 AndAlso Me(Settings.Instance.ATplWindowLeft, Settings.Instance.ATplWindowTop) Then
				Me.Left = Settings.Instance.ATplWindowLeft
				Me.Top = Settings.Instance.ATplWindowTop
			End If

			AMAState.ProcedureID = Settings.Instance.ALastTplProcedure
			AMAState.CurrentSection = Settings.Instance.ATplSection

			' An empty saved section falls back to the ProcedureTemplate section.
			If Settings.Instance.ATplSection = String.Empty Then
				AMAState.CurrentSection = "ProcedureTemplate"
			End If
		End Sub

		Private Sub ProcedureTemplateEditor_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
			Settings.Instance.ALeftTplPnlWidth = m_PanelNavigate.Width
			' Saved as the inverse of minimized, matching how Load maps AShowTplPnl to Open or
			' Contracted.
			Settings.Instance.AShowTplPnl = Not IsLeftPanelMinimized

			Settings.Instance.ATplWindowHeight = Me.Height
			Settings.Instance.ATplWindowWidth = Me.Width

			Settings.Instance.ALastTplProcedure = CType(AMAState, WorkspaceState).ProcedureID
			Settings.Instance.ATplSection = CType(AMAState, WorkspaceState).CurrentSection
			Settings.Instance.ATplWindowLeft = Me.Left
			Settings.Instance.ATplWindowTop = Me.Top

			' Clears the navigator's reference to this form once it is closed.
			SectionNavigator.Instance.ProcedureForm = Nothing
		End Sub

		Private Sub mainProcedureName_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles mainProcedureName.Click
			mController.DoCommand("SelectProcedure")
		End Sub

		Public Sub UpdateProcedureName()
			' With no current activity item, the label keeps whatever text it already had.
			If mState.CurrentActivityItem IsNot Nothing Then
				mainProcedureName.Text = mState.CurrentActivityItem.ToString()
			End If
		End Sub
	End Class
End Namespace
