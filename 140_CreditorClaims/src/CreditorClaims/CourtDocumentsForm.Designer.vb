Namespace CreditorClaims
	Partial Class CourtDocumentsForm

		Private Sub InitializeComponent()
			SuspendLayout()

			AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			If Screen.FromControl(Me).WorkingArea.Width <= 1024 Then
				Width = Screen.FromControl(Me).WorkingArea.Width
			End If
			If Screen.FromControl(Me).WorkingArea.Height <= 768 Then
				Height = Screen.FromControl(Me).WorkingArea.Height - 20
			End If
			If Screen.FromControl(Me).WorkingArea.Width > 1024 Then
				Dim defaultHeight As Integer = CInt(Screen.FromControl(Me).WorkingArea.Height * 0.75)
				Dim defaultWidth As Integer = CInt(Screen.FromControl(Me).WorkingArea.Width * 0.75)
				'В Win7, при изменении масштаба работают только значения: 100% 125% 150%
				Using g As Graphics = CreateGraphics()
					Dim dpiX As Integer = CInt(g.DpiX)
					Dim nKoef As Double = 1
					If dpiX > 96 Then
						nKoef = dpiX / 96
					End If
					defaultHeight = CInt(defaultHeight / nKoef)
					defaultWidth = CInt(defaultWidth / nKoef)
				End Using
				ClientSize = New Size(defaultWidth, defaultHeight)
			End If
			MaximizeBox = True
			Name = "FormCourtDocuments"
			ShowIcon = False
			StartPosition = FormStartPosition.CenterScreen
			Text = "Судебные акты "
			ResumeLayout(False)

		End Sub

	End Class
End Namespace
