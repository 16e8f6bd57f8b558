' A dialog that loads the current user's record and shows its living-wage auto-exclusion setting
' as a combo-box index. On OK it saves the chosen index back.
Imports System.Windows.Forms
Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace CreditorClaims
Public Class SettingsForm
    Private _user As OBVEVO.Data.UserDS = Nothing
    Public Sub New()

        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()

        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        Me.cmbSettings.SelectedIndex = 2
        _user = UserBO.GetById(WorkspaceState.CurrentUser.Id)
        ' When the stored value is null, the preselected index 2 stays; otherwise the stored
        ' number is used directly as the index.
        If _user.User(0).Issettings_auto_exclude_living_wageNull = False Then
            cmbSettings.SelectedIndex = _user.User(0).settings_auto_exclude_living_wage
        End If

    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ' The index is saved as a Short, so the item order in cmbSettings fixes what each stored
        ' number means.
        _user.User(0).settings_auto_exclude_living_wage = CShort(cmbSettings.SelectedIndex)
        UserBO.Update(_user, Nothing)
        Me.Close()
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
End Namespace
