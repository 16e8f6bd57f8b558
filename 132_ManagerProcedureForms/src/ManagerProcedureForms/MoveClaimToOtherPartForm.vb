' Dialog that collects a reason text and a date, keeping OK disabled until both fields pass
' validation. The constructor pre-fills today's date and the caller's reason. Every edit re-runs
' validation. OK copies both texts into public fields and closes with DialogResult.OK for the
' caller to read.
Imports OBVEVO.Analytics
Imports OBVEVO.Common.Validation

Namespace ManagerProcedureForms
Public Class MoveClaimToOtherPartForm
    Private Shared Log As log4net.ILog = log4net.LogManager.GetLogger(GetType(MoveClaimToOtherPartForm))
    Public ReasonMove As String
    Public IncludeDate As String

    Public Sub New(ByVal title As String, Optional ByVal reason As String = "")
        ' Этот вызов является обязательным для конструктора форм Windows Forms.
        InitializeComponent()

        Me.txtReasonIncludeDate.Text = DateTime.Now.ToShortDateString()
        ' Setting the date above already ran validation, so this overrides it; validation runs
        ' again only if the reason assigned next changes the text, or on user edits.
        Me.btnOk.Enabled = False
        Me.Text = title
        Me.txtReasonMove.Text = reason

        GoogleAnalytics.Instance.SendScreen(Me.Text)
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ReasonMove = Me.txtReasonMove.Text
        ' The date comes back as the typed text, not a parsed Date.
        IncludeDate = Me.txtReasonIncludeDate.Text
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub txtReasonMove_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReasonMove.TextChanged, txtReasonIncludeDate.TextChanged
        Try
            ' A validation exception is logged and leaves OK in its previous state.
            btnOk.Enabled = validationPassed()
        Catch ex As Exception
            Log.Error("Error", ex)
        End Try
    End Sub

    Private Function validationPassed() As Boolean

        Dim context = New ValidationContext(Me.tipValidation)

        context.ValidateRequired(Me.txtReasonMove, -1, False)
        context.ValidateRequired(txtReasonIncludeDate, -1, False)
        context.ValidateDate(txtReasonIncludeDate, False)

        Return context.Validated

    End Function
End Class
End Namespace
