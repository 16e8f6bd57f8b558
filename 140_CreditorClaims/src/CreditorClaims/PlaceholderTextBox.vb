Namespace CreditorClaims
	''' <summary>
	''' Текстовое поле с подписью-плейсхолдером, которая показывается, пока поле пустое.
	''' </summary>
	Public Class PlaceHolderTextBox
		Inherits TextBox

		Private _placeHolder As String

		''' <summary>
		''' Подпись, которая показывается в пустом поле.
		''' </summary>
		''' <value>Текст подписсочки.</value>
		Public Property PlaceHolder As String
			Get
				Return _placeHolder
			End Get
			Set(value As String)
				_placeHolder = value
				' The label must already exist; the constructor creates it before any property can
				' be set.
				PlaceHolderLabel.Text = _placeHolder
			End Set
		End Property

		''' <summary>
		''' Обязательство для работы поля Placeholder
		''' </summary>
		Private WithEvents PlaceHolderLabel As System.Windows.Forms.Label

		''' <summary>
		''' Показать плейсхолдер
		''' </summary>
		Private Sub ShowPlaceholder()
			PlaceHolderLabel.Visible = True
		End Sub

		''' <summary>
		''' Скрыть плейсхолдер
		''' </summary>
		Private Sub HidePlaceholder()
			PlaceHolderLabel.Visible = False
		End Sub

		''' <summary>
		''' Обработка входа на поле
		''' </summary>
		Protected Overrides Sub OnEnter(e As System.EventArgs)
			HidePlaceholder()
			MyBase.OnEnter(e)
		End Sub

		''' <summary>
		''' Обработка схода с поля
		''' </summary>
		Protected Overrides Sub OnLeave(e As System.EventArgs)
			MyBase.OnLeave(e)
			' Entering always hides the placeholder; leaving shows it again only when the box is
			' empty.
			If String.IsNullOrEmpty(Me.Text) Then
				ShowPlaceholder()
			End If
		End Sub

		''' <summary>
		''' Обработка изменения текста
		''' </summary>
		Protected Overrides Sub OnTextChanged(e As System.EventArgs)
			MyBase.OnTextChanged(e)
			' While focused, text changes never show the placeholder, even if the text is cleared.
			If Not Focused Then
				If String.IsNullOrEmpty(Me.Text) Then
					Call ShowPlaceholder()
				Else
					Call HidePlaceholder()
				End If
			End If
		End Sub

		''' <summary>
		''' Обработка нажатия на плейсхолдер
		''' </summary>
		Private Sub PlaceHolderLabel_Click(sender As Object, e As System.Windows.Forms.MouseEventArgs)
			' Focusing raises OnEnter, which hides the placeholder.
			Focus()
		End Sub

		Public Sub New()
			' Инициализация
			InitializePlaceHolder()
			' A new TextBox has empty Text, so the placeholder starts out visible.
			If String.IsNullOrEmpty(Me.Text) Then
				Call ShowPlaceholder()
			End If
		End Sub

		''' <summary>
		''' Добавляет подпись на поле
		''' </summary>
		Private Sub InitializePlaceHolder()
			'PlaceHolderLabel
			Me.PlaceHolderLabel = New System.Windows.Forms.Label()
			Me.SuspendLayout()
			Me.PlaceHolderLabel.AutoSize = False
			Me.PlaceHolderLabel.Location =
	New System.Drawing.Point(Me.Padding.Left, Me.Padding.Top)
			Me.PlaceHolderLabel.Name = "PlaceHolderLabel"
			' The width is taken once at construction; later resizes of the box do not change the
			' label.
			Me.PlaceHolderLabel.Size = New System.Drawing.Size(Me.Width, 23)
			Me.PlaceHolderLabel.ForeColor = Color.Gray
			Me.PlaceHolderLabel.TabIndex = 0
			Me.PlaceHolderLabel.Visible = False
			' PlaceHolder is still Nothing here, so the label stays blank until the property is
			' set.
			Me.PlaceHolderLabel.Text = Me.PlaceHolder
			AddHandler Me.PlaceHolderLabel.Click, New System.EventHandler(AddressOf Me.PlaceHolderLabel_Click)
			Me.ResumeLayout(False)
			Me.Controls.Add(Me.PlaceHolderLabel)

		End Sub

	End Class
End Namespace
