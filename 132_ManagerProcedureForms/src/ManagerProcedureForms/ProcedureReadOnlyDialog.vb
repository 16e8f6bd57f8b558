' Shows a modal warning that reads the configured read-only message and turns the support address
' inside it into a mail link. It uses the system exclamation icon and scales up on high-DPI
' screens. The two shared methods show it with or without an owner and dispose it afterwards.
Imports OBVEVO

Namespace ManagerProcedureForms
Public Class ProcedureReadOnlyDialog

	Public Shared Sub ShowStandalone()
		Using form = New ProcedureReadOnlyDialog()
			form.ShowDialog()
		End Using
	End Sub

	Public Shared Sub ShowOwned(ByVal owner As IWin32Window)
		Using form = New ProcedureReadOnlyDialog()
			form.ShowDialog(owner)
		End Using
	End Sub

	Public Sub New()

		' Этот вызов является обязательным для конструктора форм Windows Forms.
		InitializeComponent()

		' Добавьте все инициализирующие действия после вызова InitializeComponent().
		Text = Application.ProductName
		Font = SystemFonts.MessageBoxFont
		Me.linkMessageText.Text = Common.Settings.Instance.ProcedureReadOnlyMessage
		Dim supportEmail = Common.Settings.Instance.SupportEmail
		' Only the first occurrence of the address becomes a link; if it is not found the text
		' stays plain.
		Dim pos = Me.linkMessageText.Text.IndexOf(supportEmail)
		If (pos <> -1) Then
			' The address is stored as link data so the click handler can read it back.
			Me.linkMessageText.Links.Add(New LinkLabel.Link(pos, supportEmail.Length, supportEmail))
		End If

		pbIcon.Image = Common.WinAPIWrapper.GetSystemIcon(MessageBoxIcon.Exclamation).ToBitmap
		pbIcon.SizeMode = PictureBoxSizeMode.StretchImage

		CorrectScale()

		ActiveControl = btnOK
	End Sub

	Private Sub CorrectScale()
		Dim scaleFactor As Single = 1.0F
		Using g As Graphics = CreateGraphics()
			scaleFactor = CSng(g.DpiX / 96)
		End Using
		' Only enlarges, e.g. 120 dpi gives 1.25, and lower dpi leaves the layout unchanged.
		If scaleFactor > 1 Then
			Me.Scale(New SizeF(scaleFactor, scaleFactor))
		End If
	End Sub

	Private Sub linkMessageText_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles linkMessageText.LinkClicked
		Dim supportEmail As String = CType(e.Link.LinkData, String)
		If Not String.IsNullOrEmpty(supportEmail) Then
			' Any failure to start the mail handler is caught and ignored, and the dialog stays
			' open.
			Try
				Process.Start("mailto:" & supportEmail)
			Catch ex As Exception

			End Try
		End If
	End Sub

	Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
		DialogResult = DialogResult.OK

		Close()
	End Sub
End Class
End Namespace
