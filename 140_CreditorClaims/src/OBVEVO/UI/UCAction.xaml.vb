Namespace OBVEVO.UI
	Partial Public Class UCAction
		Inherits UCActionBase

		''' <summary>
		''' InitializeComponent loads the markup; call it before touching named elements.
		''' </summary>
		Public Sub New()
			' Этот вызов является обязательным для конструктора.
			InitializeComponent()

		End Sub

	End Class
End Namespace
