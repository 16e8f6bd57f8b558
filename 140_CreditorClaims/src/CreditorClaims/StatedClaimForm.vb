' Edits one creditor claim row in a dialog. On load it copies the row's review status, review date
' and stated amount into the controls. On save it writes them back and closes with an OK result.
' The row handed to the constructor is changed in place, so the caller reads the edits from the
' same object, and nothing is written when validation fails. The amount is revalidated on each
' edit, the date box is enabled only while a review has been sent, and choosing feedback or
' objection also reports a statistic through the main controller.
Imports OBVEVO.Common
Imports OBVEVO.Common.Util
Imports OBVEVO.UIBase
Imports OBVEVO.Common.Validation

Namespace CreditorClaims
Public Class StatedClaimForm
    ''' <summary>
    ''' These codes are stored in review_sent and mapped back to options by setdata, so changing a
    ''' value misreads existing rows.
    ''' </summary>
    Private Const NotSentCode As Byte = 0
    Private Const FeedbackSentCode As Byte = 1
    Private Const ObjectionSentCode As Byte = 2

    ''' <summary>
    ''' Stays Nothing with the parameterless constructor, in which case setdata leaves the controls
    ''' at their designer defaults.
    ''' </summary>
    Private claimRow As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow

    Public Sub New()

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

    End Sub

    Public Sub New(ByRef claim As OBVEVO.Data.CreditorRegistryDS.CreditorClaimRow)

        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().

        Me.claimRow = claim

    End Sub

    Private Sub Okclick(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click

        ' On failure the dialog stays open and the row is left untouched.
        If ValidateInput() = False Then
            Return
        End If

        ' A field that does not parse as a date in the current culture is stored as null. The
        ' date is saved even when "not sent" is chosen, because disabling the box does not clear it.
        Dim dateSent As Date
        If Date.TryParse(Me.mtbDateSent.Text, dateSent) Then
            Me.claimRow.date_review_sent = dateSent
        Else
            Me.claimRow.Setdate_review_sentNull()
        End If

        ' If none of the three options is checked, review_sent keeps its previous value.
        If Me.rbWereNotSent.Checked Then
            Me.claimRow.review_sent = NotSentCode
        End If

        If Me.rbFeedbackSent.Checked Then
            Me.claimRow.review_sent = FeedbackSentCode
            ' The statistic is sent on every save with this option, even when the row already had
            ' it.
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ReviewToCreditorsClaim, Nothing)
        End If

        If Me.rbAnObjectionHasBeenSent.Checked Then
            Me.claimRow.review_sent = ObjectionSentCode
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.ObjectionsToCreditorsClaim, Nothing)
        End If

        Dim amount As Decimal
        ' Decimal.TryParse uses the current culture's separators.
        If Decimal.TryParse(Me.tbStatedClaimAmount.Text, amount) Then
            Me.claimRow.stated_claim_amount = amount
        Else
            Me.claimRow.Setstated_claim_amountNull()
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub ReviewOption_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbFeedbackSent.CheckedChanged, rbAnObjectionHasBeenSent.CheckedChanged, rbWereNotSent.CheckedChanged

        ' Runs for a change of any of the three options; setdata repeats this rule because an
        ' option that is already checked raises no change event.
        If Me.rbWereNotSent.Checked Then
            Me.mtbDateSent.Enabled = False
        Else
            Me.mtbDateSent.Enabled = True
        End If

    End Sub

    Private Sub tbStatedClaimAmount_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbStatedClaimAmount.TextChanged
        ' Modified is true only after user edits and is reset by the assignment below, so the
        ' second TextChanged skips the replace instead of looping; typing "12.5" becomes "12,5"
        ' with the caret kept in place.
        If Me.tbStatedClaimAmount.Modified AndAlso Me.tbStatedClaimAmount.Text.Contains(".") Then
            Dim selectionStart As Integer = Me.tbStatedClaimAmount.SelectionStart
            Me.tbStatedClaimAmount.Text = Me.tbStatedClaimAmount.Text.Replace(".", ",")
            Me.tbStatedClaimAmount.SelectionStart = selectionStart
        End If
        ValidateInput()
    End Sub

    Private Function ValidateInput() As Boolean
        Dim context As ValidationContext = New ValidationContext(Me.ttValidation)
        ' The lower bound of 0.01 rejects zero and negative amounts; Validated reports the outcome
        ' of the checks made on this context.
        context.ValidateCurrency(Me.tbStatedClaimAmount, 0.01, Double.MaxValue)
        Return context.Validated
    End Function

    Private Sub Load_(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        setdata()
        SetIcons()
    End Sub

    Private Sub SetIcons()
        ' A failure to load the icon is ignored so the form still opens.
        Try
            Me.pbStatedClaimAmountHelp.Image = IconList.GetImage("quest_black.png")

        Catch ex As Exception

        End Try
    End Sub

    Private Sub setdata()

        If Me.claimRow Is Nothing Then Exit Sub

        'Отзыв на требования

        If Me.claimRow.Isreview_sentNull Then
            Me.rbWereNotSent.Checked = True
        Else
            ' A stored value other than the three codes checks no option here.
            Select Case Me.claimRow.review_sent
                Case NotSentCode
                    Me.rbWereNotSent.Checked = True
                Case FeedbackSentCode
                    Me.rbFeedbackSent.Checked = True
                Case ObjectionSentCode
                    Me.rbAnObjectionHasBeenSent.Checked = True
            End Select
        End If

        If Me.rbWereNotSent.Checked Then
            Me.mtbDateSent.Enabled = False
        Else
            Me.mtbDateSent.Enabled = True
        End If

        If Not Me.claimRow.Isdate_review_sentNull Then
            Me.mtbDateSent.Text = claimRow.date_review_sent.ToShortDateString
        End If


        If Not Me.claimRow.Isstated_claim_amountNull Then
            ' This formatted text is parsed back by Decimal.TryParse when saving.
            Me.tbStatedClaimAmount.Text = Util.FormatCurrency(Me.claimRow.stated_claim_amount)
        End If

    End Sub

    Private Sub ShowHelp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pbStatedClaimAmountHelp.MouseClick
        If e.Button <> Windows.Forms.MouseButtons.Left Then
            Return
        End If

        Dim control As Control = TryCast(sender, Control)
        If control Is Nothing Then
            Return
        End If

        ' Controls without help text registered on ttHelp show nothing.
        Dim helpText As String = ttHelp.GetToolTip(control)
        If String.IsNullOrEmpty(helpText) Then
            Return
        End If

        ' Any earlier popup is hidden first, so the new one appears 10 pixels from the click and
        ' stays for 10000 ms.
        ttHelp.Hide(Me)
        ttHelp.Show(helpText, control, e.X + 10, e.Y + 10, 10000)
    End Sub

    Private Sub ShowHelpHover(ByVal sender As Object, ByVal e As EventArgs) Handles pbStatedClaimAmountHelp.MouseHover
        Dim control As Control = TryCast(sender, Control)
        If control Is Nothing Then
            Return
        End If

        Dim helpText As String = ttHelp.GetToolTip(control)
        If String.IsNullOrEmpty(helpText) Then
            Return
        End If

        ttHelp.Hide(control)
        ' On hover the help text is shown at the tooltip's default position, and it is hidden
        ' again on mouse leave.
        ttHelp.Show(helpText, control)
    End Sub

    Private Sub HideHelp(ByVal sender As Object, ByVal e As EventArgs) Handles pbStatedClaimAmountHelp.MouseLeave
        ttHelp.Hide(Me.pbStatedClaimAmountHelp)
    End Sub
End Class
End Namespace
