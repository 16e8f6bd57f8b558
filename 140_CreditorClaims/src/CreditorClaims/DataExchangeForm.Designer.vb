Namespace CreditorClaims
Partial Class DataExchangeForm

	Private Sub InitializeComponent()
		SuspendLayout()
		Dim width As Integer = 1264
		Dim height As Integer = 842


		Using graphics = CreateGraphics()
			Dim dpi = CInt(graphics.DpiX)
			Dim scale = 1.0


			If dpi > 96 Then
				'мы имеем дело с увеличенным DPI. Подправляем его
				scale = dpi / 96.0
			End If
			'Затем для каждого элемента управления c координатами подправляем с помощью dpi:
			width = CInt(width / scale)
			height = CInt(height / scale)

		End Using
		ClientSize = New Size(width, height)
		MinimumSize = New Size(Size)
		MinimizeBox = False
		Name = "FormDataExchange"
		StartPosition = FormStartPosition.CenterParent
		Text = "Настройки обновления данных"
		ResumeLayout(False)
	End Sub

End Class
End Namespace
