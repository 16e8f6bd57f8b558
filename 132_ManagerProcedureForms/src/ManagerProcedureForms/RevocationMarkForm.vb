' A dialog edits one creditor-claim review record: its status, the date the review was sent and
' the stated claim amount. The constructor stores the given record, or a new one, and the Load
' handler copies it into the controls. Save validates the controls, builds a fresh record from
' them and replaces the stored one, which RevocationMarkData then returns. Saving a feedback or an
' objection also reports a statistic to the datamart through the main controller.
Namespace ManagerProcedureForms
''' <summary>
''' Форма отзыв/возражения на требования кредиторов
''' </summary>
Public Class RevocationMarkForm

    ''' <summary>
    ''' Replaced, never changed in place, by SaveCollectionRegister, so the object passed to the
    ''' constructor keeps its original values.
    ''' </summary>
    Private Register As ClaimReviewInfo

    ''' <summary>
    ''' ValidateData switches the date box between these two colours, because the box's own error
    ''' marking is applied through the validation context.
    ''' </summary>
    Private maskedTextBoxBackColorNormal As Color
    Private maskedTextBoxBackColorError As Color

#Region "Инициализация"
    ''' <summary>
    ''' Данные об отзыве/возражениях на требование кредитора
    ''' </summary>
    Public ReadOnly Property RevocationMarkData() As ClaimReviewInfo
        Get
            Return Register
        End Get
    End Property

    ''' <summary>
    ''' Создает форму
    ''' </summary>
    Public Sub New()
        Me.New(New ClaimReviewInfo)
    End Sub

    ''' <summary>
    ''' Создает форму для редактирования существующего отзыва/возражения на требования кредиторов
    ''' </summary>
    Public Sub New(ByVal Register As ClaimReviewInfo)
        Me.Register = Register
        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Has to follow InitializeComponent, since the date box does not exist before it; this
        ' captures its designer colour.
        Me.maskedTextBoxBackColorNormal = Me.mtbDateSent.BackColor
        Me.maskedTextBoxBackColorError = OBVEVO.Common.Validation.ValidationContext.GetBadValueColor()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' On failure the dialog stays open, nothing is saved and no statistic is sent.
        If Not ValidateData() Then
            Return
        End If

        SaveCollectionRegister()

        ' Only feedback and objection are reported; the "not sent" status sends nothing.
        If Me.rbFeedbackSent.Checked Then
            DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ReviewToCreditorsClaim, Nothing)
        ElseIf Me.rbAnObjectionHasBeenSent.Checked Then
            DirectCast(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ObjectionsToCreditorsClaim, Nothing)
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub SaveCollectionRegister()
        Dim r As New ClaimReviewInfo

        If Not Me.rbWereNotSent.Checked AndAlso Not String.IsNullOrEmpty(Me.mtbDateSent.Text) AndAlso Me.mtbDateSent.Text <> "  .  ." Then
            ' ValidateData has already passed by now. The box keeps its text while disabled, but a
            ' date entered before "not sent" was chosen is not saved.
            r.DateReviewSent = CDate(Me.mtbDateSent.Text)
        Else
            r.DateReviewSent = Nothing
        End If

        If Me.rbWereNotSent.Checked Then
            r.ReviewSent = OBVEVO.Domain.Registry.ReviewSentStatuses.WereNotSent
        ElseIf Me.rbFeedbackSent.Checked Then
            r.ReviewSent = OBVEVO.Domain.Registry.ReviewSentStatuses.FeedbackSent
        Else
            ' Reached whenever neither of the other two options is checked, so a form with no
            ' option selected saves as an objection.
            r.ReviewSent = OBVEVO.Domain.Registry.ReviewSentStatuses.AnObjectionHasBeenSent
        End If

        Dim resultCurrency As Decimal
        ' Parsing follows the current culture; the TextChanged handler has already turned
        ' "1500.50" into "1500,50", which parses where the comma is the decimal separator. Empty
        ' or unparsable text saves no amount.
        If Decimal.TryParse(Me.tbStatedClaimAmount.Text, resultCurrency) Then
            r.StatedClaimAmount = resultCurrency
        Else
            r.StatedClaimAmount = Nothing
        End If

        Me.Register = r
    End Sub

    ''' <summary>
    ''' One handler serves all three options, so the date box is enabled or disabled whichever
    ''' option changes.
    ''' </summary>
    Private Sub rbWereNotSent_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbFeedbackSent.CheckedChanged, rbWereNotSent.CheckedChanged, rbAnObjectionHasBeenSent.CheckedChanged
        If Me.rbWereNotSent.Checked Then
            Me.mtbDateSent.Enabled = False
        Else
            Me.mtbDateSent.Enabled = True
        End If
    End Sub

    Private Sub tbStatedClaimAmount_TextChanged(sender As Object, e As EventArgs) Handles tbStatedClaimAmount.TextChanged
        ' Modified is set only by user edits, and assigning Text resets it, so the nested
        ' TextChanged from the replacement does not repeat it. Assigning Text moves the caret,
        ' hence the saved position: typing "12." becomes "12," with the caret still at 3.
        If tbStatedClaimAmount.Modified AndAlso tbStatedClaimAmount.Text.Contains(".") Then
            Dim curPosition = tbStatedClaimAmount.SelectionStart
            tbStatedClaimAmount.Text = tbStatedClaimAmount.Text.Replace(".", ",")
            tbStatedClaimAmount.SelectionStart = curPosition
        End If
        ' Validation runs on every change so the highlight follows typing.
        ValidateData()
    End Sub

    Private Function ValidateData() As Boolean
        Dim validationContext As New OBVEVO.Common.Validation.ValidationContext(Me.ttValidation)
        validationContext.ValidateCurrency(Me.tbStatedClaimAmount, 0.01, Double.MaxValue)

        ' Text equal to the empty mask pattern counts as no date and is valid; a disabled box is
        ' still checked.
        If Not String.IsNullOrEmpty(Me.mtbDateSent.Text) AndAlso Me.mtbDateSent.Text <> "  .  ." Then
            If OBVEVO.Common.Validation.ValidationContext.DateIsValid(Me.mtbDateSent.Text, False) Then
                validationContext.MarkValid(Me.mtbDateSent)
                Me.mtbDateSent.BackColor = Me.maskedTextBoxBackColorNormal
            Else
                validationContext.MarkError(Me.mtbDateSent, "Неправильный формат даты — используйте формат ДД.ММ.ГГГГ")
                Me.mtbDateSent.BackColor = Me.maskedTextBoxBackColorError
            End If
        Else
            validationContext.MarkValid(Me.mtbDateSent)
            Me.mtbDateSent.BackColor = Me.maskedTextBoxBackColorNormal
        End If

        ' False if any control was marked with an error above.
        Return validationContext.Validated
    End Function
#End Region

#Region "Обработка данных формы"
    ''' <summary>
    ''' Инициализирует форму
    ''' </summary>
    Private Sub FormInitialize(sender As Object, e As EventArgs) Handles Me.Load
        ' InitializeForm checks a radio button, which also fires the CheckedChanged handler; the
        ' date box state is then set again explicitly.
        InitializeForm()
        InitializeHelpInfo()
    End Sub

    ''' <summary>
    ''' Загружает картинку для ссылок
    ''' </summary>
    Private Sub InitializeHelpInfo()
        Try
            ' A missing icon is ignored and the picture box simply stays empty.
            Me.pbStatedClaimAmountHelp.Image = OBVEVO.UIBase.IconList.GetImage("help_icon.png")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Инициализирует форму 
    ''' </summary>
    Private Sub InitializeForm()
        ' A status outside these three leaves no option checked and the date box enabled.
        Select Case Register.ReviewSent
            Case OBVEVO.Domain.Registry.ReviewSentStatuses.WereNotSent
                Me.rbWereNotSent.Checked = True
            Case OBVEVO.Domain.Registry.ReviewSentStatuses.FeedbackSent
                Me.rbFeedbackSent.Checked = True
            Case OBVEVO.Domain.Registry.ReviewSentStatuses.AnObjectionHasBeenSent
                Me.rbAnObjectionHasBeenSent.Checked = True
        End Select

        If Me.rbWereNotSent.Checked Then
            Me.mtbDateSent.Enabled = False
        Else
            Me.mtbDateSent.Enabled = True
        End If

        If Register.DateReviewSent.HasValue Then
            ' Written as dd.MM.yyyy to match the date box's mask and the format ValidateData
            ' expects.
            Me.mtbDateSent.Text = Register.DateReviewSent.Value.ToString("dd.MM.yyyy")
        End If

        If Register.StatedClaimAmount.HasValue Then
            Me.tbStatedClaimAmount.Text = OBVEVO.Common.Util.FormatCurrency(Register.StatedClaimAmount.Value)
        End If
    End Sub

    Private Sub pbStatedClaimAmountHelp_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pbStatedClaimAmountHelp.MouseClick
        ' A left click shows the help text 10 pixels right of and below the cursor for 10000 ms,
        ' hiding any tooltip already shown on the form.
        If e.Button = MouseButtons.Left Then
            Dim control As Control = TryCast(sender, Control)
            If (control IsNot Nothing) Then
                Dim s As String = Me.ttHelp.GetToolTip(control)
                If Not String.IsNullOrEmpty(s) Then
                    Me.ttHelp.Hide(Me)
                    Me.ttHelp.Show(s, control, e.X + 10, e.Y + 10, 10000)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hover shows the same text at the default position, after hiding any open tooltip.
    ''' </summary>
    Private Sub pbStatedClaimAmountHelp_MouseHover(sender As Object, e As EventArgs) Handles pbStatedClaimAmountHelp.MouseHover
        Dim control As Control = TryCast(sender, Control)
        If (control IsNot Nothing) Then
            Dim s As String = Me.ttHelp.GetToolTip(control)
            If Not String.IsNullOrEmpty(s) Then
                Me.ttHelp.Hide(Me)
                Me.ttHelp.Show(s, control)
            End If
        End If
    End Sub

    Private Sub pbStatedClaimAmountHelp_MouseLeave(sender As Object, e As EventArgs) Handles pbStatedClaimAmountHelp.MouseLeave
        ' Hides the tooltip however it was opened, by click or by hover.
        Me.ttHelp.Hide(Me)
    End Sub
#End Region
End Class
End Namespace
