' Pairs of grid configurations and grid states for procedure-state views. Each configuration
' returns a new state object every time CurrentState is read, and the two pairs differ only in the
' Boolean passed to ContactGrid.
Namespace CreditorClaims

	Public Class ProcedureStateView
		Inherits ContactGridConfig

		Protected Overrides ReadOnly Property CurrentState() As GridViewState
			Get
				' A new state is created on every read, so no state is kept between accesses.
				Return New ProcedureStateViewWithoutFlag(Me)
			End Get
		End Property
	End Class

	Public Class ProcedureStateViewWithoutFlag
		Inherits ContactGrid

		Public Sub New(ByVal view As OBVEVO.UIBase.IView)
			' Passes False to the ContactGrid base, the only difference from the edit variant,
			' which passes True.
			MyBase.New(view, False)
		End Sub
	End Class

	Public Class ProcedureStateBaseView
		Inherits ContactController

		Public Sub New(ByVal view As OBVEVO.UIBase.IView)
			MyBase.New(view)
		End Sub

	End Class

	Public Class ProcedureStateEdit
		Inherits ContactGridConfig

		Protected Overrides ReadOnly Property CurrentState() As GridViewState
			Get
				Return New ProcedureStateEditWithFlag(Me)
			End Get
		End Property
	End Class

	Public Class ProcedureStateEditWithFlag
		Inherits ContactGrid

		Public Sub New(ByVal view As OBVEVO.UIBase.IView)
			MyBase.New(view, True)
		End Sub
	End Class

	Public Class ProcedureStateEditBase
		Inherits ContactController

		Public Sub New(ByVal view As OBVEVO.UIBase.IView)
			MyBase.New(view)
		End Sub

	End Class

End Namespace
