' Dialog that edits the exclusion flag, date and reason of a registry claim object passed in by
' the caller. The constructor copies that object's values into the controls, and each edit re-runs
' validation to enable or disable Save. Save writes the control values back into the same object
' and closes with OK.
Imports OBVEVO.CreditorRegistry.Models
Imports OBVEVO.Common
Imports OBVEVO.Common.Validation

Namespace CreditorClaims
Public Class ExclusionForm

    Private ИсключениеТребованияИзРеестра As ИсключениеТребованияИзРеестра

    Public Sub New(ByRef exclusion As ИсключениеТребованияИзРеестра)
        ' Required by the Windows Form Designer.
        InitializeComponent()

        Me.ИсключениеТребованияИзРеестра = exclusion
        cbIsExclusion.Checked = exclusion.ТребованиеИсключено
        ' The date and reason boxes are editable only while the exclusion box is checked.
        mtbDate.Enabled = cbIsExclusion.Checked
        mtbDate.Text = exclusion.ДатаИсключения
        txtReason.Enabled = cbIsExclusion.Checked
        txtReason.Text = exclusion.ОснованиеИсключения
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ИсключениеТребованияИзРеестра.ТребованиеИсключено = cbIsExclusion.Checked
        ИсключениеТребованияИзРеестра.ДатаИсключения = mtbDate.Text
        ИсключениеТребованияИзРеестра.ОснованиеИсключения = txtReason.Text

        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()
    End Sub

    Private Sub cbIsExclusion_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbIsExclusion.CheckedChanged
        mtbDate.Enabled = cbIsExclusion.Checked
        txtReason.Enabled = cbIsExclusion.Checked
        If cbIsExclusion.Checked Then
            ' Checking the box fills in today's date as a default. Unchecking clears both fields,
            ' so a claim that is not excluded is saved with an empty date and reason.
            mtbDate.Text = Util.GetDate(DateTime.Now, Util.DateFormat.DateOnly)
        Else
            mtbDate.Text = String.Empty
            txtReason.Text = String.Empty
        End If

        btnSave.Enabled = IsValidated()
    End Sub


    Private Function IsValidated() As Boolean
        Dim validationContext As ValidationContext = New ValidationContext(tipValidation)
        If cbIsExclusion.Checked Then
            ' When the claim is excluded, the reason and date are required and the date is also
            ' checked as a date. Otherwise both are marked valid whatever they contain.
            validationContext.ValidateRequired(txtReason, -1, False)
            validationContext.ValidateRequired(mtbDate)
            validationContext.ValidateDate(mtbDate, False)
        Else
            validationContext.MarkValid(txtReason)
            validationContext.MarkValid(mtbDate)
        End If

        Return validationContext.Validated
    End Function


    Private Sub txtReason_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReason.TextChanged
        ' Each edit re-validates, so Save follows the current input.
        btnSave.Enabled = IsValidated()
    End Sub


    Private Sub mtbDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mtbDate.TextChanged
        btnSave.Enabled = IsValidated()
    End Sub


End Class
End Namespace
