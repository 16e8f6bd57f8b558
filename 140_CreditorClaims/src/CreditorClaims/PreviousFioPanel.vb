' Edits a previous full name as three text boxes (last, first, middle) exposed through the
' PLastName, PName and PMiddleName properties. ValidateFields checks them against a
' caller-supplied ValidationContext and paints each box white or the bad-value colour. A text
' change in any box raises FIOChanged. The paste link only raises PasteButtonClicked, leaving the
' host to fill the properties, and the delete link empties all three boxes.
Imports OBVEVO.Common.Validation
Imports OBVEVO.Analytics

Namespace CreditorClaims
Public Class PreviousFioPanel
#Region "Constructor"
	Public Sub New()

		' Этот вызов является обязательным для конструктора.
		InitializeComponent()
		GoogleAnalytics.Instance.SendScreen(Me.Text)
		' Добавьте все инициализирующие действия после вызова InitializeComponent().

	End Sub
#End Region

#Region "Properties"

	Public Property PName() As String
		Get
			Return txtPName.Text
		End Get
		Set(ByVal Value As String)
			txtPName.Text = Value
		End Set
	End Property

	Public Property PLastName() As String
		Get
			Return txtPLastName.Text
		End Get
		Set(ByVal Value As String)
			txtPLastName.Text = Value
		End Set
	End Property

	Public Property PMiddleName() As String
		Get
			Return txtPMiddleName.Text
		End Get
		Set(ByVal Value As String)
			txtPMiddleName.Text = Value
		End Set
	End Property

#End Region

#Region "Events"
	Public Event DeleteButtonClicked As EventHandler
	Public Event PasteButtonClicked As EventHandler
	Public Event FIOChanged As EventHandler
#End Region

#Region "Methods"
	''' <summary>
	''' A fully empty name is valid. Otherwise the last name must be filled and pass
	''' ValidateStringOnly, the first name must be filled once a first or middle name is given, and
	''' a non-empty middle name must pass ValidateStringOnly. For example, entering only a middle
	''' name fails the required checks for both last and first name.
	''' </summary>
	Public Sub ValidateFields(ByVal context As ValidationContext)
		If String.IsNullOrEmpty(PLastName) _
		AndAlso String.IsNullOrEmpty(PName) _
		AndAlso String.IsNullOrEmpty(PMiddleName) Then
			context.MarkValid(txtPLastName)
			context.MarkValid(txtPName)
			context.MarkValid(txtPMiddleName)
			SetColor(True, txtPLastName)
			SetColor(True, txtPName)
			SetColor(True, txtPMiddleName)
			Exit Sub
		End If

		SetColor(context.ValidateRequired(txtPLastName, PLastName), txtPLastName)
		SetColor(context.ValidateStringOnly(txtPLastName), txtPLastName)

		If Not String.IsNullOrEmpty(PMiddleName) Or Not String.IsNullOrEmpty(PName) Then
			SetColor(context.ValidateRequired(txtPName, PName), txtPName)
			SetColor(context.ValidateStringOnly(txtPName), txtPName)
		Else
			' This branch is reached only when the last name alone is filled, so the first and
			' middle boxes are reset to white.
			SetColor(True, txtPName)
			SetColor(True, txtPMiddleName)
		End If
		If Not String.IsNullOrEmpty(PMiddleName) Then
			SetColor(context.ValidateStringOnly(txtPMiddleName), txtPMiddleName)
		End If
	End Sub

	Private Sub SetColor(ByVal isValid As Boolean, ByVal textBox As PlaceHolderTextBox)
		textBox.BackColor = IIf(isValid, Color.White, ValidationContext.GetBadValueColor)
	End Sub
	Private Sub FIOChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
			txtPLastName.TextChanged, txtPName.TextChanged, txtPMiddleName.TextChanged
		RaiseEvent FIOChanged(Me, e)
	End Sub
	Private Sub ReadOnly_EnabledChanged(ByVal newEnabledText As PlaceHolderTextBox)
		newEnabledText.Enabled = False
	End Sub
	Private Sub lnkDeleteFIO_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDeleteFIO.Click
		' Each box whose text actually changes fires TextChanged, so FIOChange raises FIOChanged
		' for it.
		PLastName = String.Empty
		PName = String.Empty
		PMiddleName = String.Empty
	End Sub

	Private Sub lnkPastePreviousFIO_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPastePreviousFIO.Click
		RaiseEvent PasteButtonClicked(Me, EventArgs.Empty)
	End Sub

#End Region
End Class
End Namespace
