' A scheduler screen controller built on the shared grid view base. It routes command names either
' to its own handlers or to the base class, and it exposes one "ShowScheduller" action. The shared
' instance is set by the constructor, so any newly built controller, including one made through
' Create, becomes the one that SchedullerControllerInstance returns.
Namespace App.Tuples
	Public NotInheritable Class SchedullerCommandNames


		Public Const ShowSchedullerCommand As String = "ShowScheduller"

	End Class

	Public Class SchedullerController
		Inherits CreditorClaims.GridViewBase

		Private ReadOnly _logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(SchedullerController))
		Private Shared _instance As SchedullerController = Nothing


		Public Shared Sub Create(
		ByVal view As OBVEVO.UIBase.IView)
			' The constructor already stores the new object as the shared instance, so this
			' assignment sets the same reference again.
			_instance = New SchedullerController(view)
		End Sub

		Public Sub New(ByVal view As OBVEVO.UIBase.IView)
			MyBase.New(view)
			SchedullerController.SchedullerControllerInstance = Me
		End Sub


		Public Shared Property SchedullerControllerInstance() As SchedullerController
			Get
				Return _instance
			End Get
			Set(ByVal value As SchedullerController)
				_instance = value
			End Set
		End Property

		''' <summary>
		''' Delegates entirely to the base class, so a command's availability is decided there.
		''' </summary>
		Public Overrides Function EnabledCommand(ByVal commandName As String) As Boolean
			EnabledCommand = MyBase.EnabledCommand(commandName)
		End Function

		Public Overrides Sub DoCommand(ByVal commandName As String)
			If EnabledCommand(commandName) Then

				' The wait cursor is restored in the Finally block, so an exception shown in the
				' error box does not leave the main form busy.
				OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.WaitCursor
				Try
					' Names beginning with "ShowScheduller" take no action here and do not reach
					' the base class.
					If commandName.StartsWith("ShowScheduller") Then


					Else
						Select Case commandName
							Case "ServiceInstruction"
								' Opens the instruction page through the URL helper, and
								' Process.Start hands it to the shell.
								Process.Start(Global.Interop.Instruction.InstructionUrlHelper.GetUrl(Global.Interop.Instruction.InstructionUrlIds.FedresursControlerInstruction))
							Case Else
								MyBase.DoCommand(commandName)
						End Select
					End If
				Catch ex As Exception

					OBVEVO.Common.Alert.ShowErrorBox(ex)
				Finally
					OBVEVO.Common.GAppContext.Instance.MainForm.Cursor = Cursors.Default
				End Try
			End If
		End Sub

		Private ReadOnly Property CurrentState() As ContentState
			Get
				' The CType fails with an exception if the content view holds a state of another
				' type.
				Return CType(AMAState.ContentView.ContentViewState, ContentState)
			End Get
		End Property

		Public Overrides ReadOnly Property PopupActions() As OBVEVO.UIBase.Action()
			Get
				' An empty array means the view offers no popup menu items.
				Return New OBVEVO.UIBase.Action() {}
			End Get
		End Property

		Public Sub ResetState()


		End Sub

		Public Class CommandActions
			Public Shared ReadOnly ShowAction As OBVEVO.UIBase.Action = _
			New OBVEVO.UIBase.Action(SchedullerCommandNames.ShowSchedullerCommand, "Обновить", "analytics.png")

		End Class

	End Class

	Public Class ContentState
		Inherits CreditorClaims.AdapterDataView
		Public Sub New(ByVal view As OBVEVO.UIBase.IView)
			MyBase.New(view)

		End Sub



	End Class

End Namespace
