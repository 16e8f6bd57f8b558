' Code-behind for an action item view. State exposes DataContext as UIActionBase and throws if
' another type is bound.
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
	Partial Public Class UCActionItemSimple
		Inherits System.Windows.Controls.UserControl

		Public Sub New()
			' Этот вызов является обязательным для конструктора.
			InitializeComponent()
		End Sub

		Private ReadOnly Property State() As UIActionBase
			Get
				Return DirectCast(Me.DataContext, UIActionBase)
			End Get
		End Property

	End Class
End Namespace
