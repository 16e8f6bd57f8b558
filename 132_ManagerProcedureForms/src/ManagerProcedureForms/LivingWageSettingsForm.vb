' Dialog that loads and saves the current user's automatic living wage exclusion setting. The
' combo box index itself is the stored value, so item order must match the stored numbers.
Imports OBVEVO.Data

Namespace ManagerProcedureForms
Public Class LivingWageSettingsForm

    Private user As UserDS = Nothing

    Public Sub New()
        ' Этот вызов является обязательным для конструктора форм Windows Form.
        InitializeComponent()

        ' Index 2 stays selected when the user has no stored value.
        cmbSettings.SelectedIndex = 2

        user = BO.UserBO.GetById(WorkspaceState.CurrentUser.Id)

        If Not user.User(0).Issettings_auto_exclude_living_wageNull Then
            cmbSettings.SelectedIndex = user.User(0).settings_auto_exclude_living_wage
        End If
    End Sub
    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        DialogResult = Windows.Forms.DialogResult.OK

        ' The index is narrowed to Short for storage.
        user.User(0).settings_auto_exclude_living_wage = CShort(cmbSettings.SelectedIndex)
        BO.UserBO.Update(user, Nothing)

        Close()
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Close()
    End Sub
End Class
End Namespace
