' Shows a dialog that asks for a reason text and a date. The caption is the caller's message. The
' OK button is enabled only while both fields pass validation. On OK the values are copied to
' public fields that the caller reads after the dialog returns.
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation
Imports OBVEVO.Common.Util

Imports log4net

Namespace CreditorClaims
Public Class MoveClaimForm

    Private Shared Log As ILog = LogManager.GetLogger(GetType(MoveClaimForm))

    Public Sub New(msg As String, Optional reason As String = "")

        ' Этот вызов является обязательным для конструктора форм Windows.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        Me.txtReasonIncludeDate.Text = DateTime.Now.ToShortDateString()
        ' The date assignment above already fired the validating TextChanged handler, so OK is
        ' reset here; a non-empty reason assigned below fires it again and can re-enable OK.
        Me.btnOk.Enabled = False
        Me.Text = msg

        Me.txtReasonMove.Text = reason

        OBVEVO.Analytics.GoogleAnalytics.Instance().SendScreen(Me.Text)

    End Sub

    Public ReasonMove As String
    Public IncludeDate As String

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        ReasonMove = txtReasonMove.Text
        IncludeDate = txtReasonIncludeDate.Text
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub txtReason_TextChanged(sender As Object, e As EventArgs) Handles txtReasonMove.TextChanged, txtReasonIncludeDate.TextChanged
        Try
            Me.btnOk.Enabled = ValidateResponsibility()
        Catch ex As Exception
            Log.Error("Error", ex)
        End Try
    End Sub

    Private Function ValidateResponsibility() As Boolean
        Dim vc As ValidationContext = New ValidationContext(tipValidation)

        vc.ValidateRequired(txtReasonMove, -1, False)
        vc.ValidateRequired(txtReasonIncludeDate, -1, False)
        vc.ValidateDate(txtReasonIncludeDate, False)

        Return vc.Validated
    End Function
End Class
End Namespace
